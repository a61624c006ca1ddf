using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// Shown when no supported CAD program is found, and when the installation failed
    /// (MainWindow then replaces the text).
    /// </summary>
    public partial class UI_NoAutoCAD : UserControl
    {
        public UI_NoAutoCAD()
        {
            InitializeComponent();
        }
    }
}
