/*
 * Tests the DLLWrapper functions against a host application made fresh for each test, with
 * GblVal.AppPath and a registry key unique to that test. Most tests call one wrapper function and
 * then check its effect: the saved drawing's text lines, the drawing's variables, the registry,
 * the IxdeRoBRAND.in and IxdeRoBRANDLine.config files in the app folder, or the message boxes
 * recorded by MessageBoxes. The constructor clears those records, and Dispose quits the host and
 * deletes the folder and key, so no test sees another's files, key or boxes. The width and height
 * lists are read from the config file, so a test writes that file before it calls them.
 */
using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Xunit;

// The tests share the library's static state (the host table, GblVal.AppPath).
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace iutility.Tests
{
    /// <summary>Each test plays the host: a stand-in application with one new drawing, and
    /// GblVal.AppPath in a fresh temp folder.</summary>
    public class DLLWrapperTests : IDisposable
    {
        /// <summary>
        /// Two polyline widths in the config format: a built-in 0.1 with no Id and a custom 0.25
        /// with Id "AB-1", which GetPlineWList gives back as "ab-1".
        /// </summary>
        const string Widths = "<PlineWidth isCustom=\"false\">0.1</PlineWidth><PlineWidth isCustom=\"true\" Id=\"AB-1\">0.25</PlineWidth>";
        /// <summary>
        /// Two text heights whose labels write the decimal with a comma while the values use a
        /// point; only the 4 mm one is custom.
        /// </summary>
        const string Heights = "<TextHeight isCustom=\"false\" DisplayText=\"Texthöjd 2,5 mm\">2.5</TextHeight>"
            + "<TextHeight isCustom=\"true\" DisplayText=\"Texthöjd 4 mm\">4</TextHeight>";

        /// <summary>
        /// A folder name unique to each test instance, so the app folders and saved drawings of
        /// different tests do not collide.
        /// </summary>
        readonly string temp = Path.Combine(Path.GetTempPath(), "iutility-tests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// A key under HKEY_CURRENT_USER, unique to the test, that Dispose removes with all its
        /// subkeys.
        /// </summary>
        readonly string regKey = @"Software\iutility-tests-" + Guid.NewGuid().ToString("N");
        readonly IntelliCAD.ApplicationClass app = new IntelliCAD.ApplicationClass();

        public DLLWrapperTests()
        {
            // Each test points the static AppPath at its own folder before any wrapper call reads
            // files from it.
            GblVal.AppPath = Path.Combine(temp, "app");
            Directory.CreateDirectory(GblVal.AppPath);
            // Touching Shown first also runs the static constructor of MessageBoxes, which starts
            // the watcher thread before the code under test can show a box; the lock is the one
            // the watcher takes when it adds a text.
            lock (MessageBoxes.Shown) MessageBoxes.Shown.Clear();
        }

        public void Dispose()
        {
            app.Quit();
            // Passing false makes the delete do nothing when the test never created the key.
            Registry.CurrentUser.DeleteSubKeyTree(regKey, false);
            Directory.Delete(temp, true);
        }

        // The library writes these paths with '\': run with MONO_IOMAP=all.
        static string InAppPath(string name) { return Path.Combine(GblVal.AppPath, name); }

        /// <summary>
        /// Writes IxdeRoBRANDLine.config from the given PlineWidth and TextHeight elements; an
        /// empty string leaves that section empty.
        /// </summary>
        static void WriteConfig(string widths, string heights)
        {
            File.WriteAllText(InAppPath("IxdeRoBRANDLine.config"),
                "<configuration><PlineWidths>" + widths + "</PlineWidths><TextHeights>" + heights + "</TextHeights></configuration>");
        }

        /// <summary>
        /// Saves the active drawing and returns the file's lines, where commands, xrecords and text
        /// styles the wrapper left show up as lines starting "command ", "xrecord " and "style ".
        /// </summary>
        string[] SavedDrawing()
        {
            string file = Path.Combine(temp, "drawing.dwg");
            app.ActiveDocument.SaveAs(file, IntelliCAD.FileVersions.vicVersionR2007);
            return File.ReadAllLines(file);
        }

        [Fact]
        public void RunCommand_SendsTheCommandToTheActiveDrawing()
        {
            // The trailing space is part of the command text and comes back unchanged in the saved
            // line.
            DLLWrapper.RunCommand("(princ) ");
            Assert.Contains("command (princ) ", SavedDrawing());
        }

        [Fact]
        public void LoadIxdeRoBRAND2_acadlsp_SendsTheLoadCommand()
        {
            DLLWrapper.LoadIxdeRoBRAND2_acadlsp();
            Assert.Contains("command (load \"IxdeRoBRAND_icad2013.lsp\") ", SavedDrawing());
        }

        [Fact]
        public void SetVar_SetsAttdiaAndAttreq()
        {
            // One value sets both drawing variables.
            DLLWrapper.SetVar(1);
            Assert.Equal(1, app.ActiveDocument.GetVariable("ATTDIA"));
            Assert.Equal(1, app.ActiveDocument.GetVariable("ATTREQ"));
        }

        [Fact]
        public void Calls_WithoutAHostInThisProcess_Fail()
        {
            // With the host quit, RunCommand throws a NullReferenceException, while AddSupportPath
            // returns false and shows exactly one message beginning "Flera ".
            app.Quit();
            Assert.Throws<NullReferenceException>(() => DLLWrapper.RunCommand("(princ) "));
            Assert.False(DLLWrapper.AddSupportPath());
            Assert.StartsWith("Flera ", Assert.Single(MessageBoxes.Shown));
        }

        [Fact]
        public void RGBtoACI_GivesTheNearestPaletteIndex()
        {
            Assert.Equal(1, DLLWrapper.RGBtoACI("255,0,0")); // red is 1 and 10: the lower wins
            // Index 30 is hue 30 degrees at full brightness and saturation; its squared distance
            // to 250,130,5 is 25 + 9 + 25 = 59.
            Assert.Equal(30, DLLWrapper.RGBtoACI("250,130,5")); // 30 is 255,127,0
        }

        [Fact]
        public void RGBtoACI_RejectsAMissingPartOrAPartAbove255()
        {
            // With only two parts the third is read past the end; 256 does not fit in a byte.
            Assert.Throws<IndexOutOfRangeException>(() => DLLWrapper.RGBtoACI("255,0"));
            Assert.Throws<OverflowException>(() => DLLWrapper.RGBtoACI("256,0,0"));
        }

        [Fact]
        public void SetEnvironment_GetEnvironment_UseTheHostChosenByTheRegistryKey()
        {
            // A unique name keeps this value apart from any other; the path is read back exactly
            // as written, with %APPDATA% unexpanded.
            string name = "T" + Guid.NewGuid().ToString("N"), path = @"%APPDATA%\IxdeRo\BRAND\Support";
            File.WriteAllText(InAppPath("IxdeRoBRAND.in"), @"a$b$Software\Host\R20"); // pcad.exe
            DLLWrapper.SetEnvironment(name, path);
            Assert.Equal(path, DLLWrapper.GetEnvironment(name));

            // With the key of another host the value just set is not seen: that host reads "" and
            // then keeps its own value "old".
            File.WriteAllText(InAppPath("IxdeRoBRAND.in"), @"a$b$Software\Host\R16"); // icad.exe
            Assert.Equal("", DLLWrapper.GetEnvironment(name));
            DLLWrapper.SetEnvironment(name, "old");
            Assert.Equal("old", DLLWrapper.GetEnvironment(name));

            // Back on the first key the first value is unchanged, so each host keeps its value
            // apart.
            File.WriteAllText(InAppPath("IxdeRoBRAND.in"), @"a$b$Software\Host\R20");
            Assert.Equal(path, DLLWrapper.GetEnvironment(name));
        }

        [Fact]
        public void SetLTCXData_WritesTheValuesInOrder_AndReplacesThemOnTheNextCall()
        {
            var data = new DataMap();
            // b is added before a and the record reads 2 then 1, so the values follow insertion
            // order, not key order.
            data["b"] = "2";
            data["a"] = "1";
            DLLWrapper.SetLTCXData(data);
            Assert.Contains("xrecord IxdeRoBRAND|LTC|2|1", SavedDrawing());

            data = new DataMap();
            data["c"] = "3";
            DLLWrapper.SetLTCXData(data);
            // After a second call with one value only a single xrecord line is left, so the old
            // record is replaced, and no message box appears.
            Assert.Equal("xrecord IxdeRoBRAND|LTC|3", Assert.Single(SavedDrawing(), l => l.StartsWith("xrecord ")));
            Assert.Empty(MessageBoxes.Shown);
        }

        [Fact]
        public void ZwcadSetenv_ZwcadGetenv_KeepTheValueInTheUserRegistry()
        {
            // A fixed key under HKEY_CURRENT_USER, not the test's own key, so Dispose does not
            // clean it and the finally block deletes the one value added.
            const string zwcad = @"Software\ZWSOFT\ZWCAD\2015\en-US\Settings\UserConfig\Config";
            string name = "T" + Guid.NewGuid().ToString("N");
            Assert.Null(DLLWrapper.zwcad_getenv(name));
            DLLWrapper.zwcad_setenv(name, "on");
            try { Assert.Equal("on", DLLWrapper.zwcad_getenv(name)); }
            finally { using (var key = Registry.CurrentUser.OpenSubKey(zwcad, true)) key.DeleteValue(name); }
        }

        [Fact]
        public void AcadGetenv_ReadsFixedProfileGeneralUnderTheKeyOfIxdeRoBRANDin()
        {
            // The third $-separated field of the first line names the key under which acad_getenv
            // reads FixedProfile\General.
            File.WriteAllText(InAppPath("IxdeRoBRAND.in"), "a$b$" + regKey);
            DLLWrapper.WriteValue(Registry.CurrentUser, regKey + @"\FixedProfile\General", "Var", "value");
            Assert.Equal("value", DLLWrapper.acad_getenv("Var"));
        }

        [Fact]
        public void WriteValue_ReadValue_KeepAValue_AndMissingReadsAsNull()
        {
            DLLWrapper.WriteValue(Registry.CurrentUser, regKey, "Count", 5);
            // An integer written comes back as the string "5"; a missing value and a missing
            // subkey both read as null.
            Assert.Equal("5", DLLWrapper.ReadValue(Registry.CurrentUser, regKey, "Count"));
            Assert.Null(DLLWrapper.ReadValue(Registry.CurrentUser, regKey, "Other"));
            Assert.Null(DLLWrapper.ReadValue(Registry.CurrentUser, regKey + @"\Missing", "Count"));
        }

        [Fact]
        public void GetRegisterkey_GivesTheThirdFieldOfTheFirstLine()
        {
            // The space after R20 is trimmed and the second line is ignored.
            File.WriteAllText(InAppPath("IxdeRoBRAND.in"), "a$b$Software\\Host\\R20 \r\nc$d$Other");
            Assert.Equal(@"Software\Host\R20", DLLWrapper.GetRegisterkey());
        }

        [Fact]
        public void GetRegisterkey_ShortLineShowsAnErrorAndGivesEmpty_MissingFileThrows()
        {
            // A line with only two $ fields has no third, so one message starting "Error : " is
            // shown and the result is empty; with no file the exception reaches the caller.
            File.WriteAllText(InAppPath("IxdeRoBRAND.in"), "a$b");
            Assert.Equal("", DLLWrapper.GetRegisterkey());
            Assert.StartsWith("Error : ", Assert.Single(MessageBoxes.Shown));

            File.Delete(InAppPath("IxdeRoBRAND.in"));
            Assert.Throws<FileNotFoundException>(() => DLLWrapper.GetRegisterkey());
        }

        [Fact]
        public void GetTextStyleList_AddsArialIsocpAndIsocp2WhenMissing_IgnoringCase()
        {
            // The drawing already has Standard; ARIAL counts as Arial regardless of case, so only
            // Isocp and Isocp2 are added, after the existing styles.
            app.ActiveDocument.TextStyles.Add("ARIAL");
            Assert.Equal(new[] { "Standard", "ARIAL", "Isocp", "Isocp2" }, DLLWrapper.GetTextStyleList());
            // A second call adds nothing, since the styles now exist.
            Assert.Equal(new[] { "Standard", "ARIAL", "Isocp", "Isocp2" }, DLLWrapper.GetTextStyleList());
            // The saved style line shows Isocp2 with font file isocp2.shx and height 0.
            Assert.Contains("style Isocp2|isocp2.shx|0", SavedDrawing());
        }

        [Fact]
        public void GetLineTypeList_ListsTheLinetypes_AndShowsTheRefusedRelease()
        {
            // A new drawing lists these three linetypes, and the call shows one message box.
            Assert.Equal(new[] { "ByBlock", "ByLayer", "Continuous" }, DLLWrapper.GetLineTypeList());
            Assert.Single(MessageBoxes.Shown);
        }

        [Fact]
        public void AddSupportPath_AppendsAppPathToEachFilePathOnce()
        {
            Assert.True(DLLWrapper.AddSupportPath());
            // The second call finds AppPath already in each path and does not add it again.
            Assert.True(DLLWrapper.AddSupportPath());
            var files = app.Preferences.Files;
            foreach (string path in new[] { files.BlockFilePath, files.ColorBookPath, files.DrawingFilePath, files.FontFilePath,
                files.HelpFilePath, files.LogFilePath, files.PrintOutputPath, files.PrintStylePath })
            {
                // Each of the eight file paths ends in ";" plus AppPath and holds it only once.
                Assert.EndsWith(";" + GblVal.AppPath, path);
                Assert.Single(path.Split(';'), p => p == GblVal.AppPath);
            }
            Assert.Equal(2, MessageBoxes.Shown.Count); // the refused release, once a call
        }

        [Fact]
        public void UnLoadIxdeRoTELE_RefusesAnObjectThatIsNotCom()
        {
            // The host here is a plain .NET object rather than a COM object, so the call throws
            // ArgumentException.
            Assert.Throws<ArgumentException>(() => DLLWrapper.UnLoadIxdeRoTELE(app));
        }

        [Fact]
        public void GetPlineWList_ReadsTheWidths()
        {
            WriteConfig(Widths, "");
            var list = DLLWrapper.GetPlineWList();
            Assert.Equal(new[] { "0.1", "0.25" }, list.Select(w => w.ValueMember));
            Assert.Equal(new[] { false, true }, list.Select(w => w.IsCustom));
            // The built-in width has no Id and reads as null; the custom Id "AB-1" comes back
            // lower-cased.
            Assert.Equal(new[] { null, "ab-1" }, list.Select(w => w.Id));
        }

        [Fact]
        public void GetPlineWList_WithoutTheFile_GivesTheBuiltInWidths()
        {
            var list = DLLWrapper.GetPlineWList();
            // With no config file there are 29 built-in widths from 0 up to 100, none of them
            // custom.
            Assert.Equal(29, list.Count);
            Assert.Equal(new[] { "0", "100" }, new[] { list[0].ValueMember, list[28].ValueMember });
            Assert.All(list, w => Assert.False(w.IsCustom));
        }

        [Fact]
        public void AddPlineW_AppendsACustomWidthWithAnId_ButNotEmptyOrTheMenuEntry()
        {
            WriteConfig("", "");
            DLLWrapper.AddPlineW("0.35");
            // Of the three adds only 0.35 is stored: the empty value and the menu entry "Redigera
            // / tabort" are skipped.
            DLLWrapper.AddPlineW("");
            DLLWrapper.AddPlineW("Redigera / tabort");
            var added = Assert.Single(DLLWrapper.GetPlineWList());
            Assert.Equal("0.35", added.ValueMember);
            Assert.True(added.IsCustom);
            // A new custom width gets a GUID as its Id.
            Assert.True(Guid.TryParse(added.Id, out _));
        }

        [Fact]
        public void UpdatePlineW_ChangesTheWidthWithThatId_IgnoringCase()
        {
            WriteConfig(Widths, "");
            // The lower-case id finds "AB-1", and the built-in width keeps its value.
            Assert.True(DLLWrapper.UpdatePlineW("ab-1", "0.3"));
            Assert.Equal(new[] { "0.1", "0.3" }, DLLWrapper.GetPlineWList().Select(w => w.ValueMember));
        }

        [Fact]
        public void RemovePlineW_RemovesOnlyTheWidthWithThatId_IgnoringCase()
        {
            WriteConfig(Widths + "<PlineWidth isCustom=\"true\" Id=\"cd-2\">0.5</PlineWidth>", "");
            // With null as the second argument only the width with the matching id goes, and the
            // other custom one stays.
            Assert.True(DLLWrapper.RemovePlineW("ab-1", null));
            Assert.Equal(new[] { "0.1", "0.5" }, DLLWrapper.GetPlineWList().Select(w => w.ValueMember));
        }

        [Fact]
        public void UpdatesAndRemovals_WithoutTheFile_ReturnFalse()
        {
            // Without IxdeRoBRANDLine.config each update or removal returns false.
            Assert.False(DLLWrapper.UpdatePlineW("ab-1", "1"));
            Assert.False(DLLWrapper.RemovePlineW("ab-1", null));
            Assert.False(DLLWrapper.UpdateTextHeight("Texthöjd 4 mm", "1"));
            Assert.False(DLLWrapper.RemoveTextHeight("Texthöjd 4 mm"));
        }

        [Fact]
        public void GetTexHeightList_MapsEachLabelToItsHeight()
        {
            WriteConfig("", Heights);
            var map = DLLWrapper.GetTexHeightList();
            // The keys keep the file's order, and each label maps to the height as the value
            // writes it, with a point.
            Assert.Equal(new[] { "Texthöjd 2,5 mm", "Texthöjd 4 mm" }, map.GetKeys().Cast<string>());
            Assert.Equal("4", map.GetStrParam("Texthöjd 4 mm"));
            // The same call fills currentHeightList, one entry per height, in order.
            Assert.Equal(new[] { false, true }, DLLWrapper.currentHeightList.Select(h => h.IsCustom));
        }

        [Fact]
        public void GetTexHeightList_WithoutAValidFile_GivesTheBuiltInHeights()
        {
            var map = DLLWrapper.GetTexHeightList();
            Assert.Equal(7, map.GetKeys().Count);
            // With no file the seven built-in heights are used; the label writes 1,8 with a comma
            // and the value 1.8 with a point.
            Assert.Equal("1.8", map.GetStrParam("Texthöjd 1,8 mm"));
            Assert.Equal(7, DLLWrapper.currentHeightList.Count);

            // One TextHeight without isCustom makes the whole file invalid, so the result is again
            // the seven built-ins, not the three in the file.
            WriteConfig("", Heights + "<TextHeight DisplayText=\"Texthöjd 6 mm\">6</TextHeight>"); // no isCustom
            Assert.Equal(7, DLLWrapper.GetTexHeightList().GetKeys().Count);
            Assert.Equal(7, DLLWrapper.currentHeightList.Count);
        }

        [Fact]
        public void AddTextHeight_AppendsACustomHeight_ButNotABuiltInValueOrTheMenuEntry()
        {
            WriteConfig("", "");
            DLLWrapper.AddTextHeight("Texthöjd 4 mm", "4");
            // Only the 4 mm height is stored: the 2,5 and 10 mm entries are built-in values, and
            // the menu entry is skipped.
            DLLWrapper.AddTextHeight("Texthöjd 2,5 mm", "2,5");
            DLLWrapper.AddTextHeight("Texthöjd 10 mm", "10");
            DLLWrapper.AddTextHeight("Redigera / tabort", "6");
            Assert.Equal(new[] { "Texthöjd 4 mm" }, DLLWrapper.GetTexHeightList().GetKeys().Cast<string>());
            Assert.True(DLLWrapper.currentHeightList[0].IsCustom);
        }

        [Fact]
        public void UpdateTextHeight_SetsTheHeightAndRebuildsTheLabel()
        {
            WriteConfig("", Heights);
            // The upper-case label still matches; the label is rebuilt from 4.5 as "Texthöjd 4,5
            // mm", while the value keeps the point.
            Assert.True(DLLWrapper.UpdateTextHeight("TEXTHÖJD 4 MM", "4.5"));
            var map = DLLWrapper.GetTexHeightList();
            Assert.Equal(new[] { "Texthöjd 2,5 mm", "Texthöjd 4,5 mm" }, map.GetKeys().Cast<string>());
            Assert.Equal("4.5", map.GetStrParam("Texthöjd 4,5 mm"));
        }

        [Fact]
        public void RemoveTextHeight_RemovesTheHeightWithThatLabel_IgnoringCase()
        {
            WriteConfig("", Heights);
            // A lower-case label removes the 4 mm entry and keeps the 2,5 mm one.
            Assert.True(DLLWrapper.RemoveTextHeight("texthöjd 4 mm"));
            Assert.Equal(new[] { "Texthöjd 2,5 mm" }, DLLWrapper.GetTexHeightList().GetKeys().Cast<string>());
        }
    }
}
