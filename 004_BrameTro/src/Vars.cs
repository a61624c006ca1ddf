using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Security.Principal;
using System.Text;

namespace BrameTro
{
    public enum InstallMode
    {
        Install,
        UnInstall,
        Repair
    }

    /// <summary>
    /// The setup's names, paths and the state its pages and copy procedures share.
    /// </summary>
    public static class Vars
    {
        // Product names. The data file names (.sys, .config, .ico, .in, menus, loaders) all use
        // one base name, so the three file-name members name the same files.
        public const string vvsdirektVersion = "IxdeRo BRAND Ver4";
        public const string syvetiaVersion = vvsdirektVersion;
        public const string vvsdirektWithoutVersion = "IxdeRo BRAND";
        public const string vvscaption = "IxdeRo BRAND";
        public const string vvsfilename = "IxdeRoBRAND";
        public const string eldirektfilename = vvsfilename;
        public const string brandfilename = vvsfilename;
        // The assembly name, which is also the prefix of its resource names.
        public const string setupname = "BrameTro";
        public static readonly string[] vvsdirektVersionPrevious = { "IxdeRo BRAND Ver3", "IxdeRo BRAND Ver2", "IxdeRo BRAND" };

        // HKCU settings: one subkey per version under the base; version 1 used the base itself.
        public const string HKEY_CURRENT_USER_SETTINGS_BASE = @"Software\IxdeRo\IxdeRo BRAND";
        public const string HKEY_CURRENT_USER_SETTINGS = HKEY_CURRENT_USER_SETTINGS_BASE + @"\4.00.00";
        public const string DisplayVersion = "4.00.00";
        public const string SetupVersion = "4.0.0";
        public static readonly string ConfigCompileDate = File.GetLastWriteTime(typeof(Vars).Assembly.Location).ToString("yyyy-MM-dd");

        // Paths. Windows is the system drive root with a trailing backslash, e.g. "C:\".
        public static readonly string ProgramData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
        public static readonly string Windows = Environment.GetEnvironmentVariable("SystemDrive") + "\\";
        // The data folder; the Version page lets the user change it.
        public static string IxdeRopath = Windows + @"IxdeRo\" + vvsdirektVersion;
        public static string installedpath;
        public static string InstalledCurrentCADProductPath;
        public static string RepairPath;

        // Licence and registration state carried from doRegister to the summary page.
        public static string InstallDate;
        public static string UseDate;
        public static string SerialKey1xy;
        public static string SerialKey2xy;
        public static string SerialKey4xy;
        public static string DaysLeft2xy;
        public static string DisplayVersion2xy;
        public static string DaysLeftInfoText;
        public static string CopiedFrom;
        public static string InstalledProductName;
        public static string RegisteredProductName;
        public static string AlreadyRegistered;
        public static string RepairRegKey;
        public static string ProductToRepair;

        public static readonly bool Is64BitOperatingSystem = Environment.Is64BitOperatingSystem;
        public static bool IsInstalledVersionis1xy;
        public static bool IsInstalledVersionis2xy;
        public static bool IsInstalledVersionis3xy;
        public static bool DaysLeftInfoVisible;
        public static bool showlicterms;
        public static bool isElevated;
        public static bool cutepdfistalled;
        public static bool UnInstallResult;
        public static InstallMode IsRepairMode = InstallMode.Install;

        // acadList holds string[] { product name, program folder, HKLM key }; checkedIndex the
        // chosen indexes into it.
        public static ArrayList acadList = new ArrayList();
        public static ArrayList checkedIndex = new ArrayList();
        public static ArrayList thirdPartyList = new ArrayList();
        public static ArrayList thirdPartyCheck = new ArrayList();
        // Filled by Regfun.doInstall from the CAD program's profile: plot style folders, and the
        // plot configuration files to write.
        public static List<string> PrintStyleFolder = new List<string>();
        public static List<string> PrintConfigFiles = new List<string>();

        /// <summary>
        /// Encodes a stored value such as a "dd-MM-yyyy" date (Base64 of its UTF-8 bytes).
        /// </summary>
        public static string Encrypt(string text)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(text));
        }

        /// <summary>
        /// Reads back a value made by Encrypt.
        /// </summary>
        public static string Dycrypt(string text)
        {
            return Encoding.UTF8.GetString(Convert.FromBase64String(text));
        }

        /// <summary>
        /// The SID of the user running the setup, the name of that user's hive under HKEY_USERS.
        /// </summary>
        public static string getSID()
        {
            return WindowsIdentity.GetCurrent().User.Value;
        }
    }
}
