/*
 * Copies files embedded as manifest resources in an assembly onto disk, one resource per call.
 * Every method takes the same path: build a FileInfo for the target, delete any file already
 * there, open a new file for writing, look up a resource stream by a prefixed name, and copy it
 * across in 4096-byte blocks. readRes and readResVVS treat desPath as a folder and join fileName
 * to it. The other methods treat desPath as the complete target path and use fileName only to pick
 * the resource under a fixed prefix. Errors raised while deleting or copying are shown in message
 * boxes instead of being passed to the caller, but in repair mode an IOException on delete ends
 * the process with exit code 1.
 */
namespace BrameTro
{
    using System;
    using System.IO;
    using System.Reflection;
    using System.Windows;
    using BrameTro.Class;

    public partial class RepairCopyfile
    {
        /// <summary>
        /// The read res.
        /// </summary>
        /// <param name="fileName">
        /// The file name.
        /// </param>
        /// <param name="desPath">
        /// The des path.
        /// </param>
        /// <param name="curAssembly">
        /// The cur assembly.
        /// </param>
        private void readRes(string fileName, string desPath, Assembly curAssembly)
        {
            // Copies one embedded resource into the file at desPath + "\" + fileName. For example,
            // folder "C:\X" and "a.dwg" give "C:\X\a.dwg", read from the resource
            // "BrameTro.Brand.a.dwg". The method reports failures in message boxes and never throws
            // to the caller.
            FileInfo fi = new FileInfo(desPath + "\\" + fileName);
            // The closing log entry at the end is reached only when the copy completes. A start
            // entry with no matching end entry therefore marks a call that left through one of the
            // catch blocks.
            LogBL.WriteLog("readRes(string fileName, string desPath, Assembly curAssembly) ");

            // The old file is deleted first because FileInfo.OpenWrite opens an existing file at
            // position zero without truncating it. Writing a shorter resource over a longer file
            // would otherwise keep the old trailing bytes.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // If the delete fails with an IOException in repair mode, the process ends
                    // with exit code 1 and the caller never resumes. In any other mode the error
                    // is shown with its stack trace, and the method returns without copying and
                    // without touching the old file.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message,Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        // MessageBox.Show blocks until the user closes the box, so the exit
                        // happens only after the error has been read.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message + " " + e.StackTrace, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }                    
                 
                }
                catch (UnauthorizedAccessException)
                {
                    // UnauthorizedAccessException does not derive from IOException, so it needs
                    // its own catch, placed before the general Exception catch that would
                    // otherwise take it. FileInfo.Delete raises it for a read-only file or a
                    // denied path. Both branches set Vars.UnInstallResult to false and differ only
                    // in which program the message asks the user to close.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Innan avinstallation av " + Vars.vvscaption + " kan utföras måste " + Vars.ProductToRepair + " stängas.");
                      
                        Vars.UnInstallResult = false;
                    }
                    else
                    {
                       MessageBox.Show("Innan avinstallation av " + Vars.vvscaption + " kan utföras måste \"CAD program\" stängas.");                       
                        Vars.UnInstallResult = false;
                    }
                    
                    return;
                }
                catch (Exception ex)
                {
                    // Any remaining delete failure, such as a SecurityException, is reported with
                    // its stack trace and the copy is skipped, leaving Vars.UnInstallResult as it
                    // was.
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message + " " + ex.StackTrace, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // The "BrameTro.Brand." name is tried first, so it takes priority over both
                // fallbacks below. Manifest resource names must match exactly, including case.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.Brand." + fileName);

                // The fallbacks run only while reader is still null. The extension tests
                // lower-case fileName, so "A.DWG" qualifies for the BRANDDWG lookup, but the
                // resource name itself is built from fileName with its casing unchanged.
                if (fileName.ToLower().EndsWith(".dwg") && reader == null)
                {
                    reader = curAssembly.GetManifestResourceStream(Vars.setupname + ".BRANDDWG." + fileName);
                }

                // Only .sld and .slb names get the slides lookup. A name such as "x.txt" has no
                // fallback, so an absent Brand resource leaves reader null.
                if ((fileName.ToLower().EndsWith(".sld") || fileName.ToLower().EndsWith(".slb")) && reader == null)
                {
                    reader = curAssembly.GetManifestResourceStream(Vars.setupname + ".Images.slides." + fileName);
                }

                // If reader is null here, the first Read throws NullReferenceException and the
                // catch below reports it. The file OpenWrite already created stays at zero length.
                byte[] b = new byte[4096];
                int actual;

                // Read returns the number of bytes it filled, which may be fewer than 4096, and
                // returns 0 only at the end of the stream. A 10000-byte resource is written as
                // 4096, 4096 and 1808 bytes before Read returns 0.
                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                // fs is closed here, and the using declaration disposes it again at the end of the
                // block, which has no further effect. reader is released only by its own Close
                // call.
                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // Catches failures from opening the target, reading the resource or writing, such
                // as a full disk. The return skips the closing log entry.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message  + " " + ex.StackTrace,Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
                return;
            }

            LogBL.WriteLog("readRes(string fileName, string desPath, Assembly curAssembly) ends here ");
        }

        /// <summary>
        /// The read resvvs.
        /// </summary>
        /// <param name="fileName">
        /// The file name.
        /// </param>
        /// <param name="desPath">
        /// The des path.
        /// </param>
        /// <param name="curAssembly">
        /// The cur assembly.
        /// </param>
        private void readResVVS(string fileName, string desPath, Assembly curAssembly)
        {
            // The resource name is fileName exactly as given, with no prefix and no fallbacks, and
            // the same string becomes the target's file name inside desPath. For example,
            // "BrameTro.Data.x.cfg" with folder "C:\X" reads that resource and writes
            // "C:\X\BrameTro.Data.x.cfg".
            FileInfo fi = new FileInfo(desPath + "\\" + fileName);
            // Same delete-before-write step as readRes, except that no log entries are written. An
            // UnauthorizedAccessException here falls to the general catch, which leaves
            // Vars.UnInstallResult unchanged.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // In repair mode a failed delete stops the process with exit code 1. Otherwise
                    // the old file stays and the method returns before copying.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message + " " + e.StackTrace, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                    
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message + " " + ex.StackTrace, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // For a name that matches no resource this returns null, and the Read call below
                // then throws into the catch at the end.
                Stream reader = curAssembly.GetManifestResourceStream(fileName);
                byte[] b = new byte[4096];
                int actual;

                // Each pass writes exactly the count Read reported, so the last, shorter block is
                // not padded with stale bytes from an earlier pass.
                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // No return is needed because nothing follows the try statement; the method ends
                // normally either way.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message + " " + ex.StackTrace, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }

        /// <summary>
        /// Here desPath is the full destination file path, not a folder, and fileName only selects
        /// the resource. For example, "a.lsp" reads "BrameTro.zwcad.a.lsp" and writes it to desPath,
        /// whatever file name desPath ends in. The readResDest methods below share this shape and
        /// differ only in the resource prefix.
        /// </summary>
        private void readResDestZW(string fileName, string desPath, Assembly curAssembly)
        {
            // Nothing here creates folders. If the folder part of desPath does not exist,
            // OpenWrite throws DirectoryNotFoundException and the copy catch reports it.
            FileInfo fi = new FileInfo(desPath);
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // From this method on, the messages carry only the exception message, not the
                    // stack trace that readRes and readResVVS append.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        // Exit code 1 ends the process here, so no later file in the same run is
                        // handled.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                    
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // Only this one prefix is tried. A missing resource leaves reader null, and the
                // Read below throws into the catch.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.zwcad." + fileName);
                byte[] b = new byte[4096];
                int actual;

                // An empty resource makes the first Read return 0, so the loop body never runs and
                // the target is created with zero length.
                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // The using declaration still disposes fs when an exception jumps here, so the
                // target file handle is closed even after a failed copy.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }

        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2015." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2015(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // Exists is read only once. FileInfo.Delete does not throw when the file has already
            // gone, so a file removed between the check and the delete is not an error.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // A read-only target makes Delete throw UnauthorizedAccessException. That is
                    // not an IOException, so it reaches the general catch below and returns
                    // without copying in every mode.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                    
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // A 4096-byte resource under this prefix is copied in one full write; the next
                // Read returns 0 and ends the loop.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2015." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // Exceptions from OpenWrite, Read or Write all end here as an information message,
                // and the method then returns normally.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }

        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2017." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2017(string fileName, string desPath, Assembly curAssembly)
        {
            // A null desPath makes the FileInfo constructor throw ArgumentNullException. That
            // constructor sits outside both try blocks, so the exception reaches the caller.
            FileInfo fi = new FileInfo(desPath);
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // Whether the same failure ends the process or only skips this file depends on
                    // the shared Vars.IsRepairMode value at the time of the call.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                    
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }            
            try
            {
                using FileStream fs = fi.OpenWrite();
                // The file name part of desPath plays no part in this lookup; only fileName
                // follows the prefix.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2017." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // A resource of 5000 bytes that fails partway is reported here. Before the
                // exception, the loop will have written any whole 4096-byte blocks it completed.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }

        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2018." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2018(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // The delete comes before OpenWrite because OpenWrite opens with
            // FileMode.OpenOrCreate. After the delete, it always starts a fresh, empty file.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // The IOException catch must precede the general Exception catch; in the
                    // reverse order C# rejects the later catch as unreachable.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                    
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }            
            try
            {
                using FileStream fs = fi.OpenWrite();
                // File.OpenWrite uses FileShare.None, so no other process can open the target
                // while this copy runs.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2018." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // The repair-mode message uses an error icon, while this one and the other
                // non-repair messages use an information icon, both titled with
                // Vars.syvetiaVersion.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }
        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2019." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2019(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // When no file exists at desPath, the delete block is skipped entirely and the copy
            // starts at once.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // The repair branch exits with code 1. The else branch returns, so the file
                    // keeps its previous contents.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                    
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // Resource names are matched exactly, so the value of fileName must match the
                // stored name character for character after this prefix.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2019." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // A DirectoryNotFoundException from a missing target folder is also reported here
                // rather than thrown.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }

        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2020." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2020(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // FileInfo.Delete raises IOException when the file is open in another process, which
            // routes a locked target into the repair-mode check below.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // In repair mode the run cannot continue past a target it cannot replace; the
                    // process exits with code 1 once the user dismisses the message.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
				catch (Exception ex)
				{
					MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
					return;
				}
			}

			try
			{
                using FileStream fs = fi.OpenWrite();
                // For a 100-byte resource, the first Read returns 100, one write follows, and the
                // second Read returns 0.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2020." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // This catch has no return because the method ends right after it.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }
        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2021." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2021(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // Each readResDest method repeats the same delete logic; changing the error handling
            // means changing it in every one of them.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // Outside repair mode the user sees only the exception message and the method
                    // returns without writing anything.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // An 8192-byte resource is written as two full 4096-byte blocks, and the third
                // Read returns 0.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2021." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // fs is disposed by the using declaration on this path, while reader is closed
                // only when the loop finishes without an exception.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }
        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2023." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2023(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // The delete-then-create order means that, between the two steps, no file exists at
            // desPath.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // The repair-mode message shows only e.Message; no stack trace is shown before
                    // the process exits.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // A null reader from an unmatched name throws on the first Read below, which lands
                // in the catch at the end of the method.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2023." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // The caller gets no return value or exception from this method, so it cannot tell
                // from the call alone whether the copy succeeded.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }
        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2024." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2024(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // The target path is taken whole from desPath, so the caller decides both the folder
            // and the file name on disk.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // Exit code 1 is passed to Environment.Exit, which ends the process without
                    // returning to this method.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // The stream is read to its end in 4096-byte chunks, so memory use stays at one
                // buffer however large the resource is.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2024." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // Failures during the copy are shown as information, not as errors, the same as in
                // the other readResDest methods.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);                    
            }
        }

        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.acad2022." + fileName into the file at
        /// desPath.
        /// </summary>
        private void readResDestAC2022(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // Although this method sits after readResDestAC2024, its steps are identical; only the
            // resource prefix below differs.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // A locked file gives IOException here. A read-only file gives
                    // UnauthorizedAccessException, which passes to the general catch instead.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // With fileName "x.lsp", this looks up "BrameTro.acad2022.x.lsp" and no other
                // name.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.acad2022." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // The using declaration closes fs after this catch runs, so the target is not left
                // open.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.DHacad." + fileName into the file at desPath.
        /// </summary>
        private void copyDHFiles(string fileName, string desPath, Assembly curAssembly)
        {
            // The method name differs from its siblings, but it keeps the same path handling:
            // desPath is the full file path.
            FileInfo fi = new FileInfo(desPath);
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // Repair mode exits on a failed delete, and any other mode returns without
                    // copying, so no partial file is written over a locked target.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // Only the "BrameTro.DHacad." prefix is used; there is no lookup under the Brand
                // or setup-name prefixes that readRes tries.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.DHacad." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // As in the other copy catches, the message shows e.Message without the stack
                // trace.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.bcad." + fileName into the file at desPath.
        /// </summary>
        private void readResDestBCAD(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // FileInfo.Delete does nothing when the file is absent, but the Exists check also
            // keeps the try block from running for a new install.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // The exit in repair mode follows the blocking message box, so the user always
                    // sees why the process stopped.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // The resource lookup runs after OpenWrite, so an unknown fileName still leaves an
                // empty file at desPath before the error is shown.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.bcad." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // After this catch, the method returns normally, and the outcome is visible only
                // through the message box.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.bcadv17." + fileName into the file at desPath.
        /// </summary>
        private void readResDestBCADV17(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // The target file is deleted before the copy whenever it exists, even if its contents
            // already match the resource.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // The same IOException either ends the process or skips this file, depending
                    // on Vars.IsRepairMode.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // A 12288-byte resource under this prefix takes three full writes before Read
                // returns 0.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.bcadv17." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // Errors from OpenWrite, such as a denied folder, are shown here without
                // rethrowing.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Same as readResDestZW, but reads "BrameTro.bcadv18." + fileName into the file at desPath.
        /// </summary>
        private void readResDestBCADV18(string fileName, string desPath, Assembly curAssembly)
        {
            FileInfo fi = new FileInfo(desPath);
            // As in readResDestBCADV17, desPath must name the file itself, not a folder, or the
            // delete and OpenWrite act on a path of that name.
            if (fi.Exists)
            {
                try
                {
                    fi.Delete();
                }
                catch (IOException e)
                {
                    // A failed delete in repair mode ends the process with code 1. In other modes
                    // the method returns, and the old file stays in place.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Error);

                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }

                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }
            }

            try
            {
                using FileStream fs = fi.OpenWrite();
                // fileName is appended directly after the dot of "BrameTro.bcadv18.", so it must
                // not start with a separator of its own.
                Stream reader = curAssembly.GetManifestResourceStream("BrameTro.bcadv18." + fileName);
                byte[] b = new byte[4096];
                int actual;

                while ((actual = reader.Read(b, 0, 4096)) > 0)
                {
                    fs.Write(b, 0, actual);
                }

                fs.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // This is the final catch in the method; the using declaration disposes fs after
                // it, and control returns to the caller.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.syvetiaVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
    }
}
