using Microsoft.Win32;
using System.Collections.Generic;
using System.IO;

namespace BrameTro
{
    /// <summary>
    /// Finds the CAD programs on this computer and registers the data folder with one of them.
    /// </summary>
    public class Regfun
    {
        // Where the CAD makers keep one key per installed product, below HKLM, in the 64-bit and
        // the 32-bit view.
        private static readonly string[] VendorKeys =
        {
            @"SOFTWARE\Autodesk\AutoCAD", @"SOFTWARE\Autodesk\AutoCAD LT", @"SOFTWARE\Bricsys\BricsCAD",
            @"SOFTWARE\ZWSOFT\ZWCAD", @"SOFTWARE\ProgeSOFT\progeCAD",
            @"SOFTWARE\WOW6432Node\Autodesk\AutoCAD", @"SOFTWARE\WOW6432Node\Autodesk\AutoCAD LT", @"SOFTWARE\WOW6432Node\Bricsys\BricsCAD",
            @"SOFTWARE\WOW6432Node\ZWSOFT\ZWCAD", @"SOFTWARE\WOW6432Node\ProgeSOFT\progeCAD"
        };
        // The value that names a product's program folder.
        private static readonly string[] FolderValues = { "AcadLocation", "Location", "InstallPath" };

        /// <summary>
        /// Fills Vars.acadList with one string[] { product name, program folder, HKLM key } for
        /// every key below the makers' keys (up to three levels) that has a ProductName and a
        /// program folder that exists.
        /// </summary>
        public void DoReg()
        {
            foreach (string vendorKey in VendorKeys)
                FindProducts(vendorKey, 3);
        }

        private void FindProducts(string keyPath, int depth)
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(keyPath))
            {
                if (key == null) return;
                string name = key.GetValue("ProductName") as string;
                foreach (string folderValue in FolderValues)
                {
                    string folder = (key.GetValue(folderValue) as string)?.TrimEnd('\\');
                    if (name != null && folder != null && Directory.Exists(folder))
                    {
                        Vars.acadList.Add(new string[] { name, folder, keyPath });
                        return;
                    }
                }
                if (depth > 0)
                {
                    foreach (string sub in key.GetSubKeyNames())
                        FindProducts(keyPath + "\\" + sub, depth - 1);
                }
            }
        }

        /// <summary>
        /// Adds the data folder to the support path of every profile the user has for the program
        /// with this key (HKCU\key\Profiles): General\ACAD for AutoCAD, Config\SRCHPATH for the
        /// others. It also collects the profiles' plot style folders and the plot configuration
        /// files to write, for the copy that follows. The program folder is not needed: the paths
        /// live in the profiles.
        /// </summary>
        public void doInstall(string cadFolder, string regKey)
        {
            string dataFolder = Vars.IxdeRopath.TrimEnd('\\');
            using (RegistryKey profiles = Registry.CurrentUser.OpenSubKey(regKey + @"\Profiles"))
            {
                if (profiles == null) return;
                foreach (string profile in profiles.GetSubKeyNames())
                {
                    string profileKey = regKey + @"\Profiles\" + profile;
                    AddToPath(profileKey + @"\General", "ACAD", dataFolder);
                    AddToPath(profileKey + @"\Config", "SRCHPATH", dataFolder);
                    string styleFolder = RFunct.ReadValue(Registry.CurrentUser, profileKey + @"\General", "PrinterStyleSheetDir");
                    if (styleFolder != null) Vars.PrintStyleFolder.Add(styleFolder);
                    string configFolder = RFunct.ReadValue(Registry.CurrentUser, profileKey + @"\General", "PrinterConfigDir");
                    if (configFolder != null)
                    {
                        Vars.PrintConfigFiles.Add(configFolder + @"\IxdeRo DWG To MEGA PDF ACAD.pc3");
                        Vars.PrintConfigFiles.Add(configFolder + @"\IxdeRo DWG To MEGA PDF BCAD.pc3");
                    }
                    string descFolder = RFunct.ReadValue(Registry.CurrentUser, profileKey + @"\General", "PrinterDescDir");
                    if (descFolder != null) Vars.PrintConfigFiles.Add(descFolder + @"\IxdeRo DWG To MEGA PDF ACAD.pmp");
                }
            }
        }

        // Appends the folder to a ';'-separated path value that exists and does not list it yet.
        private void AddToPath(string subKey, string name, string folder)
        {
            string path = RFunct.ReadValue(Registry.CurrentUser, subKey, name);
            if (path == null) return;
            List<string> parts = new List<string>(path.Split(';'));
            if (parts.Exists(p => p.TrimEnd('\\').Equals(folder, System.StringComparison.OrdinalIgnoreCase))) return;
            RFunct.WriteValue(Registry.CurrentUser, subKey, name, path.TrimEnd(';') + ";" + folder);
        }
    }
}
