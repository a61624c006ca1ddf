using System.Windows;
using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// The last page: the finish choices that MainWindow.FinishSetup reads.
    /// </summary>
    public partial class UI_Finish : UserControl
    {
        public UI_Finish()
        {
            InitializeComponent();
            txt_done.Text = Vars.vvscaption + " är installerat. Välj och klicka på Slutför installation.";
        }

        /// <summary>
        /// The closing button was disabled during the copy. It is enabled here with the caption
        /// that makes MainWindow run the finish steps.
        /// </summary>
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            MainWindow window = MainWindow.getInstance();
            window.btn_Cancel.Content = "Slutför installation";
            window.btn_Cancel.IsEnabled = true;
        }
    }
}
