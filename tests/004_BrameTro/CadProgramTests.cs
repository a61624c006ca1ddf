/*
 * Exercises two registry-driven setup routines. Regfun.DoReg scans product keys in the machine
 * hive into Vars.acadList. Regfun.doInstall adds the data folder to each profile's support path
 * and gathers plot folders into Vars.PrintStyleFolder and Vars.PrintConfigFiles. Each test writes
 * real keys, resets the static lists in Vars before the call and reads the results back.
 * Machine-hive subtrees are removed in finally blocks through the cleanup actions from MachineKey.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Xunit;

namespace BrameTro.Tests
{
    public class CadProgramTests : TestFolder
    {
        /// <summary>
        /// Full subkey expected back with the first listed program; the assertion on found[0][2]
        /// compares it without regard to case.
        /// </summary>
        private const string AcadKey = @"SOFTWARE\Autodesk\AutoCAD\R24.0\ACAD-4101:409";

        [Fact]
        public void The_CAD_programs_listed_are_the_registered_ones_whose_folder_exists()
        {
            string acadFolder = Directory.CreateDirectory(Path.Combine(Dir, "AutoCAD 2021")).FullName;
            string pcadFolder = Directory.CreateDirectory(Path.Combine(Dir, "progeCAD 2020")).FullName;
            // The cleanup actions are created before any key is written, so they record whether
            // each vendor subtree already existed and delete only one the test created.
            Action cleanAutodesk = MachineKey(@"SOFTWARE\Autodesk");
            Action cleanProgeSoft = MachineKey(@"SOFTWARE\ProgeSOFT");
            try
            {
                // Registered with a trailing backslash, yet the assertion expects acadFolder
                // without it, so the scan is expected to drop the trailing separator.
                Product(AcadKey, "AutoCAD 2021", "AcadLocation", acadFolder + "\\");
                // Points at a folder that is never created, so this entry is expected to be left
                // out.
                Product(@"SOFTWARE\Autodesk\AutoCAD\R23.0\ACAD-3001:409", "AutoCAD 2019", "AcadLocation", Path.Combine(Dir, "removed"));
                Product(@"SOFTWARE\ProgeSOFT\progeCAD\R20\Professional", "progeCAD 2020 Professional", "Location", pcadFolder);
                // No ProductName value: this entry is expected to be left out even though its
                // folder exists.
                Product(@"SOFTWARE\ProgeSOFT\progeCAD\R20\Viewer", null, "Location", pcadFolder);
                // DoReg adds to a static list, so it is reset to keep entries from other tests out
                // of the count.
                Vars.acadList = new ArrayList();

                new Regfun().DoReg();

                // Sorting by slot 0 (the name) fixes the order; each entry holds name, folder and
                // registry key path in slots 0 to 2.
                List<string[]> found = Vars.acadList.Cast<string[]>().OrderBy(p => p[0]).ToList();
                Assert.Equal(2, found.Count);
                Assert.Equal(new[] { "AutoCAD 2021", acadFolder }, found[0].Take(2));
                Assert.Equal(AcadKey, found[0][2], ignoreCase: true);
                Assert.Equal(new[] { "progeCAD 2020 Professional", pcadFolder }, found[1].Take(2));
                Assert.Equal(@"SOFTWARE\ProgeSOFT\progeCAD\R20\Professional", found[1][2], ignoreCase: true);
            }
            finally
            {
                cleanAutodesk();
                cleanProgeSoft();
            }
        }

        [Fact]
        public void The_data_folder_joins_each_profile_support_path_once_and_plot_folders_are_collected()
        {
            // Every profile lives under the per-test Key from TestFolder, which Dispose deletes;
            // the ACAD value ends with ';' to check that no empty entry is left after joining.
            RFunct.WriteValue(Registry.CurrentUser, Key + @"\Profiles\<<Unnamed Profile>>\General", "ACAD", @"C:\cad\support;");
            RFunct.WriteValue(Registry.CurrentUser, Key + @"\Profiles\<<Unnamed Profile>>\General", "PrinterStyleSheetDir", @"C:\cad\Plot Styles");
            RFunct.WriteValue(Registry.CurrentUser, Key + @"\Profiles\<<Unnamed Profile>>\General", "PrinterConfigDir", @"C:\cad\Plotters");
            RFunct.WriteValue(Registry.CurrentUser, Key + @"\Profiles\<<Unnamed Profile>>\General", "PrinterDescDir", @"C:\cad\Plotters\PMP Files");
            RFunct.WriteValue(Registry.CurrentUser, Key + @"\Profiles\Default\Config", "SRCHPATH", @"C:\pcad\support");
            // Replaces the per-test data folder set by TestFolder; its trailing backslash is
            // expected to be dropped when it is joined to the paths.
            Vars.IxdeRopath = @"C:\IxdeRo\IxdeRo BRAND Ver4\";
            Vars.PrintStyleFolder = new List<string>();
            Vars.PrintConfigFiles = new List<string>();

            // Running the install twice checks that the data folder is not appended a second time.
            new Regfun().doInstall(@"C:\cad", Key);
            new Regfun().doInstall(@"C:\cad", Key);

            // Worked example: "C:\cad\support;" joined with the data folder gives one separator
            // and no trailing backslash.
            Assert.Equal(@"C:\cad\support;C:\IxdeRo\IxdeRo BRAND Ver4", RFunct.ReadValue(Registry.CurrentUser, Key + @"\Profiles\<<Unnamed Profile>>\General", "ACAD"));
            Assert.Equal(@"C:\pcad\support;C:\IxdeRo\IxdeRo BRAND Ver4", RFunct.ReadValue(Registry.CurrentUser, Key + @"\Profiles\Default\Config", "SRCHPATH"));
            Assert.Contains(@"C:\cad\Plot Styles", Vars.PrintStyleFolder);
            // Plotter files are expected to be named from PrinterConfigDir and PrinterDescDir with
            // fixed .pc3 and .pmp file names.
            Assert.Contains(@"C:\cad\Plotters\IxdeRo DWG To MEGA PDF ACAD.pc3", Vars.PrintConfigFiles);
            Assert.Contains(@"C:\cad\Plotters\PMP Files\IxdeRo DWG To MEGA PDF ACAD.pmp", Vars.PrintConfigFiles);
        }

        /// <summary>
        /// Writes one product entry into the machine hive; a null name leaves ProductName unset,
        /// which the second progeCAD entry relies on.
        /// </summary>
        private static void Product(string key, string name, string folderValue, string folder)
        {
            using (RegistryKey product = Registry.LocalMachine.CreateSubKey(key))
            {
                if (name != null) product.SetValue("ProductName", name);
                product.SetValue(folderValue, folder);
            }
        }
    }
}
