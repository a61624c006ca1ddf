/*
 * Builds an installation on disk and in the registry, runs frm_pslUninstall.UnInstall and checks
 * what remains. On disk it creates a data folder, a CAD folder and a support LISP file. In the
 * registry it writes an uninstall key in HKLM and an install-path value in HKCU. The data folder's
 * IxdeRoBRAND.in names the CAD folder, whose installed files and startup lines are expected to be
 * cleaned.
 */
using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Xunit;

namespace BrameTro.Tests
{
    public class UninstallTests : TestFolder
    {
        /// <summary>
        /// The uninstall entry is keyed by Vars.vvsdirektVersion, the same name used below for the
        /// HKCU value that holds the data folder.
        /// </summary>
        private const string UninstallKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" + Vars.vvsdirektVersion;

        [Fact]
        public void Uninstall_removes_what_the_install_wrote_and_keeps_the_registration_record()
        {
            string data = Directory.CreateDirectory(Path.Combine(Dir, "data")).FullName;
            string cad = Directory.CreateDirectory(Path.Combine(Dir, "AutoCAD 2021")).FullName;
            Directory.CreateDirectory(Path.Combine(data, "IxdeRoPDFWriter"));
            Directory.CreateDirectory(Path.Combine(cad, "Support"));
            // Every one of these except the .sys registration file is expected to be gone
            // afterwards.
            foreach (string file in new[] { "uninst.isu", "IxdeRoBRAND.config", "IxdeRoBRAND.sys", @"IxdeRoPDFWriter/cutepdfwriter.ico" })
                File.WriteAllText(Path.Combine(data, file), "x");
            // One line: CAD folder, product name and registry key separated by '$', ended by CRLF.
            File.WriteAllText(Path.Combine(data, "IxdeRoBRAND.in"), cad + "$AutoCAD 2021$SOFTWARE\\Autodesk\\AutoCAD\\R24.0\\ACAD-4101:409\r\n");
            // acad.exe is expected to stay; the other four files are expected to be deleted.
            foreach (string file in new[] { "acad.exe", "brandui.exe", "iutility.dll", "IxdeRoBRAND.install", "IxdeRoBRAND_acad.lsp" })
                File.WriteAllText(Path.Combine(cad, file), "x");
            // The first three lines are the added startup code and are expected to be stripped,
            // leaving only the unrelated last line.
            File.WriteAllText(Path.Combine(cad, "Support", "acad2021.lsp"),
                "(setq brandstartuplisploaded 0)\r\n(if (findfile \"C:\\\\cad\\\\IxdeRoBRAND_acad.lsp\") (load \"C:\\\\cad\\\\IxdeRoBRAND_acad.lsp\"))\r\n"
                + "(if brandstartuplisploaded (menucmd \"P1.6=\") (menucmd \"P1.6=~\"))\r\n(princ \"egen\")\r\n");
            Action cleanup = MachineKey(@"SOFTWARE\Microsoft");
            try
            {
                // UnstLogPath points the uninstall at the log in the data folder; the whole
                // uninstall key is expected to be deleted.
                RFunct.WriteValue(Registry.LocalMachine, UninstallKey, "UnstLogPath", Path.Combine(data, "uninst.isu"));
                RFunct.WriteValue(Registry.CurrentUser, "SOFTWARE", Vars.vvsdirektVersion, data);

                Assert.True(frm_pslUninstall.UnInstall());

                Assert.Equal(new[] { Path.Combine(data, "IxdeRoBRAND.sys") }, Directory.GetFileSystemEntries(data));
                // An ordinal sort fixes the order of the two leftovers: "Support" sorts before
                // "acad.exe" because uppercase 'S' comes before lowercase 'a'.
                Assert.Equal(new[] { Path.Combine(cad, "Support"), Path.Combine(cad, "acad.exe") }, Directory.GetFileSystemEntries(cad).OrderBy(f => f, StringComparer.Ordinal));
                Assert.Equal("(princ \"egen\")\r\n", File.ReadAllText(Path.Combine(cad, "Support", "acad2021.lsp")));
                Assert.Null(Registry.LocalMachine.OpenSubKey(UninstallKey));
                Assert.Null(RFunct.ReadValue(Registry.CurrentUser, "SOFTWARE", Vars.vvsdirektVersion));
            }
            finally
            {
                cleanup();
                RFunct.DeleteValue(Registry.CurrentUser, "SOFTWARE", Vars.vvsdirektVersion);
            }
        }
    }
}
