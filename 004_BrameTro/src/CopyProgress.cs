using System;
using System.IO;
using System.Threading;
using System.Windows.Controls;
using System.Windows.Threading;

namespace BrameTro
{
    /// <summary>
    /// What the copy procedures (Copyfile, RepairCopyfile) share: progress shown on the wizard's
    /// page and the check of the data folder. The copy runs on a pool thread, so every change to
    /// the page is posted to the page's Dispatcher.
    /// </summary>
    public abstract class CopyProgress
    {
        protected Dispatcher dispatcher;

        protected void UpdateProgress(Label progresslbl, string text)
        {
            dispatcher.BeginInvoke(DispatcherPriority.Background, new SendOrPostCallback((object state) =>
            {
                progresslbl.Content = text;
            }), null);
        }

        protected void SetProgressBarValue(ProgressBar progressbar, double value)
        {
            dispatcher.BeginInvoke(DispatcherPriority.Background, new SendOrPostCallback((object state) =>
            {
                progressbar.SetValue(System.Windows.Controls.Primitives.RangeBase.ValueProperty, value);
            }), null);
        }

        /// <summary>
        /// True when the folder exists (it is created when missing) and a file can be written in it.
        /// </summary>
        protected bool folderControl(string path)
        {
            try
            {
                Directory.CreateDirectory(path);
                string probe = Path.Combine(path, Vars.setupname + ".tmp");
                File.WriteAllText(probe, string.Empty);
                File.Delete(probe);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Keeps a copy of the running setup as IxdeRopath\BrameTro.exe, which the uninstall entry
        /// and the "Verktyg" shortcut start. False when the setup already runs from there, since
        /// File.Copy cannot copy a file onto itself.
        /// </summary>
        protected bool copySetup()
        {
            FileInfo setupCopy = new FileInfo(Vars.IxdeRopath + "\\BrameTro.exe");
            if (System.Windows.Forms.Application.ExecutablePath.ToLower() == setupCopy.FullName.ToLower())
                return false;
            File.Copy(System.Windows.Forms.Application.ExecutablePath, setupCopy.FullName, true);
            return true;
        }
    }

    public partial class RepairCopyfile : CopyProgress
    {
        // False when Copyfile hands its copy on to this one: the install registers with its own
        // doRegister, which starts or keeps the trial, instead of the repair's.
        internal bool registerAfterCopy = true;
    }
}
