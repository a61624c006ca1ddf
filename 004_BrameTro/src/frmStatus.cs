using System;
using System.Drawing;
using System.Windows.Forms;

namespace IxdeRoBRANDgetApplicationStatus
{
    /// <summary>
    /// Screen figures the setup logs before it copies.
    /// </summary>
    public static class frmStatus
    {
        /// <summary>
        /// Screen pixels per WPF device-independent pixel on the primary screen, e.g. 1.5 at 150 %.
        /// </summary>
        public static double GetScalingFactorScreen()
        {
            return Screen.PrimaryScreen.Bounds.Width / System.Windows.SystemParameters.PrimaryScreenWidth;
        }

        /// <summary>
        /// The screen's DPI against the standard 96, e.g. 1.25 at 120 DPI.
        /// </summary>
        public static float GetScalingFactorDpi()
        {
            using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
            {
                return g.DpiX / 96f;
            }
        }

        /// <summary>
        /// Width and height of the primary screen in pixels.
        /// </summary>
        public static int[] GetScreenResolution()
        {
            return new int[] { Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height };
        }
    }
}
