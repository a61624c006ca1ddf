using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media;

namespace BrameTro
{
    /// <summary>
    /// The licence page. The licence text is shown in a WinForms window laid over the page (overlay);
    /// accepting enables Next, and Next goes on to the Version page.
    /// </summary>
    public partial class UI_License : UserControl
    {
        public enum OverlayStyle
        {
            WinForms
        }

        private static UI_License instance;
        private readonly Button MainWindow_btn_Next;
        public LicenseOverlay overlay;

        public UI_License(Button btn_Next, OverlayStyle style)
        {
            InitializeComponent();
            instance = this;
            MainWindow_btn_Next = btn_Next;
            overlay = new LicenseOverlay(licenseArea);
            // Added after MainWindow's own handler, which has no case for this page.
            MainWindow_btn_Next.Click += btn_Next_Click;
        }

        public static UI_License getInstance()
        {
            return instance;
        }

        private void chk_accept_Changed(object sender, RoutedEventArgs e)
        {
            MainWindow_btn_Next.IsEnabled = chk_accept.IsChecked == true;
        }

        private void btn_Next_Click(object sender, RoutedEventArgs e)
        {
            MainWindow_btn_Next.Click -= btn_Next_Click;
            MainWindow.getInstance().LoadVersion();
        }

        // The overlay follows the window, and comes back when a dialog that hid it has closed.
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            Window window = Window.GetWindow(this);
            window.Activated += Window_Changed;
            window.LocationChanged += Window_Changed;
            overlay.ShowForm();
        }

        private void Window_Changed(object sender, EventArgs e)
        {
            overlay.ShowForm();
        }

        private void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {
            Window window = MainWindow.getInstance();
            window.Activated -= Window_Changed;
            window.LocationChanged -= Window_Changed;
            overlay.Close();
        }
    }

    /// <summary>
    /// A borderless WinForms window, owned by the wizard window, that shows the licence text over
    /// an area of the page.
    /// </summary>
    public class LicenseOverlay : System.Windows.Forms.Form
    {
        private readonly FrameworkElement area;
        private bool shown;

        public LicenseOverlay(FrameworkElement area)
        {
            this.area = area;
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            Controls.Add(new System.Windows.Forms.TextBox
            {
                Multiline = true,
                ReadOnly = true,
                ScrollBars = System.Windows.Forms.ScrollBars.Vertical,
                Dock = System.Windows.Forms.DockStyle.Fill,
                Text = "Licensavtal avseende programvara\r\n\r\nVillkoren för användning av " + Vars.vvscaption
                    + " står i licensavtalet IXDERO_LICENSAVTAL_AVSEENDE_PROGRAMVARA.pdf, som installeras i programmappen.\r\n\r\n"
                    + "Genom att acceptera licensavtalet godkänner ni dess villkor."
            });
        }

        /// <summary>
        /// Places the window over the area (in screen pixels) and shows it.
        /// </summary>
        public void ShowForm()
        {
            if (IsDisposed || PresentationSource.FromVisual(area) == null) return;
            Point topLeft = area.PointToScreen(new Point(0, 0));
            Matrix toDevice = PresentationSource.FromVisual(area).CompositionTarget.TransformToDevice;
            Bounds = new System.Drawing.Rectangle((int)topLeft.X, (int)topLeft.Y, (int)(area.ActualWidth * toDevice.M11), (int)(area.ActualHeight * toDevice.M22));
            if (!shown)
            {
                shown = true;
                Show(new WizardWindow { Handle = new WindowInteropHelper(Window.GetWindow(area)).Handle });
            }
            else
            {
                Show();
            }
        }

        // The wizard window as the WinForms owner of the overlay.
        private class WizardWindow : System.Windows.Forms.IWin32Window
        {
            public IntPtr Handle { get; set; }
        }

        public void HideForm()
        {
            Hide();
        }
    }
}
