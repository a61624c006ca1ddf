using System;
using System.Windows;
using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// A yes/no question over the wizard. With exitOnYes, "Ja" ends the setup.
    /// </summary>
    public partial class UI_YesOrNo : UserControl
    {
        private readonly bool exitOnYes;

        public UI_YesOrNo(string message, bool exitOnYes)
        {
            InitializeComponent();
            txt_message.Text = message;
            this.exitOnYes = exitOnYes;
        }

        /// <summary>
        /// True when the answer was "Ja".
        /// </summary>
        public bool? ShowDialog(DockPanel host)
        {
            return DialogHost.Show(this, host);
        }

        private void btn_Yes_Click(object sender, RoutedEventArgs e)
        {
            if (exitOnYes) Environment.Exit(0);
            Window.GetWindow(this).DialogResult = true;
        }
    }
}
