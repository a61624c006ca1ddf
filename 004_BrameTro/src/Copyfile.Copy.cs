using BrameTro.Class;
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Threading;

namespace BrameTro
{
    public partial class Copyfile : CopyProgress
    {
        /// <summary>
        /// Installs the add-on for the product the user chose (Vars.checkedIndex[0] of
        /// Vars.acadList). RepairCopyfile.copy does the file work for acadList[0]: the bundled
        /// files, the CAD program's modules, loader and start-up lines, the plot files and the .in
        /// list. So the list is first cut to the chosen product, as repair mode does. Then follow
        /// the PDF writer and the install's registration with its trial handling (doRegister).
        /// False when the copy failed.
        /// </summary>
        public bool copy(UI_Progress uiprogress, Dispatcher _dispatcher)
        {
            dispatcher = _dispatcher;
            try
            {
                Vars.acadList = new ArrayList { Vars.acadList[Convert.ToInt32(Vars.checkedIndex[0])] };
                isProgeCAD = ((string[])Vars.acadList[0])[2].ToLower().Contains("progecad");
                if (!new RepairCopyfile { registerAfterCopy = false }.copy(uiprogress.progressBar1, uiprogress.lbl_Progress, _dispatcher))
                    return false;

                // The PDF writer's icon goes to IxdeRopath\IxdeRoPDFWriter. When the writer is
                // installed with its paper sizes, FinishSetup points its uninstall entry at that icon.
                Directory.CreateDirectory(Vars.IxdeRopath + "\\IxdeRoPDFWriter");
                copyCUSTPDFW("cutepdfwriter.ico", Vars.IxdeRopath + "\\IxdeRoPDFWriter\\cutepdfwriter.ico", Assembly.GetExecutingAssembly());
                Vars.cutepdfistalled = IsIxdeRoPDFPrinterInstalled() && GetPrinterNamesAndPaperSize();

                // doRegister records the registration in the data folder's .config, which an
                // earlier install may have left; a new one starts from the setup's own.
                if (!File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".config")) readRes(Vars.vvsfilename + ".config", Vars.IxdeRopath, Assembly.GetExecutingAssembly());
                doRegister();
                return true;
            }
            catch (Exception ex)
            {
                LogBL.WriteLog("Error during install " + ex.Message + " " + ex.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// The install for an AutoCAD LT product, which loads no add-on modules or Lisp: the files
        /// the setup carries, the LT launcher, menu and manual go to the data folder, the .in list
        /// names the product, the setup keeps a copy of itself there, and the install is registered
        /// (doRegister). Vars.installedpath becomes the LT program folder, which the LT shortcut
        /// starts in.
        /// </summary>
        internal bool copyLT(UI_Progress uiprogress, Dispatcher _dispatcher)
        {
            dispatcher = _dispatcher;
            try
            {
                string[] ac = (string[])Vars.acadList[Convert.ToInt32(Vars.checkedIndex[0])];
                Vars.installedpath = ac[1];
                UpdateProgress(uiprogress.lbl_Progress, "Installerar...");
                if (!folderControl(Vars.IxdeRopath))
                {
                    LogBL.WriteLog("Error: Unable to Create " + Vars.IxdeRopath + " Folder");
                    return false;
                }
                deleteCUI();
                Assembly _assembly = Assembly.GetExecutingAssembly();
                List<string> files = _assembly.GetManifestResourceNames().Where(n => n.StartsWith("BrameTro.Brand.")).Select(n => n.Substring("BrameTro.Brand.".Length)).ToList();
                files.AddRange(new string[] { Vars.brandfilename + "LT.exe", Vars.brandfilename + "LT.cuix", "IxdeRo_BRAND_LT_manual.pdf", Vars.vvsfilename + ".ico", "uninst.isu" });
                files = files.Distinct().ToList();
                for (int z = 1; z <= files.Count; z++)
                {
                    readRes(files[z - 1], Vars.IxdeRopath, _assembly);
                    UpdateProgress(uiprogress.lbl_Progress, "Kopiera filer: " + files[z - 1] + "...");
                    SetProgressBarValue(uiprogress.progressBar1, z * 100.0 / files.Count);
                }
                File.WriteAllText(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".in", ac[1] + "$" + ac[0] + "$" + ac[2] + Environment.NewLine);
                if (!File.Exists(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".config")) readRes(Vars.vvsfilename + ".config", Vars.IxdeRopath, _assembly);
                copySetup();
                UpdateProgress(uiprogress.lbl_Progress, "Writing Registry info....");
                doRegister();
                return true;
            }
            catch (Exception ex)
            {
                LogBL.WriteLog("Error during LT install " + ex.Message + " " + ex.StackTrace);
                return false;
            }
        }
    }

    /// <summary>
    /// The copy MainWindow starts for an LT product.
    /// </summary>
    public class CopyfileLT
    {
        public bool copy(UI_Progress uiprogress, Dispatcher dispatcher)
        {
            return new Copyfile().copyLT(uiprogress, dispatcher);
        }
    }
}
