using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// Shown when the setup runs without administrator rights; MainWindow fills lbl_info.
    /// </summary>
    public partial class UI_NoAdmin : UserControl
    {
        public UI_NoAdmin()
        {
            InitializeComponent();
        }
    }
}
