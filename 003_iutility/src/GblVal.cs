using System.Globalization;
using System.IO;

namespace iutility
{
    /// <summary>
    /// Values shared by the add-on.
    /// </summary>
    public static class GblVal
    {
        /// <summary>
        /// The folder that holds IxdeRoBRAND.in and IxdeRoBRANDLine.config: by default the folder
        /// of this assembly.
        /// </summary>
        public static string AppPath { get; set; } = Path.GetDirectoryName(typeof(GblVal).Assembly.Location);

        /// <summary>
        /// Reads a number written with a decimal point or a decimal comma, for example "2,5".
        /// Text that is not a number gives 0.
        /// </summary>
        public static double ConvertToDoubleQ(string value)
        {
            double d;
            return double.TryParse(value.Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0;
        }
    }
}
