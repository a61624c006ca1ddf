/*
 * Copies files embedded as manifest resources in a given assembly out to target paths on disk, and
 * also provides a helper that totals the byte size of a directory tree. Fourteen near-identical
 * methods differ only in the resource folder they read from: bcadv19 to bcadv24, Class, and
 * icad2017 to icad2022 plus icad2024. Each method first removes any file already at the target
 * path, then creates the file fresh and streams the named resource into it in 4096-byte chunks, so
 * a copy only starts once any old file is gone. Errors become modal message boxes captioned with
 * Vars.vvsdirektVersion instead of thrown exceptions, and the methods return void, so a caller
 * cannot tell a finished copy from a skipped one. The methods share no fields; the only outside
 * state they read is Vars.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows;

namespace BrameTro
{
    /// <summary>
    /// Filkopiering och reparation vid ändrade rättigheter
    /// </summary>
  public partial class RepairCopyfile
    {

        /// <summary>
        /// ReadMem BricsCad  tempfilen s
        /// </summary>
        /// <param name="fileName"> "kundanpassningsfilen"</param>  
        /// <param name="desPath">Current  path </param>  
        /// <param name="curAssembly"></param>
        private void readResDestBCADV19(string fileName, string desPath, Assembly curAssembly)
        {
            // desPath must name the target file itself, not its folder. This constructor runs
            // before any try block, so a null path throws straight to the caller instead of
            // showing a message box.
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            // Exists is false both when nothing is at desPath and when desPath names a directory,
            // so in those cases the delete step is skipped. For a directory, OpenWrite below then
            // fails and lands in the last catch.
            if (info.Exists)
            {
                try
                {
                    // Deleting first matters because OpenWrite opens an existing file without
                    // truncating it. If a 10,000-byte old file were kept and a 6,000-byte resource
                    // written over it, the last 4,000 old bytes would remain after the new
                    // content.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    // Only an IOException reaches this branch, such as a target file held open by
                    // another process. The repair check decides whether that failure stops setup
                    // or only skips this file.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        // Exit ends the whole setup process with exit code 1 from inside this
                        // catch, so none of the later copies run. Only a delete that fails with an
                        // IOException in repair mode stops setup this way.
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        // Outside repair mode the same failure is shown as an information box and
                        // the method returns. The old file stays in place and no copy is
                        // attempted.
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    // A read-only file or missing permission raises UnauthorizedAccessException,
                    // which is not an IOException, so it lands here. It only informs and returns,
                    // even in repair mode. C# requires this general catch to stay after the
                    // IOException one.
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            // The copy has its own try so that a failure while creating, reading or writing is
            // reported in a box and not thrown. Execution always continues in the caller
            // afterwards.
            try
            {
                using System.IO.FileStream output = info.OpenWrite();

                // The manifest name is the default namespace, the resource folder and the file
                // name joined by dots, and it must match case exactly. For example, fileName
                // "menu.cui" looks up "BrameTro.bcadv19.menu.cui". An unknown name returns null, so
                // the Read below throws into the catch, which reports it as a rights problem after
                // the target file has already been created.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.bcadv19." + fileName);


                // Each read asks for up to 4096 bytes. The resource length does not need to be a
                // multiple of this, because the loop writes only what each read returned.
                byte[] buf = new byte[4096];
                int size;
                // Read returns how many bytes it filled, which can be fewer than asked, and
                // returns 0 only at the end of the stream. A 10,000-byte resource is read as 4096,
                // 4096 and 1808 bytes, then 0 ends the loop.
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                {
                    // Writing size rather than buf.Length keeps the output byte-for-byte equal to
                    // the resource. On the last 1808-byte pass, writing the whole buffer would
                    // append 2288 leftover bytes from the previous chunk.
                    output.Write(buf, 0, size);
                }
                // Close flushes the buffered bytes to disk. The using declaration disposes the
                // same stream again at the end of the try block, and a FileStream that is already
                // closed accepts that.
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                // Any failure in the copy is shown with the same rights text, including a missing
                // target folder (DirectoryNotFoundException from OpenWrite), so only the appended
                // ex.Message tells which step failed.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }


        /// <summary>
        /// ReadMem BricsCad  tempfilen s
        /// </summary>
        /// <param name="fileName"> "kundanpassningsfilen"</param>  
        /// <param name="desPath">Current  path </param>  
        /// <param name="curAssembly"></param>
        private void readResDestBCADV20(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestBCADV19, with resources from the bcadv20 folder; for
            // example "menu.cui" is read as "BrameTro.bcadv20.menu.cui".
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            // A file at desPath is always replaced, even when its bytes already equal the
            // resource, because nothing compares the two.
            if (info.Exists)
            {
                try
                {
                    info.Delete();
                }
                catch (IOException ex)
                {
                    // Vars.IsRepairMode is read at the moment of failure, so its value when this
                    // method runs decides between ending setup and skipping just this file.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    // The general catch after the delete, in this method and in every sibling,
                    // returns without copying, so a target that cannot be deleted keeps its
                    // previous content.
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();

                // The resource must be embedded under the bcadv20 folder. A file embedded only
                // under bcadv19 is not found here, even with the same fileName.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.bcadv20." + fileName);
                byte[] buf = new byte[4096];
                int size;
                // Here the loop body is a single statement without braces. A second statement
                // added under it needs braces, or it would run only once after the loop ends.
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                // The information icon is used even though the copy failed. Only the delete branch
                // in repair mode uses the error icon.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        private void readResDestBCADV21(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestBCADV19, with resources from the bcadv21 folder
            // ("BrameTro.bcadv21." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // FileInfo.Delete does nothing when the file is already gone. A file removed
                    // by another process between the Exists check and this call therefore just
                    // leads on to the copy.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    // The comparison uses ==, so only the exact InstallMode.Repair value takes the
                    // exiting branch; every other value falls to the skip-and-return branch.
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();

                // fileName is appended unchanged, so the case and extension must match the
                // embedded name exactly. A lowercase "menu.cui" does not find a resource embedded
                // as "Menu.cui".
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.bcadv21." + fileName);
                byte[] buf = new byte[4096];
                int size;
                // The same 4096 buffer is reused on every pass, so each write must happen before
                // the next read overwrites it, which the loop order ensures.
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        private void readResDestBCADV22(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestBCADV19, with resources from the bcadv22 folder
            // ("BrameTro.bcadv22." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // When this delete succeeds but the copy below then fails, the target path is
                    // left with a partial file or no file, because the old file is already gone.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        // MessageBox.Show is modal and blocks until the user clicks OK, so setup
                        // pauses here and ends only after the user confirms the message.
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();

                // The stream returned for an embedded resource is read-only and starts at position
                // 0, so the loop copies it from the first byte without seeking.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.bcadv22." + fileName);
                byte[] buf = new byte[4096];
                int size;
                // The loop stops on the first 0 returned, and a resource of zero length still
                // produces an empty target file, because OpenWrite already created it.
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        private void readResDestBCADV23(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestBCADV19, with resources from the bcadv23 folder
            // ("BrameTro.bcadv23." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // Delete runs only when Exists was true, so on a first install, with no target
                    // yet, this try block is never entered.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        // Because Exit is called from inside a catch block, finally blocks on the
                        // current call stack do not run, and neither do any calls after this one
                        // in the caller.
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();

                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.bcadv23." + fileName);
                // A new 4096-byte buffer is allocated on every call. Nothing is shared between
                // calls, so calls on different target paths do not affect each other's data.
                byte[] buf = new byte[4096];
                int size;
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                // The caption is the same Vars.vvsdirektVersion text used in the delete failures,
                // so the user sees one title for every message this class shows.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        private void readResDestBCADV24(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDestBCADV19, with resources from the bcadv24 folder
            // ("BrameTro.bcadv24." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // The delete uses the path captured in info when it was created. If desPath is
                    // relative, it is resolved against the working directory at that moment.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        // Exit code 1 is the only non-zero code set in this class. Every other
                        // failure path returns normally, so the process exit code reports only
                        // this case.
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();

                // The bcadv24 folder is read here. Resources for a newer folder need a further
                // method of this form, because the folder is fixed in each method's string.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.bcadv24." + fileName);
                byte[] buf = new byte[4096];
                int size;
                // Reading stops only when Read returns 0, not after a set number of passes, so
                // resources of any length are copied in full.
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// ReadMem   tempfilen s
        /// </summary>
        /// <param name="fileName"> "kundanpassningsfilen"</param>  
        /// <param name="desPath">Current  path </param>  
        /// <param name="curAssembly"></param>
        private void readResDest(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as the versioned copies, but resources come from the Class folder
            // ("BrameTro.Class." + fileName). Every message here also carries the stack trace.
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // This method is called for the same kind of target as the versioned ones. The
                    // only differences are the Class resource folder and the longer message text.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        // The stack trace is appended after a space, so the box shows the chain of
                        // calls up to the failing delete along with the message.
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message + " " + ex.StackTrace, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message + " " + ex.StackTrace, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message + " " + ex.StackTrace, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    // As in the versioned methods, a non-IOException failure, for example
                    // UnauthorizedAccessException on a read-only file, returns here without
                    // copying, even in repair mode.
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();

                // Resources under the Class folder are looked up with the same dotted naming, for
                // example "menu.cui" as "BrameTro.Class.menu.cui".
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.Class." + fileName);


                byte[] buf = new byte[4096];
                int size;
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                {
                    // Here the loop body has braces, but it behaves exactly like the brace-less
                    // loops in the other methods.
                    output.Write(buf, 0, size);
                }
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                // The stack trace in this message also shows whether OpenWrite, the resource
                // lookup, Read or Write threw, which the short messages in the other methods do
                // not.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message + " " + ex.StackTrace,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        ///   icad 2017  
        /// <param name="fileName">cui fil som ska kopieras</param>
        /// <param name="desPath">målfilens sökväg</param>
        /// <param name="curAssembly"></param>
        /// </summary>
        public void readResDesticad2017(string fileName, string desPath, Assembly curAssembly)
        {
            // Same delete-then-copy steps as readResDestBCADV19, with resources from the icad2017
            // folder; for example "menu.cui" is read as "BrameTro.icad2017.menu.cui". Unlike the
            // BricsCAD copies, this method is public.
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // Being public, this method can be called from outside the class, so the
                    // delete and the possible Exit here can run without any check made elsewhere
                    // in this file.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        // The error box in repair mode differs from the non-repair branch in both
                        // text and icon, which lets a user tell a stopped setup from a skipped
                        // file.
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();
                // The icad2017 folder is chosen solely by this string, so a caller must pick the
                // method that matches the folder holding the file.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.icad2017." + fileName);
                byte[] buf = new byte[4096];
                int size;
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                // After this message the method simply returns, so the caller continues with its
                // next step whether or not the file was written.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        /// <summary>
        ///   icad 2018 
        /// <param name="fileName">cui fil som ska kopieras</param>
        /// <param name="desPath">målfilens sökväg</param>
        /// <param name="curAssembly"></param>
        /// </summary>
        public void readResDesticad2018(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDesticad2017, with resources from the icad2018 folder
            // ("BrameTro.icad2018." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // A successful delete leaves info.Exists unchanged until Refresh is called,
                    // but nothing below reads Exists again, so the copy still proceeds.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();
                // Only the prefix differs from readResDesticad2017. Keeping the other steps
                // identical keeps the error behaviour the same for every folder.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.icad2018." + fileName);
                byte[] buf = new byte[4096];
                int size;
                // Each chunk is written straight to output, so at most 4096 bytes of the resource
                // are held in memory at once, whatever its size.
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        /// <summary>
        ///   icad 2019 
        /// <param name="fileName">cui fil som ska kopieras</param>
        /// <param name="desPath">målfilens sökväg</param>
        /// <param name="curAssembly"></param>
        /// </summary>
        public void readResDesticad2019(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDesticad2017, with resources from the icad2019 folder
            // ("BrameTro.icad2019." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // A target file open in another program makes this delete fail with an
                    // IOException, which is routed to the repair-mode check below.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();
                // Resources for this method must be embedded under the icad2019 folder with
                // exactly the name passed in fileName.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.icad2019." + fileName);
                byte[] buf = new byte[4096];
                int size;
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                // Because the method returns void and this catch swallows the exception, a failed
                // copy here is visible only through the message box.
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        ///   icad 2020 
        /// <param name="fileName">cui fil som ska kopieras</param>
        /// <param name="desPath">målfilens sökväg</param>
        /// <param name="curAssembly"></param>
        /// </summary>
        public void readResDesticad2020(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDesticad2017, with resources from the icad2020 folder
            // ("BrameTro.icad2020." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // Deleting before writing, as in every copy method here, keeps a shorter new
                    // resource from leaving old trailing bytes behind.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();
                // The icad2020 folder is read here. Only the prefix separates this method from its
                // siblings.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.icad2020." + fileName);
                byte[] buf = new byte[4096];
                int size;
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        /// <summary>
        ///   icad 2021  
        /// <param name="fileName">cui fil som ska kopieras</param>
        /// <param name="desPath">målfilens sökväg</param>
        /// <param name="curAssembly"></param>
        /// </summary>
        public void readResDesticad2021(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDesticad2017, with resources from the icad2021 folder
            // ("BrameTro.icad2021." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // The delete runs only if a file exists at desPath, so calling this again
                    // after a failed copy may find a partial file and replace it.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();
                // A name not embedded under icad2021 gives null here, which, as in the first
                // method, ends in the rights message with an empty target file created.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.icad2021." + fileName);
                byte[] buf = new byte[4096];
                int size;
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        ///   icad 2022 
        /// <param name="fileName">cui fil som ska kopieras</param>
        /// <param name="desPath">målfilens sökväg</param>
        /// <param name="curAssembly"></param>
        /// </summary>
        public void readResDesticad2022(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDesticad2017, with resources from the icad2022 folder
            // ("BrameTro.icad2022." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // Deleting here, rather than overwriting in place, means a file with other
                    // permissions is recreated with the default permissions for the folder.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();
                // The icad2022 folder is read here, and the icad methods have no icad2023 prefix,
                // so no method in this class reads one.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.icad2022." + fileName);
                byte[] buf = new byte[4096];
                int size;
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }
        /// <summary>
        ///   icad 2024 
        /// <param name="fileName">cui fil som ska kopieras</param>
        /// <param name="desPath">målfilens sökväg</param>
        /// <param name="curAssembly"></param>
        /// </summary>
        public void readResDesticad2024(string fileName, string desPath, Assembly curAssembly)
        {
            // Same steps as readResDesticad2017, with resources from the icad2024 folder
            // ("BrameTro.icad2024." + fileName).
            System.IO.FileInfo info = new System.IO.FileInfo(desPath);
            if (info.Exists)
            {
                try
                {
                    // The delete and copy are not atomic. Between the two steps, the target path
                    // briefly holds no file at all.
                    info.Delete();
                }
                catch (IOException ex)
                {
                    if (Vars.IsRepairMode == InstallMode.Repair)
                    {
                        System.Windows.MessageBox.Show("Rpair Failed " + ex.Message, Vars.vvsdirektVersion,
                                          MessageBoxButton.OK, MessageBoxImage.Error);
                        System.Environment.Exit(1);
                    }
                    else
                    {
                        MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message, Vars.vvsdirektVersion,
                      MessageBoxButton.OK, MessageBoxImage.Information);
                    return;
                }

            }
            try
            {
                using System.IO.FileStream output = info.OpenWrite();
                // The icad2024 folder is read here. This is the last of the icad prefixes handled
                // in this class.
                System.IO.Stream manifestResourceStream = curAssembly.GetManifestResourceStream("BrameTro.icad2024." + fileName);
                byte[] buf = new byte[4096];
                int size;
                while ((size = manifestResourceStream.Read(buf, 0, 4096)) > 0)
                    output.Write(buf, 0, size);
                output.Close();
                // The resource stream is closed after the output stream is flushed. The order does
                // not affect the written bytes, because every chunk was already passed to
                // output.Write.
                manifestResourceStream.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Användaren behöver fulla systemrättigheter till. " + ex.Message,
                  Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Information);
            }
        }

        /// <summary>
        /// Summerar storleken på filerna i en katalog, valfritt med underkataloger
        /// </summary>
        private long CalculateDirectorySize(DirectoryInfo directory, bool includeSubdirectories)
        {
            // The total is a long, so directory trees larger than int.MaxValue bytes, about 2 GB,
            // still add up correctly.
            long totalSize = 0;
            // GetFiles lists only the files directly inside this directory. With no try here, an
            // UnauthorizedAccessException or DirectoryNotFoundException from an unreadable or
            // removed folder goes to the caller.
            FileInfo[] files = directory.GetFiles();

            foreach (FileInfo file in files)
            {
                // Length is each file's size in bytes, so the result counts file contents only,
                // not space taken by folder entries.
                totalSize += file.Length;
            }

            // For example, files of 100 and 200 bytes plus a subfolder holding a 50-byte file give
            // 300 when this flag is false and 350 when it is true.
            if (includeSubdirectories)
            {
                DirectoryInfo[] dirs = directory.GetDirectories();
                foreach (DirectoryInfo dir in dirs)
                {
                    // The recursion always passes true, so once subfolders are included every
                    // deeper level is summed too; the call depth grows with the folder nesting
                    // depth.
                    totalSize += CalculateDirectorySize(dir, true);
                }
            }
            // A directory with no files and no subfolders returns 0, the starting value.
            return totalSize;
        }
    }


}
