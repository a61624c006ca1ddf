using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// Shows how long the licence server takes to answer; MainWindow moves progressBar1.
    /// </summary>
    public partial class UI_InternetSpeedProgress : UserControl
    {
        public UI_InternetSpeedProgress()
        {
            InitializeComponent();
        }
    }
}
