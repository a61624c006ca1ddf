using Microsoft.Win32;
using System;

namespace BrameTro
{
    /// <summary>
    /// Registry reads and writes of the setup. Subkeys are paths below the given root.
    /// </summary>
    public static class RFunct
    {
        /// <summary>
        /// The value as text, or null when the subkey or the value is missing.
        /// </summary>
        public static string ReadValue(RegistryKey root, string subKey, string name)
        {
            using (RegistryKey key = root.OpenSubKey(subKey))
            {
                object value = key == null ? null : key.GetValue(name);
                return value == null ? null : value.ToString();
            }
        }

        /// <summary>
        /// Writes a string value, creating the subkey when missing.
        /// </summary>
        public static void WriteValue(RegistryKey root, string subKey, string name, string value)
        {
            using (RegistryKey key = root.CreateSubKey(subKey))
            {
                key.SetValue(name, value, RegistryValueKind.String);
            }
        }

        /// <summary>
        /// Writes a DWORD value, for example an estimated size in kilobytes.
        /// </summary>
        public static void WriteDWordValue(RegistryKey root, string subKey, string name, double value)
        {
            using (RegistryKey key = root.CreateSubKey(subKey))
            {
                key.SetValue(name, Convert.ToInt32(value), RegistryValueKind.DWord);
            }
        }

        /// <summary>
        /// Removes a value; a missing subkey or value is left as it is.
        /// </summary>
        public static void DeleteValue(RegistryKey root, string subKey, string name)
        {
            using (RegistryKey key = root.OpenSubKey(subKey, true))
            {
                if (key != null) key.DeleteValue(name, false);
            }
        }

        /// <summary>
        /// Writes the value into every user's hive under HKEY_USERS, so each user of the machine
        /// finds it. The "_Classes" hives hold file associations, not settings, and are skipped.
        /// </summary>
        public static void WriteValueUsers(string subKey, string name, string value)
        {
            foreach (string hive in Registry.Users.GetSubKeyNames())
            {
                if (!hive.EndsWith("_Classes", StringComparison.OrdinalIgnoreCase))
                    WriteValue(Registry.Users, hive + "\\" + subKey, name, value);
            }
        }

        /// <summary>
        /// Reads a value from the hive of the user with the given SID.
        /// </summary>
        public static string ReadValueHKUser(string sid, string subKey, string name)
        {
            return ReadValue(Registry.Users, sid + "\\" + subKey, name);
        }
    }
}
