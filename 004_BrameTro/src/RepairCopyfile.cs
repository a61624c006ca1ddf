/*
 * Rebuilds one CAD program's add-on setup from resources embedded in the running assembly. Every
 * bundled file is first written into the data folder Vars.IxdeRopath. The lowercased third field
 * of the chosen Vars.acadList entry then picks one branch by substring test; that branch extracts
 * version-matched binaries, generates a Lisp loader and splices a load line into the program's
 * start-up Lisp. A shared tail edits brandui.exe.config, copies or moves files into the install
 * folder held in the second field, spreads .ctb and print-config files, and writes the .in list.
 * Static Vars fields carry paths and lists between these steps, and several steps move files out
 * of the data folder, so the order matters.
 */
using BrameTro.Class;
using Microsoft.Win32;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using System.Windows;
using System.Xml;

namespace BrameTro
{
    public partial class RepairCopyfile
    {
        /// <summary>
        /// Repairs the add-on for the CAD program at index 0 of Vars.acadList. It extracts the
        /// bundled files into Vars.IxdeRopath, installs the version-specific binaries, writes the
        /// loader Lisp and patches the CAD startup scripts. It then copies the runtime files into
        /// the CAD install folder and writes the .in list and the registry data. Returns true when
        /// every step ran and false on any caught exception; there is no rollback, so a false
        /// return can follow partial changes. If folderControl rejects the data folder, the process
        /// ends instead of returning. Vars.IxdeRopath is left ending in a backslash for the rest
        /// of the process.
        /// </summary>
        public bool copy(System.Windows.Controls.ProgressBar progressbar, System.Windows.Controls.Label progresslbl, System.Windows.Threading.Dispatcher _dispatcher)
        {
            try
            {
                // The dispatcher is stored in the instance field before the first progress thread
                // is started. Every status and progress-bar update below is handed to a separate
                // thread, so the field is already set when the first of those threads starts. The
                // WPF controls passed in are never touched directly by this method; they only
                // travel into the UpdateProgress and SetProgressBarValue calls inside those thread
                // lambdas.
                dispatcher = _dispatcher;
                // checkedIndex is replaced by a list that holds only index 0. Both per-entry loops
                // below, and the acadlist written to the .in file, therefore cover exactly the
                // first Vars.acadList entry, whatever selection existed before this call. Each
                // entry is cast to string[] and read at positions 0, 1 and 2. An entry that is not
                // a string array throws InvalidCastException, and one with fewer than three items
                // throws IndexOutOfRangeException. Either way the outer catch logs the error and
                // the method returns false.
                Vars.checkedIndex = new System.Collections.ArrayList();
                Vars.checkedIndex.Add(0);
                // One Regfun instance serves the whole loop. Its doInstall is called once per
                // entry, before any version branch runs, so whatever it does always happens before
                // the file work for that entry.
                Regfun regfun = new Regfun();
                // PrintConfigFiles starts empty here. The print-config copy at the end of the loop
                // only sees entries that are added to this list after this reset, so a list left
                // over from an earlier call has no effect on this run.
                Vars.PrintConfigFiles = new System.Collections.Generic.List<string>();
                foreach (int i in Vars.checkedIndex)
                {
                    string[] value = (string[])Vars.acadList[i];
                }

                // deleteCUI is called before the data folder is checked or created and before any
                // resource is extracted. Its effects therefore always come before the fresh
                // extraction and before every branch.
                deleteCUI();
                // The same local is reassigned for every status message below, so it only ever
                // refers to the most recently started thread. None of the earlier threads is kept,
                // and the method does not wait for any of them.
                Thread thread;
                thread = new Thread(() => UpdateProgress(progresslbl, "Installerar..."));
                thread.Start();
                // A missing data folder is created first. If creation throws, the exception text
                // is shown in a message box and copy returns false at once, before any file is
                // extracted. The outer catch is not involved on this path, so nothing is written
                // to the log.
                if (!Directory.Exists(Vars.IxdeRopath))
                {
                    try
                    {
                        Directory.CreateDirectory(Vars.IxdeRopath);
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return false;
                    }
                }
                // If folderControl returns false, the process exits with code 1. It does not
                // return to the caller and skips the outer catch.
                if (!folderControl(Vars.IxdeRopath))
                {
                    MessageBox.Show("Error: Unable to Create " + Vars.IxdeRopath + " Folder", Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    Environment.Exit(1);
                }
                BrameTro.Class.LogBL.WriteLog("Installerar...");

                // Every name is extracted into IxdeRopath. Later steps depend on several of them
                // by name: brandui.exe.config, IxdeRoBRAND.install, the status Lisp, isocp2.shx,
                // IxdeRoRegisterBRAND.exe, the two .ctb files and the _ACAD/_ICAD menus. Some of
                // these are moved out of the data folder further down, so each run needs this
                // fresh extraction.
                string[] Files = new string[] {  "IxdeRoBRAND_symbols.lsp"
                                                , "IxdeRoBRAND_Startup.exe"
                                                , "IxdeRoBRAND_getApplicationStatus.lsp"
                                                , "IxdeRoBRAND.install"
                                                , "isocp2.shx"
                                                , "IxdeRoBRAND.ico"
                                                , "IxdeRoBRAND.cui"
                                                , "LTCFormBRAND.dll"
                                                , "IxdeRoRegisterBRAND.exe"
                                                , "IxdeRoLicTransfer.exe"
                                                , "BRANDCustomSettings.config"
                                                , "BRAND Sammanfoga-LtC.xlsx"
                                                , "BRANDToolbar.scr"
                                                , "BH90-A-SBF1021-2-RGB.config"
                                                , "BRANDToolbarBCAD.scr"
                                                , "BH90-Br-SBF1021-2-RGB.config"
                                                , "SB11-A-SBF1021-2-RBG.config"
                                                , "SB11-Br-SBF1021-2-RGB.config"
                                                , "DotRas.dll"
                                                , "MoreContent.html"
                                                , "image001.jpg"
                                                , "IxdeRo_BRAND_manual.pdf"
                                                , "IXDERO_LICENSAVTAL_AVSEENDE_PROGRAMVARA.pdf"
                                                , "IxdeRoBRANDLine.config"
                                                , "BH90-A-SBF1021-1-255.config"
                                                , "BH90-A-SBF1021-2-255.config"
                                                , "BH90-Br-SBF1021-1-255.config"
                                                , "BH90-Br-SBF1021-2-255.config"
                                                , "SB11-A-SBF1021-1-255.config"
                                                , "SB11-A-SBF1021-2-255.config"
                                                , "SB11-Br-SBF1021-1-255.config"
                                                , "SB11-Br-SBF1021-2-255.config"
                                            , Vars.brandfilename + ".dll"
                                            , Vars.brandfilename + ".lsp"
                                            , Vars.brandfilename + ".fas"
                                            , Vars.brandfilename + ".dcl"
                                            , Vars.brandfilename + "_ACAD.mnu"
                                            , Vars.brandfilename + "_ICAD.mnu"
                                            , "brandui.exe.config"
                                            , "cproperties.config"
                                            , "properties.config"
                                            , "uninst.isu"
                                            , "IxdeRoBRAND-SS2875-1996.dwt"
                                            , "IxdeRoBRAND-SS2875-2019.dwt"
                                            , "IxdeRo.dwt"
                                            , "IxdeRo MEGA PDF_Template.dwt"
                                            , "IxdeRo_BEAst.dwt"
                                            , "IxdeRoBRAND-INS.dwt"
                                            , "IxdeRoBRAND-Insatsplan 2019.dwt"
                                            , "BRAND.ctb"
                                            , "BRAND10212.ctb"
                                            , "BRAND-2875.ctb"
                                            , "SLBBRAND.slb"
                                            , "B646.xml"
                                            , "B6466.xml"
                                            , "ytor.xml"
                                            , "ISOE.slb"
                                            , "ISOF.slb"
                                            , "ISOM.slb"
                                            , "ISOP.slb"
                                            , "ISOW.slb"
                                            , "IxdeRoBRAND10211-A3.dwt"
                                            , "IxdeRoBRAND10212-A2.dwt"
                                            , "IxdeRoBRAND10212-A3.dwt"
                                            , "IxdeRoBRAND10213-A3.dwt"
                                            , "IxdeRoBRAND10212-A3-FUNKTIONSBESKRIVNING.dwt"
                                            , "IxdeRoBRAND10213-A3_GAS.dwt"
                                            , "IxdeRoBRAND-SS2875-2019 för snappram.dwt"
                                            , "Namnruta_BEAst.dwg"
                                            , "BD2065.dwg"
                                            , "BDBSNODH.dwg"
                                            , "BD646-0902.dwg"
                                            , "BD646-0904.dwg"
                                            , "BD646-0905.dwg"
                                            , "BD646-0906.dwg"
                                            , "BD646-0907.dwg"
                                            , "BD646-0908.dwg"
                                            , "BD646-0910.dwg"
                                            , "BD646-0911.dwg"
                                            , "BD646-0912.dwg"
                                            , "BD646-0913.dwg"
                                            , "BD646-0914.dwg"
                                            , "BD646-0915.dwg"
                                            , "BD646-0916.dwg"
                                            , "A0.dwg"
                                            , "A1L.dwg"
                                            , "A1LL.dwg"
                                            , "A2L.dwg"
                                            , "A2LL.dwg"
                                            , "A3L.dwg"
                                            , "A3LL.dwg"
                                            , "A3S.dwg"
                                            , "A3XL.dwg"
                                            , "A4L.dwg"
                                            , "A4S.dwg"
                                            , "ANDRTXT.dwg"
                                            , "BD-600-001.dwg"
                                            , "BD-634-001.dwg"
                                            , "BD-634-002.dwg"
                                            , "BD003.dwg"
                                            , "BD003G.dwg"
                                            , "BD004.dwg"
                                            , "BD004G.dwg"
                                            , "BD005.dwg"
                                            , "BD005G.dwg"
                                            , "BD006.dwg"
                                            , "BD006G.dwg"
                                            , "BD007.dwg"
                                            , "BD007G.dwg"
                                            , "BD008.dwg"
                                            , "BD008G.dwg"
                                            , "BD024.dwg"
                                            , "BD025.dwg"
                                            , "BD026.dwg"
                                            , "BD027.dwg"
                                            , "BD028.dwg"
                                            , "BD078.dwg"
                                            , "BD080.dwg"
                                            , "BD2001.dwg"
                                            , "BD2002.dwg"
                                            , "BD2003.dwg"
                                            , "BD2004.dwg"
                                            , "BD2005.dwg"
                                            , "BD2006.dwg"
                                            , "BD2007.dwg"
                                            , "BD2008.dwg"
                                            , "BD2009.dwg"
                                            , "BD2010.dwg"
                                            , "BD2011.dwg"
                                            , "BD2012.dwg"
                                            , "BD2012D.dwg"
                                            , "BD2012H.dwg"
                                            , "BD2013.dwg"
                                            , "BD2014.dwg"
                                            , "BD2015.dwg"
                                            , "BD2016.dwg"
                                            , "BD2017.dwg"
                                            , "BD2018.dwg"
                                            , "BD2019.dwg"
                                            , "BD2020.dwg"
                                            , "BD2021.dwg"
                                            , "BD2022.dwg"
                                            , "BD2023.dwg"
                                            , "BD2024.dwg"
                                            , "BD2025.dwg"
                                            , "BD2026.dwg"
                                            , "BD2027.dwg"
                                            , "BD2028.dwg"
                                            , "BD2029.dwg"
                                            , "BD2030.dwg"
                                            , "BD2031.dwg"
                                            , "BD2032.dwg"
                                            , "BD2033.dwg"
                                            , "BD2034.dwg"
                                            , "BD2035.dwg"
                                            , "BD2036.dwg"
                                            , "BD2037.dwg"
                                            , "BD2038.dwg"
                                            , "BD2039.dwg"
                                            , "BD2040.dwg"
                                            , "BD2041.dwg"
                                            , "BD2042.dwg"
                                            , "BD2043.dwg"
                                            , "BD2044.dwg"
                                            , "BD2045.dwg"
                                            , "BD2046.dwg"
                                            , "BD2047.dwg"
                                            , "BD2048.dwg"
                                            , "BD2049.dwg"
                                            , "BD2050.dwg"
                                            , "BD2051.dwg"
                                            , "BD2052.dwg"
                                            , "BD2053.dwg"
                                            , "BD2054.dwg"
                                            , "BD2055.dwg"
                                            , "BD2056.dwg"
                                            , "BD2057.dwg"
                                            , "BD2058.dwg"
                                            , "BD2059.dwg"
                                            , "BD2060.dwg"
                                            , "BD2061.dwg"
                                            , "BD20621.dwg"
                                            , "BD20623.dwg"
                                            , "BD20625.dwg"
                                            , "BD20627.dwg"
                                            , "BD20632.dwg"
                                            , "BD20633.dwg"
                                            , "BD20634.dwg"
                                            , "BD2070.dwg"
                                            , "BD258.dwg"
                                            , "BD258o.dwg"
                                            , "BD259o.dwg"
                                            , "BD261.dwg"
                                            , "BD264.dwg"
                                            , "BD266.dwg"
                                            , "BD267.dwg"
                                            , "BD268.dwg"
                                            , "BD273.dwg"
                                            , "BD275.dwg"
                                            , "BD278.dwg"
                                            , "BD278i.dwg"
                                            , "BD279.dwg"
                                            , "BD281.dwg"
                                            , "BD286.dwg"
                                            , "BD288.dwg"
                                            , "BD288i.dwg"
                                            , "BD288k.dwg"
                                            , "BD289.dwg"
                                            , "BD290.dwg"
                                            , "BD292.dwg"
                                            , "BD293.dwg"
                                            , "BD294.dwg"
                                            , "BD295.dwg"
                                            , "BD297.dwg"
                                            , "BD2972.dwg"
                                            , "BD2973.dwg"
                                            , "BD2974.dwg"
                                            , "BD300.dwg"
                                            , "BD301.dwg"
                                            , "BD301D.dwg"
                                            , "BD301H.dwg"
                                            , "BD302.dwg"
                                            , "BD303.dwg"
                                            , "BD304.dwg"
                                            , "BD305.dwg"
                                            , "BD2305.dwg"
                                            , "BD306.dwg"
                                            , "BD307.dwg"
                                            , "BD310.dwg"
                                            , "BD311.dwg"
                                            , "BD312.dwg"
                                            , "BD313.dwg"
                                            , "BD2313.dwg"
                                            , "BD314.dwg"
                                            , "BD315.dwg"
                                            , "BD316.dwg"
                                            , "BD317.dwg"
                                            , "BD318.dwg"
                                            , "BD319.dwg"
                                            , "BD320.dwg"
                                            , "BD321.dwg"
                                            , "BD322.dwg"
                                            , "BD400.dwg"
                                            , "BD401.dwg"
                                            , "BD402.dwg"
                                            , "BD403.dwg"
                                            , "BD404.dwg"
                                            , "BD405.dwg"
                                            , "BD406.dwg"
                                            , "BDBCBET-EIC.dwg"
                                            , "BDBCBET-EICR.dwg"
                                            , "BDBCBET-EICSa.dwg"
                                            , "BDBCBET-EICSaR.dwg"
                                            , "BDBCBET-EICSm.dwg"
                                            , "BDBCBET-EICSmR.dwg"
                                            , "BDBCBET-EISa.dwg"
                                            , "BDBCBET-EISaR.dwg"
                                            , "BDBCBET-EISm.dwg"
                                            , "BDBCBET-EISmR.dwg"
                                            , "BDBCBET.dwg"
                                            , "BDBCGBET.dwg"
                                            , "BDGPIL.dwg"
                                            , "BDGRA.dwg"
                                            , "BDI0101.dwg"
                                            , "BDI0102.dwg"
                                            , "BDI0103.dwg"
                                            , "BDI0104.dwg"
                                            , "BDI0105.dwg"
                                            , "BDI0106.dwg"
                                            , "BDI0108.dwg"
                                            , "BDI0109.dwg"
                                            , "BDI0110.dwg"
                                            , "BDI0111.dwg"
                                            , "BDI0112.dwg"
                                            , "BDI0113.dwg"
                                            , "BDI0115.dwg"
                                            , "BDI0116.dwg"
                                            , "BDI0117.dwg"
                                            , "BDI0118.dwg"
                                            , "BDI0119.dwg"
                                            , "BDI0120.dwg"
                                            , "BDI0121.dwg"
                                            , "BDI0122.dwg"
                                            , "BDI0123.dwg"
                                            , "BDI0124.dwg"
                                            , "BDI0125.dwg"
                                            , "BDI0126.dwg"
                                            , "BDI0127.dwg"
                                            , "BDI0128.dwg"
                                            , "BDI0129.dwg"
                                            , "BDI0130.dwg"
                                            , "BDI0132.dwg"
                                            , "BDI0133.dwg"
                                            , "BDI0134.dwg"
                                            , "BDI0201.dwg"
                                            , "BDI0202.dwg"
                                            , "BDI0207.dwg"
                                            , "BDI0208.dwg"
                                            , "BDI0209.dwg"
                                            , "BDI0301.dwg"
                                            , "BDI0302.dwg"
                                            , "BDI0303.dwg"
                                            , "BDI0304.dwg"
                                            , "BDI0305.dwg"
                                            , "BDI0306.dwg"
                                            , "BDI0307.dwg"
                                            , "BDI0308.dwg"
                                            , "BDI0309.dwg"
                                            , "BDI0310.dwg"
                                            , "BDI0311.dwg"
                                            , "BDI0312.dwg"
                                            , "BDI0313.dwg"
                                            , "BDI0314.dwg"
                                            , "BDI0315.dwg"
                                            , "BDI0316.dwg"
                                            , "BDI0317.dwg"
                                            , "BDI0318.dwg"
                                            , "BDI0319.dwg"
                                            , "BDI0320.dwg"
                                            , "BDI0321.dwg"
                                            , "BDI0322.dwg"
                                            , "BDI0323.dwg"
                                            , "BDI0402.dwg"
                                            , "BDI0403.dwg"
                                            , "BDI0404.dwg"
                                            , "BDI0405.dwg"
                                            , "BDI0407.dwg"
                                            , "BDI0408.dwg"
                                            , "BDI0135.dwg"
                                            , "BDI0137.dwg"
                                            , "BDI0138.dwg"
                                            , "BDI0139.dwg"
                                            , "BDI0324.dwg"
                                            , "BDI0325.dwg"
                                            , "BDI0326.dwg"
                                            , "BDI0327.dwg"
                                            , "BDIR0101.dwg"
                                            , "BDIR0102.dwg"
                                            , "BDIR0103.dwg"
                                            , "BDIR0104.dwg"
                                            , "BDIR0105.dwg"
                                            , "BDIR0106.dwg"
                                            , "BDIR0107.dwg"
                                            , "BDIR0108.dwg"
                                            , "BDIR0109.dwg"
                                            , "BDIR0110.dwg"
                                            , "BDIR0111.dwg"
                                            , "BDIR0112.dwg"
                                            , "BDIR0113.dwg"
                                            , "BDIR0114.dwg"
                                            , "BDIR0115.dwg"
                                            , "BDIR0116.dwg"
                                            , "BDIR0117.dwg"
                                            , "BDIR0201.dwg"
                                            , "BDIR0202.dwg"
                                            , "BDIR0203.dwg"
                                            , "BDIR0204.dwg"
                                            , "BDIR0205.dwg"
                                            , "BDIR0301.dwg"
                                            , "BDIR0302.dwg"
                                            , "BDIR0303.dwg"
                                            , "BDIR0304.dwg"
                                            , "BDIR0305.dwg"
                                            , "BDIR0306.dwg"
                                            , "BDIR0307.dwg"
                                            , "BDIR0308.dwg"
                                            , "BDIR0309.dwg"
                                            , "BDIR0310.dwg"
                                            , "BDIR0311.dwg"
                                            , "BDIR0312.dwg"
                                            , "BDIR0313.dwg"
                                            , "BDIR0314.dwg"
                                            , "BDIR0315.dwg"
                                            , "BDIR0316.dwg"
                                            , "BDIR0317.dwg"
                                            , "BDIR0318.dwg"
                                            , "BDIR0319.dwg"
                                            , "BDIR0320.dwg"
                                            , "BDIR0341.dwg"
                                            , "BDIR0342.dwg"
                                            , "BDIR0401.dwg"
                                            , "BDIR0402.dwg"
                                            , "BDIR0403.dwg"
                                            , "BDIR0404.dwg"
                                            , "BDIR0405.dwg"
                                            , "BDIR0501.dwg"
                                            , "BDIR0502.dwg"
                                            , "BDIR0503.dwg"
                                            , "BDIR0504.dwg"
                                            , "BDIR0505.dwg"
                                            , "BDIR0506.dwg"
                                            , "BDIR0507.dwg"
                                            , "BDIR0508.dwg"
                                            , "BDIR0509.dwg"
                                            , "BDIR0510.dwg"
                                            , "BDIR0511.dwg"
                                            , "BDIR0512.dwg"
                                            , "BDIR0513.dwg"
                                            , "BDIR0514.dwg"
                                            , "BDIR0515.dwg"
                                            , "BDIR0516.dwg"
                                            , "BDIR0517.dwg"
                                            , "BDISO-E001.dwg"
                                            , "BDISO-E002.dwg"
                                            , "BDISO-E003.dwg"
                                            , "BDISO-E004.dwg"
                                            , "BDISO-E005.dwg"
                                            , "BDISO-E006.dwg"
                                            , "BDISO-E007.dwg"
                                            , "BDISO-E008.dwg"
                                            , "BDISO-E009.dwg"
                                            , "BDISO-E010.dwg"
                                            , "BDISO-E011.dwg"
                                            , "BDISO-E012.dwg"
                                            , "BDISO-E013.dwg"
                                            , "BDISO-E014.dwg"
                                            , "BDISO-E015.dwg"
                                            , "BDISO-E016.dwg"
                                            , "BDISO-E017.dwg"
                                            , "BDISO-E018.dwg"
                                            , "BDISO-E019.dwg"
                                            , "BDISO-E020.dwg"
                                            , "BDISO-E022.dwg"
                                            , "BDISO-E023.dwg"
                                            , "BDISO-E024.dwg"
                                            , "BDISO-E027.dwg"
                                            , "BDISO-E028.dwg"
                                            , "BDISO-E029.dwg"
                                            , "BDISO-E031.dwg"
                                            , "BDISO-E032.dwg"
                                            , "BDISO-E033.dwg"
                                            , "BDISO-E034.dwg"
                                            , "BDISO-E035.dwg"
                                            , "BDISO-E036.dwg"
                                            , "BDISO-E037.dwg"
                                            , "BDISO-E038.dwg"
                                            , "BDISO-E039.dwg"
                                            , "BDISO-E040.dwg"
                                            , "BDISO-E041.dwg"
                                            , "BDISO-E042.dwg"
                                            , "BDISO-E043.dwg"
                                            , "BDISO-E044.dwg"
                                            , "BDISO-E045.dwg"
                                            , "BDISO-E046.dwg"
                                            , "BDISO-E047.dwg"
                                            , "BDISO-E048.dwg"
                                            , "BDISO-E049.dwg"
                                            , "BDISO-E050.dwg"
                                            , "BDISO-E051.dwg"
                                            , "BDISO-E052.dwg"
                                            , "BDISO-E053.dwg"
                                            , "BDISO-E054.dwg"
                                            , "BDISO-E055.dwg"
                                            , "BDISO-E056.dwg"
                                            , "BDISO-E057.dwg"
                                            , "BDISO-E058.dwg"
                                            , "BDISO-E059.dwg"
                                            , "BDISO-F001.dwg"
                                            , "BDISO-F002.dwg"
                                            , "BDISO-F003.dwg"
                                            , "BDISO-F004.dwg"
                                            , "BDISO-F005.dwg"
                                            , "BDISO-F006.dwg"
                                            , "BDISO-F008.dwg"
                                            , "BDISO-F009.dwg"
                                            , "BDISO-F010.dwg"
                                            , "BDISO-F011.dwg"
                                            , "BDISO-F012.dwg"
                                            , "BDISO-F013.dwg"
                                            , "BDISO-F014.dwg"
                                            , "BDISO-F015.dwg"
                                            , "BDISO-F016.dwg"
                                            , "BDISO-M001.dwg"
                                            , "BDISO-M002.dwg"
                                            , "BDISO-M003.dwg"
                                            , "BDISO-M004.dwg"
                                            , "BDISO-M005.dwg"
                                            , "BDISO-M006.dwg"
                                            , "BDISO-M007.dwg"
                                            , "BDISO-M008.dwg"
                                            , "BDISO-M009.dwg"
                                            , "BDISO-M010.dwg"
                                            , "BDISO-M011.dwg"
                                            , "BDISO-M012.dwg"
                                            , "BDISO-M013.dwg"
                                            , "BDISO-M014.dwg"
                                            , "BDISO-M015.dwg"
                                            , "BDISO-M016.dwg"
                                            , "BDISO-M017.dwg"
                                            , "BDISO-M018.dwg"
                                            , "BDISO-M019.dwg"
                                            , "BDISO-M020.dwg"
                                            , "BDISO-M021.dwg"
                                            , "BDISO-M022.dwg"
                                            , "BDISO-M023.dwg"
                                            , "BDISO-M024.dwg"
                                            , "BDISO-M025.dwg"
                                            , "BDISO-M026.dwg"
                                            , "BDISO-M027.dwg"
                                            , "BDISO-M028.dwg"
                                            , "BDISO-M029.dwg"
                                            , "BDISO-M030.dwg"
                                            , "BDISO-M031.dwg"
                                            , "BDISO-M032.dwg"
                                            , "BDISO-M033.dwg"
                                            , "BDISO-M034.dwg"
                                            , "BDISO-M035.dwg"
                                            , "BDISO-M036.dwg"
                                            , "BDISO-M037.dwg"
                                            , "BDISO-M038.dwg"
                                            , "BDISO-M039.dwg"
                                            , "BDISO-M040.dwg"
                                            , "BDISO-M041.dwg"
                                            , "BDISO-M042.dwg"
                                            , "BDISO-M043.dwg"
                                            , "BDISO-M044.dwg"
                                            , "BDISO-M045.dwg"
                                            , "BDISO-M046.dwg"
                                            , "BDISO-M047.dwg"
                                            , "BDISO-M048.dwg"
                                            , "BDISO-M049.dwg"
                                            , "BDISO-P001.dwg"
                                            , "BDISO-P002.dwg"
                                            , "BDISO-P003.dwg"
                                            , "BDISO-P004.dwg"
                                            , "BDISO-P005.dwg"
                                            , "BDISO-P006.dwg"
                                            , "BDISO-P007.dwg"
                                            , "BDISO-P008.dwg"
                                            , "BDISO-P009.dwg"
                                            , "BDISO-P010.dwg"
                                            , "BDISO-P011.dwg"
                                            , "BDISO-P012.dwg"
                                            , "BDISO-P013.dwg"
                                            , "BDISO-P014.dwg"
                                            , "BDISO-P015.dwg"
                                            , "BDISO-P016.dwg"
                                            , "BDISO-P017.dwg"
                                            , "BDISO-P018.dwg"
                                            , "BDISO-P019.dwg"
                                            , "BDISO-P020.dwg"
                                            , "BDISO-P021.dwg"
                                            , "BDISO-P022.dwg"
                                            , "BDISO-P023.dwg"
                                            , "BDISO-P024.dwg"
                                            , "BDISO-P025.dwg"
                                            , "BDISO-P026.dwg"
                                            , "BDISO-P027.dwg"
                                            , "BDISO-P028.dwg"
                                            , "BDISO-P029.dwg"
                                            , "BDISO-P030.dwg"
                                            , "BDISO-P031.dwg"
                                            , "BDISO-P032.dwg"
                                            , "BDISO-P033.dwg"
                                            , "BDISO-P034.dwg"
                                            , "BDISO-P035.dwg"
                                            , "BDISO-P036.dwg"
                                            , "BDISO-P037.dwg"
                                            , "BDISO-P038.dwg"
                                            , "BDISO-P039.dwg"
                                            , "BDISO-W001.dwg"
                                            , "BDISO-W002.dwg"
                                            , "BDISO-W003.dwg"
                                            , "BDISO-W004.dwg"
                                            , "BDISO-W005.dwg"
                                            , "BDISO-W006.dwg"
                                            , "BDISO-W007.dwg"
                                            , "BDISO-W008.dwg"
                                            , "BDISO-W009.dwg"
                                            , "BDISO-W010.dwg"
                                            , "BDISO-W011.dwg"
                                            , "BDISO-W012.dwg"
                                            , "BDISO-W013.dwg"
                                            , "BDISO-W014.dwg"
                                            , "BDISO-W015.dwg"
                                            , "BDISO-W016.dwg"
                                            , "BDISO-W017.dwg"
                                            , "BDISO-W018.dwg"
                                            , "BDISO-W019.dwg"
                                            , "BDISO-W020.dwg"
                                            , "BDISO-W021.dwg"
                                            , "BDISO-W022.dwg"
                                            , "BDISO-W023.dwg"
                                            , "BDISO-W024.dwg"
                                            , "BDISO-W025.dwg"
                                            , "BDISO-W026.dwg"
                                            , "BDISO-W027.dwg"
                                            , "BDISO-W028.dwg"
                                            , "BDISO-W029.dwg"
                                            , "BDISO-W030.dwg"
                                            , "BDISO-W031.dwg"
                                            , "BDISO-W032.dwg"
                                            , "BDISO-W033.dwg"
                                            , "BDISO-W034.dwg"
                                            , "BDISO-W035.dwg"
                                            , "BDISO-W036.dwg"
                                            , "BDISO-W037.dwg"
                                            , "BDISO-W038.dwg"
                                            , "BDISO-W039.dwg"
                                            , "BDISO-W040.dwg"
                                            , "BDRPIL.dwg"
                                            , "BDSAM-001.dwg"
                                            , "BDSAM-002.dwg"
                                            , "BDSAM-003.dwg"
                                            , "BDSAM-004.dwg"
                                            , "BDSAM-005.dwg"
                                            , "BDSAM-006.dwg"
                                            , "BDSAM-007.dwg"
                                            , "BDSAM-008.dwg"
                                            , "BDSAM-009.dwg"
                                            , "BDSAM-010.dwg"
                                            , "BDSAM-011.dwg"
                                            , "BDSAM-012.dwg"
                                            , "BDSAM-013.dwg"
                                            , "BDSAM-014.dwg"
                                            , "BDSAM-015.dwg"
                                            , "BDSAM-016.dwg"
                                            , "BDSAM-017.dwg"
                                            , "BDSAM-100.dwg"
                                            , "BDSAM-101.dwg"
                                            , "BDSAM-102.dwg"
                                            , "BDSAM-103.dwg"
                                            , "BDSAM-104.dwg"
                                            , "BDSAM-105.dwg"
                                            , "BDSAM-106.dwg"
                                            , "BDSAM-107.dwg"
                                            , "BDSAM-108.dwg"
                                            , "BDSAM-109.dwg"
                                            , "BDSAM-110.dwg"
                                            , "BDSAM-111.dwg"
                                            , "BDSAM-112.dwg"
                                            , "BDSAM-113.dwg"
                                            , "BDSAM-114.dwg"
                                            , "BDSAM-115.dwg"
                                            , "BDSAM-116.dwg"
                                            , "BDSAM-117.dwg"
                                            , "BDSAM-118.dwg"
                                            , "BDSAM-119.dwg"
                                            , "BDSAM-120.dwg"
                                            , "BDSAM-121.dwg"
                                            , "BDSAM-122.dwg"
                                            , "BDSAM-123.dwg"
                                            , "BDSAM-124.dwg"
                                            , "BDSAM-125.dwg"
                                            , "BDSAM-126.dwg"
                                            , "BDSAM-127.dwg"
                                            , "BDSAM-128.dwg"
                                            , "BDSAM-129.dwg"
                                            , "BDSAM-201.dwg"
                                            , "BDSAM-202.dwg"
                                            , "BDSAM-203.dwg"
                                            , "BDSAM-204.dwg"
                                            , "BDSAM-205.dwg"
                                            , "BDSAM-206.dwg"
                                            , "BDSAM-207.dwg"
                                            , "BDSAM-208.dwg"
                                            , "BDSAM-209.dwg"
                                            , "BDSAM-210.dwg"
                                            , "BDSAM-211.dwg"
                                            , "BDSAM-212.dwg"
                                            , "BDSAM-213.dwg"
                                            , "BDSAM-214.dwg"
                                            , "BDSAM-215.dwg"
                                            , "BDSAM-216.dwg"
                                            , "BDSAM-217.dwg"
                                            , "BDSAM-218.dwg"
                                            , "BDSAM-219.dwg"
                                            , "BDSAM-220.dwg"
                                            , "BDSAM-221.dwg"
                                            , "BDSAM-222.dwg"
                                            , "BDSAM-223.dwg"
                                            , "BDSAM-224.dwg"
                                            , "BDSAM-225.dwg"
                                            , "BDSAM-226.dwg"
                                            , "BDSAM-227.dwg"
                                            , "BDSAM-228.dwg"
                                            , "BDSAM-229.dwg"
                                            , "BDSAM-230.dwg"
                                            , "BDSAM-231.dwg"
                                            , "BDSAM-232.dwg"
                                            , "BDSAM-233.dwg"
                                            , "BDSAM-234.dwg"
                                            , "BDSAM-235.dwg"
                                            , "BDSAM-236.dwg"
                                            , "BDSAM-237.dwg"
                                            , "BDSAM-238.dwg"
                                            , "BDSAM-239.dwg"
                                            , "BDSAM-240.dwg"
                                            , "BDSAM-241.dwg"
                                            , "BDSAM-242.dwg"
                                            , "BDSAM-243.dwg"
                                            , "BDSAM-244.dwg"
                                            , "BDSAM-245.dwg"
                                            , "BDSAM-246.dwg"
                                            , "BDSAM-247.dwg"
                                            , "BDSAM-248.dwg"
                                            , "BDSAM-249.dwg"
                                            , "BDSAM-250.dwg"
                                            , "BDSAM-251.dwg"
                                            , "BDSAM-252.dwg"
                                            , "BDSAM-253.dwg"
                                            , "BDSAM-254.dwg"
                                            , "BDSAM-255.dwg"
                                            , "BDSAM-256.dwg"
                                            , "BDSAM-257.dwg"
                                            , "BDSAM-258.dwg"
                                            , "BDSAM-259.dwg"
                                            , "BDSAM-260.dwg"
                                            , "BDSAM-301.dwg"
                                            , "BDSAM-302.dwg"
                                            , "BDSAM-303.dwg"
                                            , "BDSAM-304.dwg"
                                            , "BDSAM-305.dwg"
                                            , "BDSAM-306.dwg"
                                            , "BDSAM-307.dwg"
                                            , "BDSAM-308.dwg"
                                            , "BDSAM-309.dwg"
                                            , "BDSAM-310.dwg"
                                            , "BDSAM-311.dwg"
                                            , "BDSAM-312.dwg"
                                            , "BDSAM-313.dwg"
                                            , "BDSAM-314.dwg"
                                            , "BDSAM-315.dwg"
                                            , "BDSAM-316.dwg"
                                            , "BDSAM-317.dwg"
                                            , "BDSAM-318.dwg"
                                            , "BDSAM-319.dwg"
                                            , "BDSAM-320.dwg"
                                            , "BDSAM-321.dwg"
                                            , "BDSAM-322.dwg"
                                            , "BDSAM-323.dwg"
                                            , "BDSAM-324.dwg"
                                            , "BDSAM-325.dwg"
                                            , "BDSAM-326.dwg"
                                            , "BDSAM-327.dwg"
                                            , "BDSAM-328.dwg"
                                            , "BDSAM-329.dwg"
                                            , "BDSAM-330.dwg"
                                            , "BDSAM-401.dwg"
                                            , "BDSAM-402.dwg"
                                            , "BDSAM-403.dwg"
                                            , "BDSAM-404.dwg"
                                            , "BDSAM-405.dwg"
                                            , "BDSAM-406.dwg"
                                            , "BDSAM-407.dwg"
                                            , "BDSAM-408.dwg"
                                            , "BDSAM-409.dwg"
                                            , "BDSAM-601.dwg"
                                            , "BDSAM-602.dwg"
                                            , "BDSAM-603.dwg"
                                            , "BDSAM-604.dwg"
                                            , "BDSAM-605.dwg"
                                            , "BDSAM-606.dwg"
                                            , "BDSAM-607.dwg"
                                            , "BDSAM-608.dwg"
                                            , "BDSAM-609.dwg"
                                            , "BDSAM-610.dwg"
                                            , "BDSAM-GHS1.dwg"
                                            , "BDSAM-GHS2.dwg"
                                            , "BDSAM-GHS3.dwg"
                                            , "BDSAM-GHS4.dwg"
                                            , "BDSAM-GHS5.dwg"
                                            , "BDSAM-GHS6.dwg"
                                            , "BDSAM-GHS7.dwg"
                                            , "BDSAM-GHS8.dwg"
                                            , "BDSAM-GHS9.dwg"
                                            , "BDURCIR.dwg"
                                            , "BDURREC.dwg"
                                            , "BDUS001A.dwg"
                                            , "BDUS001P.dwg"
                                            , "BDUS001S.dwg"
                                            , "BDUS002.dwg"
                                            , "BDUS003.dwg"
                                            , "BDUS004.dwg"
                                            , "BDUS005.dwg"
                                            , "BDUS006.dwg"
                                            , "BDUS006U.dwg"
                                            , "BDUS007.dwg"
                                            , "BDUS008.dwg"
                                            , "BDUS009.dwg"
                                            , "BDUS010.dwg"
                                            , "BDUS015.dwg"
                                            , "BDUS016.dwg"
                                            , "BDUS017.dwg"
                                            , "BDUS018.dwg"
                                            , "CD1100.dwg"
                                            , "CD1200.dwg"
                                            , "CD1300.dwg"
                                            , "CD1400.dwg"
                                            , "CD150.dwg"
                                            , "CDN1.dwg"
                                            , "CDN2.dwg"
                                            , "CDN3.dwg"
                                            , "CDN4.dwg"
                                            , "CDN5.dwg"
                                            , "CDN6.dwg"
                                            , "CDRHA11.dwg"
                                            , "CDRHA12.dwg"
                                            , "CDRHA13.dwg"
                                            , "CDRHA3.dwg"
                                            , "CDRHA4.dwg"
                                            , "HDBrandLine.dwg"
                                            , "dotline.dwg"
                                            , "NP.dwg"
                                            , "RAM10212.dwg"
                                            , "RAM10212A3.dwg"
                                            , "REF1.dwg"
                                            , "REF2.dwg"
                                            , "REF3.dwg"
                                            , "REF4.dwg"
                                            , "REF5.dwg"
                                            , "REF6.dwg"
                                            , "REF7.dwg"
                                            , "revpil.dwg"
                                            , "SR1100.dwg"
                                            , "SR1150.dwg"
                                            , "SR1200.dwg"
                                            , "SR1250.dwg"
                                            , "SR1300.dwg"
                                            , "SR1400.dwg"
                                            , "SR1XX.dwg"
                                            , "TUL10212.dwg"
                                            , "TUL10212A3.dwg"
                                            , "BD2021.dwg"
                                            , "BD2022.dwg"
                                            , "BD264.dwg"
                                            , "BD266.dwg"
                                            , "BDURCIRV3.dwg"
                                            , "BDURRECV3.dwg"
                                            , "BDUS002.dwg"
                                            , "BDUS002V3.dwg"
                                            , "BDUS003V3.dwg"
                                            , "BDUS004V3.dwg"
                                            , "BDUS005V3.dwg"
                                            , "BDUS006UV3.dwg"
                                            , "BDUS006V3.dwg"
                                            , "BDUS007.dwg"
                                            , "BDUS007V3.dwg"
                                            , "BDUS008.dwg"
                                            , "BDUS008V3.dwg"
                                            , "BDUS009.dwg"
                                            , "BDUS009V3.dwg"
                                            , "BDUS010.dwg"
                                            , "BDUS010V3.dwg"
                                            , "BDUS015V3.dwg"
                                            , "BDUS016.dwg"
                                            , "BDUS016V3.dwg"
                                            , "BDUS017V3.dwg"
                                            , "BDUS018V3.dwg"
                                            , "BDIR0118.dwg"
                                            , "BDIR01221.dwg"
                                            , "BDIR01222.dwg"
                                            , "BDIR0321.dwg"
                                            , "BDIR0322.dwg"
                                            , "BDIR0323.dwg"
                                            , "BDIR0324.dwg"
                                            , "BDIR0325.dwg"
                                            , "BDIR0326.dwg"
                                            , "BDIR0403.dwg"
                                            , "BDIR0406.dwg"
                                            , "BDIR0407.dwg"
                                            , "BDIR0408.dwg"
                                            , "BDUS0050.dwg"
                                            , "BDGAS2001.dwg"
                                            , "BDGAS2002.dwg"
                                            , "BDGAS2003.dwg"
                                            , "BDGAS2004.dwg"
                                            , "BDGAS2005.dwg"
                                            , "BDGAS2006.dwg"
                                            , "BDGAS2007.dwg"
                                            , "BDGAS2008.dwg"
                                            , "BD646-0501.dwg"
                                            , "BD646-0501G.dwg"
                                            , "BD646-0502.dwg"
                                            , "BD646-0502G.dwg"
                                            , "BD646-0503.dwg"
                                            , "BD646-0504.dwg"
                                            , "BDUS0051.dwg"
                                            , "BDUS0052.dwg"
                                            , "BD646-0503U.dwg"
                                            };

                // PrintStyleFolder is also reset to an empty list here. The two .ctb loops near
                // the end copy into as many folders as are added to this list after this line.
                // When none are added, both loops copy nothing and the .ctb files stay only in the
                // data folder.
                Vars.PrintStyleFolder = new System.Collections.Generic.List<string>();
                System.Reflection.Assembly _assembly;
                // The executing assembly is the source of every embedded resource read in this
                // method. It is fetched once and passed to each readRes and readResDest call,
                // including those in every version branch.
                _assembly = System.Reflection.Assembly.GetExecutingAssembly();
                // acadlist collects one "$"-joined line per selected entry and is written to the
                // .in file after the loop. Because checkedIndex holds only 0, it always ends up
                // with exactly one line.
                System.Collections.ArrayList acadlist = new System.Collections.ArrayList();
                // z counts the files handled so far and starts at 1, so the first file already
                // shows a non-zero share. As an example with 400 names, the bar reads 1 / 400 *
                // 100 = 0.25 after the first file, 200 / 400 * 100 = 50 after the 200th, and 400 /
                // 400 * 100 = 100 after the last.
                int z = 1;
                // readRes runs once per list entry, in list order. A name that occurs twice in the
                // list is therefore handled twice and also counts twice toward the progress total.
                // Files.Length includes every such repeat, so the bar still ends at 100.
                foreach (string fileName in Files)
                {
                    // The extraction for a file happens before its progress message and log line
                    // are issued. Any status text naming a file therefore refers to one that has
                    // already been written into the data folder.
                    readRes(fileName, Vars.IxdeRopath, _assembly);
                    // fileName is a fresh variable on each iteration (C# 5 foreach rules), so each
                    // thread shows its own file name. These threads are never joined, so label
                    // updates can arrive out of order and the loop never waits for them.
                    thread = new Thread(() => UpdateProgress(progresslbl, "Kopiera filer: " + fileName + "..."));
                    thread.Start();
                    BrameTro.Class.LogBL.WriteLog("Kopiera filer: " + Vars.IxdeRopath + @"\" + fileName + "...");
                    // The (double) cast makes the division fractional. Without it, z /
                    // Files.Length is integer division: with 400 names it gives 0 for z = 1 to 399
                    // and 1 only for the last file, so the bar would stay empty until the very
                    // end.
                    thread = new Thread(() => SetProgressBarValue(progressbar, (double)z / Files.Length * 100.00));
                    thread.Start();
                    z += 1;
                }
                // The file named in this status text is not written here. It is copied later, in
                // the copySetup step inside the per-entry loop.
                thread = new Thread(() => UpdateProgress(progresslbl, "Kopiera filer: BrameTro.exe..."));
                thread.Start();

                foreach (int itemChecked in Vars.checkedIndex)
                {
                    string[] ac = (string[])Vars.acadList[itemChecked];
                    // Each line has the form field1$field0$field2, taken from the entry's string
                    // array. For an entry {"A", "C:\CAD", "key"} the line reads C:\CAD$A$key. The
                    // fields are joined as they are, with no escaping or trimming.
                    acadlist.Add(ac[1] + "$" + ac[0] + "$" + ac[2]);
                }

                // alertStart and alertEnd wrap a file path into one Lisp form. Each generated
                // loader writes alertStart, then the path of the missing file, then alertEnd,
                // which gives a complete (alert (strcat ...)) call. The \n sequences are C#
                // escapes, so real line breaks end up inside the Lisp string literals. alertEnd
                // finishes with three closing parentheses: one for strcat, one for alert, and one
                // for the (progn that each loader opens just before its alert.
                string alertStart = "(alert (strcat \"IxdeRo BRAND har sluta fungera korrekt\" \"\n\n";
                string alertEnd = " fil är raderad.\" \"\n\nInstrukuktion för att reparera IxdeRo BRAND installationen.\" \"\n\nSäng IxdeRo BRAND och CAD program.\" \"\nStarta IxdeRo BRAND Verktyg.\" \"\nReparationsprocessen kommer att startas automatiskt.\")))";

                foreach (int itemChecked in Vars.checkedIndex)
                {
                    string[] ac = (string[])Vars.acadList[itemChecked];
                    // doInstall receives the install folder and the raw, not lowercased, third
                    // field. It runs before any branch, so its effects precede all of the file
                    // work for this entry.
                    regfun.doInstall(ac[1], ac[2]);
                    // startupLisp stays empty unless a branch assigns it. In the "autocad" branch,
                    // a key with none of the known release tags therefore leaves it empty. No
                    // version binaries are extracted in that case, and the start-up path built
                    // below then points at the Support folder itself rather than at a file.
                    string startupLisp = string.Empty;
                    LogBL.WriteLog("Search Path added ");

                    // Every branch test below is a substring test on this lowercased key. More
                    // specific tags must therefore be tested before the tags they contain: a key
                    // with "r20.1" also contains "r20", and "r23.1" also contains "r23".
                    string cadKey = ac[2].ToLower();
                    // A key under wow6432node is the 32-bit registry view, so such a key selects
                    // the 32-bit resources even on a 64-bit system. For example, a 64-bit OS with
                    // a key containing wow6432node gives bits "32", uiSource brandui.exe and
                    // iutilitySource iutility.dll. Without wow6432node the same OS gives "64",
                    // branduix64.exe and iutilityx64.dll.
                    bool is64 = Vars.Is64BitOperatingSystem && !cadKey.Contains("wow6432node");
                    string bits = is64 ? "64" : "32";
                    string uiSource = is64 ? "branduix64.exe" : "brandui.exe";
                    string iutilitySource = is64 ? "iutilityx64.dll" : "iutility.dll";
                    // cadPath is the install folder with every backslash doubled, so it can sit
                    // inside a Lisp string literal, where \\ reads back as one backslash; C:\CAD
                    // becomes C:\\CAD. It is joined directly with names such as brandui.exe. The
                    // resulting Lisp path therefore has a separator before the file name only when
                    // the install folder string ends with one.
                    string cadPath = ac[1].Replace("\\", "\\\\");

                    // The branches are tested in the order autocad, zwcad, bricscad, progecad, so
                    // a key containing more than one of these names takes the first match. A key
                    // containing none skips all branch work and goes straight to the shared steps
                    // after the chain. Those steps then run with IxdeRopath possibly lacking its
                    // trailing backslash, and with no start-up file touched.
                    if (cadKey.Contains("autocad"))
                    {
                        LogBL.WriteLog("autocad ");
                        // isProgeCAD is an instance field set in every branch. After the loop it
                        // reflects the branch of the last entry handled, and a key that matches no
                        // branch leaves it unchanged.
                        isProgeCAD = false;
                        // This release uses readRes with a folder, so the binaries are written
                        // under their resource names. On a 64-bit key these are branduix64.exe and
                        // iutilityx64.dll, and the rename step after the branch chain turns them
                        // into brandui.exe and iutility.dll.
                        if (cadKey.Contains("r18.2"))
                        {
                            LogBL.WriteLog("r18.2 ");
                            startupLisp = "acad2012doc.lsp";
                            readRes(Vars.brandfilename + bits + ".arx", Vars.IxdeRopath, _assembly);
                            LogBL.WriteLog(Vars.brandfilename + bits + ".arx copied to " + Vars.IxdeRopath);
                            readRes(uiSource, Vars.IxdeRopath, _assembly);
                            LogBL.WriteLog(uiSource + " copied to " + Vars.IxdeRopath);
                            readRes(iutilitySource, Vars.IxdeRopath, _assembly);
                            LogBL.WriteLog(iutilitySource + " copied to " + Vars.IxdeRopath);
                        }
                        else if (cadKey.Contains("r19.0") || cadKey.Contains("r19.1"))
                        {
                            startupLisp = cadKey.Contains("r19.0") ? "acad2013.lsp" : "acad2014.lsp";
                            readResDest(Vars.brandfilename + bits + ".arx", Vars.IxdeRopath + "\\" + Vars.brandfilename + bits + ".arx", _assembly);
                            LogBL.WriteLog(Vars.brandfilename + bits + ".arx copied to " + Vars.IxdeRopath);
                            readResDest(uiSource, Vars.IxdeRopath + "\\brandui.exe", _assembly);
                            LogBL.WriteLog(uiSource + " copied to " + Vars.IxdeRopath);
                            readResDest(iutilitySource, Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            LogBL.WriteLog(iutilitySource + " copied to " + Vars.IxdeRopath);
                        }
                        else if (cadKey.Contains("r20") || cadKey.Contains("r21"))
                        {
                            // The order of tests matters because "r20.1" also contains "r20". The
                            // mapping is: r20.1 gives acad2016.lsp, any r21 key gives
                            // acad2017.lsp, and any other r20 key gives acad2015.lsp.
                            if (cadKey.Contains("r20.1")) startupLisp = "acad2016.lsp";
                            else if (cadKey.Contains("r21")) startupLisp = "acad2017.lsp";
                            else if (cadKey.Contains("r20")) startupLisp = "acad2015.lsp";
                            // Under r21, the arx and iutility come from readResDestAC2017 and the
                            // arx uses the Vars.vvsfilename prefix. Other r20 keys use
                            // readResDestAC2015 and the Vars.brandfilename prefix. In both cases
                            // the UI executable comes from readResDestAC2015 and is written as
                            // brandui.exe.
                            if (cadKey.Contains("r21"))
                            {
                                readResDestAC2017(Vars.vvsfilename + bits + ".arx", Vars.IxdeRopath + "\\" + Vars.vvsfilename + bits + ".arx", _assembly);
                                readResDestAC2017(iutilitySource, Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            }
                            else
                            {
                                readResDestAC2015(Vars.brandfilename + bits + ".arx", Vars.IxdeRopath + "\\" + Vars.brandfilename + bits + ".arx", _assembly);
                                readResDestAC2015(iutilitySource, Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            }
                            LogBL.WriteLog(Vars.brandfilename + bits + ".arx copied to " + Vars.IxdeRopath);
                            readResDestAC2015(uiSource, Vars.IxdeRopath + "\\brandui.exe", _assembly);
                            LogBL.WriteLog(uiSource + " copied to " + Vars.IxdeRopath);
                            LogBL.WriteLog(iutilitySource + " copied to " + Vars.IxdeRopath);
                        }
                        else if (cadKey.Contains("r22"))
                        {
                            // r22 takes its arx and iutility from the AC2018 variant and its UI
                            // executable from the AC2015 variant. All three go to fixed target
                            // names in the data folder.
                            startupLisp = "acad2018.lsp";
                            readResDestAC2018(Vars.vvsfilename + bits + ".arx", Vars.IxdeRopath + "\\" + Vars.vvsfilename + bits + ".arx", _assembly);
                            readResDestAC2018(iutilitySource, Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            LogBL.WriteLog("Copied " + Vars.IxdeRopath + "\\" + Vars.vvsfilename + bits + ".arx");
                            LogBL.WriteLog(Vars.brandfilename + bits + ".arx copied to " + Vars.IxdeRopath);
                            readResDestAC2015(uiSource, Vars.IxdeRopath + "\\brandui.exe", _assembly);
                            LogBL.WriteLog(uiSource + " copied to " + Vars.IxdeRopath);
                            LogBL.WriteLog(iutilitySource + " copied to " + Vars.IxdeRopath);
                        }
                        else if (cadKey.Contains("r23"))
                        {
                            // Only r23.1 edits acad.exe.config; a plain r23 key gets acad2019.lsp
                            // and leaves that file alone. The config is read from the install
                            // folder. A missing or malformed file makes Load throw into the outer
                            // catch, so the method returns false before any start-up file is
                            // touched.
                            if (cadKey.Contains("r23.1"))
                            {
                                startupLisp = "acad2020.lsp";
                                FileInfo acadConfig = new FileInfo(ac[1] + "\\acad.exe.config");
                                XmlDocument acadConfigDoc = new XmlDocument();
                                acadConfigDoc.Load(acadConfig.FullName);
                                // GetElementsByTagName searches the whole document. Only the first
                                // startup element it finds is examined, and only that one is
                                // removed.
                                XmlNodeList startupNodes = acadConfigDoc.GetElementsByTagName("startup");
                                // rewriteStartup becomes true in four cases: there is no startup
                                // element; its useLegacyV2RuntimeActivationPolicy attribute exists
                                // with a value other than true; its first child is absent or is
                                // not supportedRuntime; or a version attribute on the startup
                                // element exists with a value other than v4.0. A missing policy
                                // attribute on its own does not trigger a rewrite.
                                bool rewriteStartup = false;
                                if (startupNodes.Count != 0)
                                {
                                    XmlAttribute legacyPolicy = startupNodes[0].Attributes["useLegacyV2RuntimeActivationPolicy"];
                                    // The comparison is case-insensitive, so True or TRUE counts
                                    // as true and leaves the element in place.
                                    if (legacyPolicy != null && legacyPolicy.Value.ToLower() != "true")
                                        rewriteStartup = true;
                                    // ChildNodes[0] yields null rather than throwing when startup
                                    // has no children. An empty startup element therefore falls to
                                    // the else branch and is rewritten.
                                    if (startupNodes[0].ChildNodes[0] != null && startupNodes[0].ChildNodes[0].Name.ToLower() == "supportedruntime")
                                    {
                                        XmlAttribute runtimeVersion = startupNodes[0].Attributes["version"];
                                        if (runtimeVersion != null && runtimeVersion.Value.ToLower() != "v4.0")
                                            rewriteStartup = true;
                                    }
                                    else
                                    {
                                        rewriteStartup = true;
                                    }
                                    // The old element is removed from the first configuration
                                    // element. If the startup element sits anywhere else,
                                    // RemoveChild throws ArgumentException because the node is not
                                    // a child of that configuration node. The outer catch then
                                    // returns false.
                                    if (rewriteStartup)
                                        acadConfigDoc.GetElementsByTagName("configuration")[0].RemoveChild(startupNodes[0]);
                                }
                                else
                                {
                                    rewriteStartup = true;
                                }
                                if (rewriteStartup)
                                {
                                    XmlNode configurationNode = acadConfigDoc.GetElementsByTagName("configuration")[0];
                                    // Setting InnerXml reparses the whole content, so the new
                                    // startup element becomes the first child of configuration,
                                    // ahead of everything already there. For example,
                                    // <configuration><runtime/></configuration> becomes
                                    // <configuration><startup
                                    // useLegacyV2RuntimeActivationPolicy="true"><supportedRuntime
                                    // version="v4.0"/></startup><runtime/></configuration>.
                                    configurationNode.InnerXml = "<startup useLegacyV2RuntimeActivationPolicy=\"true\"><supportedRuntime version=\"v4.0\"/></startup>" + configurationNode.InnerXml;
                                    // The file is saved only when something was rewritten. A
                                    // config that already passes the checks is left untouched on
                                    // disk.
                                    acadConfigDoc.Save(acadConfig.FullName);
                                }
                            }
                            else
                            {
                                startupLisp = "acad2019.lsp";
                            }
                            // The AC2020 variant is used only for a 64-bit r23.1 key. A 32-bit
                            // r23.1 key and every plain r23 key use the AC2019 variant. In all
                            // cases the targets are fixed names in the data folder.
                            if (is64 && cadKey.Contains("r23.1"))
                            {
                                readResDestAC2020(Vars.vvsfilename + bits + ".arx", Vars.IxdeRopath + "\\" + Vars.vvsfilename + bits + ".arx", _assembly);
                                readResDestAC2020(iutilitySource, Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            }
                            else
                            {
                                readResDestAC2019(Vars.vvsfilename + bits + ".arx", Vars.IxdeRopath + "\\" + Vars.vvsfilename + bits + ".arx", _assembly);
                                readResDestAC2019(iutilitySource, Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            }
                            LogBL.WriteLog("Copied " + Vars.IxdeRopath + "\\" + Vars.vvsfilename + bits + ".arx");
                            LogBL.WriteLog(Vars.brandfilename + bits + ".arx copied to " + Vars.IxdeRopath);
                            readResDestAC2015(uiSource, Vars.IxdeRopath + "\\brandui.exe", _assembly);
                            LogBL.WriteLog(uiSource + " copied to " + Vars.IxdeRopath);
                            LogBL.WriteLog(iutilitySource + " copied to " + Vars.IxdeRopath);
                        }
                        else if (cadKey.Contains("r24"))
                        {
                            // Unlike the other releases, r24 extracts only 64-bit binaries
                            // whatever is64 says: the arx name is fixed to "64.arx" and the UI
                            // source to branduix64.exe. The start-up mapping is r24.1 to
                            // acad2022.lsp, r24.2 to acad2023.lsp, r24.3 to acad2024.lsp, and any
                            // other r24 key to acad2021.lsp.
                            if (cadKey.Contains("r24.1")) startupLisp = "acad2022.lsp";
                            else if (cadKey.Contains("r24.2")) startupLisp = "acad2023.lsp";
                            else if (cadKey.Contains("r24.3")) startupLisp = "acad2024.lsp";
                            else startupLisp = "acad2021.lsp";

                            // The acad.exe.config check here is the same as in the r23.1 branch,
                            // but it runs for every r24 key. A missing or malformed config ends
                            // the repair through the outer catch in the same way.
                            FileInfo acadConfig = new FileInfo(ac[1] + "\\acad.exe.config");
                            XmlDocument acadConfigDoc = new XmlDocument();
                            acadConfigDoc.Load(acadConfig.FullName);
                            XmlNodeList startupNodes = acadConfigDoc.GetElementsByTagName("startup");
                            bool rewriteStartup = false;
                            if (startupNodes.Count != 0)
                            {
                                XmlAttribute legacyPolicy = startupNodes[0].Attributes["useLegacyV2RuntimeActivationPolicy"];
                                if (legacyPolicy != null && legacyPolicy.Value.ToLower() != "true")
                                    rewriteStartup = true;
                                if (startupNodes[0].ChildNodes[0] != null && startupNodes[0].ChildNodes[0].Name.ToLower() == "supportedruntime")
                                {
                                    XmlAttribute runtimeVersion = startupNodes[0].Attributes["version"];
                                    if (runtimeVersion != null && runtimeVersion.Value.ToLower() != "v4.0")
                                        rewriteStartup = true;
                                }
                                else
                                {
                                    rewriteStartup = true;
                                }
                                if (rewriteStartup)
                                    acadConfigDoc.GetElementsByTagName("configuration")[0].RemoveChild(startupNodes[0]);
                            }
                            else
                            {
                                rewriteStartup = true;
                            }
                            if (rewriteStartup)
                            {
                                XmlNode configurationNode = acadConfigDoc.GetElementsByTagName("configuration")[0];
                                configurationNode.InnerXml = "<startup useLegacyV2RuntimeActivationPolicy=\"true\"><supportedRuntime version=\"v4.0\"/></startup>" + configurationNode.InnerXml;
                                acadConfigDoc.Save(acadConfig.FullName);
                            }

                            // The arx always comes from the AC2021 variant. Only iutility varies
                            // by sub-release, and the AC2021 variant is again the fallback for an
                            // r24 key without a sub-release tag.
                            readResDestAC2021(Vars.vvsfilename + "64.arx", Vars.IxdeRopath + "\\" + Vars.vvsfilename + "64.arx", _assembly);
                            if (cadKey.Contains("r24.1"))
                                readResDestAC2022("iutilityx64.dll", Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            else if (cadKey.Contains("r24.2"))
                                readResDestAC2023("iutilityx64.dll", Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            else if (cadKey.Contains("r24.3"))
                                readResDestAC2024("iutilityx64.dll", Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            else
                                readResDestAC2021("iutilityx64.dll", Vars.IxdeRopath + "\\iutility.dll", _assembly);
                            LogBL.WriteLog("Copied " + Vars.IxdeRopath + "\\" + Vars.vvsfilename + "64.arx");
                            LogBL.WriteLog(Vars.brandfilename + "64.arx copied to " + Vars.IxdeRopath);
                            readResDestAC2015("branduix64.exe", Vars.IxdeRopath + "\\brandui.exe", _assembly);
                            LogBL.WriteLog("branduix64.exe copied to " + Vars.IxdeRopath);
                            LogBL.WriteLog("iutilityx64.dll copied to " + Vars.IxdeRopath);
                        }

                        // The destination names matter: the print-config loop at the end finds its
                        // sources in IxdeRopath by each target's file name.
                        readResDestAC2015("DWG To PDF ACAD.pc3", Vars.IxdeRopath + "\\IxdeRo DWG To MEGA PDF ACAD.pc3", _assembly);
                        readResDestAC2015("DWG To PDF ACAD.pmp", Vars.IxdeRopath + "\\IxdeRo DWG To MEGA PDF ACAD.pmp", _assembly);
                        // WPFControlsBRAND.dll is written to the data folder for every autocad
                        // key, including one with no known release tag. The shared tail later
                        // copies it into the install folder whenever it is present.
                        readResDestAC2015("WPFControlsBRAND.dll", Vars.IxdeRopath + "\\WPFControlsBRAND.dll", _assembly);
                        // The status DLL source depends only on whether the key contains "r20",
                        // which also covers r20.1. r18.2, r19, r21 and all later releases use the
                        // AC2017 variant.
                        if (cadKey.Contains("r20"))
                            readResDestAC2015("IxdeRoBRANDgetApplicationStatus.dll", Vars.IxdeRopath + "\\IxdeRoBRANDgetApplicationStatus.dll", _assembly);
                        else
                            readResDestAC2017("IxdeRoBRANDgetApplicationStatus.dll", Vars.IxdeRopath + "\\IxdeRoBRANDgetApplicationStatus.dll", _assembly);

                        string startupText = string.Empty;
                        // The start-up Lisp lives in the Support subfolder of the install folder.
                        // It is read in full here so that its old content can be written back
                        // behind the new load lines.
                        FileInfo startupFile = new FileInfo(ac[1] + "\\Support\\" + startupLisp);
                        try
                        {
                            // A missing start-up file is first created holding only (princ) in
                            // UTF-8. On a fresh install, the rewrite below therefore keeps (princ)
                            // after the inserted lines.
                            if (!startupFile.Exists)
                                File.WriteAllText(startupFile.FullName, "(princ)", Encoding.UTF8);
                            // The using block closes the stream before the same file is reopened
                            // for writing further down. A file that is still held open by another
                            // process makes this read throw, which the catch below logs.
                            using (StreamReader reader = new StreamReader(new FileStream(startupFile.FullName, FileMode.Open)))
                            {
                                startupText = reader.ReadToEnd();
                            }
                        }
                        catch (Exception ex)
                        {
                            LogBL.WriteLog(ex.Message + " " + ex.StackTrace + " create/read " + startupFile.FullName);
                        }
                        // From here on Vars.IxdeRopath ends with a backslash for the whole
                        // process, not only for this branch. Joins that add their own backslash
                        // then contain a doubled separator, which Windows path handling collapses.
                        // Joins written without a separator depend on this trailing backslash.
                        if (!Vars.IxdeRopath.EndsWith("\\"))
                            Vars.IxdeRopath = Vars.IxdeRopath + "\\";
                        // escapedPath doubles every backslash for use inside Lisp string literals.
                        // With IxdeRopath C:\Data\ it is C:\\Data\\, which Lisp reads back as
                        // C:\Data\. Because IxdeRopath now ends with a backslash, escapedPath
                        // followed directly by a file name is a complete path.
                        string escapedPath = Vars.IxdeRopath.Replace("\\", "\\\\");

                        FileInfo acadLisp = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + "_acad.lsp");
                        // FileMode.Create truncates any earlier loader, so each run regenerates it
                        // completely. Encoding.Default is the system ANSI code page on .NET
                        // Framework, so non-ASCII characters in the paths are written in that code
                        // page.
                        using (StreamWriter writer = new StreamWriter(new FileStream(acadLisp.FullName, FileMode.Create), Encoding.Default))
                        {
                            // First guard of the generated loader. Three ifs form a chain. If
                            // IxdeRoBRAND.install is found and brandui.exe is not in the CAD
                            // folder, the loader resets its status variables, shows the alert and
                            // does nothing else. The arx test is the else-branch of this if, and
                            // the normal load path is the else-branch of that. All three close
                            // together at the end of the block.
                            writer.WriteLine("(if (and (findfile \"IxdeRoBRAND.install\") (not (findfile \"" + cadPath + "brandui.exe\")))");
                            writer.WriteLine("(progn");
                            // Each guard sets four status values to "0" with setenv and names the
                            // missing file in brand_validation_failed_reason. The alert line that
                            // follows then closes the guard's progn.
                            writer.WriteLine("(setenv \"brand_ui_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_failed_reason\" \"brandui.exe missing\")");
                            writer.WriteLine("(setenv \"brand_searchpath_loaded\" \"0\")");
                            writer.WriteLine(alertStart + cadPath + "brandui.exe" + alertEnd);
                            // The second guard looks for Vars.vvsfilename + bits + ".arx" in the
                            // data folder. Its alert therefore stays silent only when a file with
                            // exactly that name exists there.
                            writer.WriteLine("(if (and (findfile \"IxdeRoBRAND.install\") (not (findfile \"" + escapedPath + Vars.vvsfilename + bits + ".arx\")))");
                            writer.WriteLine("(progn");
                            writer.WriteLine("(setenv \"brand_arx_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_ui_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_failed_reason\" \"ixderobrand.arx missing\")");
                            writer.WriteLine("(setenv \"brand_searchpath_loaded\" \"0\")");
                            writer.WriteLine(alertStart + escapedPath + Vars.vvsfilename + bits + ".arx" + alertEnd);
                            // This progn is the body that runs only when both guards passed. It
                            // extends up to the three closing parentheses written after
                            // brandstartuplisploaded is set.
                            writer.WriteLine("(progn");
                            // The menu unload runs once: after unloading brandd2, the block writes
                            // a _menuunload.done marker beside _menuunload.lsp. From then on, the
                            // marker's presence makes findfile succeed and the block is skipped,
                            // until the marker is deleted.
                            writer.WriteLine(" (if (and (findfile \"" + escapedPath + Vars.vvsfilename + "_menuunload.lsp\") (not (findfile \"" + escapedPath + Vars.vvsfilename + "_menuunload.done\")))");
                            writer.WriteLine("   (progn");
                            writer.WriteLine("        (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))");
                            writer.WriteLine("        (setq unloadfile (open \"" + escapedPath + Vars.vvsfilename + "_menuunload.done\" \"w\"))");
                            writer.WriteLine("        (write-line \"(princ)\" unloadfile)");
                            writer.WriteLine("        (close unloadfile)");
                            writer.WriteLine("    )");
                            writer.WriteLine("  )");
                            // SECURELOAD is set to 0 only when the four characters starting at
                            // position 13 of the (ver) string equal one of the listed year
                            // strings. Other versions keep their current setting.
                            writer.WriteLine(" (if (or (= (substr (ver) 13 4) \"2014\") (= (substr (ver) 13 4) \"2015\") (= (substr (ver) 13 4) \"2016\") (= (substr (ver) 13 4) \"2017\") (= (substr (ver) 13 4) \"2018\") (= (substr (ver) 13 4) \"2019\") (= (substr (ver) 13 4) \"2020\") (= (substr (ver) 13 4) \"2021\") (= (substr (ver) 13 4) \"2022\") (= (substr (ver) 13 4) \"2023\") (= (substr (ver) 13 4) \"2024\")) (setvar \"SECURELOAD\" 0)) ");
                            // loaded records whether the brandd2 menu group was present before any
                            // of the loads below. The menu block further down branches on that
                            // earlier state, not on the state after the arx load.
                            writer.WriteLine("(setq loaded (menugroup \"brandd2\"))");
                            // The arx is loaded only when its bare file name is absent from the
                            // (arx) list of loaded applications. It also needs both brandui.exe in
                            // the install folder and the arx in the data folder to be found.
                            writer.WriteLine("(if (= (member \"" + Vars.vvsfilename + bits + ".arx\" (arx)) nil)");
                            writer.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + Vars.vvsfilename + bits + ".arx\")) (arxload \"" + escapedPath + Vars.vvsfilename + bits + ".arx\"))");
                            writer.WriteLine(")");
                            // When brandd2 was absent at start, the then-line loads the .mnu if
                            // brandui.exe and the .mnu are both found. Otherwise it unloads the
                            // group when brandui.exe or the .cuix is missing. When brandd2 was
                            // already loaded, the else-line unloads it if brandui.exe or the .mnu
                            // is missing; its last parenthesis closes this if.
                            writer.WriteLine("(if (= loaded nil)");
                            writer.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + Vars.vvsfilename + ".mnu\")) (command \"_menuload\" \"" + escapedPath + Vars.vvsfilename + ".mnu\") (if (or (= (findfile \"" + cadPath + "brandui.exe\") nil) (= (findfile \"" + escapedPath + Vars.vvsfilename + ".cuix\") nil)) (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))))");
                            writer.WriteLine("(if (or (= (findfile \"" + cadPath + "brandui.exe\") nil) (= (findfile \"" + escapedPath + Vars.vvsfilename + ".mnu\") nil)) (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))))");
                            // If the group is loaded and the query for its POP1 menu returns nil,
                            // POP1 is added to the menu bar through P6=+.
                            writer.WriteLine("(if (menugroup \"brandd2\") (if (= (menucmd \"brandd2.pop1=?\") nil) (menucmd \"P6=+brandd2.POP1\")))");
                            // The main Lisp, here the .fas, is loaded only when BrandLispLoaded is
                            // still nil and the validlicense environment value is exactly TRUE. It
                            // also needs both brandui.exe and the .fas to be found.
                            writer.WriteLine("(if (and (= BrandLispLoaded nil) (= (getenv \"validlicense\") \"TRUE\"))");
                            writer.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + Vars.vvsfilename + ".fas\")) (load \"" + escapedPath + Vars.vvsfilename + ".fas\"))");
                            writer.WriteLine(")");
                            writer.WriteLine("(setvar \"insunits\" 4)");
                            writer.WriteLine("(setvar \"INSUNITSDEFSOURCE\" 0)");
                            writer.WriteLine("(setvar \"INSUNITSDEFTARGET\" 4)");
                            // brandstartuplisploaded is set to 1 as the last step of the normal
                            // path. The start-up file sets it to 0 before it loads this loader.
                            writer.WriteLine("(setq brandstartuplisploaded 1)");
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            // These two forms sit outside the guard chain, so they run on every
                            // load even after an alert. The status Lisp is looked up with findfile
                            // by bare name, and the shared tail moves it into the install folder.
                            // B-64690 gets its default only when it is unset, so an existing value
                            // survives.
                            writer.WriteLine("(if (findfile \"IxdeRoBRAND_getApplicationStatus.lsp\") (load \"IxdeRoBRAND_getApplicationStatus.lsp\"))");
                            writer.WriteLine("(if (eq (getenv \"B-64690\") nil) (setenv \"B-64690\" \"Br-64690---\"))");
                        }
                        // The generated loader is copied next to the CAD program, overwriting any
                        // older copy. The start-up line written below loads this copy through
                        // cadPath, not the one in the data folder.
                        acadLisp.CopyTo(ac[1] + "\\" + Vars.vvsfilename + "_acad.lsp", true);
                        // The marker searched for is exactly the (load ...) part of the line
                        // written below, lowercased on both sides. A second repair therefore finds
                        // it and leaves the start-up file untouched. For example, with cadPath
                        // C:\\CAD\\ and vvsfilename Abc, the marker is (load
                        // "c:\\cad\\abc_acad.lsp").
                        if (!startupText.ToLower().Contains("(load \"" + cadPath.ToLower() + Vars.vvsfilename.ToLower() + "_acad.lsp\")"))
                        {
                            // FileMode.Create truncates the file. The three new lines come first
                            // and the old text follows unchanged. This writer uses the
                            // StreamWriter default encoding, which is UTF-8 without a byte order
                            // mark.
                            using (StreamWriter writer = new StreamWriter(new FileStream(ac[1] + "\\Support\\" + startupLisp, FileMode.Create)))
                            {
                                writer.WriteLine("(setq brandstartuplisploaded 0)");
                                writer.WriteLine("(if (findfile \"" + cadPath + Vars.vvsfilename + "_acad.lsp\") (load \"" + cadPath + Vars.vvsfilename + "_acad.lsp\"))");
                                writer.WriteLine("(if brandstartuplisploaded (menucmd \"P1.6=\") (menucmd \"P1.6=~\"))");
                                writer.Write(startupText);
                            }
                        }
                        // For autocad keys, the _icad.mnu and .cui copies are removed from the
                        // data folder. FileInfo.Delete does not throw when the file is absent.
                        new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + "_icad.mnu").Delete();
                        FileInfo cuiFile = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".cui");
                        if (cuiFile.Exists) cuiFile.Delete();
                        LogBL.WriteLog(ac[1] + "\\Support\\" + startupLisp + " Updated");
                    }
                    else if (cadKey.Contains("zwcad"))
                    {
                        LogBL.WriteLog("zwcad ");
                        isProgeCAD = false;
                        // zwcad.lsp is ZWCAD's start-up Lisp file in its Support folder.
                        startupLisp = "zwcad.lsp";
                        // This branch always gets the 32-bit zrx, the plain iutility.dll and the
                        // plain brandui.exe, whatever is64 is. Since both plain names exist
                        // afterwards, the x64 rename step after the chain is skipped for it.
                        readResDestZW(Vars.vvsfilename + "32.zrx", Vars.IxdeRopath + "\\" + Vars.vvsfilename + "32.zrx", _assembly);
                        readResDestZW("iutility.dll", Vars.IxdeRopath + "\\iutility.dll", _assembly);
                        readResDest("brandui.exe", Vars.IxdeRopath + "\\brandui.exe", _assembly);
                        readResDestZW("Interop.ZWCAD.dll", Vars.IxdeRopath + "\\Interop.ZWCAD.dll", _assembly);

                        string startupText = string.Empty;
                        // This is the same read-or-create step as in the autocad branch, including
                        // the empty text left behind after a logged failure.
                        FileInfo startupFile = new FileInfo(ac[1] + "\\Support\\" + startupLisp);
                        try
                        {
                            if (!startupFile.Exists)
                                File.WriteAllText(startupFile.FullName, "(princ)", Encoding.UTF8);
                            using (StreamReader reader = new StreamReader(new FileStream(startupFile.FullName, FileMode.Open)))
                            {
                                startupText = reader.ReadToEnd();
                            }
                        }
                        catch (Exception ex)
                        {
                            LogBL.WriteLog(ex.Message + " " + ex.StackTrace + " create/read " + startupFile.FullName);
                        }
                        if (!Vars.IxdeRopath.EndsWith("\\"))
                            Vars.IxdeRopath = Vars.IxdeRopath + "\\";
                        string escapedPath = Vars.IxdeRopath.Replace("\\", "\\\\");

                        FileInfo zcadLisp = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + "_zcad.lsp");
                        // Unlike the other loaders, this one has no guard chain and no alerts. It
                        // runs the unload-once block, the zrx and menu loads and the license-gated
                        // load straight away. CreateText writes UTF-8 and replaces any older
                        // loader.
                        StreamWriter zw = zcadLisp.CreateText();
                        zw.WriteLine(" (if (and (findfile \"" + escapedPath + Vars.vvsfilename + "_menuunload.lsp\") (not (findfile \"" + escapedPath + Vars.vvsfilename + "_menuunload.done\")))");
                        zw.WriteLine("   (progn");
                        zw.WriteLine("        (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))");
                        zw.WriteLine("        (setq unloadfile (open \"" + escapedPath + Vars.vvsfilename + "_menuunload.done\" \"w\"))");
                        zw.WriteLine("        (write-line \"(princ)\" unloadfile)");
                        zw.WriteLine("        (close unloadfile)");
                        zw.WriteLine("    )");
                        zw.WriteLine("  )");
                        // Here SECURELOAD is reset for a single year string only, not for the list
                        // used in the autocad loader.
                        zw.WriteLine(" (if (= (substr (ver) 13 4) \"2014\") (setvar \"SECURELOAD\" 0)) ");
                        zw.WriteLine("(setq loaded (menugroup \"brandd2\"))");
                        zw.WriteLine("(if (= (member \"" + Vars.vvsfilename + "32.zrx\" (arx)) nil)");
                        zw.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + Vars.vvsfilename + "32.zrx\")) (arxload \"" + escapedPath + Vars.vvsfilename + "32.zrx\"))");
                        zw.WriteLine(")");
                        zw.WriteLine("(if (= loaded nil)");
                        // The or in the fallback has a single test, so the group is unloaded
                        // whenever brandui.exe alone is missing.
                        zw.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + Vars.vvsfilename + ".mnu\")) (command \"_menuload\" \"" + escapedPath + Vars.vvsfilename + ".mnu\") (if (or (= (findfile \"" + cadPath + "brandui.exe\") nil)) (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))))");
                        zw.WriteLine("(if (or (= (findfile \"" + cadPath + "brandui.exe\") nil) (= (findfile \"" + escapedPath + Vars.vvsfilename + ".mnu\") nil)) (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))))");
                        zw.WriteLine("(if (menugroup \"brandd2\") (if (= (menucmd \"brandd2.pop1=?\") nil) (menucmd \"P6=+brandd2.POP1\")))");
                        zw.WriteLine("(if (and (= BrandLispLoaded nil) (= (getenv \"validlicense\") \"TRUE\"))");
                        // This loader loads the .lsp rather than the .fas, under the same license
                        // gate.
                        zw.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + Vars.vvsfilename + ".lsp\")) (load \"" + escapedPath + Vars.vvsfilename + ".lsp\"))");
                        zw.WriteLine(")");
                        zw.WriteLine("(setvar \"insunits\" 4)");
                        zw.WriteLine("(setvar \"INSUNITSDEFSOURCE\" 0)");
                        zw.WriteLine("(setvar \"INSUNITSDEFTARGET\" 4)");
                        // Close flushes the buffered text. CopyTo runs after it, so the copy
                        // placed in the install folder holds the whole loader.
                        zw.Close();
                        zcadLisp.CopyTo(ac[1] + "\\" + Vars.vvsfilename + "_zcad.lsp", true);
                        // Only the conditional load line is prepended here. The zwcad start-up
                        // file gets no brandstartuplisploaded lines and no menucmd line.
                        if (!startupText.ToLower().Contains("(load \"" + cadPath.ToLower() + Vars.vvsfilename.ToLower() + "_zcad.lsp\")"))
                        {
                            using (StreamWriter writer = new StreamWriter(new FileStream(ac[1] + "\\Support\\" + startupLisp, FileMode.Create)))
                            {
                                writer.WriteLine("(if (findfile \"" + cadPath + Vars.vvsfilename + "_zcad.lsp\") (load \"" + cadPath + Vars.vvsfilename + "_zcad.lsp\"))");
                                writer.Write(startupText);
                            }
                        }
                        new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + "_icad.mnu").Delete();
                        LogBL.WriteLog(ac[1] + "\\Support\\" + startupLisp + " Updated");
                    }
                    else if (cadKey.Contains("bricscad"))
                    {
                        LogBL.WriteLog("bricscad ");
                        isProgeCAD = false;
                        // on_doc_load.lsp sits directly in the install folder, not in a Support
                        // subfolder. The start-up read and rewrite below use that path.
                        startupLisp = "on_doc_load.lsp";

                        // brxName carries bits, and the same value is used both for the extraction
                        // target and inside the generated loader. The file written and the file
                        // the loader looks for therefore always have the same name.
                        string brxName = Vars.vvsfilename + bits + ".brx";
                        string brxTarget = Vars.IxdeRopath + "\\" + brxName;
                        string wrapperName = is64 ? "BManagedWrapper.dll" : "BManagedWrapper32.dll";
                        string wrapperTarget = Vars.IxdeRopath + "\\BManagedWrapper.dll";
                        // Sub-version tags v17 to v24 choose the readResDestBCAD variant; any
                        // other key uses the plain readResDestBCAD. The wrapper always lands as
                        // BManagedWrapper.dll, whichever source name is64 selected.
                        if (cadKey.Contains("v17"))
                        {
                            readResDestBCADV17(brxName, brxTarget, _assembly);
                            readResDestBCADV17(wrapperName, wrapperTarget, _assembly);
                        }
                        else if (cadKey.Contains("v18"))
                        {
                            readResDestBCADV18(brxName, brxTarget, _assembly);
                            readResDestBCADV18(wrapperName, wrapperTarget, _assembly);
                        }
                        else if (cadKey.Contains("v19"))
                        {
                            readResDestBCADV19(brxName, brxTarget, _assembly);
                            readResDestBCADV19(wrapperName, wrapperTarget, _assembly);
                        }
                        else if (cadKey.Contains("v20"))
                        {
                            readResDestBCADV20(brxName, brxTarget, _assembly);
                            readResDestBCADV20(wrapperName, wrapperTarget, _assembly);
                        }
                        else if (cadKey.Contains("v21"))
                        {
                            readResDestBCADV21(brxName, brxTarget, _assembly);
                            readResDestBCADV21(wrapperName, wrapperTarget, _assembly);
                        }
                        else if (cadKey.Contains("v22"))
                        {
                            readResDestBCADV22(brxName, brxTarget, _assembly);
                            readResDestBCADV22(wrapperName, wrapperTarget, _assembly);
                        }
                        else if (cadKey.Contains("v23"))
                        {
                            readResDestBCADV23(brxName, brxTarget, _assembly);
                            readResDestBCADV23(wrapperName, wrapperTarget, _assembly);
                        }
                        else if (cadKey.Contains("v24"))
                        {
                            readResDestBCADV24(brxName, brxTarget, _assembly);
                            readResDestBCADV24(wrapperName, wrapperTarget, _assembly);
                        }
                        else
                        {
                            readResDestBCAD(brxName, brxTarget, _assembly);
                            readResDestBCAD(wrapperName, wrapperTarget, _assembly);
                        }
                        LogBL.WriteLog("Copied " + brxTarget);
                        readResDestAC2015(uiSource, Vars.IxdeRopath + "\\brandui.exe", _assembly);
                        LogBL.WriteLog(uiSource + " copied to " + Vars.IxdeRopath);

                        // The interop sources depend on is64 only for v20 to v24; all other keys
                        // take the plain names. The targets are the same fixed names in both
                        // cases.
                        string appInterop = is64 ? "Interop.BricscadApp.dll" : "Interop.BricscadAppx86.dll";
                        string dbInterop = is64 ? "Interop.BricscadDb.dll" : "Interop.BricscadDbx86.dll";
                        string appInteropTarget = Vars.IxdeRopath + "\\Interop.BricscadApp.dll";
                        string dbInteropTarget = Vars.IxdeRopath + "\\Interop.BricscadDb.dll";
                        if (cadKey.Contains("v20"))
                        {
                            readResDestBCADV20(appInterop, appInteropTarget, _assembly);
                            readResDestBCADV20(dbInterop, dbInteropTarget, _assembly);
                        }
                        else if (cadKey.Contains("v21"))
                        {
                            readResDestBCADV21(appInterop, appInteropTarget, _assembly);
                            readResDestBCADV21(dbInterop, dbInteropTarget, _assembly);
                        }
                        else if (cadKey.Contains("v22"))
                        {
                            readResDestBCADV22(appInterop, appInteropTarget, _assembly);
                            readResDestBCADV22(dbInterop, dbInteropTarget, _assembly);
                        }
                        else if (cadKey.Contains("v23"))
                        {
                            readResDestBCADV23(appInterop, appInteropTarget, _assembly);
                            readResDestBCADV23(dbInterop, dbInteropTarget, _assembly);
                        }
                        else if (cadKey.Contains("v24"))
                        {
                            readResDestBCADV24(appInterop, appInteropTarget, _assembly);
                            readResDestBCADV24(dbInterop, dbInteropTarget, _assembly);
                        }
                        else
                        {
                            readResDestBCAD("Interop.BricscadApp.dll", appInteropTarget, _assembly);
                            readResDestBCAD("Interop.BricscadDb.dll", dbInteropTarget, _assembly);
                        }
                        readResDestBCAD("DWG To PDF BCAD.pc3", Vars.IxdeRopath + "\\IxdeRo DWG To MEGA PDF BCAD.pc3", _assembly);
                        // Only iutility switches to the V24 variant for v24 keys. refresh.lsp, the
                        // CsBrxMgd DLL, the WPF controls and the status DLL always come from the
                        // plain readResDestBCAD for every bricscad key.
                        if (cadKey.Contains("v24"))
                            readResDestBCADV24("iutility.dll", Vars.IxdeRopath + "\\iutility.dll", _assembly);
                        else
                            readResDestBCAD("iutility.dll", Vars.IxdeRopath + "\\iutility.dll", _assembly);
                        readResDestBCAD("refresh.lsp", Vars.IxdeRopath + "\\refresh.lsp", _assembly);
                        readResDestBCAD("IxdeRoBRANDCsBrxMgd.dll", Vars.IxdeRopath + "\\IxdeRoBRANDCsBrxMgd.dll", _assembly);
                        readResDestBCAD("WPFControlsBRAND.dll", Vars.IxdeRopath + "\\WPFControlsBRAND.dll", _assembly);
                        readResDestBCAD("IxdeRoBRANDgetApplicationStatus.dll", Vars.IxdeRopath + "\\IxdeRoBRANDgetApplicationStatus.dll", _assembly);

                        string startupText = string.Empty;
                        // This is the same read-or-create step as before, but the start-up file
                        // sits directly in the install folder.
                        FileInfo startupFile = new FileInfo(ac[1] + "\\" + startupLisp);
                        try
                        {
                            if (!startupFile.Exists)
                                File.WriteAllText(startupFile.FullName, "(princ)", Encoding.UTF8);
                            using (StreamReader reader = new StreamReader(new FileStream(startupFile.FullName, FileMode.Open)))
                            {
                                startupText = reader.ReadToEnd();
                            }
                        }
                        catch (Exception ex)
                        {
                            LogBL.WriteLog(ex.Message + " " + ex.StackTrace + " create/read " + startupFile.FullName);
                        }
                        if (!Vars.IxdeRopath.EndsWith("\\"))
                            Vars.IxdeRopath = Vars.IxdeRopath + "\\";
                        string escapedPath = Vars.IxdeRopath.Replace("\\", "\\\\");

                        FileInfo bcadLisp = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + "_bcad.lsp");
                        // The bricscad loader wraps everything in an IsBplotActive test: the value
                        // is set to "0" when missing, and the body runs only while it reads "0".
                        // The two alerts are also gated by branduialertdisplayed and
                        // brandbrxalertdisplayed. Each is set to t when its alert is shown, so an
                        // alert fires only once while its variable stays set.
                        using (StreamWriter writer = new StreamWriter(new FileStream(bcadLisp.FullName, FileMode.Create), Encoding.Default))
                        {
                            writer.WriteLine("(if (eq (getenv \"IsBplotActive\") nil) (setenv \"IsBplotActive\" \"0\"))");
                            writer.WriteLine("(if (= (getenv \"IsBplotActive\") \"0\") ");
                            writer.WriteLine("(progn");
                            writer.WriteLine("(if (and (= branduialertdisplayed nil) (findfile \"IxdeRoBRAND.install\") (not (findfile \"" + cadPath + "brandui.exe\")))");
                            writer.WriteLine("(progn");
                            writer.WriteLine("(setq branduialertdisplayed t)");
                            writer.WriteLine("(setenv \"brand_ui_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_failed_reason\" \"brandui.exe missing\")");
                            writer.WriteLine("(setenv \"brand_searchpath_loaded\" \"0\")");
                            writer.WriteLine(alertStart + cadPath + "brandui.exe" + alertEnd);
                            writer.WriteLine("(if (and (= brandbrxalertdisplayed nil) (findfile \"IxdeRoBRAND.install\") (not (findfile \"" + escapedPath + brxName + "\")))");
                            writer.WriteLine("(progn");
                            writer.WriteLine("(setq brandbrxalertdisplayed t)");
                            writer.WriteLine("(setenv \"brand_arx_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_ui_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_failed_reason\" \"ixderobrand.brx missing\")");
                            writer.WriteLine("(setenv \"brand_searchpath_loaded\" \"0\")");
                            writer.WriteLine(alertStart + escapedPath + brxName + alertEnd);
                            writer.WriteLine("(progn");
                            // brandstartup keeps the main body from running again once it has run
                            // and set the variable to t, even though the start-up file keeps
                            // loading this loader.
                            writer.WriteLine("(if (= brandstartup nil)");
                            writer.WriteLine("(progn");
                            writer.WriteLine("(setq brandstartup t)");
                            writer.WriteLine(" (if (and (findfile \"" + escapedPath + Vars.vvsfilename + "_menuunload.lsp\") (not (findfile \"" + escapedPath + Vars.vvsfilename + "_menuunload.done\")))");
                            writer.WriteLine("   (progn");
                            writer.WriteLine("        (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))");
                            writer.WriteLine("        (setq unloadfile (open \"" + escapedPath + Vars.vvsfilename + "_menuunload.done\" \"w\"))");
                            writer.WriteLine("        (write-line \"(princ)\" unloadfile)");
                            writer.WriteLine("        (close unloadfile)");
                            writer.WriteLine("    )");
                            writer.WriteLine("  )");
                            writer.WriteLine(" (if (= (substr (ver) 13 4) \"2014\") (setvar \"SECURELOAD\" 0)) ");
                            writer.WriteLine("(setq loaded (menugroup \"brandd2\"))");
                            writer.WriteLine("(if (= (member \"" + brxName + "\" (arx)) nil)");
                            writer.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + brxName + "\")) (arxload \"" + escapedPath + brxName + "\"))");
                            writer.WriteLine(")");
                            writer.WriteLine("(if (= loaded nil)");
                            // This loader loads the .cui, not the .mnu. That is why this branch
                            // deletes the data-folder .mnu at its end while keeping the .cui, the
                            // reverse of the autocad branch.
                            writer.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + Vars.vvsfilename + ".cui\")) (command \"_menuload\" \"" + escapedPath + Vars.vvsfilename + ".cui\") (if (or (= (findfile \"" + cadPath + "brandui.exe\") nil)) (if (menugroup \"brandd2\") (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\")))))");
                            writer.WriteLine("(if (or (= (findfile \"" + cadPath + "brandui.exe\") nil) (= (findfile \"" + escapedPath + Vars.vvsfilename + ".cui\") nil)) (if (menugroup \"brandd2\") (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\")))))");
                            writer.WriteLine("(if (menugroup \"brandd2\") (if (= (menucmd \"brandd2.pop1=?\") nil) (menucmd \"P6=+brandd2.POP1\")))");
                            writer.WriteLine("(if (and (= BrandLispLoaded nil) (= (getenv \"validlicense\") \"TRUE\"))");
                            writer.WriteLine("(if (and (findfile \"" + cadPath + "brandui.exe\") (findfile \"" + escapedPath + Vars.vvsfilename + ".lsp\")) (load \"" + escapedPath + Vars.vvsfilename + ".lsp\"))");
                            writer.WriteLine(")");
                            writer.WriteLine("(setvar \"insunits\" 4)");
                            writer.WriteLine("(setvar \"INSUNITSDEFSOURCE\" 0)");
                            writer.WriteLine("(setvar \"INSUNITSDEFTARGET\" 4)");
                            writer.WriteLine("(setq brandstartuplisploaded 1)");
                            // These five closing parentheses end brandstartup's progn, its if, the
                            // body progn and the two guard ifs. The status Lisp load that follows
                            // therefore still sits inside the IsBplotActive progn, which the last
                            // two parentheses close.
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            writer.WriteLine("(if (findfile \"IxdeRoBRAND_getApplicationStatus.lsp\") (load \"IxdeRoBRAND_getApplicationStatus.lsp\"))");
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            writer.WriteLine("(if (eq (getenv \"B-64690\") nil) (setenv \"B-64690\" \"Br-64690---\"))");
                        }
                        bcadLisp.CopyTo(ac[1] + "\\" + Vars.vvsfilename + "_bcad.lsp", true);

                        // The same load line serves both on_doc_load.lsp and on_start.lsp.
                        string bcadLoadLine = "(if (findfile \"" + cadPath + Vars.vvsfilename + "_bcad.lsp\") (load \"" + cadPath + Vars.vvsfilename + "_bcad.lsp\"))";
                        // Removing the exact-case ACADLSPASDOC form and writing it back at the top
                        // moves that setting to the start of the file. For example, (princ)(setvar
                        // "ACADLSPASDOC" 1) becomes the setvar, then the load lines, then (princ).
                        // A copy in other letter case is not removed, and its presence stops a new
                        // one from being added.
                        startupText = startupText.Replace("(setvar \"ACADLSPASDOC\" 1)", string.Empty);
                        bool addStartupLoad = !startupText.ToLower().Contains("(load \"" + cadPath.ToLower() + Vars.vvsfilename.ToLower() + "_bcad.lsp\")");
                        using (StreamWriter writer = new StreamWriter(new FileStream(ac[1] + "\\" + startupLisp, FileMode.Create)))
                        {
                            if (!startupText.ToLower().Contains("(setvar \"acadlspasdoc\" 1)"))
                                writer.Write("(setvar \"ACADLSPASDOC\" 1)");
                            if (addStartupLoad)
                            {
                                writer.WriteLine("(setq brandstartuplisploaded 0)");
                                writer.WriteLine(bcadLoadLine);
                                writer.WriteLine("(if brandstartuplisploaded (menucmd \"P1.6=\") (menucmd \"P1.6=~\"))");
                            }
                            writer.Write(startupText);
                        }

                        // on_start.lsp gets the same treatment, with two differences: its marker
                        // test looks only for the loader file name with its closing quote, not the
                        // full path, and only the load line is added, without the
                        // brandstartuplisploaded lines. This block has no try, so a read or write
                        // failure ends the repair through the outer catch.
                        string onStartLisp = "on_start.lsp";
                        string onStartText = string.Empty;
                        FileInfo onStartFile = new FileInfo(ac[1] + "\\" + onStartLisp);
                        if (!onStartFile.Exists)
                            File.WriteAllText(onStartFile.FullName, "(princ)", Encoding.UTF8);
                        using (StreamReader reader = new StreamReader(new FileStream(onStartFile.FullName, FileMode.Open)))
                        {
                            onStartText = reader.ReadToEnd();
                        }
                        onStartText = onStartText.Replace("(setvar \"ACADLSPASDOC\" 1)", string.Empty);
                        bool addOnStartLoad = !onStartText.ToLower().Contains(Vars.vvsfilename.ToLower() + "_bcad.lsp\"");
                        using (StreamWriter writer = new StreamWriter(new FileStream(ac[1] + "\\" + onStartLisp, FileMode.Create)))
                        {
                            if (!onStartText.ToLower().Contains("(setvar \"acadlspasdoc\" 1)"))
                                writer.Write("(setvar \"ACADLSPASDOC\" 1)");
                            if (addOnStartLoad)
                                writer.WriteLine(bcadLoadLine);
                            writer.Write(onStartText);
                        }

                        new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + "_icad.mnu").Delete();
                        FileInfo mnuFile = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".mnu");
                        if (mnuFile.Exists) mnuFile.Delete();
                        LogBL.WriteLog(ac[1] + "\\" + startupLisp + " Updated");
                    }
                    else if (cadKey.Contains("progecad"))
                    {
                        isProgeCAD = true;
                        z = Files.Length + 1;
                        if (!Vars.IxdeRopath.EndsWith("\\"))
                            Vars.IxdeRopath = Vars.IxdeRopath + "\\";
                        string escapedPath = Vars.IxdeRopath.Replace("\\", "\\\\");
                        string docText = string.Empty;
                        string icadLispName = string.Empty;
                        // isNewIcad covers the release tags r13 to r22 plus r24, and r11 is tested
                        // before it. A key matching neither leaves icadLispName empty and extracts
                        // nothing in this part of the branch.
                        bool isNewIcad = cadKey.Contains("r13") || cadKey.Contains("r14") || cadKey.Contains("r15") || cadKey.Contains("r16")
                            || cadKey.Contains("r17") || cadKey.Contains("r18") || cadKey.Contains("r19") || cadKey.Contains("r20")
                            || cadKey.Contains("r21") || cadKey.Contains("r22") || cadKey.Contains("r24");
                        // dllName includes bits, so the loader below expects the 64-bit DLL name
                        // on a 64-bit key.
                        string dllName = Vars.vvsfilename + bits + ".dll";

                        if (cadKey.Contains("r11"))
                        {
                            // r11 extracts the 32-bit DLL and the plain UI and utility files under
                            // their resource names. Its loader is named with the _icad2011.lsp
                            // suffix.
                            icadLispName = Vars.vvsfilename + "_icad2011.lsp";
                            readRes(Vars.brandfilename + "32.dll", Vars.IxdeRopath, _assembly);
                            LogBL.WriteLog(Vars.brandfilename + "32.dll copied to " + Vars.IxdeRopath);
                            readRes("brandui.exe", Vars.IxdeRopath, _assembly);
                            LogBL.WriteLog("brandui.exe copied to " + Vars.IxdeRopath);
                            readRes("iutility.dll", Vars.IxdeRopath, _assembly);
                            LogBL.WriteLog("iutility.dll copied to " + Vars.IxdeRopath);
                        }
                        else if (isNewIcad)
                        {
                            icadLispName = Vars.vvsfilename + "_icad2013.lsp";
                            string dllTarget = Vars.IxdeRopath + "\\" + dllName;
                            string wrapperName = is64 ? "ManagedWrapperx64.dll" : "ManagedWrapper.dll";
                            string wrapperTarget = Vars.IxdeRopath + "\\ManagedWrapper.dll";
                            string wpfTarget = Vars.IxdeRopath + "\\WPFControlsBRAND.dll";
                            string statusTarget = Vars.IxdeRopath + "\\IxdeRoBRANDgetApplicationStatus.dll";
                            string interopTarget = Vars.IxdeRopath + "\\Interop.IntelliCAD.dll";
                            // Sub-release tags pick the readResDesticad variant per file. r17
                            // extracts no WPF or status DLL. A file does not always come from its
                            // own release's variant; for example, r19 takes the wrapper and the
                            // interop from the icad2018 variant.
                            if (cadKey.Contains("r17"))
                            {
                                readResDesticad2017(dllName, dllTarget, _assembly);
                                readResDesticad2017(wrapperName, wrapperTarget, _assembly);
                                readResDesticad2017("Interop.IntelliCAD.dll", interopTarget, _assembly);
                            }
                            else if (cadKey.Contains("r18"))
                            {
                                readResDesticad2018(dllName, dllTarget, _assembly);
                                readResDesticad2018(wrapperName, wrapperTarget, _assembly);
                                readResDesticad2018("WPFControlsBRAND.dll", wpfTarget, _assembly);
                                readResDesticad2018("IxdeRoBRANDgetApplicationStatus.dll", statusTarget, _assembly);
                                readResDesticad2018("Interop.IntelliCAD.dll", interopTarget, _assembly);
                            }
                            else if (cadKey.Contains("r19"))
                            {
                                readResDesticad2019(dllName, dllTarget, _assembly);
                                readResDesticad2018(wrapperName, wrapperTarget, _assembly);
                                readResDesticad2019("WPFControlsBRAND.dll", wpfTarget, _assembly);
                                readResDesticad2019("IxdeRoBRANDgetApplicationStatus.dll", statusTarget, _assembly);
                                readResDesticad2018("Interop.IntelliCAD.dll", interopTarget, _assembly);
                            }
                            else if (cadKey.Contains("r20"))
                            {
                                readResDesticad2020(dllName, dllTarget, _assembly);
                                readResDesticad2020(wrapperName, wrapperTarget, _assembly);
                                readResDesticad2020("WPFControlsBRAND.dll", wpfTarget, _assembly);
                                readResDesticad2020("IxdeRoBRANDgetApplicationStatus.dll", statusTarget, _assembly);
                                readResDesticad2018("Interop.IntelliCAD.dll", interopTarget, _assembly);
                            }
                            else if (cadKey.Contains("r21"))
                            {
                                readResDesticad2021(dllName, dllTarget, _assembly);
                                readResDesticad2021(wrapperName, wrapperTarget, _assembly);
                                readResDesticad2020("WPFControlsBRAND.dll", wpfTarget, _assembly);
                                readResDesticad2020("IxdeRoBRANDgetApplicationStatus.dll", statusTarget, _assembly);
                                readResDesticad2018("Interop.IntelliCAD.dll", interopTarget, _assembly);
                            }
                            else if (cadKey.Contains("r22"))
                            {
                                readResDesticad2022(dllName, dllTarget, _assembly);
                                readResDesticad2022(wrapperName, wrapperTarget, _assembly);
                                readResDesticad2021("WPFControlsBRAND.dll", wpfTarget, _assembly);
                                readResDesticad2021("IxdeRoBRANDgetApplicationStatus.dll", statusTarget, _assembly);
                                readResDesticad2021("Interop.IntelliCAD.dll", interopTarget, _assembly);
                            }
                            else if (cadKey.Contains("r24"))
                            {
                                readResDesticad2024(dllName, dllTarget, _assembly);
                                readResDesticad2024(wrapperName, wrapperTarget, _assembly);
                                readResDesticad2024("WPFControlsBRAND.dll", wpfTarget, _assembly);
                                readResDesticad2024("IxdeRoBRANDgetApplicationStatus.dll", statusTarget, _assembly);
                                readResDesticad2024("Interop.IntelliCAD.dll", interopTarget, _assembly);
                            }
                            else
                            {
                                // Keys r13 to r16 land here and use the plain readResDest with the
                                // 32-bit names.
                                readResDest(Vars.brandfilename + "32.dll", Vars.IxdeRopath + "\\" + Vars.brandfilename + "32.dll", _assembly);
                                readResDest("ManagedWrapper.dll", wrapperTarget, _assembly);
                                readResDest("Interop.IntelliCAD.dll", Vars.IxdeRopath + "Interop.IntelliCAD.dll", _assembly);
                            }
                            LogBL.WriteLog("Interop.IntelliCAD.dll copied to " + Vars.IxdeRopath);
                            LogBL.WriteLog(Vars.brandfilename + "32.dll copied to " + Vars.IxdeRopath);
                            LogBL.WriteLog("ManagedWrapper.dll copied to " + Vars.IxdeRopath);
                            // brandui.exe and iutility.dll always land under their plain names in
                            // this part, so the x64 rename step after the chain is skipped. Both
                            // joins rely on IxdeRopath already ending in a backslash.
                            readResDest("brandui.exe", Vars.IxdeRopath + "brandui.exe", _assembly);
                            LogBL.WriteLog("brandui.exe copied to " + Vars.IxdeRopath);
                            // r22 and r24 take iutility.dll from their own variants. Every other
                            // new release uses the iutilityicad.dll resource, written as
                            // iutility.dll.
                            if (cadKey.Contains("r22"))
                                readResDesticad2022("iutility.dll", Vars.IxdeRopath + "iutility.dll", _assembly);
                            else if (cadKey.Contains("r24"))
                                readResDesticad2024("iutility.dll", Vars.IxdeRopath + "iutility.dll", _assembly);
                            else
                                readResDest("iutilityicad.dll", Vars.IxdeRopath + "iutility.dll", _assembly);
                            LogBL.WriteLog("iutility.dll copied to " + Vars.IxdeRopath);
                        }

                        // uiPath adds an escaped separator itself, so this branch does not depend
                        // on the install folder string ending in a backslash. With an install
                        // folder C:\P, the Lisp text holds C:\\P\\brandui.exe.
                        string uiPath = cadPath + "\\\\brandui.exe";
                        // Built from escapedPath. The doubled backslashes collapse when .NET
                        // normalizes the path, so the file lands in IxdeRopath.
                        FileInfo icadLisp = new FileInfo(escapedPath + "\\" + icadLispName);
                        // This loader has the same two-guard chain as the autocad one, but it
                        // tests the DLL in the data folder and the UI at uiPath. Inside, it stores
                        // SDI in csdi and loads the DLL with xload when it is absent from the
                        // (ads) list. It ends by setting SDI to 0 and MENUBAR to 1.
                        using (StreamWriter writer = new StreamWriter(new FileStream(icadLisp.FullName, FileMode.Create), Encoding.Default))
                        {
                            writer.WriteLine("(if (and (findfile \"IxdeRoBRAND.install\") (not (findfile \"" + uiPath + "\")))");
                            writer.WriteLine("(progn");
                            writer.WriteLine("(setenv \"brand_ui_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_failed_reason\" \"brandui.exe missing\")");
                            writer.WriteLine("(setenv \"brand_searchpath_loaded\" \"0\")");
                            writer.WriteLine(alertStart + uiPath + alertEnd);
                            writer.WriteLine("(if (and (findfile \"IxdeRoBRAND.install\") (not (findfile \"" + escapedPath + dllName + "\")))");
                            writer.WriteLine("(progn");
                            writer.WriteLine("(setenv \"brand_arx_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_ui_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_loaded\" \"0\")");
                            writer.WriteLine("(setenv \"brand_validation_failed_reason\" \"ixderobrand.dll missing\")");
                            writer.WriteLine("(setenv \"brand_searchpath_loaded\" \"0\")");
                            writer.WriteLine(alertStart + escapedPath + dllName + alertEnd);
                            writer.WriteLine("(progn");
                            writer.WriteLine(" (if (and (findfile \"" + escapedPath + Vars.vvsfilename + "_menuunload.lsp\") (not (findfile \"" + escapedPath + Vars.vvsfilename + "_menuunload.done\")))");
                            writer.WriteLine("   (progn");
                            writer.WriteLine("        (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))");
                            writer.WriteLine("        (setq unloadfile (open \"" + escapedPath + Vars.vvsfilename + "_menuunload.done\" \"w\"))");
                            writer.WriteLine("        (write-line \"(princ)\" unloadfile)");
                            writer.WriteLine("        (close unloadfile)");
                            writer.WriteLine("    )");
                            writer.WriteLine("  )");
                            writer.WriteLine("(setq loaded (menugroup \"brandd2\"))");
                            // lspicad is t only when brandui.exe is found. The menu block below
                            // acts only then, and only while the menu group was absent at start.
                            writer.WriteLine("(if (= (findfile \"" + uiPath + "\") nil) (setq lspicad nil) (setq lspicad t))");
                            writer.WriteLine("(setq csdi(getvar \"SDI\"))");
                            // Newer releases compare a lowercased path, made by strcase with t,
                            // against (ads). Older ones compare the mixed-case 32-bit name. The
                            // xload line always uses dllName.
                            if (isNewIcad)
                                writer.WriteLine("(if (= (member (strcase \"" + escapedPath + dllName + "\" t) (ads)) nil)");
                            else
                                writer.WriteLine("(if (= (member \"" + escapedPath + Vars.vvsfilename + "32.dll\" (ads)) nil)");
                            // brand_dll_loaded is set to t before the file checks. It is therefore
                            // t whenever the DLL was absent from (ads), even if xload is then
                            // skipped.
                            writer.WriteLine("(progn (setq brand_dll_loaded t) (if (and (findfile \"" + escapedPath + dllName + "\") (findfile \"" + uiPath + "\")) (xload \"" + escapedPath + dllName + "\"))");
                            writer.WriteLine("))");
                            writer.WriteLine("(if (and (= lspicad t) (= loaded nil))");
                            writer.WriteLine("(if (and (findfile \"" + escapedPath + Vars.vvsfilename + ".mnu\") (findfile \"" + uiPath + "\")) (progn (setq loaded t) (command \"_menuload\" \"" + escapedPath + Vars.vvsfilename + ".mnu\")) (progn (setq loaded nil) (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\"))))");
                            writer.WriteLine("(if (= (findfile \"" + uiPath + "\") nil) (progn (setq loaded nil) (if (menugroup \"brandd2\") (command \"_menuunload\" \"brandd2\")))))");
                            writer.WriteLine("(if (and (= BrandLispLoaded nil) (= (getenv \"validlicense\") \"TRUE\"))");
                            writer.WriteLine("(if (and (findfile \"" + escapedPath + Vars.vvsfilename + ".lsp\") (findfile \"" + uiPath + "\")) (load \"" + escapedPath + Vars.vvsfilename + ".lsp\"))");
                            writer.WriteLine(")");
                            writer.WriteLine("(setvar \"insunits\" 4)");
                            writer.WriteLine("(setvar \"INSUNITSDEFSOURCE\" 0)");
                            writer.WriteLine("(setvar \"INSUNITSDEFTARGET\" 4)");
                            writer.WriteLine("(setvar \"SDI\" 0)");
                            writer.WriteLine("(setvar \"MENUBAR\" 1)");
                            writer.WriteLine("(setq brandstartuplisploaded 1)");
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            writer.WriteLine(")");
                            writer.WriteLine("(if (findfile \"IxdeRoBRAND_getApplicationStatus.lsp\") (load \"IxdeRoBRAND_getApplicationStatus.lsp\"))");
                            writer.WriteLine("(if (eq (getenv \"B-64690\") nil) (setenv \"B-64690\" \"Br-64690---\"))");
                        }
                        icadLisp.CopyTo(ac[1] + "\\" + icadLispName, true);

                        // The document start-up file is pcaddoc.lsp for r17 keys and icaddoc.lsp
                        // otherwise. Both sit directly in the install folder.
                        string docLisp = "icaddoc.lsp";
                        if (cadKey.Contains("r17"))
                            docLisp = "pcaddoc.lsp";
                        // The load line adds its own escaped separator between cadPath and the
                        // loader name. It matches the copy placed in the install folder just
                        // above.
                        string icadLoadLine = "(if (findfile \"" + cadPath + "\\\\" + icadLispName + "\") (load \"" + cadPath + "\\\\" + icadLispName + "\"))";
                        // An existing doc file is appended to, never rewritten, and only when the
                        // loader file name is absent from it; this test is case-sensitive. A
                        // missing doc file is created holding only the load line, without the
                        // brandstartuplisploaded lines.
                        if (File.Exists(ac[1] + "\\" + docLisp))
                        {
                            using (StreamReader reader = new StreamReader(new FileStream(ac[1] + "\\" + docLisp, FileMode.Open)))
                            {
                                docText = reader.ReadToEnd();
                            }
                            if (!docText.Contains(icadLispName))
                            {
                                using (StreamWriter writer = new StreamWriter(new FileStream(ac[1] + "\\" + docLisp, FileMode.Append)))
                                {
                                    writer.WriteLine("(setq brandstartuplisploaded 0)");
                                    writer.WriteLine(icadLoadLine);
                                    writer.WriteLine("(if brandstartuplisploaded (menucmd \"P1.6=\") (menucmd \"P1.6=~\"))");
                                }
                            }
                        }
                        else
                        {
                            using (StreamWriter writer = new StreamWriter(new FileStream(ac[1] + "\\" + docLisp, FileMode.Create)))
                            {
                                writer.WriteLine(icadLoadLine);
                            }
                        }
                        LogBL.WriteLog("icad.lsp generated");
                        LogBL.WriteLog(ac[1] + "\\" + icadLispName + " copied");
                        // The .cui is removed from the data folder for this branch, which loads
                        // the .mnu instead.
                        FileInfo cuiFile = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + ".cui");
                        if (cuiFile.Exists) cuiFile.Delete();
                    }

                    // From here on, the steps are shared by all branches and also run for a key
                    // that matches none of them. brandui.exe.config is the copy extracted at the
                    // start, so it must still be in the data folder.
                    XmlDocument uiConfig = new XmlDocument();
                    uiConfig.Load(Vars.IxdeRopath + "\\brandui.exe.config");
                    // The first two add elements in document order are rewritten: the first gets a
                    // short program tag and the second gets the data folder path. That path ends
                    // in a backslash whenever a branch ran. A document with fewer than two add
                    // elements throws into the outer catch.
                    XmlNodeList addNodes = uiConfig.GetElementsByTagName("add");
                    // The tag is chosen from the install folder path, not from the key. A path
                    // containing zwcad gives zwcad, bricscad gives bcad, progecad gives icad, and
                    // anything else gives acad.
                    if (ac[1].ToLower().Contains("zwcad"))
                        addNodes[0].Attributes["value"].Value = "zwcad";
                    else if (ac[1].ToLower().Contains("bricscad"))
                        addNodes[0].Attributes["value"].Value = "bcad";
                    else
                        addNodes[0].Attributes["value"].Value = ac[1].ToLower().Contains("progecad") ? "icad" : "acad";
                    addNodes[1].Attributes["value"].Value = Vars.IxdeRopath;
                    uiConfig.Save(Vars.IxdeRopath + "\\brandui.exe.config");
                    LogBL.WriteLog("brandui.exe.config modified variables");

                    // The rename applies only when both plain names are missing. That happens on a
                    // 64-bit key whose branch extracted the x64 resources under their own names.
                    // File.Move throws if the x64 file is not there either.
                    if (is64)
                    {
                        if (!File.Exists(Vars.IxdeRopath + "\\brandui.exe") && !File.Exists(Vars.IxdeRopath + "\\iutility.dll"))
                        {
                            File.Move(Vars.IxdeRopath + "\\branduix64.exe", Vars.IxdeRopath + "\\brandui.exe");
                            File.Move(Vars.IxdeRopath + "\\iutilityx64.dll", Vars.IxdeRopath + "\\iutility.dll");
                            LogBL.WriteLog("branduix64.exe renamed to  brandui.exe");
                            LogBL.WriteLog("iutilityx64.dll renamed to  iutility.dll");
                        }
                    }
                    // brandui.exe and iutility.dll are required at this point: File.Copy throws
                    // into the outer catch if either is missing from the data folder. Every copy
                    // into the install folder here overwrites the existing file.
                    File.Copy(Vars.IxdeRopath + "\\brandui.exe", ac[1] + "\\brandui.exe", true);
                    File.Copy(Vars.IxdeRopath + "\\iutility.dll", ac[1] + "\\iutility.dll", true);
                    LogBL.WriteLog("copied " + ac[1] + "\\brandui.exe");
                    LogBL.WriteLog("copied " + ac[1] + "\\iutility.dll");
                    // The optional libraries are copied only when they are present in the data
                    // folder. A branch that extracted none of them skips these copies without
                    // error.
                    if (File.Exists(Vars.IxdeRopath + "\\ManagedWrapper.dll"))
                    {
                        File.Copy(Vars.IxdeRopath + "\\ManagedWrapper.dll", ac[1] + "\\ManagedWrapper.dll", true);
                        LogBL.WriteLog("copied " + ac[1] + "\\ManagedWrapper.dll");
                    }
                    if (File.Exists(Vars.IxdeRopath + "\\Interop.IntelliCAD.dll"))
                    {
                        File.Copy(Vars.IxdeRopath + "\\Interop.IntelliCAD.dll", ac[1] + "\\Interop.IntelliCAD.dll", true);
                        LogBL.WriteLog("copied " + ac[1] + "\\Interop.IntelliCAD.dll");
                    }
                    if (File.Exists(Vars.IxdeRopath + "\\Interop.ZWCAD.dll"))
                    {
                        File.Copy(Vars.IxdeRopath + "\\Interop.ZWCAD.dll", ac[1] + "\\Interop.ZWCAD.dll", true);
                        LogBL.WriteLog("Copied " + ac[1] + "\\Interop.ZWCAD.dll");
                    }
                    if (File.Exists(Vars.IxdeRopath + "\\BManagedWrapper.dll"))
                    {
                        File.Copy(Vars.IxdeRopath + "\\BManagedWrapper.dll", ac[1] + "\\BManagedWrapper.dll", true);
                        LogBL.WriteLog("Copied " + ac[1] + "\\BManagedWrapper.dll");
                    }
                    if (File.Exists(Vars.IxdeRopath + "\\DotRas.dll"))
                        File.Copy(Vars.IxdeRopath + "\\DotRas.dll", ac[1] + "\\DotRas.dll", true);
                    // isocp2.shx goes into the Fonts subfolder of the install folder. That folder
                    // must already exist, since File.Copy does not create directories.
                    File.Copy(Vars.IxdeRopath + "\\isocp2.shx", ac[1] + "\\Fonts\\isocp2.shx", true);
                    if (File.Exists(Vars.IxdeRopath + "\\IxdeRoBRANDCsBrxMgd.dll"))
                    {
                        File.Copy(Vars.IxdeRopath + "\\IxdeRoBRANDCsBrxMgd.dll", ac[1] + "\\IxdeRoBRANDCsBrxMgd.dll", true);
                        LogBL.WriteLog("Copied " + ac[1] + "\\IxdeRoBRANDCsBrxMgd.dll");
                    }
                    File.Copy(Vars.IxdeRopath + "\\brandui.exe.config", ac[1] + "\\brandui.exe.config", true);
                    LogBL.WriteLog("copied " + ac[1] + "\\brandui.exe.config");
                    File.Copy(Vars.IxdeRopath + "\\IxdeRoRegisterBRAND.exe", ac[1] + "\\IxdeRoRegisterBRAND.exe", true);

                    // Only one menu survives in the data folder, under the plain
                    // Vars.brandfilename + ".mnu" name: the _ICAD variant for progecad keys and
                    // the _ACAD variant otherwise. The old plain file is deleted first because
                    // File.Move will not overwrite. The move throws if the chosen variant was not
                    // extracted.
                    string brandMenu = Vars.IxdeRopath + "\\" + Vars.brandfilename + ".mnu";
                    string acadMenu = Vars.IxdeRopath + "\\" + Vars.brandfilename + "_ACAD.mnu";
                    string icadMenu = Vars.IxdeRopath + "\\" + Vars.brandfilename + "_ICAD.mnu";
                    if (File.Exists(brandMenu))
                        File.Delete(brandMenu);
                    if (cadKey.Contains("progecad"))
                    {
                        File.Move(icadMenu, brandMenu);
                        if (File.Exists(acadMenu)) File.Delete(acadMenu);
                        FileInfo icadCui = new FileInfo(Vars.IxdeRopath + "\\" + Vars.vvsfilename + "_icad.cui");
                        if (icadCui.Exists) icadCui.Delete();
                    }
                    else
                    {
                        File.Move(acadMenu, brandMenu);
                        if (File.Exists(icadMenu)) File.Delete(icadMenu);
                    }

                    // Keeps a copy of the running setup as IxdeRopath\BrameTro.exe. The copy is
                    // skipped when the program already runs from that path, since File.Copy cannot
                    // copy a file onto itself. brandui.dll is extracted only together with that
                    // copy. Exceptions here are ignored so that the remaining steps still run.
                    try
                    {
                        if (copySetup())
                        {
                            readResDest("brandui.dll", Vars.IxdeRopath + "\\brandui.dll", _assembly);
                        }
                    }
                    catch (Exception)
                    {
                    }
                    // The data-folder copy of brandui.exe is removed once it has been copied to
                    // the install folder. The loaders look for brandui.exe through cadPath, that
                    // is, in the install folder.
                    if (File.Exists(Vars.IxdeRopath + "\\brandui.exe"))
                        File.Delete(Vars.IxdeRopath + "\\brandui.exe");
                    LogBL.WriteLog("Copied " + ac[1] + "\\brandui.dll");
                    if (File.Exists(Vars.IxdeRopath + "\\WPFControlsBRAND.dll"))
                        File.Copy(Vars.IxdeRopath + "\\WPFControlsBRAND.dll", ac[1] + "\\WPFControlsBRAND.dll", true);
                    if (File.Exists(Vars.IxdeRopath + "\\LTCFormBRAND.dll"))
                        File.Copy(Vars.IxdeRopath + "\\LTCFormBRAND.dll", ac[1] + "\\LTCFormBRAND.dll", true);
                    // IxdeRoBRAND.install is moved, not copied, into the install folder. The
                    // existing one is deleted first because File.Move does not overwrite. The
                    // loaders show their missing-file alerts only when findfile finds this marker.
                    if (File.Exists(ac[1] + "\\IxdeRoBRAND.install"))
                        File.Delete(ac[1] + "\\IxdeRoBRAND.install");
                    File.Move(Vars.IxdeRopath + "\\IxdeRoBRAND.install", ac[1] + "\\IxdeRoBRAND.install");
                    // Old status files in the install folder are deleted before the two moves
                    // below, because File.Move does not overwrite.
                    if (File.Exists(ac[1] + "\\IxdeRoBRANDgetApplicationStatus.dll"))
                        File.Delete(ac[1] + "\\IxdeRoBRANDgetApplicationStatus.dll");
                    if (File.Exists(ac[1] + "\\IxdeRoBRAND_getApplicationStatus.lsp"))
                        File.Delete(ac[1] + "\\IxdeRoBRAND_getApplicationStatus.lsp");
                    // Both moves take their files out of IxdeRopath, so they work only once per
                    // extraction. The .dll move throws when the branch above did not extract that
                    // file, and the outer catch then returns false.
                    File.Move(Vars.IxdeRopath + "\\IxdeRoBRAND_getApplicationStatus.lsp", ac[1] + "\\IxdeRoBRAND_getApplicationStatus.lsp");
                    File.Move(Vars.IxdeRopath + "\\IxdeRoBRANDgetApplicationStatus.dll", ac[1] + "\\IxdeRoBRANDgetApplicationStatus.dll");

                    // Each PrintStyleFolder entry is a folder that receives both .ctb files under
                    // their own names. An entry equal to the source folder is skipped, because
                    // File.Copy onto itself throws.
                    for (int p = 0; p < Vars.PrintStyleFolder.Count; p++)
                    {
                        FileInfo source = new FileInfo(Vars.IxdeRopath + "\\BRAND.ctb");
                        FileInfo target = new FileInfo(Vars.PrintStyleFolder[p] + "\\" + source.Name);
                        // The comparison uses full paths lowercased on both sides. A folder entry
                        // that differs from the data folder only in letter case still counts as
                        // the source folder and is skipped.
                        if (source.FullName.ToLower() != target.FullName.ToLower())
                            File.Copy(source.FullName, target.FullName, true);
                    }
                    for (int p = 0; p < Vars.PrintStyleFolder.Count; p++)
                    {
                        FileInfo source = new FileInfo(Vars.IxdeRopath + "\\BRAND10212.ctb");
                        FileInfo target = new FileInfo(Vars.PrintStyleFolder[p] + "\\" + source.Name);
                        if (source.FullName.ToLower() != target.FullName.ToLower())
                            File.Copy(source.FullName, target.FullName, true);
                    }

                    // Only autocad and bricscad keys get print configs. Each target in
                    // PrintConfigFiles is filled from the file of the same name in IxdeRopath
                    // when that file exists; .pmp targets are skipped for bricscad. Errors here
                    // are logged and do not fail the repair.
                    if (cadKey.Contains("autocad") || cadKey.Contains("bricscad"))
                    {
                        LogBL.WriteLog("before Copied print config acad and bcad");
                        try
                        {
                            foreach (string printConfig in Vars.PrintConfigFiles)
                            {
                                // target.Name is the bare file name. A target such as
                                // C:\Plot\IxdeRo DWG To MEGA PDF ACAD.pc3 is therefore filled from
                                // the file of that name in the data folder. A target with no
                                // matching source is skipped without a log entry.
                                FileInfo target = new FileInfo(printConfig);
                                FileInfo source = new FileInfo(Vars.IxdeRopath + "\\" + target.Name);
                                // For a bricscad key, .pmp targets are left alone; for an autocad
                                // key, every target with a source is overwritten. EndsWith here is
                                // case-sensitive, so a target ending in .PMP is not treated as
                                // .pmp.
                                if (source.Exists && (!target.Name.EndsWith(".pmp") || !cadKey.Contains("bricscad")))
                                    File.Copy(source.FullName, target.FullName, true);
                            }
                            LogBL.WriteLog("after Copied print config acad and bcad");
                        }
                        catch (Exception ex)
                        {
                            LogBL.WriteLog("error in copy print config : Ln 3623" + ex.Message + " " + ex.StackTrace);
                        }
                    }
                }

                thread = new Thread(() => UpdateProgress(progresslbl, "Copying File: " + Vars.vvsfilename + ".in..."));
                thread.Start();
                // The .in list is written only when acadlist has lines. With checkedIndex fixed to
                // 0 it always has one, so the file is replaced on every run that reaches this
                // point.
                if (acadlist.Count > 0)
                {
                    FileInfo fullListFile = new FileInfo(Vars.IxdeRopath + @"\" + Vars.vvsfilename + ".in");
                    // CreateText replaces any older .in file and writes UTF-8. Each line is one
                    // field1$field0$field2 record.
                    StreamWriter sw = fullListFile.CreateText();
                    foreach (string s in acadlist)
                    {
                        sw.WriteLine(s);
                    }
                    sw.Close();
                }
                BrameTro.Class.LogBL.WriteLog("Generated " + Vars.vvsfilename + ".in");
                thread = new Thread(() => UpdateProgress(progresslbl, "Writing Registry info...."));
                thread.Start();
                // doRegister runs only when the registerAfterCopy field is set. It runs last,
                // after all files are in place, and an exception from it also ends in the outer
                // catch.
                if (registerAfterCopy) doRegister();
                return true;

            }
            catch (Exception ex)
            {
                // The log line carries the message and the stack trace. The user sees no message
                // box on this path; the caller only gets the false return.
                BrameTro.Class.LogBL.WriteLog("Error during Repair " + ex.Message + " " + ex.StackTrace);
                return false;
            }
        }
    }

}
