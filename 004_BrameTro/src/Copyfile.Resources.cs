/*
 * Streams files embedded in the running assembly out to disk, with one copy method per
 * resource-name prefix, plus a recursive helper that sums directory sizes. Every copy method runs
 * the same two phases: it removes any file at the target path, then opens that path for writing
 * and copies the resource into it in 4096-byte chunks. The methods keep no fields of their own.
 * The only shared state is read from Vars: IsRepairMode decides whether a failed delete ends the
 * process, and vvsdirektVersion is the caption of every message box. No copy method returns a
 * result, so a caller cannot tell a finished copy from a reported failure.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows;

namespace BrameTro
{
    public partial class Copyfile //stream in a file
    {
        // AutoCAD_2020--------------------------------------------
        private void readResDestAC2020(string fileName, string desPath, Assembly curAssembly)
        {
            // Copies the embedded resource "BrameTro.acad2020." plus fileName to desPath and
            // replaces any file already there. desPath must be a full file path, not a folder. The
            // method returns no status: failures show up only in a message box, or end the process
            // in repair mode.
            FileInfo fileInfo = new FileInfo(desPath);
            // The old file is deleted first because FileInfo.OpenWrite opens an existing file
            // without truncating it. Without the delete, a new resource shorter than the old file
            // would leave the old file's trailing bytes behind. When no file exists, this phase is
            // skipped and OpenWrite creates the file.
            if (fileInfo.Exists)
            {
                // The delete has its own try, separate from the copy below, so a delete failure
                // returns before any new file is opened.
                try
                {
                    // Delete throws IOException for cases such as the file being open in another
                    // process. A read-only file or a lack of permission raises
                    // UnauthorizedAccessException instead, which is not an IOException and so
                    // reaches the second catch.
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    // This is the only branch that can end the process, and only for an
                    // IOException from the delete in repair mode. An access-denied failure goes to
                    // the catch below and returns, even in repair mode.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        // MessageBox.Show is modal, so the exit below waits until the user
                        // dismisses the error box.
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // This ends the whole process with exit code 1. No later file in this run
                        // is written, and the caller's remaining steps do not run.
                        Environment.Exit(1);
                    }
                    else
                    {
                        // Outside repair mode the method reports the failure and returns. The old
                        // file stays as it was, the copy is skipped and the caller carries on.
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch(Exception e2) 
                {
                    // Catches every other failure from Delete in any install mode. The copy phase
                    // is skipped, and the existing file keeps its old content.
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            // This try has no repair-mode branch. A failure while creating or writing the target,
            // or while reading the resource, only shows a message, whatever the mode.
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // The manifest name is this prefix followed by fileName, and the lookup is
                // case-sensitive, so fileName must match the embedded name exactly, extension
                // included. If no resource has that name, the call returns null and the Read below
                // throws into the catch. By then OpenWrite has already created the target as an
                // empty file.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.acad2020." + fileName);

                // 4096 is only the chunk size: resources of any length are copied in as many
                // passes as they need.
                byte[] buffer = new byte[4096];
                int bytesRead;
                // Read returns the number of bytes it actually placed in the buffer, and 0 only at
                // the end of the stream. For a 10,000-byte resource the loop reads 4096, 4096 and
                // 1808 bytes, then gets 0 and stops.
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    // Writing bytesRead bytes rather than the whole buffer matters on the last
                    // pass. With 1808 bytes read, the other 2288 buffer bytes still hold the
                    // previous chunk and must not reach the file.
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                // Close flushes and releases the target here. The using declaration disposes it
                // again at the end of the block, which has no further effect on a closed stream.
                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch(Exception e)
            {
                // If the failure happens after writing has started, the target keeps whatever
                // chunks were written before it.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }
        // AutoCAD_2021----------------------------------------------
        private void readResDestAC2021(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.acad2021." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // The existence test is made once. If the file disappears before Delete runs, Delete
            // does not throw for a missing file, and the copy still goes ahead.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    // In repair mode, a target that cannot be deleted stops the whole process with
                    // exit code 1. In other modes only this one file is skipped.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // Nothing after this call runs, neither the rest of this method nor the
                        // caller's remaining copies.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch(Exception e2) 
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            // OpenWrite creates the file but not its folder. If the directory part of desPath does
            // not exist, it throws DirectoryNotFoundException, which the catch below reports.
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // Names under this prefix are separate from the acad2020 ones, so the same
                // fileName can carry different bytes for each prefix.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.acad2021." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                // An empty resource returns 0 on the first Read, so the loop body never runs and
                // the target is left as a zero-byte file.
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch(Exception e)
            {
                // The failure is not passed back, so the caller continues as though the file had
                // been written.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // AutoCAD_2023-------------------------------------------------
        private void readResDestAC2023(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.acad2023." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // desPath is treated as a file. If it names an existing directory, Exists is false,
            // and OpenWrite below fails into the last catch.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    // Vars.IsRepairMode is read at the moment of failure, not when the method
                    // starts.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // A missing resource under "BrameTro.acad2023." shows up as an exception from
                // Read, not from this lookup.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.acad2023." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // The message shown here is the same text used for delete failures, with the
                // exception's own message appended.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // AutoCAD_2024-------------------------------------------------
        private void readResDestAC2024(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.acad2024." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            if (fileInfo.Exists)
            {
                try
                {
                    // Delete removes only this one file. The folder holding desPath and any other
                    // files in it are left alone.
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // Exit code 1 is the only signal the launching process receives. The
                        // message box above is the only place the cause is shown.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // fileName is appended as given, so it must already include any dot-separated
                // folder parts that sit between this prefix and the file's own name.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.acad2024." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    // Each pass writes exactly what the matching Read returned, so the target ends
                    // up the same length as the resource.
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // Because the delete phase has already succeeded, a failure here can leave the
                // path empty or partly written, with the old file gone.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // AutoCAD_2022----------------------------------------------
        private void readResDestAC2022(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.acad2022." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // An existing target is always replaced, even when its content already matches the
            // resource.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // A repair run ends here on the first file that cannot be deleted. Files
                        // copied earlier in the run stay on disk.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // Each per-release prefix selects its own embedded set, so copying to a release
                // needs the method with the matching prefix.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.acad2022." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                // The output is closed before the input. Both are closed only after the loop has
                // copied every byte.
                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // A full disk or a folder without write access ends up here and is only reported.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // DesignHelpers ACad-----------------------------------------
        private void copyDHFiles(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.DHacad." resource prefix.
            // That prefix is shared by every version, so one file set serves them all.
            FileInfo fileInfo = new FileInfo(desPath);
            // The target path is chosen entirely by the caller; the resource name does not affect
            // where the file is written.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // As in the other copy methods, only an IOException from the delete, and
                        // only in repair mode, ends the process.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // This prefix has no release part, so calling the method for several targets
                // writes the same bytes to each one.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.DHacad." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // The caller gets no indication that this shared file failed to copy.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }
        // MaginicsCAD-------------------------------------------------
        public void readResDest(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.Class." resource prefix.
            // Unlike the AutoCAD copies this method is public, so other classes can call it
            // directly.
            FileInfo fileInfo = new FileInfo(desPath);
            // The same delete-then-copy rules apply. An existing file is replaced, and a failed
            // delete skips the copy.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // Being public does not change the failure handling: an outside caller can
                        // also have the process ended by this call in repair mode.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // "BrameTro.Class." plus fileName must equal a manifest resource name exactly, or
                // Read fails on a null stream.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.Class." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // Callers outside this class get the same silent result. Only the message box
                // shows that the copy failed.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }
        // MaginicsCAD2017-------------------------------------------------
        public void readResDesticad2017(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.icad2017." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // Each icad method differs from the others only in the resource prefix it reads.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    // In repair mode a target locked by another process ends the run here, before
                    // anything is written.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // Resources for the 2017 release are looked up under "BrameTro.icad2017.",
                // separate from every other prefix.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.icad2017." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // The target may already exist as an empty or partial file when this message
                // appears.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // MaginicsCAD2018-------------------------------------------------
        public void readResDesticad2018(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.icad2018." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // A file that cannot be removed is never written over in place: the method either
            // deletes it first or leaves it alone.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // The error text comes from the IOException, which is shown in the box
                        // before the process exits.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // Only the prefix selects the 2018 set. fileName itself is the same form of name
                // the other methods use.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.icad2018." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // Write and read errors are both reported through this single catch, with no way
                // to tell them apart afterwards.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // MaginicsCAD2019-------------------------------------------------
        public void readResDesticad2019(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.icad2019." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // The method does not check that desPath's folder exists. That only becomes a failure
            // when OpenWrite runs.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    // Access-denied failures on delete return here in every mode, so a repair run
                    // continues past them.
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // A fileName that exists under another prefix but not under "BrameTro.icad2019."
                // still fails here as a missing resource.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.icad2019." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // After this message the method ends normally, and the caller's next copy runs.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // MaginicsCAD2020-------------------------------------------------
        public void readResDesticad2020(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.icad2020." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // The method is synchronous, and the modal message boxes block the calling thread
            // until they are dismissed.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // This exit skips every remaining copy in the run, not just this file.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // The 2020 set is read under "BrameTro.icad2020.", which is a separate name space
                // from the acad2020 prefix.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.icad2020." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // A partial file left behind here is replaced on the next run, because the delete
                // phase removes any existing target.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // MaginicsCAD2021-------------------------------------------------
        public void readResDesticad2021(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.icad2021." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // Running the method twice on the same path gives the same result, because the second
            // run deletes the first copy before writing.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    // This return skips the copy phase, so no empty file is created when the
                    // delete fails.
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // The stream from GetManifestResourceStream is read from its start, so the whole
                // resource is copied each time.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.icad2021." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // Failures are not rethrown, so no exception from this method ever reaches the
                // caller.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // MaginicsCAD2022-------------------------------------------------
        public void readResDesticad2022(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.icad2022." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // desPath can be relative; FileInfo resolves it against the process's current
            // directory.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        // The process exits with code 1, the same value used by every other copy
                        // method here.
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // Resources for the 2022 release are read under "BrameTro.icad2022." plus
                // fileName.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.icad2022." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // The exception text appended to the message is the only detail of what went
                // wrong.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // MaginicsCAD2024-------------------------------------------------
        public void readResDesticad2024(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the "BrameTro.icad2024." resource
            // prefix.
            FileInfo fileInfo = new FileInfo(desPath);
            // There is no method here for a 2023 icad prefix; only the releases with their own
            // method can be copied.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        // Skipping only this file lets the run go on to the next copy outside
                        // repair mode.
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // Resources for the 2024 release are read under "BrameTro.icad2024." plus
                // fileName.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.icad2024." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // As in the other methods, a failure after the target was created leaves that file
                // on disk.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        // CUSTPDFW-------------------------------------------------
        private void copyCUSTPDFW(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestAC2020, reading from the top level of the
            // "BrameTro.IxdeRoPDFWriter." resource prefix. Files kept under its Driver folders
            // need copyCUSTPDFW1 or copyCUSTPDFW2.
            FileInfo fileInfo = new FileInfo(desPath);
            // Delete failures follow the same repair-mode rule here as in the release methods.
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // The method reads names directly under "BrameTro.IxdeRoPDFWriter." followed by
                // fileName.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.IxdeRoPDFWriter." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // A failed copy of one file in this set does not stop the copies of the other
                // files.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }
        /// <summary>
        /// Same steps as copyCUSTPDFW, reading from the "BrameTro.IxdeRoPDFWriter.Driver."
        /// resource prefix.
        /// </summary>
        private void copyCUSTPDFW1(string fileName, string desPath, Assembly curAssembly)
        {
            // The target folder is independent of the resource prefix, so the Driver file can be
            // written to any path the caller picks.
            FileInfo fileInfo = new FileInfo(desPath);
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // Names under the Driver segment are looked up as
                // "BrameTro.IxdeRoPDFWriter.Driver." plus fileName.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.IxdeRoPDFWriter.Driver." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // Only a message box reports the failure; the caller receives no status.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }
        /// <summary>
        /// Same steps as copyCUSTPDFW, reading from the "BrameTro.IxdeRoPDFWriter.Driver.X64."
        /// resource prefix.
        /// </summary>
        private void copyCUSTPDFW2(string fileName, string desPath, Assembly curAssembly)
        {
            // A file already at desPath is deleted first, so OpenWrite always starts from a new,
            // empty file.
            FileInfo fileInfo = new FileInfo(desPath);
            if (fileInfo.Exists)
            {
                try
                {
                    fileInfo.Delete();
                }
                catch (IOException e1)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        MessageBox.Show("Rpair Failed " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Error);
                        Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " +e1.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                        return;
                    }
                }
                catch (Exception e2)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e2.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    return;
                }

            }
            try
            {
                using FileStream fileStreamOut = fileInfo.OpenWrite();

                // The X64 files are reached through this longer prefix. The same fileName under
                // the shorter Driver prefix names a different resource.
                Stream fileStreamIn = curAssembly.GetManifestResourceStream("BrameTro.IxdeRoPDFWriter.Driver.X64." + fileName);

                byte[] buffer = new byte[4096];
                int bytesRead;
                while ((bytesRead = fileStreamIn.Read(buffer, 0, 4096)) > 0)
                {
                    fileStreamOut.Write(buffer, 0, bytesRead);
                }

                fileStreamOut.Close();
                fileStreamIn.Close();
            }
            catch (Exception e)
            {
                // The same reporting-only handling applies: the method returns normally after the
                // message.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + e.Message, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
        }

        /// <summary>
        /// Returns the total byte length of the files directly inside directory. When
        /// includeSubdirectories is true, it adds the files in every nested folder at any depth.
        /// Nothing is caught, so a missing or inaccessible folder throws to the caller. Example:
        /// files of 100 and 250 bytes plus a subfolder holding 50 bytes give 350 with false and 400
        /// with true.
        /// </summary>
        private long CalculateDirectorySize(DirectoryInfo directory, bool includeSubdirectories)
        {
            // The sum starts at 0, so an empty directory returns 0.
            long totalSize = 0L;

            // Examine all contained files.
            FileInfo[] files = directory.GetFiles();
            // GetFiles with no arguments lists only the files at this level; the recursion below
            // counts the nested ones.
            foreach (FileInfo file in files)
                totalSize += file.Length;

            // Examine all contained directories.
            if (includeSubdirectories)
            {
                // GetDirectories lists only the immediate children, and each child is then walked
                // by its own recursive call.
                DirectoryInfo[] dirs = directory.GetDirectories();
                // The recursive call always passes true, so once subfolders are included they are
                // summed at every depth below.
                foreach (DirectoryInfo dir in dirs)
                    totalSize += CalculateDirectorySize(dir, true);
            }

            // The result counts file content lengths only. Folders themselves add nothing to the
            // total.
            return totalSize;
        }
    }
}
