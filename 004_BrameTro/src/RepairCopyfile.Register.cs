using brandui;
using BrameTro.Class;
using BrameTro.Properties;
using Microsoft.Win32;
using System;
using System.IO;
using System.Linq;
using System.Xml;

namespace BrameTro
{
    public partial class RepairCopyfile
    {
        private bool isProgeCAD = false;

        private void doRegister()
        {
            try
            {
                DirectoryInfo directory = new DirectoryInfo(Vars.IxdeRopath);
                LogBL.WriteLog("writing registry info Software\\microsoft\\windows\\currentversion\\uninstall\\");
                // Removes the values of earlier versions, so only the current version's path is
                // left under HKCU\SOFTWARE.
                for (int i = 0; i < Vars.vvsdirektVersionPrevious.Length; i++)
                {
                    RFunct.DeleteValue(Registry.CurrentUser, "SOFTWARE", Vars.vvsdirektVersionPrevious[i]);
                }
                RFunct.WriteValue(Registry.CurrentUser, "SOFTWARE", Vars.vvsdirektVersion, Vars.IxdeRopath.ToString());
                // EstimatedSize is in kilobytes. For example, 1,536,000 bytes / 1024 gives 1500.
                RFunct.WriteDWordValue(Registry.LocalMachine, "Software\\microsoft\\windows\\currentversion\\uninstall\\" + Vars.vvsdirektVersion, "EstimatedSize", Math.Round(this.CalculateDirectorySize(directory, true)/1024d));
                RFunct.WriteValue(Registry.LocalMachine, "Software\\microsoft\\windows\\currentversion\\uninstall\\" + Vars.vvsdirektVersion, "Displayname", Vars.vvscaption);
                
                FileInfo fileInfo = new FileInfo(Vars.IxdeRopath.ToString() + "\\" + Vars.vvsfilename + ".ico");
                RFunct.WriteValue(Registry.LocalMachine, "Software\\microsoft\\windows\\currentversion\\uninstall\\" + Vars.vvsdirektVersion, "DisplayIcon", fileInfo.FullName);
                fileInfo = new FileInfo(Vars.IxdeRopath.ToString() + "\\" + "uninst.isu");
                RFunct.WriteValue(Registry.LocalMachine, "Software\\microsoft\\windows\\currentversion\\uninstall\\" + Vars.vvsdirektVersion, "UnstLogPath", fileInfo.FullName);
                fileInfo = new FileInfo(Vars.IxdeRopath.ToString() + "\\BrameTro.exe");
                RFunct.WriteValue(Registry.LocalMachine, "Software\\microsoft\\windows\\currentversion\\uninstall\\" + Vars.vvsdirektVersion, "UninstallString", fileInfo.FullName);
                RFunct.WriteValue(Registry.LocalMachine, "Software\\microsoft\\windows\\currentversion\\uninstall\\" + Vars.vvsdirektVersion, "Publisher", "WelvaDex/IxdeRo");
                RFunct.WriteValue(Registry.LocalMachine, "Software\\microsoft\\windows\\currentversion\\uninstall\\" + Vars.vvsdirektVersion, "DisplayVersion", Vars.DisplayVersion);

                DateTime datim = DateTime.Now;
                string filename = datim.ToString("dd-MM-yyyy");
                   
                string KeyInstall = @"Software\microsoft\windows\currentversion\uninstall\{38380DF8-AABC-4A21-A393-493FD27A7428}";
                KeyInstall= @"Software\wow6432node\microsoft\windows\currentversion\uninstall\{38380DF8-AABC-4A21-A393-493FD27A7428}";
                if (isProgeCAD && Vars.Is64BitOperatingSystem)
                {
                    LogBL.WriteLog("progecad & x64");
                }
                else
                {
                    LogBL.WriteLog(isProgeCAD.ToString() + " " + Vars.Is64BitOperatingSystem.ToString());
                }
                RegistryKey rk15 = Registry.LocalMachine.OpenSubKey(KeyInstall);

                XmlDocument xmldocconfig = new XmlDocument();
                xmldocconfig.Load(Vars.IxdeRopath.ToString() + "\\" + Vars.vvsfilename + ".config");

                XmlNodeList xmlnodelist = xmldocconfig.GetElementsByTagName("add");
                // Every "add" element must carry a "key" attribute, or this throws and the catch
                // skips all later steps, including saving the config.
                XmlNode xmlnodeinstall = (from n in xmlnodelist.Cast<XmlNode>()
                    where n.Attributes["key"].Value.ToLower() == "install"
                    select n).FirstOrDefault();
                // Defaults to the encrypted current date in "dd-MM-yyyy" form (day 5, month 3
                // gives "05-03-" plus the four-digit year). A stored "install" value replaces it
                // as-is, so the original date survives a repair.
                Vars.InstallDate = Vars.Encrypt(filename);
                if (xmlnodeinstall != null) Vars.InstallDate = xmlnodeinstall.Attributes["value"].Value;
                
                XmlNode xmlnodeuse = (from n in xmlnodelist.Cast<XmlNode>()
                    where n.Attributes["key"].Value.ToLower() == "use"
                    select n).FirstOrDefault();
                // Same rule as the install date: the stored "use" value wins over today's date.
                Vars.UseDate = Vars.Encrypt(filename);
                if (xmlnodeuse != null) Vars.UseDate = xmlnodeuse.Attributes["value"].Value;

                // The same pair is written for the current user, then for each hive under
                // HKEY_USERS, then for the machine.
                RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.InstallDate);
                RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.UseDate);
                RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.InstallDate);
                RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.UseDate);
                // The machine-wide copy goes under the wow6432node key set in KeyInstall above.
                RFunct.WriteValue(Registry.LocalMachine, KeyInstall, "Install", Vars.InstallDate);
                RFunct.WriteValue(Registry.LocalMachine, KeyInstall, "Use", Vars.UseDate);

                DeleteKey("Black");
                DeleteKeyUsers("Black");

                RegisterBL obj = new RegisterBL();
                // The file is created only when missing, so an existing one keeps its first date.
                if (!File.Exists(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys")) obj.Serialise(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys", Vars.InstallDate);

                XmlNode xmlnodenewinstall = (from n in xmlnodelist.Cast<XmlNode>()
                    where n.Attributes["key"].Value.ToLower() == "bnewinstall"
                    select n).FirstOrDefault();
                // Setting this to "0" means the next start is not treated as a first install. It
                // is saved only after all the registry writes above have succeeded.
                if (xmlnodenewinstall != null) xmlnodenewinstall.Attributes["value"].Value = "0";

                xmldocconfig.Save(Vars.IxdeRopath.ToString() + "\\" + Vars.vvsfilename + ".config");
                bool flag = Copyfile.CopyValueFromRegistry();
            }
            catch (Exception ex)
            {
                // Any failure ends the repair here and shows the exception text and stack trace to
                // the user.
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message + " " + ex.StackTrace, Vars.vvsdirektVersion, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Asterisk);
            }
        }

        /// <summary>
        /// Returns false when the value is absent or cannot be deleted, because DeleteValue throws
        /// in that case.
        /// </summary>
        public bool DeleteKey(string KeyName)
        {
            try
            {
                RegistryKey rk = Registry.CurrentUser;
                using RegistryKey sk = rk.CreateSubKey(Vars.HKEY_CURRENT_USER_SETTINGS);

                if (sk == null)
                    return true;
                else
                {
                    sk.DeleteValue(KeyName);
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Failures in a single hive are ignored, and hives without the settings key are skipped.
        /// Returns false only if listing the hives fails.
        /// </summary>
        public bool DeleteKeyUsers(string KeyName)
        {
            try
            {
                RegistryKey rk = Registry.Users;
                string[] str = rk.GetSubKeyNames();
                foreach (string st in str)
                {
                    RegistryKey sk = null;
                    try
                    {
                        sk = rk.OpenSubKey(st + "\\" + Vars.HKEY_CURRENT_USER_SETTINGS, true);
                    }
                    catch (Exception)
                    {
                    }
                    if (sk != null)
                    {
                        try
                        {
                            sk.DeleteValue(KeyName);
                        }
                        catch (Exception)
                        {
                        }
                        sk.Close();
                    }

                }

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Deletes only the menu files that exist, so absent files raise nothing.
        /// </summary>
        private void deleteCUI()
        {
            if (File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnc")) File.Delete(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnc");
            if (File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mns")) File.Delete(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mns");
            if (File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnr")) File.Delete(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnr");
            if (File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".cuix")) File.Delete(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".cuix");
        }

    }
}
