using System.Windows;
using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// Shows a page-sized dialog (UI_YesOrNo, UI_Retry) modally over the wizard window that holds
    /// the host panel.
    /// </summary>
    internal static class DialogHost
    {
        public static bool? Show(UserControl content, DockPanel host)
        {
            Window dialog = new Window
            {
                Title = Vars.vvsdirektVersion,
                Content = content,
                Owner = Window.GetWindow(host),
                SizeToContent = SizeToContent.WidthAndHeight,
                WindowStartupLocation = WindowStartupLocation.CenterOwner,
                ResizeMode = ResizeMode.NoResize
            };
            return dialog.ShowDialog();
        }
    }
}
