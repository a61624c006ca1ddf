/*
 * Installs files that are embedded in the assembly as manifest resources, and checks for a PDF
 * printer. Each copy method takes a resource name or name suffix, a destination and the Assembly
 * to read from. It deletes any file already at the destination, opens a new one, looks the
 * resource up under a fixed prefix (readRes adds fallback prefixes built from Vars.setupname, and
 * readResVVS uses the name as given), then streams it across in 4096-byte blocks. Failures show a
 * message box and return, except a locked file during repair, which ends the process. The methods
 * share state only through Vars: they read the repair mode and the caption strings, and readRes
 * also writes Vars.UnInstallResult.
 */
using BrameTro.Class;
using System;
using System.Drawing.Printing;
using System.IO;
using System.Management;
using System.Reflection;
using System.Windows;

namespace BrameTro
{
    public partial class Copyfile
    {

        /// <summary>
        /// Reports whether the bundled PDF printer is installed with the expected paper set. It
        /// returns true only when a printer named exactly "ixdero pdf writer" (case-insensitive)
        /// has exactly 23 paper sizes and at least one of them starts with "iso-a1". If the printer
        /// is missing, the result stays false.
        /// </summary>
        public bool GetPrinterNamesAndPaperSize()
        {
            // Starts false, so a machine without this printer, or with no printers at all, yields
            // false. It becomes true only inside the paper-size scan below.
            bool result = false;
            // One PrintDocument is reused for every printer. Assigning PrinterName switches its
            // PrinterSettings, so the name and PaperSizes read below always describe the printer
            // just assigned.
            PrintDocument prtDoc = new PrintDocument();

            foreach (String printer in PrinterSettings.InstalledPrinters)
            {
                prtDoc.PrinterSettings.PrinterName = printer;
                // The name is read back from PrinterSettings after assignment and compared as a
                // whole string, so a printer whose name only contains this text does not match
                // here. IsIxdeRoPDFPrinterInstalled uses Contains, so the two checks can
                // disagree for such a name.
                if (prtDoc.PrinterSettings.PrinterName.ToLower() == "ixdero pdf writer")
                {
                    // The paper count must be exactly 23. Any other count, for example 22 or 24,
                    // returns false at once, without checking the names or any later printers.
                    if ((prtDoc.PrinterSettings.PaperSizes.Count == 23))
                    {
                        // The loop does not stop at a match, and result is never set back to
                        // false, so one matching size is enough. For example, a size named "ISO-A1
                        // Portrait" lowercases to "iso-a1 portrait", which starts with "iso-a1",
                        // so the method returns true.
                        foreach (PaperSize size in prtDoc.PrinterSettings.PaperSizes)
                        {
                            if (size.PaperName.ToLower().StartsWith("iso-a1"))
                                result = true;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
            }

            // This is reached when no printer has the exact name, which gives false, or when the
            // named printer passed the count check; then the value shows whether an iso-a1 size
            // was seen.
            return result;
        }
        /// <summary>
        /// Returns true at the first installed printer whose lowercased name contains the text, so
        /// a name with extra words around it also counts. An empty printer list gives false.
        /// </summary>
        private bool IsIxdeRoPDFPrinterInstalled()
        {
            foreach (String printer in PrinterSettings.InstalledPrinters)
            {
                if (printer.ToLower().Contains("ixdero pdf writer"))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Copies one embedded resource into the folder desPath as desPath\fileName. Any existing
        /// file is deleted first. The resource is looked up under "BrameTro.Brand." + fileName.
        /// Drawings and slides then fall back to folders under Vars.setupname.
        /// </summary>
        private void readRes(String fileName, string desPath, Assembly curAssembly)
        {
            // The target is desPath joined to fileName with a backslash, so desPath must name a
            // folder. The folder is not created here, and if it is missing, OpenWrite fails into
            // the final catch.
            FileInfo extDest = new FileInfo(desPath + @"\" + fileName);
            // Start and end log lines bracket the copy. The end line is written only when the copy
            // finished, because every failure path returns or exits before it.
            LogBL.WriteLog("readRes(string fileName, string desPath, Assembly curAssembly) ");
            // The old file is removed first because OpenWrite opens an existing file without
            // truncating it. Copying a shorter resource over a longer file would otherwise leave
            // the old tail bytes at the end.
            if (extDest.Exists == true)
            {
                // The catch clauses go from specific to general: IOException, then
                // UnauthorizedAccessException, then any other exception. C# rejects a general
                // catch placed before a more specific one, so this order must stay.
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // During repair, a locked file aborts the whole setup. The process exits with
                    // code 1 after the message, so nothing after this point runs.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        // Outside repair, a locked file only skips this copy. The message says
                        // that the user needs full system rights, and the old file stays in place.
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (UnauthorizedAccessException)
                {
                    // Both branches show a message that the named program must be closed before
                    // removal, then set Vars.UnInstallResult to false and skip the copy. Repair
                    // names Vars.ProductToRepair; otherwise the text names "CAD program".
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Innan avinstallation av " + Vars.vvscaption + " kan utföras måste " + Vars.ProductToRepair + " stängas.");

                        Vars.UnInstallResult = false;
                        return;
                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Innan avinstallation av " + Vars.vvscaption + " kan utföras måste \"CAD program\" stängas.");
                        Vars.UnInstallResult = false;
                        return;
                    }
                }
                catch (Exception ex)
                {
                    // Any other delete failure skips the file with the rights message and leaves
                    // Vars.UnInstallResult unchanged.
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            // From here on, every failure ends in the catch below with the rights message. This
            // includes a missing folder and a resource that is not found.
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // The lookup tries "BrameTro.Brand." + fileName first, and the fallbacks run only
                // when that returns null. For example, "Plan.DWG" tries "BrameTro.Brand.Plan.DWG",
                // then Vars.setupname + ".BRANDDWG.Plan.DWG". The extension test ignores case, but
                // fileName goes into the resource name unchanged.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.Brand." + fileName);
                if (fileName.ToLower().EndsWith(".dwg") && res == null)
                {
                    res = curAssembly.GetManifestResourceStream(Vars.setupname + ".BRANDDWG." + fileName);
                }
                // Slide files (.sld or .slb) fall back to the Images.slides resources under
                // Vars.setupname. Files with any other extension have no fallback, so a miss
                // leaves res null.
                if ((fileName.ToLower().EndsWith(".sld") || fileName.ToLower().EndsWith(".slb")) && res == null)
                {
                    res = curAssembly.GetManifestResourceStream(Vars.setupname + ".Images.slides." + fileName);
                }
                // Copies in 4096-byte blocks and writes only the count that Read returned. For
                // example, a 10000-byte resource reads 4096, 4096 and 1808 bytes, and then 0 ends
                // the loop. If res is still null, Read throws and the catch runs, and the newly
                // created file stays empty.
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                // Closing here flushes the file. The using declaration disposes wFile again at the
                // end of the try block, and FileStream allows that second dispose.
                wFile.Close();
                res.Close();




            }
            catch (Exception ex)
            {
                // Shows the exception text with the rights message and returns, so the closing log
                // line is not written.
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                return;
            }

            LogBL.WriteLog("readRes(string fileName, string desPath, Assembly curAssembly) ends here ");
        }

        /// <summary>
        /// Copies a resource whose full manifest name is fileName, with no prefix or fallback, into
        /// desPath\fileName. The same string therefore names both the resource and the file on
        /// disk: "BrameTro.Data.list.txt" is written as desPath\BrameTro.Data.list.txt. This method
        /// writes no log lines. An UnauthorizedAccessException from the delete falls into the
        /// general catch, so Vars.UnInstallResult is not touched.
        /// </summary>
        private void readResVVS(String fileName, string desPath, Assembly curAssembly)
        {
            FileInfo extDest = new FileInfo(desPath + @"\" + fileName);

            // Deleting first means OpenWrite writes into a fresh file, not over the tail of an old
            // one.
            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // A locked file during repair ends the whole process with exit code 1 after
                    // the message. In other modes, only this file is skipped and keeps its old
                    // content.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {

                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {

                    // Any other delete error, such as missing rights or a read-only file, skips
                    // the copy after the message.
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }

            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // There is no fallback. If the exact name is not embedded, res is null and the
                // first Read throws into the catch below.
                Stream res = curAssembly.GetManifestResourceStream(fileName);
                // Same 4096-byte loop as readRes. The last block is usually partial and is written
                // with its real length.
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {

                // Unlike the delete handlers, this catch does not return, but it is the last
                // statement, so the method ends either way.
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }


        /// <summary>
        /// Here desPath is the full destination file path, and fileName is used only to build the
        /// resource name "BrameTro.zwcad." + fileName. The target file may therefore have a
        /// different name than the resource.
        /// </summary>
        private void readResDestZW(String fileName, string desPath, Assembly curAssembly)
        {
            // FileInfo is built from desPath alone, so desPath must hold the file name, and its
            // folder must exist. For example, fileName "menu.cuix" with desPath
            // C:\Tools\custom.cuix reads "BrameTro.zwcad.menu.cuix" and writes custom.cuix.
            FileInfo extDest = new FileInfo(desPath);

            // An existing target is deleted first so that OpenWrite, which does not truncate,
            // starts from an empty file.
            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // In repair mode, a locked file is fatal: a message, then exit code 1. In
                    // other modes, the method returns and the target keeps its old content.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {


                    // Other delete errors also leave the old file in place and skip the copy.
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);

                    return;
                }

            }

            try
            {


                using FileStream wFile = extDest.OpenWrite();
                // If no resource has this name, res is null, Read throws and the catch shows the
                // message. By then OpenWrite has already created the target, so an empty file
                // remains.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.zwcad." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                // Read may return fewer than 4096 bytes, and only intLen bytes are written. A
                // 5000-byte resource is copied as 4096 plus 904.
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {


                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.acad2015.".
        /// </summary>
        private void readResDestAC2015(String fileName, string desPath, Assembly curAssembly)
        {
            // Only the last part of desPath names the file on disk. The resource is
            // "BrameTro.acad2015." + fileName, so fileName "acad.mnl" reads
            // "BrameTro.acad2015.acad.mnl" whatever the target is called.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // A locked target during repair stops the process with exit code 1. Otherwise
                    // this file alone is skipped.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // Resource names are matched exactly as built here. A name that is not embedded
                // gives null, and the copy fails into the catch below.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.acad2015." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcad.".
        /// </summary>
        private void readResDestBCAD(String fileName, string desPath, Assembly curAssembly)
        {
            // desPath is the full target path, and its folder is not created here. A missing
            // folder makes OpenWrite fail into the final catch.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // The repair check decides between ending the process with exit code 1 and
                    // skipping only this file after the rights message.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // Same lookup pattern with the "BrameTro.bcad." prefix. There is no fallback name
                // if it is missing.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcad." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                // The file is closed only after the whole resource has been written, so a partly
                // copied file remains only if a read or write fails midway.
                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcadv17.".
        /// </summary>
        private void readResDestBCADV17(String fileName, string desPath, Assembly curAssembly)
        {
            // Same delete-then-copy steps as the other full-path methods; only the resource prefix
            // "BrameTro.bcadv17." differs.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // During repair, a locked file ends the process after the error message. In
                    // install mode, the method returns and the target is left as it was.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // For fileName "x.cui", this reads "BrameTro.bcadv17.x.cui" and writes the bytes
                // to desPath.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcadv17." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcadv18.".
        /// </summary>
        private void readResDestBCADV18(String fileName, string desPath, Assembly curAssembly)
        {
            // The target name comes only from desPath. fileName is used only to form the
            // "BrameTro.bcadv18." resource name.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // In repair, this is fatal with exit code 1. In other modes, the copy is
                    // skipped and the old file stays.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcadv18." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                // Copies until Read returns 0. An empty resource therefore produces an empty
                // target file.
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcadv19.".
        /// </summary>
        private void readResDestBCADV19(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.bcadv19."; apart from that, the steps match the other
            // full-path methods.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // A locked target ends the process only when Vars.IsRepairMode is
                    // InstallMode.Repair. Any other mode shows the rights message and skips the
                    // copy.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // A missing resource gives null, so the Read below throws and the final catch
                // shows the message.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcadv19." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcadv20.".
        /// </summary>
        private void readResDestBCADV20(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.bcadv20."; the target file name and folder come
            // entirely from desPath.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // A locked file is fatal in repair (exit code 1) and skipped in other modes.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcadv20." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                // Each pass writes exactly the bytes just read. Three passes of 4096, 4096 and 100
                // copy an 8292-byte resource.
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }


        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcadv21.".
        /// </summary>
        private void readResDestBCADV21(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.bcadv21."; the steps match the other full-path methods.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // In repair mode, the process exits with code 1 after the error box. Otherwise
                    // the method returns with the old file untouched.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // If this name is not embedded, res is null and the copy ends in the catch,
                // leaving an empty target.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcadv21." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }


        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcadv22.".
        /// </summary>
        private void readResDestBCADV22(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.bcadv22."; desPath must be a full file path in an
            // existing folder.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // Repair mode ends the process on a locked file. Other modes skip this file
                    // only.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // For fileName "a.lsp", this reads "BrameTro.bcadv22.a.lsp".
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcadv22." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcadv23.".
        /// </summary>
        private void readResDestBCADV23(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.bcadv23."; the steps are the same delete, open, look up
            // and copy.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // A locked file during repair exits with code 1. In other modes, the file is
                    // skipped after the rights message.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // The resource name is the prefix plus fileName unchanged, so its case must match
                // the embedded name exactly.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcadv23." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.bcadv24.".
        /// </summary>
        private void readResDestBCADV24(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.bcadv24."; desPath is the full target path.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // In repair, a locked target ends the process. Otherwise this one copy is
                    // skipped.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // A missing resource gives null, and the Read below throws into the catch.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.bcadv24." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.acad2017.".
        /// </summary>
        private void readResDestAC2017(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.acad2017."; the target file name may differ from
            // fileName because only desPath names the file.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // A locked target is fatal in repair (exit code 1) and skipped in other modes.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // For fileName "acad.mnl", this reads "BrameTro.acad2017.acad.mnl" and writes it
                // to desPath.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.acad2017." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.acad2018.".
        /// </summary>
        private void readResDestAC2018(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.acad2018."; apart from that, the steps match
            // readResDestZW.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // In repair mode, the process exits with code 1 after the error box. In other
                    // modes, the old file is kept and the copy is skipped.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // If this resource is not embedded, Read on the null stream throws, and the catch
                // shows the rights message.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.acad2018." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same steps as readResDestZW, with desPath as the full target path. Resources come from
        /// "BrameTro.acad2019.".
        /// </summary>
        private void readResDestAC2019(String fileName, string desPath, Assembly curAssembly)
        {
            // The prefix here is "BrameTro.acad2019."; desPath is the full target path, and its
            // folder must exist.
            FileInfo extDest = new FileInfo(desPath);

            if (extDest.Exists == true)
            {
                try
                {
                    extDest.Delete();
                }
                catch (IOException ex)
                {
                    // During repair, a locked file exits the process with code 1. In the other
                    // modes, this one file is skipped and setup continues.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        System.Environment.Exit(1);

                    }
                    else
                    {
                        System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    // Any non-IO delete failure, such as missing rights, skips the copy and keeps
                    // the old file.
                    System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using FileStream wFile = extDest.OpenWrite();
                // For fileName "acad.mnl", this reads "BrameTro.acad2019.acad.mnl". A missing name
                // gives null, and the copy fails into the catch.
                Stream res = curAssembly.GetManifestResourceStream("BrameTro.acad2019." + fileName);
                byte[] arBuf = new byte[4096];
                int intLen;
                // Copies in 4096-byte blocks until Read returns 0, and writes only the bytes
                // actually read in each pass.
                while ((intLen = res.Read(arBuf, 0, 4096)) > 0)
                {
                    wFile.Write(arBuf, 0, intLen);
                }

                wFile.Close();
                res.Close();

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
    }
}
