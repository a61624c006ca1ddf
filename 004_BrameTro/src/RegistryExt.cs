using BrameTro.Class;
using Microsoft.Win32;
using System;
using System.Text.RegularExpressions;

namespace BrameTro
{
    public static class RegistryExt
    {
        /// <summary>
        /// True when the Windows product name is Windows 7, 8, 8.1, 10 or 11, for example
        /// "Windows 10 Pro". Windows 11 also reports itself as "Windows 10" there. Server
        /// editions, older versions and a missing name give false.
        /// </summary>
        public static bool IsSupportedWindows()
        {
            string productName = RFunct.ReadValue(Registry.LocalMachine, @"SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName");
            return productName != null && Regex.IsMatch(productName, @"^Windows (7|8|8\.1|10|11)\b");
        }

        /// <summary>
        /// Writes a dummy value into the registry key of each CAD program found, and removes it
        /// again, to make sure the setup may write where the copy will register the add-on. False,
        /// with a message, when a key cannot be written.
        /// </summary>
        public static bool WriteDummyKeysToCADAppRegistry()
        {
            foreach (string[] item in Vars.acadList)
            {
                try
                {
                    RFunct.WriteValue(Registry.LocalMachine, item[2], Vars.vvsfilename + "Dummy", Vars.DisplayVersion);
                    RFunct.DeleteValue(Registry.LocalMachine, item[2], Vars.vvsfilename + "Dummy");
                }
                catch (Exception ex)
                {
                    LogBL.WriteLog("WriteDummyKeysToCADAppRegistry " + item[2] + " " + ex.Message);
                    System.Windows.Forms.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + item[2], Vars.vvsdirektVersion);
                    return false;
                }
            }
            return true;
        }
    }
}
