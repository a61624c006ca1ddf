/*
 * Code-behind for a progress control that only loads its XAML layout.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;

namespace BrameTro
{
    public partial class UI_Progress : UserControl
    {
        

        public UI_Progress()
        {
            this.InitializeComponent();
        }
    }
}
