using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// Tells that an LT product needs a bought licence.
    /// </summary>
    public partial class UI_BuyLT : UserControl
    {
        public UI_BuyLT()
        {
            InitializeComponent();
        }
    }
}
