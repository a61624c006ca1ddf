using Microsoft.Win32;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;

namespace BrameTro
{
    /// <summary>
    /// Shows the version and lets the user choose the data folder (Vars.IxdeRopath). Next is
    /// enabled while a folder is given.
    /// </summary>
    public partial class UI_Version : UserControl
    {
        private readonly Button MainWindow_btn_Next;

        public UI_Version(Dispatcher _dispatcher, Button btn_Next)
        {
            InitializeComponent();
            MainWindow_btn_Next = btn_Next;
            txt_version.Text = Vars.vvscaption + " " + Vars.SetupVersion;
            // An earlier install of this version left its folder in HKCU\SOFTWARE.
            txt_path.Text = RFunct.ReadValue(Registry.CurrentUser, "SOFTWARE", Vars.vvsdirektVersion) ?? Vars.IxdeRopath;
        }

        private void txt_path_TextChanged(object sender, TextChangedEventArgs e)
        {
            Vars.IxdeRopath = txt_path.Text.Trim();
            MainWindow_btn_Next.IsEnabled = Vars.IxdeRopath.Length > 0;
        }

        private void btn_Browse_Click(object sender, RoutedEventArgs e)
        {
            using (var dialog = new System.Windows.Forms.FolderBrowserDialog { SelectedPath = txt_path.Text })
            {
                if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    txt_path.Text = dialog.SelectedPath;
            }
        }
    }
}
