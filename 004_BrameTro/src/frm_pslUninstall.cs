using BrameTro.Class;
using Microsoft.Win32;
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace BrameTro
{
    /// <summary>
    /// Removes an installed version: the files the setup put into the CAD programs, the lines it
    /// added to their start-up Lisp files, the data folder's files, the uninstall entry and the
    /// shortcuts. The registration record (.sys) and the registration and trial values in the
    /// registry stay, so a later install keeps the licence state.
    /// </summary>
    public class frm_pslUninstall : Form
    {
        private const string UninstallKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\";
        // What copy puts into a CAD program's folder under names of this product.
        private static readonly string[] CadFiles =
        {
            "brandui.exe", "brandui.exe.config", "iutility.dll", "IxdeRoRegisterBRAND.exe", "IxdeRoBRAND.install",
            "IxdeRoBRANDgetApplicationStatus.dll", "IxdeRoBRAND_getApplicationStatus.lsp", "IxdeRoBRANDCsBrxMgd.dll",
            "WPFControlsBRAND.dll", "LTCFormBRAND.dll", Vars.vvsfilename + "_acad.lsp", Vars.vvsfilename + "_zcad.lsp",
            Vars.vvsfilename + "_bcad.lsp", Vars.vvsfilename + "_icad2011.lsp", Vars.vvsfilename + "_icad2013.lsp"
        };
        // The lines copy adds to the CAD program's start-up files: the loader's load line and the
        // two brandstartuplisploaded lines around it.
        private static readonly Regex StartupLines = new Regex(
            @"\(setq brandstartuplisploaded 0\)\r?\n?|\(if \(findfile ""[^""]*" + Vars.vvsfilename + @"_\w+\.lsp""\) \(load ""[^""]*""\)\)\r?\n?|\(if brandstartuplisploaded \(menucmd ""P1\.6=""\) \(menucmd ""P1\.6=~""\)\)\r?\n?",
            RegexOptions.IgnoreCase);

        private readonly Button btn_UnInstall = new Button { Text = "Avinstallera", AutoSize = true, Dock = DockStyle.Bottom };

        public frm_pslUninstall()
        {
            Text = Vars.vvsdirektVersion;
            StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(new Label { Text = "Avinstallera " + Vars.vvscaption, AutoSize = true, Dock = DockStyle.Top });
            Controls.Add(btn_UnInstall);
            btn_UnInstall.Click += btn_UnInstall_Click;
        }

        public void btn_UnInstall_Click(object sender, EventArgs e)
        {
            Vars.UnInstallResult = UnInstall();
        }

        /// <summary>
        /// Removes every version found in the uninstall entries (this one and the earlier ones).
        /// False, after a message, when a file is in use, as when its CAD program still runs.
        /// </summary>
        internal static bool UnInstall()
        {
            foreach (string version in new[] { Vars.vvsdirektVersion }.Concat(Vars.vvsdirektVersionPrevious))
            {
                string logPath = RFunct.ReadValue(Registry.LocalMachine, UninstallKey + version, "UnstLogPath");
                if (logPath == null) continue;
                string dataFolder = new FileInfo(logPath).DirectoryName;
                string product = "\"CAD program\"";
                try
                {
                    string inFile = Path.Combine(dataFolder, Vars.vvsfilename + ".in");
                    if (File.Exists(inFile))
                    {
                        foreach (string line in File.ReadAllLines(inFile).Where(l => l.Contains("$")))
                        {
                            string[] ac = line.Split('$');
                            product = ac[1];
                            RemoveFromCADProgram(ac[0]);
                        }
                    }
                    RemoveDataFiles(dataFolder);
                }
                catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
                {
                    LogBL.WriteLog("UnInstall " + ex.Message);
                    MessageBox.Show("Innan avinstallation av " + Vars.vvscaption + " kan utföras måste " + product + " stängas.", Vars.vvsdirektVersion);
                    return false;
                }
                Registry.LocalMachine.DeleteSubKeyTree(UninstallKey + version, false);
                RFunct.DeleteValue(Registry.CurrentUser, "SOFTWARE", version);
            }
            string desktop = Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory);
            foreach (string link in new[] { Vars.vvsdirektVersion + ".lnk", Vars.vvscaption + " Verktyg.lnk", Vars.brandfilename + "LT 1.0.0.lnk" })
                File.Delete(Path.Combine(desktop, link));
            string menuFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonPrograms), "IxdeRo", Vars.vvscaption);
            if (Directory.Exists(menuFolder)) Directory.Delete(menuFolder, true);
            return true;
        }

        private static void RemoveFromCADProgram(string cadFolder)
        {
            foreach (string name in CadFiles)
                File.Delete(Path.Combine(cadFolder, name));
            foreach (string folder in new[] { cadFolder, Path.Combine(cadFolder, "Support") }.Where(Directory.Exists))
            {
                foreach (string lisp in Directory.GetFiles(folder, "*.lsp"))
                {
                    string text = File.ReadAllText(lisp);
                    string kept = StartupLines.Replace(text, string.Empty);
                    if (kept != text) File.WriteAllText(lisp, kept);
                }
            }
        }

        // Every file but the registration records and the running setup, then the emptied folders.
        private static void RemoveDataFiles(string dataFolder)
        {
            if (!Directory.Exists(dataFolder)) return;
            foreach (string file in Directory.GetFiles(dataFolder, "*", SearchOption.AllDirectories))
            {
                if (!file.EndsWith(".sys", StringComparison.OrdinalIgnoreCase) && !file.Equals(Application.ExecutablePath, StringComparison.OrdinalIgnoreCase))
                    File.Delete(file);
            }
            foreach (string folder in Directory.GetDirectories(dataFolder, "*", SearchOption.AllDirectories).OrderByDescending(f => f.Length))
            {
                if (!Directory.EnumerateFileSystemEntries(folder).Any()) Directory.Delete(folder);
            }
        }
    }
}
