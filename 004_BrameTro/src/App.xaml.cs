using System.Windows;

namespace BrameTro
{
    /// <summary>
    /// The start of the setup: App.xaml opens MainWindow.
    /// </summary>
    public partial class App : Application
    {
    }
}
