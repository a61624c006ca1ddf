using System;
using System.IO;

namespace BrameTro.Class
{
    /// <summary>
    /// The setup's log: BrameTro.log in the data folder (Vars.IxdeRopath).
    /// </summary>
    public static class LogBL
    {
        private static readonly object sync = new object();

        /// <summary>
        /// Appends one time-stamped line. Copy threads log too, so writes are serialised. A log
        /// that cannot be written never stops the setup.
        /// </summary>
        public static void WriteLog(string message)
        {
            try
            {
                lock (sync)
                {
                    Directory.CreateDirectory(Vars.IxdeRopath);
                    File.AppendAllText(Path.Combine(Vars.IxdeRopath, Vars.setupname + ".log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + message + Environment.NewLine);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
