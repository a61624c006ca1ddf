/*
 * Covers the RFunct registry helpers and RegistryExt.IsSupportedWindows against the real registry.
 * It writes, reads and deletes a value, writes a DWORD, spreads a value over the user hives under
 * HKEY_USERS, and decides from the machine's ProductName whether setup may run. Values go under
 * the per-test Key. Keys made in HKEY_USERS and HKLM are removed or restored in finally blocks.
 */
using System;
using Microsoft.Win32;
using Xunit;

namespace BrameTro.Tests
{
    public class RegistryTests : TestFolder
    {
        [Fact]
        public void Values_written_are_read_back_and_removed()
        {
            RFunct.WriteValue(Registry.CurrentUser, Key, "Install", "MDEtMDItMjAyNA==");
            // 5242880 / 1024.000 = 5120.0, which Math.Round leaves as 5120; the read-back expects
            // a DWord holding the int 5120.
            RFunct.WriteDWordValue(Registry.CurrentUser, Key, "EstimatedSize", Math.Round(5242880 / 1024.000));

            Assert.Equal("MDEtMDItMjAyNA==", RFunct.ReadValue(Registry.CurrentUser, Key, "Install"));
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Key))
            {
                Assert.Equal(RegistryValueKind.DWord, key.GetValueKind("EstimatedSize"));
                Assert.Equal(5120, key.GetValue("EstimatedSize"));
            }

            // Deleting from a missing subkey is expected not to throw, and both following reads
            // return null.
            RFunct.DeleteValue(Registry.CurrentUser, Key, "Install");
            RFunct.DeleteValue(Registry.CurrentUser, Key + @"\missing", "Install");
            Assert.Null(RFunct.ReadValue(Registry.CurrentUser, Key, "Install"));
            Assert.Null(RFunct.ReadValue(Registry.CurrentUser, Key + @"\missing", "Install"));
        }

        [Fact]
        public void A_value_for_all_users_lands_in_each_user_hive_but_not_in_the_classes_hives()
        {
            // A made-up user SID; its _Classes twin mirrors the second hive Windows loads for each
            // user.
            const string sid = "S-1-5-21-1004-2004-3004-1001";
            Registry.Users.CreateSubKey(sid).Close();
            Registry.Users.CreateSubKey(sid + "_Classes").Close();
            try
            {
                // Expected to land in the SID hive but not in the _Classes one.
                RFunct.WriteValueUsers(Key, "Registered", "false");

                Assert.Equal("false", RFunct.ReadValueHKUser(sid, Key, "Registered"));
                Assert.Null(RFunct.ReadValue(Registry.Users, sid + "_Classes\\" + Key, "Registered"));
            }
            finally
            {
                // The value may be written into every hive under HKEY_USERS, so the test subtree
                // is removed from each before the made-up hives are deleted.
                foreach (string hive in Registry.Users.GetSubKeyNames())
                    Registry.Users.DeleteSubKeyTree(hive + @"\Software\BrameTroTests", false);
                Registry.Users.DeleteSubKeyTree(sid, false);
                Registry.Users.DeleteSubKeyTree(sid + "_Classes", false);
            }
        }

        [Fact]
        public void Setup_runs_on_Windows_7_to_11_only()
        {
            const string versionKey = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion";
            Action cleanup = MachineKey(@"SOFTWARE\Microsoft");
            // The current ProductName is saved and put back in finally, since the test overwrites
            // a machine-wide value.
            string before = RFunct.ReadValue(Registry.LocalMachine, versionKey, "ProductName");
            try
            {
                // A desktop edition name is accepted, a server edition is not, and a missing value
                // counts as unsupported.
                RFunct.WriteValue(Registry.LocalMachine, versionKey, "ProductName", "Windows 10 Pro");
                Assert.True(RegistryExt.IsSupportedWindows());

                RFunct.WriteValue(Registry.LocalMachine, versionKey, "ProductName", "Windows Server 2019 Standard");
                Assert.False(RegistryExt.IsSupportedWindows());

                RFunct.DeleteValue(Registry.LocalMachine, versionKey, "ProductName");
                Assert.False(RegistryExt.IsSupportedWindows());
            }
            finally
            {
                if (before != null) RFunct.WriteValue(Registry.LocalMachine, versionKey, "ProductName", before);
                cleanup();
            }
        }
    }
}
