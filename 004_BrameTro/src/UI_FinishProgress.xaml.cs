using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// Shown while the finish steps run; MainWindow moves progressBar1.
    /// </summary>
    public partial class UI_FinishProgress : UserControl
    {
        public UI_FinishProgress()
        {
            InitializeComponent();
        }
    }
}
