/*
 * Registers the installed product and sets up or carries over its trial and licence state, all
 * within doRegister. It writes the Windows uninstall entry under HKLM. It then treats the run as a
 * first setup or an existing one, depending on an HKLM key and the per-user Install value, and in
 * either case may rebuild a 30-day trial record when CopyValueFromRegistry returns false. The
 * record lives in brandui.GblVal.IxdeRoReg and in .sys files under Vars.IxdeRopath; it is written
 * through RegisterBL and reloaded with DeSerialise1 so later steps read the current copy. Finally
 * the record's fields are copied into the add entries of the product's .config file, which is then
 * saved.
 */
using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using BrameTro.Class;
using System.Net.NetworkInformation;
using System.Security.Principal;
using brandui;
using System.Management;
using System.Windows.Interop;

using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Threading;
using MessageBox = System.Windows.MessageBox;

using System.Xml;
using Application = System.Windows.Application;

using Control = System.Windows.Controls.Control;
using Image = System.Windows.Controls.Image;

using Button = System.Windows.Controls.Button;


namespace BrameTro
{
    public partial class Copyfile
    {
        /// <summary>
        /// Runs the whole registration in one pass with no return value. Every failure, whether
        /// from registry access, a missing .sys or .config file or a null record, is caught at the
        /// end and reported to the user, so the caller cannot tell success from failure and any
        /// steps after the throw are skipped.
        /// </summary>
        void doRegister()
        {
            // One try covers everything. Any exception jumps straight to the catch, so writes
            // already done stay in place and the rest are not attempted.
            try
            {
                // Used only to size the install folder for the EstimatedSize value below.
                DirectoryInfo directory = new DirectoryInfo(Vars.IxdeRopath);

                // Sets the brandui library's application path before any brandui object is created
                // or used below.
                brandui.GblVal.AppPath = Vars.IxdeRopath;
                LogBL.WriteLog("writing registry info " + "Software\\microsoft\\windows\\currentversion\\uninstall\\");
                // Removes the HKCU\SOFTWARE value named after each previous version before writing
                // the current one, so only the current version's entry points at the install path.
                // An empty array deletes nothing.
                for(int abc = 0; abc < Vars.vvsdirektVersionPrevious.Length; abc++)
                { 
                    RFunct.DeleteValue(Microsoft.Win32.Registry.CurrentUser, "SOFTWARE", Vars.vvsdirektVersionPrevious[abc]);
                }
                // Stores the install path under HKCU\SOFTWARE in a value named after the current
                // version.
                RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, "SOFTWARE", Vars.vvsdirektVersion, Vars.IxdeRopath.ToString());

                // The result of CalculateDirectorySize is divided by 1024 and rounded with
                // Math.Round's default banker's rounding. For example, 5,242,880 gives 5120, 1536
                // (1.5) gives 2, and 2560 (2.5) also gives 2, because halves round to even.
                RFunct.WriteDWordValue(Microsoft.Win32.Registry.LocalMachine, @"Software\microsoft\windows\currentversion\uninstall\" + Vars.vvsdirektVersion, "EstimatedSize", Math.Round((CalculateDirectorySize(directory, true) / 1024.000)));



                // This value and the ones that follow all go under the same uninstall subkey named
                // after Vars.vvsdirektVersion, so changing that name moves the whole entry.
                RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, @"Software\microsoft\windows\currentversion\uninstall\" + Vars.vvsdirektVersion, "Displayname", Vars.vvscaption);
                // FileInfo only builds the full path here. The icon file does not have to exist
                // for the value to be written.
                FileInfo fileinfo = new FileInfo(Vars.IxdeRopath.ToString() + "\\" + Vars.vvsfilename + ".ico");
                RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, @"Software\microsoft\windows\currentversion\uninstall\" + Vars.vvsdirektVersion, "DisplayIcon", fileinfo.FullName);
                fileinfo = new FileInfo(Vars.IxdeRopath.ToString() + "\\uninst.isu");
                RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, @"Software\microsoft\windows\currentversion\uninstall\" + Vars.vvsdirektVersion, "UnstLogPath", fileinfo.FullName);
                fileinfo = new FileInfo(Vars.IxdeRopath.ToString() + "\\" + "BrameTro.exe");
                // Points the uninstall command at BrameTro.exe in the install folder.
                RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, @"Software\microsoft\windows\currentversion\uninstall\" + Vars.vvsdirektVersion, "UninstallString", fileinfo.FullName);
                RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, @"Software\microsoft\windows\currentversion\uninstall\" + Vars.vvsdirektVersion, "Publisher", "WelvaDex/IxdeRo");
                RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, @"Software\microsoft\windows\currentversion\uninstall\" + Vars.vvsdirektVersion, "DisplayVersion", Vars.DisplayVersion);

                // Today's date is the default install date. The branches below may replace it with
                // the date stored in an existing record.
                DateTime dt = DateTime.Now;
                // The "dd-MM-yyyy" format gives a two-digit day, a two-digit month and a
                // four-digit year, joined by hyphens. This plain string is what gets passed to
                // Vars.Encrypt everywhere below.
                string strInstallDate = dt.ToString("dd-MM-yyyy");

                string InstallKeyBase = @"Software\microsoft\windows\currentversion\uninstall\{38380DF8-AABC-4A21-A393-493FD27A7428}";
                // InstallKeyBase ends up as the wow6432node path. The OpenSubKey check and every
                // HKLM Install, Use and trial write below use this value.
                InstallKeyBase = @"Software\wow6432node\microsoft\windows\currentversion\uninstall\{38380DF8-AABC-4A21-A393-493FD27A7428}";

                // The result is only logged. Neither case changes which keys are used.
                if(isProgeCAD==true && Vars.Is64BitOperatingSystem==true)
                {
                    LogBL.WriteLog("progecad & x64");
                }
                else
                {
                    LogBL.WriteLog(isProgeCAD + " " + Vars.Is64BitOperatingSystem);
                }
                // A null regkey means the HKLM install key is absent. Together with the per-user
                // Install value read below, this chooses between the first-setup branch and the
                // existing-install branch.
                RegistryKey regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(InstallKeyBase);
                LogBL.WriteLog("ln 3611");
                // CADProgram is written both for the current user and, through WriteValueUsers,
                // under the same settings path for other users.
                RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram", Vars.InstalledProductName);
                RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram", Vars.InstalledProductName);
                LogBL.WriteLog("ln 3614");
                // RG is reused for every Serialise and DeSerialise1 call that follows.
                brandui.RegisterBL RG = new brandui.RegisterBL();
                // A null result means this user has no Install value yet, which sends the run into
                // the first-setup branch even if the HKLM key exists.
                string strInstall = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install");
                brandui.GblVal.CADProductNameToInstall = Vars.InstalledProductName;
                // First-setup branch: taken when either the HKLM key or the per-user Install value
                // is missing.
                if (regkey == null || strInstall == null)
                {
                    // When an earlier record file exists, its stored install date can be carried
                    // over instead of today's date.
                    if (File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys"))
                    {
                        RG.DeSerialise1(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys");
                        if (brandui.GblVal.IxdeRoReg != null)
                        {
                                // The stored date is only taken when none of the 1xy, 2xy or 3xy
                                // installed-version flags is set. Otherwise today's date stays.
                                if (Vars.IsInstalledVersionis3xy == false && Vars.IsInstalledVersionis1xy == false && Vars.IsInstalledVersionis2xy == false)
                                {
                                    // Decrypts the record's Install value back to the plain date
                                    // string, so it can be encrypted again in the writes below.
                                    strInstallDate = Vars.Dycrypt(brandui.GblVal.IxdeRoReg.Install);
                                }
                        }
                    }

                    // The same install date goes to Install and Use for the current user, for
                    // other users via WriteValueUsers, and under the HKLM key.
                    RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.Encrypt(strInstallDate));
                    RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.Encrypt(strInstallDate));

                    RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.Encrypt(strInstallDate));
                    RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.Encrypt(strInstallDate));

                    RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Install", Vars.Encrypt(strInstallDate));
                    RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Use", Vars.Encrypt(strInstallDate));
                    
                    // Vars.InstallDate keeps the encrypted form. This is the value later written
                    // into the .config and, for registered users, back into HKLM.
                    Vars.InstallDate = Vars.Encrypt(strInstallDate);


                    // A new record file is written when it is missing and the 1xy flag is off, or
                    // whenever the 3xy flag is on. In that last case an existing file is
                    // overwritten.
                    if ((!(File.Exists(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys"))  && Vars.IsInstalledVersionis1xy == false) || Vars.IsInstalledVersionis3xy == true)
                    {
                        RG.Serialise(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys", Vars.InstallDate);
                    }
                    LogBL.WriteLog("ln 3629");
                    // The checks that follow read brandui.GblVal.IxdeRoReg after this call, so
                    // this reload is what they see.
                    RG.DeSerialise1(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys");

                    // False starts a fresh 30-day trial. True leads to the licence carry-over
                    // check in the else branch.
                    bool bln = CopyValueFromRegistry();
                    if (bln == false)
                    {
                        
                        // A fresh trial hides the days-left notice, so no carried-over days are
                        // shown.
                        Vars.DaysLeftInfoVisible = false;
                        if (File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys"))
                        {
                            FileInfo fi = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys");
                            // A failed delete is ignored. The file is written again a few steps
                            // below in any case.
                            try
                            {
                                if (fi.Exists) { fi.Delete(); }
                            }
                            catch (Exception vg)
                            {
                            }
                        }

                        // These writes repeat the first-setup writes with the same strInstallDate,
                        // so the trial starts from the carried-over or current date.
                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.Encrypt(strInstallDate));

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.Encrypt(strInstallDate));

                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Use", Vars.Encrypt(strInstallDate));

                        Vars.InstallDate = Vars.Encrypt(strInstallDate);
                        RegisterBL RG1 = new RegisterBL();
                        // A separate RegisterBL writes the new record. RG then reloads, which
                        // refreshes brandui.GblVal.IxdeRoReg.
                        RG1.Serialise(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys", Vars.InstallDate);
                        RG.DeSerialise1(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys");
                        // Fills Install from Vars.InstallDate only when the loaded record has
                        // none, so a stored date is kept.
                        if (String.IsNullOrEmpty(brandui.GblVal.IxdeRoReg.Install))
                        {
                            brandui.GblVal.IxdeRoReg.Install = Vars.InstallDate;
                            
                        }
            

                        // Resets the licence fields to an unregistered trial: no password or
                        // registered date, 30 trial days, and Registered "false".
                        brandui.GblVal.IxdeRoReg.Password = "";
                        brandui.GblVal.IxdeRoReg.RegisteredDate = "";
                        brandui.GblVal.IxdeRoReg.TotalTrialDays = "30";
                        brandui.GblVal.IxdeRoReg.Registered = "false";
                        brandui.GblVal.IxdeRoReg.WindowsUserName = System.Environment.UserDomainName + "\\" + System.Environment.UserName;
                        // Writes the whole updated record to the vvsfilename .sys file, replacing
                        // what RG1.Serialise wrote just above.
                        RegisterBL.SerialiseObject(brandui.GblVal.IxdeRoReg, Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys");

                        // Mirrors the trial state into the settings key for other users, then
                        // below for the current user. In this branch SerialKey is cleared only for
                        // the current user.
                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "TotalTrialDays", "30");
                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Registered", "false");
                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", "");
                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Password", "");


                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "TotalTrialDays", "30");
                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered", "false");
                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", "");
                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Password", "");
                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey", "");
                    }
                    else
                    {
                        // Licence carry-over check. It needs a SerialKey and a Registered value,
                        // both read from the current user's settings.
                        string strKey = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey");
                        if (String.IsNullOrEmpty(strKey) == false)
                        {
                            string strRegistered = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered");
                            if (String.IsNullOrEmpty(strRegistered) == false)
                            {
                                // Takes the second hyphen-separated part of the key as a number.
                                // For example, "ABC-4500-XYZ" gives 4500, which passes the > 4000
                                // test if Registered is "true" in any letter case. A key with no
                                // hyphen, or a non-numeric second part, throws into the outer
                                // catch.
                                if (Convert.ToInt32(strKey.Split('-')[1]) > 4000 && strRegistered.ToLower() == "true")
                                {
                                    GetLicenseBL GL = new GetLicenseBL();
                                    // When online, the days come from GetLicenseBL.getdaysleft
                                    // plus 30. For example, a result of "12" gives "42".
                                    if (GL.IsNetworkAvailable())
                                    {
                                        Vars.DaysLeft2xy = (Convert.ToInt32(GL.getdaysleft(strKey)) + 30).ToString();
                                    }
                                    else
                                    {
                                        // When offline, the cached DaysLeft registry value is used
                                        // as it stands, without the extra 30.
                                        Vars.DaysLeft2xy = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft");
                                    }

                                    // Convert.ToInt32 turns a null string into 0, so a missing
                                    // DaysLeft value keeps the notice hidden. An empty string
                                    // throws instead.
                                    if (Convert.ToInt32(Vars.DaysLeft2xy) > 0)
                                    {
                                        Vars.DaysLeftInfoVisible = true;
                                        Vars.DisplayVersion2xy = "2.x.y";
                                        // CopiedFrom names the version the licence came from. It
                                        // selects which settings subkey holds the earlier serial
                                        // key.
                                        string sArr = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CopiedFrom");
                                        if (!string.IsNullOrEmpty(sArr))
                                        {
                                            // "1.00.00" maps to the base settings key itself, and
                                            // any other value to a subkey of that name. When
                                            // CopiedFrom is empty, SerialKey2xy keeps whatever
                                            // value it already had.
                                            Vars.SerialKey2xy = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS_BASE + "\\" + (sArr == "1.00.00" ? string.Empty : sArr), "SerialKey");
                                        }
                                        // For "1.00.00", the key read above is moved to
                                        // SerialKey1xy, and the display version changes to
                                        // "1.x.y".
                                        if (sArr == "1.00.00")
                                        {
                                            Vars.SerialKey1xy = Vars.SerialKey2xy;
                                            Vars.DisplayVersion2xy = "1.x.y";
                                            Vars.SerialKey2xy = string.Empty;
                                        }
                                        Vars.CopiedFrom = sArr;
                                        Vars.SerialKey4xy = strKey;
                                        // Builds the notice from the day count and the two serial
                                        // keys. After the "1.00.00" case, the earlier key in this
                                        // text is empty.
                                        Vars.DaysLeftInfoText = "Dagar " + Vars.DaysLeft2xy + " vidarebefordras från " + Vars.SerialKey2xy + " to " + Vars.SerialKey4xy;

                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Existing-install branch. The record is loaded only when none is in memory
                    // yet, so a record already loaded is kept.
                    if(brandui.GblVal.IxdeRoReg ==null)RG.DeSerialise1(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys");
                    // The result is held until after the licence check below. Unlike the
                    // first-setup branch, the carry-over check here runs whatever
                    // CopyValueFromRegistry returns.
                    bool bln = CopyValueFromRegistry();
                    string strKey = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey");
                    if (String.IsNullOrEmpty(strKey) == false)
                    {
                        string strRegistered = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered");
                        if (String.IsNullOrEmpty(strRegistered) == false)
                        {
                            // Same test as in the first-setup branch: the key's second
                            // hyphen-separated part must be above 4000, and Registered must be
                            // "true".
                            if (Convert.ToInt32(strKey.Split('-')[1]) > 4000 && strRegistered.ToLower() == "true")
                            {
                                GetLicenseBL GL = new GetLicenseBL();
                                if (GL.IsNetworkAvailable())
                                {
                                    Vars.DaysLeft2xy = (Convert.ToInt32(GL.getdaysleft(strKey)) + 30).ToString();
                                }
                                else
                                {
                                    Vars.DaysLeft2xy = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft");
                                }

                                if (Convert.ToInt32(Vars.DaysLeft2xy) > 0)
                                {
                                    Vars.DaysLeftInfoVisible = true;
                                    Vars.DisplayVersion2xy = "2.x.y";
                                    string sArr = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CopiedFrom");
                                    if (!string.IsNullOrEmpty(sArr))
                                    {
                                        Vars.SerialKey2xy = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS_BASE + "\\" + (sArr == "1.00.00" ? string.Empty : sArr), "SerialKey");
                                    }
                                    if (sArr == "1.00.00")
                                    {
                                        Vars.SerialKey1xy = Vars.SerialKey2xy;
                                        Vars.DisplayVersion2xy = "1.x.y";
                                        Vars.SerialKey2xy = string.Empty;
                                    }
                                    Vars.CopiedFrom = sArr;
                                    Vars.SerialKey4xy = strKey;
                                    Vars.DaysLeftInfoText = "Dagar " + Vars.DaysLeft2xy + " vidarebefordras från " + Vars.SerialKey2xy + " to " + Vars.SerialKey4xy;

                                }
                            }
                        }
                    }
                    // Resets to a fresh trial when CopyValueFromRegistry returned false, even if
                    // the carry-over check above has just set the days-left notice.
                    if (bln == false)
                    {
                        if (File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys"))
                        {
                            FileInfo fi = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys");
                            try
                            {
                                if (fi.Exists) { fi.Delete(); }
                            }
                            catch (Exception vg)
                            {
                            }
                        }

                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.Encrypt(strInstallDate));

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.Encrypt(strInstallDate));

                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Use", Vars.Encrypt(strInstallDate));

                        Vars.InstallDate = Vars.Encrypt(strInstallDate);
                        // Here RG writes the vvsfilename .sys file itself, and then reloads it.
                        RG.Serialise(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys", Vars.InstallDate);
                        RG.DeSerialise1(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys");

                        brandui.GblVal.IxdeRoReg.Password = "";
                        brandui.GblVal.IxdeRoReg.RegisteredDate = "";
                        brandui.GblVal.IxdeRoReg.TotalTrialDays = "30";
                        brandui.GblVal.IxdeRoReg.Registered = "false";
                        brandui.GblVal.IxdeRoReg.WindowsUserName = System.Environment.UserDomainName + "\\" + System.Environment.UserName;
                            RegisterBL.SerialiseObject(brandui.GblVal.IxdeRoReg, Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys");

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "TotalTrialDays", "30");
                        // Unlike the first-setup branch, this branch writes the trial values under
                        // the HKLM key as well as for other users, and does not write them to the
                        // current user's settings.
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "TotalTrialDays", "30");

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Registered", "false");
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Registered", "false");

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", "");
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "RegisteredDate", "");
                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Password", "");
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Password", "");
                    }
                }
                LogBL.WriteLog("ln 3635");
                // Reloads after both branches, so the checks below see the record as stored now.
                RG.DeSerialise1(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys");
                LogBL.WriteLog("ln 3637");
                // This is a fallback for when the record still failed to load. The trial is
                // rebuilt so the steps below, which dereference IxdeRoReg, have a record to work
                // with.
                if (brandui.GblVal.IxdeRoReg == null)
                    
                {
                    
                    // Same reset as in the branches above. It runs only here, when no record could
                    // be loaded.
                    bool bln = CopyValueFromRegistry();
                    if (bln == false)
                    {
                        if (File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys"))
                        {
                            FileInfo fi = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys");
                            try
                            {
                                if (fi.Exists) { fi.Delete(); }
                            }
                            catch (Exception vg)
                            {
                            }
                        }

                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.Encrypt(strInstallDate));

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Use", Vars.Encrypt(strInstallDate));

                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Install", Vars.Encrypt(strInstallDate));
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Use", Vars.Encrypt(strInstallDate));

                        Vars.InstallDate = Vars.Encrypt(strInstallDate);
                        RegisterBL RG1 = new RegisterBL();
                        // RG1 writes the record file and RG reloads it. The field assignments
                        // below then need the reload to have produced a record.
                        RG1.Serialise(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys", Vars.InstallDate);
                        RG.DeSerialise1(Vars.IxdeRopath + "\\" + Vars.eldirektfilename + ".sys");

                        brandui.GblVal.IxdeRoReg.Password = "";
                        brandui.GblVal.IxdeRoReg.RegisteredDate = "";
                        brandui.GblVal.IxdeRoReg.TotalTrialDays = "30";
                        brandui.GblVal.IxdeRoReg.Registered = "false";
                        brandui.GblVal.IxdeRoReg.WindowsUserName = System.Environment.UserDomainName + "\\" + System.Environment.UserName;
                            RegisterBL.SerialiseObject(brandui.GblVal.IxdeRoReg, Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys");

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "TotalTrialDays", "30");
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "TotalTrialDays", "30");

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Registered", "false");
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Registered", "false");

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", "");
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "RegisteredDate", "");

                        RFunct.WriteValueUsers(Vars.HKEY_CURRENT_USER_SETTINGS, "Password", "");
                        RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Password", "");

                    }
                }
                
                // This reload reads the vvsfilename .sys file, not the eldirektfilename one read
                // above. The record used from here on comes from this file.
                RG.DeSerialise1(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys");
                // If this reload also yields null, the reads of IxdeRoReg below throw a
                // NullReferenceException into the outer catch.
                if (brandui.GblVal.IxdeRoReg == null)
                {
                    bool bln = CopyValueFromRegistry();
                }
                // Deletes UserName.txt from the product folder under Vars.ProgramData. A failed
                // delete is ignored.
                FileInfo fiUserName = new FileInfo(Vars.ProgramData + "\\IxdeRo\\IxdeRo BRAND Ver4" + "\\UserName.txt");
                try
                {
                    if (fiUserName.Exists) { fiUserName.Delete(); }
                }
                catch (Exception vg)
                { }

                LogBL.WriteLog("ln 3642");
                // A stored install date in the record overrides today's date, and Vars.InstallDate
                // is encrypted again from the decrypted date.
                if (!string.IsNullOrEmpty(brandui.GblVal.IxdeRoReg.Install))
                {
                    strInstallDate = Vars.Dycrypt(brandui.GblVal.IxdeRoReg.Install);
                    Vars.InstallDate = Vars.Encrypt(strInstallDate);
                }
                else
                {
                    // With no stored date, today's encrypted date becomes both Install and Use in
                    // the record, and the record is saved to the vvsfilename .sys file.
                    Vars.InstallDate = Vars.Encrypt(strInstallDate);
                    brandui.GblVal.IxdeRoReg.Install = Vars.InstallDate;
                    brandui.GblVal.IxdeRoReg.Use = Vars.InstallDate;
                    RG.Serialise(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".sys", brandui.GblVal.IxdeRoReg);
                }
                LogBL.WriteLog("ln 3644");
                XmlDocument doc = new XmlDocument();
                // The product's .config file must exist and be valid XML. Otherwise Load throws
                // into the outer catch and none of the values below are written.
                doc.Load(Vars.IxdeRopath.ToString() + "\\" + Vars.vvsfilename + ".config");

                // Every add element in the file is taken. Each key below is matched
                // case-insensitively, and only the first match is used.
                XmlNodeList addNode = doc.GetElementsByTagName("add");

                // Each lookup reads the key attribute of every add element. An add element without
                // one throws into the outer catch.
                XmlNode nodeReg = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "registered").FirstOrDefault();
                XmlNode nodeInstall = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "install").FirstOrDefault();
                XmlNode nodeUse = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "use").FirstOrDefault();

                string strExported = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Exported");
                LogBL.WriteLog("ln 3653");
                XmlNode nodeExported = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "exported").FirstOrDefault();
                LogBL.WriteLog("ln 3655");
                // Exported becomes "true" only when the registry value is "true" in any letter
                // case. Otherwise, including when the value is missing, it becomes an empty
                // string.
                if (strExported != null && strExported != string.Empty && strExported.ToLower() == "true")
                {
                    if (nodeExported != null) nodeExported.Attributes["value"].Value = "true";
                }
                else
                {
                    if (nodeExported != null) nodeExported.Attributes["value"].Value = "";
                }
                LogBL.WriteLog("ln 3664");
                string strExpired = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Expired");
                LogBL.WriteLog("ln 3667");
                
                XmlNode nodeExpired = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "expired").FirstOrDefault();
                LogBL.WriteLog("ln 3669");
                // The registry Expired value is applied here, but the same node is overwritten
                // further down from the record's Expired field. The record's value is the one
                // saved.
                if (strExpired != null && strExpired != string.Empty && strExpired.ToLower() == "true")
                {
                    if (nodeExpired != null) nodeExpired.Attributes["value"].Value = "true";
                }
                else
                {
                    if (nodeExpired != null) nodeExpired.Attributes["value"].Value = "";
                }

                LogBL.WriteLog("ln 3678");
                // A missing or empty Registered value in the record is written to the file as
                // "false".
                if (brandui.GblVal.IxdeRoReg.Registered == null || brandui.GblVal.IxdeRoReg.Registered == string.Empty || brandui.GblVal.IxdeRoReg.Registered == "")
                {
                    if (nodeReg != null) nodeReg.Attributes["value"].Value = "false";
                }
                else
                {
                    if (nodeReg != null) nodeReg.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.Registered;
            }
                LogBL.WriteLog("ln 3689");
                // Finds the same first expired entry again, so the value set here replaces the
                // registry-based one.
                XmlNode nodeExpired1 = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "expired").FirstOrDefault();
                if (nodeExpired1 != null)
                {
                    // Each record field below is copied into its entry, with null written as an
                    // empty string. An entry the file lacks is simply skipped.
                    nodeExpired1.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.Expired == null ? "" : brandui.GblVal.IxdeRoReg.Expired;
                }
                    

                LogBL.WriteLog("ln 3695");
                XmlNode nodePassword = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "password").FirstOrDefault();
                if (nodePassword != null)
                {
                    nodePassword.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.Password == null ? "" : brandui.GblVal.IxdeRoReg.Password;
                }
                    

                XmlNode nodeUserName = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "username").FirstOrDefault();
                if (nodeUserName != null)
                {
                    nodeUserName.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.UserName == null ? "" : brandui.GblVal.IxdeRoReg.UserName;
                }

                LogBL.WriteLog("ln 3707");
                XmlNode nodeSerialKey = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "serialkey").FirstOrDefault();
                if (nodeSerialKey != null)
                {
                    nodeSerialKey.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.SerialKey == null ? "" : brandui.GblVal.IxdeRoReg.SerialKey;
                }
                    

                LogBL.WriteLog("ln 3714");
                XmlNode nodeEmail = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "email").FirstOrDefault();
                if (nodeEmail != null)
                {
                    nodeEmail.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.Email == null ? "" : brandui.GblVal.IxdeRoReg.Email;
                }
                    

                LogBL.WriteLog("ln 3721");
                XmlNode nodePhone = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "phone").FirstOrDefault();
                if (nodePhone != null)
                {
                    nodePhone.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.Phone == null ? "" : brandui.GblVal.IxdeRoReg.Phone;
                }
                    

                LogBL.WriteLog("ln 3728");
                XmlNode nodeAddress = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "address").FirstOrDefault();
                if (nodeAddress != null)
                {
                    nodeAddress.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.Address == null ? "" : brandui.GblVal.IxdeRoReg.Address;
                }
                    

                LogBL.WriteLog("ln 3735");
                XmlNode nodeProgram = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "cadprogram").FirstOrDefault();
                if (nodeProgram != null)
                {
                    // CADProgram comes from Vars.InstalledProductName, not from the record, so it
                    // matches the registry CADProgram written earlier.
                    nodeProgram.Attributes["value"].Value = Vars.InstalledProductName;
                }
                    

                LogBL.WriteLog("ln 3742");
                XmlNode nodeCompany = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "companyname").FirstOrDefault();
                if (nodeCompany != null)
                {
                    nodeCompany.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.CompanyName == null ? "" : brandui.GblVal.IxdeRoReg.CompanyName;
                }
                    

                LogBL.WriteLog("ln 3749");
                XmlNode nodeRegdDate = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "registereddate").FirstOrDefault();
                if (nodeRegdDate != null)
                {
                    nodeRegdDate.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.RegisteredDate == null ? "" : brandui.GblVal.IxdeRoReg.RegisteredDate;
                }
                    

                LogBL.WriteLog("ln 3756");
                XmlNode nodeTotalDays = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "totaldays").FirstOrDefault();
                if (nodeTotalDays != null)
                {
                    nodeTotalDays.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.TotalDays == null ? "" : brandui.GblVal.IxdeRoReg.TotalDays;
                }
                    

                LogBL.WriteLog("ln 3762");
                XmlNode nodeBackDate = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "backdate").FirstOrDefault();
                if (nodeBackDate != null)
                {
                    if (brandui.GblVal.IxdeRoReg.BackDate == null)
                    {
                        nodeBackDate.Attributes["value"].Value = "";
                    }
                    else
                    {
                        nodeBackDate.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.BackDate;
                    }
                        
                }
                    

                LogBL.WriteLog("ln 3775");
                XmlNode nodeTotalTrialDays = addNode.Cast<XmlNode>().Where(n => n.Attributes["key"].Value.ToLower() == "totaltrialdays").FirstOrDefault();
                if (nodeTotalTrialDays != null)
                {
                    // A null trial-day count is written as "30", the same default used when a
                    // trial is rebuilt.
                    if (brandui.GblVal.IxdeRoReg.TotalTrialDays == null)
                    {
                        nodeTotalTrialDays.Attributes["value"].Value = "30";
                    }
                    else
                    {
                        nodeTotalTrialDays.Attributes["value"].Value = brandui.GblVal.IxdeRoReg.TotalTrialDays;
                    }
                        
                }
                    

                LogBL.WriteLog("ln 3788");
                // Install and Use both get the encrypted install date, whichever branch above
                // produced it.
                if (nodeInstall != null) nodeInstall.Attributes["value"].Value = Vars.InstallDate;

                if (nodeUse != null) nodeUse.Attributes["value"].Value = Vars.InstallDate;

                // Overwrites the .config in place. Nothing is saved to it before this point.
                doc.Save(Vars.IxdeRopath.ToString() + "\\" + Vars.vvsfilename + ".config");
                // Reads back the value just set, so Vars.InstallDate stays equal to what the file
                // holds.
                if (nodeInstall != null) Vars.InstallDate = nodeInstall.Attributes["value"].Value;

                LogBL.WriteLog("ln 3793");
                string reg = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered");
                LogBL.WriteLog("ln 3795");
                // Only when the current user's Registered value is "true" in any letter case is
                // the HKLM Install and Use rewritten with the encrypted date from the config.
                if (reg != null && reg.ToLower() == "true")
                {
                    RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Install", Vars.InstallDate);
                    RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine, InstallKeyBase, "Use", Vars.InstallDate);
                }
                LogBL.WriteLog("ln 3762");
            }
            catch (Exception ex1)
            {
                // Logs the message and stack trace, and shows them in an information box titled
                // with the current version. The method then returns normally.
                LogBL.WriteLog("Error: Inloggad användare saknar rättigheter för att utföra installation. " + ex1.Message + " " + ex1.StackTrace);
                MessageBox.Show("Inloggad användare saknar rättigheter för att utföra installation. " + ex1.Message + " " + ex1.StackTrace, Vars.vvsdirektVersion, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
            }
        }
    }
}
