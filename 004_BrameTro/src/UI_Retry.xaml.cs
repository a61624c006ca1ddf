/*
 * Asks the user to retry: MESSAGE sets the text, ShowDialog passes this control and the host panel
 * to DialogHost, and the Retry button sets the containing window's DialogResult to true.
 */
using System.Windows;
using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// Asks the user to close a program and try again.
    /// </summary>
    public partial class UI_Retry : UserControl
    {
        public UI_Retry()
        {
            InitializeComponent();
        }

        public string MESSAGE
        {
            set { txt_message.Text = value; }
        }

        public bool? ShowDialog(DockPanel host)
        {
            return DialogHost.Show(this, host);
        }

        private void btn_Retry_Click(object sender, RoutedEventArgs e)
        {
            Window.GetWindow(this).DialogResult = true;
        }
    }
}
