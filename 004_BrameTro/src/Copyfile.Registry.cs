/*
 * Copies registration and licence settings from the registry into .sys files under
 * Vars.IxdeRopath, checking the current user's settings key first and then the same key read for
 * the SID from Vars.getSID. When either set of values is marked registered, or the current-user
 * values are marked exported, it fills in a missing registered date, may swap a serial key whose
 * second segment is between 3000 and 4000 for an upgraded key through GetLicenseBL, rewrites the
 * affected registry values, refreshes DaysLeft through Secure, and writes the eldirektfilename
 * file with RegisterBL.Serialise1. Otherwise it stores only the install and back dates in the
 * brandfilename file. Static state in Vars and GblVal carries the install date, the text shown for
 * a forwarded key and the deserialised registration object across calls. A separate instance
 * helper deletes the menu files named by vvsfilename.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using Microsoft.Win32;
using brandui;
using System.Management;
using System.Timers;

namespace BrameTro
{
    public partial class Copyfile
    {
        /// <summary>
        /// Instance field that starts as false; the static CopyValueFromRegistry below cannot read
        /// or write it.
        /// </summary>
        private bool isProgeCAD = false;
        #region Copy Registry Value
        /// <summary>
        /// Returns false only when a serial key's second segment is above 3000 and the key cannot
        /// be resolved: the network is unavailable, the key lies between 3000 and 4000 with no days
        /// left, or its upgraded key's segment is not above 4000. Every other path ends in true.
        /// Most false returns come before any registry value is written.
        /// </summary>
        public static bool CopyValueFromRegistry()
        {
            // The WMI query runs before any registry read. First throws if the query returns no
            // row, so the method stops before touching the registry or files.
            ManagementObjectSearcher _wmiSearcher = new ManagementObjectSearcher("SELECT UserName FROM Win32_ComputerSystem");
            ManagementObjectCollection _ResultCol = _wmiSearcher.Get();
            string _UserName = (string)_ResultCol.Cast<ManagementBaseObject>().First()["UserName"];

            // The SID selects the user whose settings ReadValueHKUser reads in the second branch.
            // The first branch reads only Registry.CurrentUser.
            string SID = Vars.getSID();
            // Three flags decide the branch: Registered under the SID, and Registered and Exported
            // under the current user. Any of them may be null when the value is absent.
            string registered = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered");
            string reg1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered");
            string export1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Exported");

            // Comparisons use ToLower, so "True" and "TRUE" also match. A null flag counts as not
            // set. Because Exported is read only from the current user, an exported value always
            // leads into this branch, even when the SID flag is also set.
            if ((reg1 != null && reg1.ToLower() == "true") || (export1 != null && export1.ToLower() == "true"))
            {
                // Each value is read once here. Later writes go back to the same key and the same
                // names, so these locals hold the values as they were before any rewrite in this
                // call.
                string address1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Address");
                string cadProgram1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram");
                string companyName1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CompanyName");
                string email1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Email");
                string install1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install");
                string password1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Password");
                string phone1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Phone");
                string registered1 = string.Empty;
                // An exported configuration is stored in the file as not registered, whatever the
                // Registered value says.
                if (export1 != null && export1.ToLower() == "true")
                    registered1 = "false";
                else
                    registered1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered");
                string serialKey1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey");
                string use1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Use");
                string userName1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "UserName");
                string registeredDate1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate");
                string totalDays1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "TotalDays");
                string expired1 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Expired");

                // serialKey12 starts as the stored key and is replaced only when an upgrade
                // succeeds. The original serialKey1 is still used for the lookups against the old
                // key.
                string serialKey12 = serialKey1;
                // An empty or missing RegisteredDate sends the code down this branch. This branch
                // also writes RegisteredDate at the end, which the branch for an existing date
                // does not.
                if (registeredDate1 == null || registeredDate1 == string.Empty)
                {
                    GetLicenseBL getLic1 = new GetLicenseBL();
                    string totaldays = string.Empty;
                    // The key's second dash-separated segment picks the path. For example,
                    // "AB-3500-CD" gives 3500, so the online path is taken, while "AB-2500-CD"
                    // gives 2500 and uses the local trial path. A null key, a key with no second
                    // segment or a segment that is not a number throws here, and nothing in this
                    // method catches it.
                    if (Convert.ToInt32(serialKey1.Split('-')[1]) > 3000)
                    {
                        // Every key above 3000 needs the network. Without it the method returns
                        // false before changing any registry value.
                        if (getLic1.IsNetworkAvailable())
                        {
                            // The date and total days come from GetLicenseBL for the original key.
                            // The date is encrypted with GblVal.Encrypt, not with the Vars.Encrypt
                            // used on the trial path.
                            string minRegDate = getLic1.getminregdate(serialKey1);
                            registeredDate1 = GblVal.Encrypt(minRegDate);
                            totaldays = getLic1.gettotaldays(serialKey1);
                            // Only keys from 3001 to 3999 are upgraded. For a key such as
                            // "AB-4200-CD" this block is skipped, and the code goes straight on to
                            // write the online date and total days.
                            if ((Convert.ToInt32(serialKey1.Split('-')[1]) > 3000) && (Convert.ToInt32(serialKey1.Split('-')[1]) < 4000))
                            {
                                // getdaysleft is parsed as an integer, so a non-numeric answer
                                // throws. Zero or a negative count ends the method with false.
                                if (Convert.ToInt32(getLic1.getdaysleft(serialKey1)) > 0)
                                {
                                    // The upgraded key must have a second segment above 4000. For
                                    // example, a returned "AB-4100-CD" passes, and "AB-3600-CD"
                                    // returns false without writing anything.
                                    serialKey12 = getLic1.getUpgradedSerialKey4xy(serialKey1);
                                    if (Convert.ToInt32(serialKey12.Split('-')[1]) > 4000)
                                    {
                                        // These Vars values hold the forwarded days and both keys
                                        // for display elsewhere. Only this current-user branch
                                        // sets them; the SID branch below performs the same
                                        // upgrade without them.
                                        Vars.DaysLeftInfoVisible = true;
                                        Vars.DaysLeft2xy = getLic1.getdaysleft(serialKey1);
                                        Vars.DisplayVersion2xy = "3.x.y";
                                        Vars.SerialKey4xy = serialKey12;
                                        Vars.SerialKey2xy = serialKey1;
                                        // The message is assembled from DaysLeft2xy and both keys,
                                        // so it has to be built after those three Vars fields are
                                        // assigned.
                                        Vars.DaysLeftInfoText = "Dagar " + Vars.DaysLeft2xy + " vidarebefordras från " + Vars.SerialKey2xy + " to " + Vars.SerialKey4xy;
                                        BrandLicense lic1 = new BrandLicense();
                                        // SaveAuthCode runs after GetAuthCode and receives
                                        // getLic1.ProductKey as it stands at that point. The same
                                        // ProductKey is then stored as the Password value.
                                        getLic1.GetAuthCode(companyName1, email1, phone1, address1, Vars.InstalledProductName, userName1, lic1.GetHardDiskSerial(), serialKey12, lic1.GetMACAddress(), Vars.DisplayVersion);
                                        getLic1.SaveAuthCode(companyName1, email1, phone1, address1, Vars.InstalledProductName, userName1, lic1.GetHardDiskSerial(), serialKey12, lic1.GetMACAddress(), getLic1.ProductKey, Vars.DisplayVersion);
                                        // The stored settings are rewritten for the upgraded key.
                                        // CADProgram becomes Vars.InstalledProductName instead of
                                        // the value read earlier.
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Address", address1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram", Vars.InstalledProductName);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CompanyName", companyName1);
                                        // DaysLeft is looked up for the upgraded key, while
                                        // DaysLeft2xy above was looked up for the original key.
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft", getLic1.getdaysleft(serialKey12));
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Email", email1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", install1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Password", getLic1.ProductKey);
                                        // password1 is updated so that the Serialise1 call at the
                                        // end stores the new product key, not the password read at
                                        // the start.
                                        password1 = getLic1.ProductKey;
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Phone", phone1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered", "true");
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey", serialKey12);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "UserName", userName1);
                                        // RegisteredDate is written here and again after this
                                        // block, with the same encrypted value both times.
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", registeredDate1);
                                    }
                                    else
                                    {
                                        return false;
                                    }
                                }
                                else
                                {
                                    return false;
                                }
                            }

                        }
                        else
                        {
                            return false;
                        }
                    }
                    else
                    {
                        // Keys of 3000 or below use a local trial. Vars.InstallDate is created
                        // only once, so later calls reuse the first install date.
                        if (string.IsNullOrEmpty(Vars.InstallDate))
                        {
                            DateTime time = DateTime.Now;
                            // The date is formatted as two-digit day, two-digit month and
                            // four-digit year, separated by dashes, before Vars.Encrypt turns it
                            // into the stored value.
                            string installdt = time.ToString("dd-MM-yyyy");

                            Vars.InstallDate = Vars.Encrypt(installdt);
                        }
                        registeredDate1 = Vars.InstallDate;
                        // The trial always stores 30 total days. The brandfilename branch further
                        // down treats a stored TotalTrialDays of "30" differently from any other
                        // value.
                        totaldays = (30).ToString();
                    }

                    // Both values are written before Secure runs, so the day count below is taken
                    // from freshly stored settings.
                    RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", registeredDate1);
                    RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "TotalDays", totaldays);
                    string GblPath1 = Vars.HKEY_CURRENT_USER_SETTINGS;
                    // Secure is pointed at the same settings key path through globalPath before
                    // dayDifPutPresent_3year is called.
                    Secure sec1 = new Secure();
                    sec1.globalPath = GblPath1;
                    string dayLeft1 = sec1.dayDifPutPresent_3year();
                    // The results "error" and "expired", in any letter case, leave the existing
                    // DaysLeft value unchanged. Any other result is stored as it is.
                    if (dayLeft1.ToLower() != "error" && dayLeft1.ToLower() != "expired")
                    {
                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft", dayLeft1);
                    }

                }
                else
                {
                    // This branch runs when RegisteredDate already exists. It repeats the same key
                    // handling, and on the online path it still replaces registeredDate1 with the
                    // date from getminregdate.
                    GetLicenseBL getLic1 = new GetLicenseBL();
                    string totaldays = string.Empty;
                    if (Convert.ToInt32(serialKey1.Split('-')[1]) > 3000)
                    {
                        if (getLic1.IsNetworkAvailable())
                        {
                            string minRegDate = getLic1.getminregdate(serialKey1);
                            registeredDate1 = GblVal.Encrypt(minRegDate);
                            totaldays = getLic1.gettotaldays(serialKey1);
                            if ((Convert.ToInt32(serialKey1.Split('-')[1]) > 3000) && (Convert.ToInt32(serialKey1.Split('-')[1]) < 4000))
                            {
                                if (Convert.ToInt32(getLic1.getdaysleft(serialKey1)) > 0)
                                {
                                    serialKey12 = getLic1.getUpgradedSerialKey4xy(serialKey1);
                                    if (Convert.ToInt32(serialKey12.Split('-')[1]) > 4000)
                                    {
                                        Vars.DaysLeftInfoVisible = true;
                                        Vars.DaysLeft2xy = getLic1.getdaysleft(serialKey1);
                                        Vars.DisplayVersion2xy = "3.x.y";
                                        Vars.SerialKey2xy = serialKey1;
                                        Vars.SerialKey4xy = serialKey12;
                                        Vars.DaysLeftInfoText = "Dagar " + Vars.DaysLeft2xy + " vidarebefordras från " + Vars.SerialKey2xy + " to " + Vars.SerialKey4xy;
                                        BrandLicense lic1 = new BrandLicense();
                                        getLic1.GetAuthCode(companyName1, email1, phone1, address1, Vars.InstalledProductName, userName1, lic1.GetHardDiskSerial(), serialKey12, lic1.GetMACAddress(), Vars.DisplayVersion);
                                        getLic1.SaveAuthCode(companyName1, email1, phone1, address1, Vars.InstalledProductName, userName1, lic1.GetHardDiskSerial(), serialKey12, lic1.GetMACAddress(), getLic1.ProductKey, Vars.DisplayVersion);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Address", address1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram", Vars.InstalledProductName);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CompanyName", companyName1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft", getLic1.getdaysleft(serialKey12));
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Email", email1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", install1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Password", getLic1.ProductKey);
                                        password1 = getLic1.ProductKey;
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Phone", phone1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered", "true");
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey", serialKey12);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "UserName", userName1);
                                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", registeredDate1);
                                    }
                                    else
                                    {
                                        return false;
                                    }
                                }
                                else
                                {
                                    return false;
                                }
                            }

                        }
                        else
                        {
                            return false;
                        }
                    }
                    else
                    {
                        if (string.IsNullOrEmpty(Vars.InstallDate))
                        {
                            DateTime time = DateTime.Now;
                            string installdt = time.ToString("dd-MM-yyyy");

                            Vars.InstallDate = Vars.Encrypt(installdt);
                        }
                        registeredDate1 = Vars.InstallDate;
                        totaldays = (30).ToString();
                    }

                    // Only TotalDays is written after the key handling here. RegisteredDate is
                    // written to the registry only inside the upgrade block, although the new
                    // registeredDate1 still goes into the file.
                    RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "TotalDays", totaldays);
                    string GblPath1 = Vars.HKEY_CURRENT_USER_SETTINGS;
                    Secure sec1 = new Secure();
                    sec1.globalPath = GblPath1;
                    string dayLeft1 = sec1.dayDifPutPresent_3year();
                    if (dayLeft1.ToLower() != "error" && dayLeft1.ToLower() != "expired")
                    {
                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft", dayLeft1);
                    }

                }
                // The file receives password1 and registeredDate1 as updated above, and
                // serialKey1, totalDays1 and expired1 as read at the start. The two empty-string
                // arguments are passed as fixed values.
                RegisterBL reg = new RegisterBL();
                // The licence file is written to IxdeRopath with eldirektfilename and ".sys"
                // appended, for example folder\name.sys.
                reg.Serialise1(Vars.IxdeRopath + @"\" + Vars.eldirektfilename + ".sys", address1, string.Empty, cadProgram1, companyName1, string.Empty, email1, install1, password1, phone1, registered1, serialKey1, use1, userName1, registeredDate1, totalDays1, expired1);
                // This branch returns without deserialising the eldirektfilename file, unlike the
                // two branches below.
                return true;
            }
            else
            {
                // This branch is reached only when the current user's Registered and Exported
                // values are both not true, so only the SID's Registered flag can select it.
                if ((registered != null && registered.ToLower() == "true") || (export1 != null && export1.ToLower() == "true"))
                {
                    // The same setting names are read for the SID user. All writes below still go
                    // to Registry.CurrentUser, which copies the SID user's settings into the
                    // current user's key.
                    string address = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Address");
                    string cadProgram = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram");
                    string companyName = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "CompanyName");
                    string email = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Email");
                    string install = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Install");
                    string password = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Password");
                    string phone = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Phone");
                    string registeredValue = string.Empty;
                    if (export1 != null && export1.ToLower() == "true")
                        registeredValue = "false";
                    else
                        registeredValue = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered");
                    string serialKey = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey");
                    string use = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Use");
                    string userName = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "UserName");
                    string registeredDate = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate");
                    string totalDays = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "TotalDays");
                    string expired = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Expired");

                    // serialKey13 plays the role of serialKey12 above: it starts as the stored key
                    // and changes only after a successful upgrade.
                    string serialKey13 = serialKey;
                    if (registeredDate == null || registeredDate == string.Empty)
                    {
                        GetLicenseBL getLic = new GetLicenseBL();
                        string totaldays = string.Empty;
                        // The same thresholds apply as in the current-user branch: above 3000
                        // needs the network, 3001 to 3999 may be upgraded, and 3000 or below uses
                        // the local 30-day trial.
                        if (Convert.ToInt32(serialKey.Split('-')[1]) > 3000)
                        {
                            if (getLic.IsNetworkAvailable())
                            {
                                string minRegDate = getLic.getminregdate(serialKey);
                                registeredDate = GblVal.Encrypt(minRegDate);
                                totaldays = getLic.gettotaldays(serialKey);
                                if ((Convert.ToInt32(serialKey.Split('-')[1]) > 3000) && (Convert.ToInt32(serialKey.Split('-')[1]) < 4000))
                                {
                                    if (Convert.ToInt32(getLic.getdaysleft(serialKey)) > 0)
                                    {
                                        serialKey13 = getLic.getUpgradedSerialKey4xy(serialKey);
                                        if (Convert.ToInt32(serialKey13.Split('-')[1]) > 4000)
                                        {
                                            // Unlike the current-user branch, no Vars display
                                            // fields or forwarding text are set here before the
                                            // auth code calls.
                                            BrandLicense lic = new BrandLicense();
                                            getLic.GetAuthCode(companyName, email, phone, address, Vars.InstalledProductName, userName, lic.GetHardDiskSerial(), serialKey13, lic.GetMACAddress(), Vars.DisplayVersion);
                                            getLic.SaveAuthCode(companyName, email, phone, address, Vars.InstalledProductName, userName, lic.GetHardDiskSerial(), serialKey13, lic.GetMACAddress(), getLic.ProductKey, Vars.DisplayVersion);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Address", address);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram", Vars.InstalledProductName);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CompanyName", companyName);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft", getLic.getdaysleft(serialKey13));
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Email", email);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", install);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Password", getLic.ProductKey);
                                            // password is updated so that Serialise1 below stores
                                            // the new product key.
                                            password = getLic.ProductKey;
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Phone", phone);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered", "true");
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey", serialKey13);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "UserName", userName);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", registeredDate);
                                        }
                                        else
                                        {
                                            return false;
                                        }
                                    }
                                    else
                                    {
                                        return false;
                                    }
                                }

                            }
                            else
                            {
                                return false;
                            }
                        }
                        else
                        {
                            if (string.IsNullOrEmpty(Vars.InstallDate))
                            {
                                DateTime time = DateTime.Now;
                                string installdt = time.ToString("dd-MM-yyyy");

                                Vars.InstallDate = Vars.Encrypt(installdt);
                            }
                            registeredDate = Vars.InstallDate;
                            totaldays = (30).ToString();
                        }

                        // RegisteredDate and TotalDays are written before Secure computes
                        // DaysLeft, which keeps the same order as the current-user branch.
                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", registeredDate);
                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "TotalDays", totaldays);
                        string GblPath = Vars.HKEY_CURRENT_USER_SETTINGS;
                        Secure sec = new Secure();
                        sec.globalPath = GblPath;
                        string dayLeft = sec.dayDifPutPresent_3year();
                        if (dayLeft.ToLower() != "error" && dayLeft.ToLower() != "expired")
                        {
                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft", dayLeft);
                        }

                    }
                    else
                    {
                        // When RegisteredDate already exists, only TotalDays is written after the
                        // key handling. The derived registeredDate still reaches the file below.
                        GetLicenseBL getLic = new GetLicenseBL();
                        string totaldays = string.Empty;
                        if (Convert.ToInt32(serialKey.Split('-')[1]) > 3000)
                        {
                            if (getLic.IsNetworkAvailable())
                            {
                                string minRegDate = getLic.getminregdate(serialKey);
                                registeredDate = GblVal.Encrypt(minRegDate);
                                totaldays = getLic.gettotaldays(serialKey);
                                if ((Convert.ToInt32(serialKey.Split('-')[1]) > 3000) && (Convert.ToInt32(serialKey.Split('-')[1]) < 4000))
                                {
                                    if (Convert.ToInt32(getLic.getdaysleft(serialKey)) > 0)
                                    {
                                        serialKey13 = getLic.getUpgradedSerialKey4xy(serialKey);
                                        if (Convert.ToInt32(serialKey13.Split('-')[1]) > 4000)
                                        {
                                            BrandLicense lic = new BrandLicense();
                                            getLic.GetAuthCode(companyName, email, phone, address, Vars.InstalledProductName, userName, lic.GetHardDiskSerial(), serialKey13, lic.GetMACAddress(), Vars.DisplayVersion);
                                            getLic.SaveAuthCode(companyName, email, phone, address, Vars.InstalledProductName, userName, lic.GetHardDiskSerial(), serialKey13, lic.GetMACAddress(), getLic.ProductKey, Vars.DisplayVersion);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Address", address);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram", Vars.InstalledProductName);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "CompanyName", companyName);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft", getLic.getdaysleft(serialKey13));
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Email", email);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install", install);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Password", getLic.ProductKey);
                                            password = getLic.ProductKey;
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Phone", phone);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Registered", "true");
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "SerialKey", serialKey13);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "UserName", userName);
                                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "RegisteredDate", registeredDate);
                                        }
                                        else
                                        {
                                            return false;
                                        }
                                    }
                                    else
                                    {
                                        return false;
                                    }
                                }

                            }
                            else
                            {
                                return false;
                            }
                        }
                        else
                        {
                            if (string.IsNullOrEmpty(Vars.InstallDate))
                            {
                                DateTime time = DateTime.Now;
                                string installdt = time.ToString("dd-MM-yyyy");

                                Vars.InstallDate = Vars.Encrypt(installdt);
                            }
                            registeredDate = Vars.InstallDate;
                            totaldays = (30).ToString();
                        }

                        // The Secure result is filtered in the same way: "error" and "expired"
                        // leave DaysLeft as it was.
                        RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "TotalDays", totaldays);
                        string GblPath = Vars.HKEY_CURRENT_USER_SETTINGS;
                        Secure sec = new Secure();
                        sec.globalPath = GblPath;
                        string dayLeft = sec.dayDifPutPresent_3year();
                        if (dayLeft.ToLower() != "error" && dayLeft.ToLower() != "expired")
                        {
                            RFunct.WriteValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "DaysLeft", dayLeft);
                        }

                    }
                    RegisterBL reg = new RegisterBL();
                    // The file receives the original serialKey, totalDays and expired values,
                    // together with the updated password and registeredDate.
                    reg.Serialise1(Vars.IxdeRopath + @"\" + Vars.eldirektfilename + ".sys", address, string.Empty, cadProgram, companyName, string.Empty, email, install, password, phone, registeredValue, serialKey, use, userName, registeredDate, totalDays, expired);
                }
                else
                {
                    // Neither registered nor exported: only the install and back dates are
                    // handled, and no licence server is contacted.
                    string install2 = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "Install");
                    string backDate2 = RFunct.ReadValueHKUser(SID, Vars.HKEY_CURRENT_USER_SETTINGS, "BackDate");

                    // The current-user values are used only when the SID Install value is null or
                    // empty. BackDate is then taken from the current user as well, even if the SID
                    // had one.
                    if (install2 == null || install2 == string.Empty || string.IsNullOrEmpty(install2))
                    {
                        install2 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "Install");
                        backDate2 = RFunct.ReadValue(Registry.CurrentUser, Vars.HKEY_CURRENT_USER_SETTINGS, "BackDate");
                    }
                    RegisterBL reg = new RegisterBL();
                    // A missing brandfilename file is created by Serialise with just the two
                    // dates.
                    if (File.Exists(Vars.IxdeRopath + @"\" + Vars.brandfilename + ".sys"))
                    {
                        // DeSerialise1 is expected to fill GblVal.IxdeRoReg. A null result after
                        // the call falls back to the two-date Serialise.
                        reg.DeSerialise1(Vars.IxdeRopath + @"\" + Vars.brandfilename + ".sys");
                        if (GblVal.IxdeRoReg != null)
                        {
                            // A stored TotalTrialDays other than null, empty or "30" keeps the
                            // whole object and updates only three fields. For example, "60" is
                            // kept, while "30" leads to the two-date rewrite.
                            if (GblVal.IxdeRoReg.TotalTrialDays != null && GblVal.IxdeRoReg.TotalTrialDays != string.Empty && GblVal.IxdeRoReg.TotalTrialDays != "30")
                            {
                                GblVal.IxdeRoReg.Install = install2;
                                GblVal.IxdeRoReg.BackDate = backDate2;
                                GblVal.IxdeRoReg.WindowsUserName = Environment.UserDomainName + "\\" + Environment.UserName;
                                // The complete object is written back to the same path, so all its
                                // other fields keep the values just read.
                                RegisterBL.SerialiseObject(GblVal.IxdeRoReg, Vars.IxdeRopath + @"\" + Vars.brandfilename + ".sys");
                            }
                            else
                            {
                                // Serialise is given only Install and BackDate, the same call used
                                // when the file is missing or cannot be read into
                                // GblVal.IxdeRoReg.
                                reg.Serialise(Vars.IxdeRopath + @"\" + Vars.brandfilename + ".sys", install2, backDate2);
                            }
                        }
                        else
                        {
                            // The same two-date rewrite as for a missing file is used when
                            // deserialising leaves GblVal.IxdeRoReg null.
                            reg.Serialise(Vars.IxdeRopath + @"\" + Vars.brandfilename + ".sys", install2, backDate2);
                        }
                    }
                    else
                    {
                        reg.Serialise(Vars.IxdeRopath + @"\" + Vars.brandfilename + ".sys", install2, backDate2);
                    }

                }

                // The SID branch and the date-only branch both end by reading the eldirektfilename
                // file, even when the date-only branch wrote only the brandfilename file.
                RegisterBL registry = new RegisterBL();
                registry.DeSerialise1(Vars.IxdeRopath + @"\" + Vars.eldirektfilename + ".sys");
                // Reaching this point always returns true, including the date-only branch where
                // nothing is registered.
                return true;
            }
        }
        #endregion

        /// <summary>
        /// Removes the menu and customisation files named by vvsfilename in IxdeRopath. Each file
        /// is deleted only if it exists, and any other extension is left in place.
        /// </summary>
        private void deleteCUI()
        {
            // Each path is built with a single backslash between IxdeRopath and the name, for
            // example folder\name.mnc. The four extensions are handled independently, so a missing
            // file does not stop the other deletions.
            if (System.IO.File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnc")) System.IO.File.Delete(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnc");
            if (System.IO.File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mns")) System.IO.File.Delete(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mns");
            if (System.IO.File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnr")) System.IO.File.Delete(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnr");
            if (System.IO.File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".cuix")) System.IO.File.Delete(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".cuix");
        }
    }
}
