using System;
using System.IO;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BrameTro.Tests
{
    /// <summary>
    /// A temp folder and a registry subkey of the test's own, removed afterwards. The setup's
    /// data folder (and so its log) points into the temp folder.
    /// </summary>
    public abstract class TestFolder : IDisposable
    {
        protected readonly string Dir = Path.Combine(Path.GetTempPath(), "BrameTroTests", Guid.NewGuid().ToString("N"));
        protected readonly string Key = @"Software\BrameTroTests\" + Guid.NewGuid().ToString("N");

        protected TestFolder()
        {
            Directory.CreateDirectory(Dir);
            Vars.IxdeRopath = Path.Combine(Dir, "data");
        }

        public virtual void Dispose()
        {
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\BrameTroTests", false);
            Directory.Delete(Dir, true);
        }

        // Removes a subtree the test made in the machine hive, unless it was there before.
        protected static Action MachineKey(string subKey)
        {
            bool existed = Registry.LocalMachine.OpenSubKey(subKey) != null;
            return () => { if (!existed) Registry.LocalMachine.DeleteSubKeyTree(subKey, false); };
        }
    }
}
