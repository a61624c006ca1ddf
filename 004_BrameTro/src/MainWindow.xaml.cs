/*
 * Drives a WPF setup wizard that installs an add-on into one CAD program picked by the user. It
 * puts one page control at a time into dockPanel1 and keeps the CurrentPage view model in step for
 * the page indicator. The flow runs welcome, an optional licence page, version, product list,
 * copying on a thread-pool delegate, a pre-finish page and the finish page, where the Avsluta
 * button triggers FinishSetup. The product name, install folder and LT flag chosen in LoadProgress
 * are kept in fields and in Vars, and the DLL registration, the shortcut scripts and the CAD
 * launcher read them later. Worker threads never touch controls directly: every UI change from
 * them goes through Dispatcher.BeginInvoke.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Shapes;
using System.IO;
using System.Collections;
using System.Diagnostics;
using System.Windows.Interop;
using System.Text.RegularExpressions;
using System.Security.Principal;

using System.Runtime.InteropServices;
using System.Runtime.Remoting.Messaging;
using System.ComponentModel;

using System.Windows.Markup;
using BrameTro.Class;
using IxdeRoBRANDgetApplicationStatus;
using Microsoft.Win32;
using System.Windows.Threading;
using brandui;
using System.Configuration;
using System.Windows.Media.Animation;


namespace BrameTro
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : INotifyPropertyChanged
    {
        #region Variables

        /// <summary>
        /// Single instance handed out by getInstance. The constructor records itself here only when
        /// no instance exists yet, so the first window created is the one kept.
        /// </summary>
        private static MainWindow _view;
        /// <summary>
        /// True when the chosen product name contains a case-sensitive "LT". It is set in
        /// LoadProgress and read by the copy step, the shortcut scripts and the choice of manual.
        /// </summary>
        private bool IsAutoCADLT;
        /// <summary>
        /// Name (item[0]) of the product chosen in LoadProgress. The shortcut and launcher code
        /// pick executables by lower-case substrings of it.
        /// </summary>
        private string CurrentProductName;
        /// <summary>
        /// Install folder (item[1]) of the chosen product. RegisterDlls and the generated scripts
        /// build executable and working-directory paths by appending to it.
        /// </summary>
        private string CurrentCADProductPath;
        /// <summary>
        /// Progress page created by StartCopy and handed to the copy worker together with the
        /// dispatcher.
        /// </summary>
        private UI_Progress uiprogress;

        /// <summary>
        /// Shell notification call, used in FinishSetup after shortcuts and icons have changed.
        /// </summary>
        [DllImport("Shell32.dll", SetLastError = false)]
        static extern int SHChangeNotify(int eventId, int flags, nint item1, nint item2);
        /// <summary>
        /// Whether the Start menu shortcut the CAD program installed for itself was found. It
        /// starts true and doShortcut only ever sets it to false, so once false it stays false for
        /// the life of this window.
        /// </summary>
        private bool acadshortcutfound = true;

        #endregion




        /// <summary>
        /// Builds the window, decides whether the licence page is needed, then selects the welcome
        /// page. A failure in InitializeComponent is shown but not rethrown, so construction
        /// carries on with whatever the XAML managed to create.
        /// </summary>
        public MainWindow()
        {
            try
            {
                InitializeComponent();

                // Topmost is dropped on deactivation. The window therefore comes to the front at
                // start, because Window_Loaded sets Topmost, but does not stay above other
                // programs once the user switches away.
                Deactivated += MainWindow_Deactivated;
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Error InitializeComponent " + ex.Message + " " + ex.StackTrace);
            }
            // This must run before Pages is first read below. CreatePages reads Vars.showlicterms
            // and the list is built only once, so whether the licence page is included is fixed at
            // that moment.
            CheckAlreadyInstalled();

            // Bindings in the XAML resolve against this window, including CurrentPage and its
            // change notifications.
            DataContext = this;

            if (_view == null) _view = this;
            // Index 0 is the welcome page in both page layouts.
            CurrentPage = Pages[0];
        }

        private void MainWindow_Deactivated(object sender, EventArgs e)
        {
            Topmost = false;
        }

        /// <summary>
        /// Returns the recorded window, creating one on first use. A window created this way has
        /// not been shown.
        /// </summary>
        public static MainWindow getInstance()
        {
            if (_view == null) _view = new MainWindow();
            return _view;
        }

        #region Code Handle

        /// <summary>
        /// True when the current Windows identity is in the built-in Administrators role. Under UAC
        /// this holds only for an elevated process.
        /// </summary>
        internal static bool IsRunAsAdmin()
        {
            WindowsPrincipal principal = new WindowsPrincipal(WindowsIdentity.GetCurrent());

            return principal.IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>
        /// Starts a new copy of this executable with the same arguments through the shell "runas"
        /// verb, which asks for elevation. It returns true once the start call succeeds and false
        /// when it throws. It neither waits for nor watches the new process.
        /// </summary>
        bool Elevate()
        {


            // Restart program and run as admin
            var exeName = System.Windows.Forms.Application.ExecutablePath;
            var cmdLine = Environment.GetCommandLineArgs().ToList();
            // GetCommandLineArgs puts the executable path first, so that element is dropped and
            // only the real arguments are forwarded.
            cmdLine.RemoveAt(0);
            ProcessStartInfo startInfo = new ProcessStartInfo
            {
                UseShellExecute = true,
                WorkingDirectory = Environment.CurrentDirectory,
                FileName = exeName,
                Arguments = string.Join(" ", cmdLine.ToArray()),
                Verb = "runas"
            };

            try
            {
                Process.Start(startInfo);
                return true;
            }
            catch
            {
                return false;
                // Do nothing. Probably the user canceled the UAC window
            }

        }

        private void Window_ContentRendered(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Startup checks run in order: elevation, single instance, then the build date and version
        /// labels. A failing check ends the process with Environment.Exit rather than closing the
        /// window.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            Topmost = true;
            try
            {
                if (!IsRunAsAdmin())
                {
                    // The exit follows whether or not the elevated copy started, so a declined UAC
                    // prompt ends setup without a message.
                    Elevate();
                    Environment.Exit(0);
                }
            }
            catch (Exception)
            {
                Environment.Exit(0);
            }
            // The cursor is reset here. StartCopy later sets Wait, and the result pages set Arrow
            // again.
            Cursor = System.Windows.Input.Cursors.Arrow;

            try
            {
                // Single-instance check. Any other process named BrameTro ends this one.
                foreach (var item in Process.GetProcesses())
                {
                    // Exits on the first other process with this name; the current process id is
                    // compared so the process does not match itself. A failure to list processes
                    // is only reported, and setup continues.
                    if (item.ProcessName == "BrameTro" && item.Id != Process.GetCurrentProcess().Id)
                    {
                        Environment.Exit(0);
                    }
                }
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Process " + ex.Message + " " + ex.StackTrace);
            }

            var identity = WindowsIdentity.GetCurrent();
            var principal = new WindowsPrincipal(identity);
            var isElevated = principal.IsInRole(WindowsBuiltInRole.Administrator);
            if (!isElevated)
            {
                dockPanel1.Children.Clear();
                var page = new UI_NoAdmin();
                page.lbl_info.Content = "Vänligen installera " + Vars.vvscaption + " som administratör.";
                dockPanel1.Children.Add(page);
            }

            // ConfigurationManager.OpenExeConfiguration works from an executable path, so
            // brandui.exe is located next to this program and its .exe.config supplies the labels.
            var branduiExe = new FileInfo(new FileInfo(System.Windows.Forms.Application.ExecutablePath).Directory.FullName + "\\brandui.exe");
            // The defaults from Vars are shown unless the config supplies the values.
            var dfCompileDate = Vars.ConfigCompileDate;
            var dfVersion = Vars.SetupVersion;
            var configCreated = false;
            // When brandui.exe is absent, an empty placeholder is written so the configuration
            // call has a file to open. configCreated records that this method made it, so only
            // that placeholder is deleted afterwards.
            if (!File.Exists(branduiExe.FullName))
            {
                TextWriter tw = new StreamWriter(branduiExe.FullName);
                tw.Close();
                configCreated = true;
            }
            if (File.Exists(branduiExe.FullName.Replace(".exe", ".exe.config")))
            {
                var config = ConfigurationManager.OpenExeConfiguration(branduiExe.FullName);
                try
                {
                    // A missing key gives a null setting, and reading Value then throws; the catch
                    // below takes it. The two reads run in sequence, so if CompileDate exists but
                    // Version does not, the labels show the config date with the default version.
                    dfCompileDate = config.AppSettings.Settings["CompileDate"].Value;
                    dfVersion = config.AppSettings.Settings["Version"].Value;
                }
                catch (Exception)
                {
                }
            }
            // Deletes only a placeholder made above, never an existing brandui.exe.
            if (configCreated) File.Delete(branduiExe.FullName);
            lblcompiledate.Content = dfCompileDate;
            lblVersion.Content = dfVersion;
        }

        /// <summary>
        /// Clears the box when msg is empty, otherwise appends msg on a new line and scrolls to the
        /// end. The work is posted at Background priority, so the method may be called from any
        /// thread; it takes effect after the call returns, in the order the calls were posted.
        /// </summary>
        private void AppendToRichTextBox(RichTextBox richtxt, string msg)
        {
            if (msg == string.Empty)
            {
                Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, new System.Threading.SendOrPostCallback((object state) =>
                {
                    richtxt.SelectAll();
                    richtxt.Selection.Text = string.Empty;
                }), null);
            }
            else
            {
                Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, new System.Threading.SendOrPostCallback((object state) =>
                {
                    richtxt.AppendText(Environment.NewLine + msg);
                    richtxt.ScrollToEnd();
                    richtxt.UpdateLayout();
                }), null);
            }
        }
        #endregion Code Handle

        private void btn_Exit_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
        /// <summary>
        /// Leaves the welcome page. Topmost is cleared before the checks, so their message boxes
        /// appear with the window no longer forced on top.
        /// </summary>
        private void btn_Install_Click(object sender, RoutedEventArgs e)
        {
            Topmost = false;
            try
            {

                // On an unsupported Windows version the process ends after the message. An
                // exception from the check is only shown, and setup goes on to the next page.
                if (!RegistryExt.IsSupportedWindows())
                {
                    System.Windows.MessageBox.Show(Vars.vvscaption + " är utvecklat för operativsystemt Windows 7,8, 10 och 11. Denna dator har annat operativsystem, installationen avbryts.");
                    Environment.Exit(0);
                }

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("Error GetOSFriendlyName " + ex.Message + " " + ex.StackTrace);
            }

            // The licence page appears only when CheckAlreadyInstalled found an elevated run with
            // no earlier installation. Otherwise the wizard goes straight to the version page.
            if (Vars.showlicterms)
            {
                LoadLicense();
            }
            else
            {
                LoadVersion();
            }
        }


        /// <summary>
        /// Shows the licence page with Next disabled. Pages[1] is the licence entry, which exists
        /// only when Vars.showlicterms is true, and that is the only case in which
        /// btn_Install_Click calls this method.
        /// </summary>
        private void LoadLicense()
        {
            dockPanel1.Children.Clear();
            btn_Next.Content = "Nästa";
            btn_Back.IsEnabled = true;
            btn_Next.IsEnabled = false;

            // The page receives the Next button and an overlay style. btn_Cancel_Click hides its
            // overlay again before asking the cancel question.
            var page = new UI_License(btn_Next, UI_License.OverlayStyle.WinForms);


            // Every page is docked at the top of dockPanel1, which holds one page at a time. The
            // Next and Back handlers read that single child as Children[0] to find out where the
            // wizard is.
            page.SetValue(DockPanel.DockProperty, Dock.Top);


            dockPanel1.Children.Add(page);
            CurrentPage = Pages[1];

        }

        /// <summary>
        /// Delegate types for the .NET Framework asynchronous delegate pattern: BeginInvoke runs
        /// the target on a thread-pool thread, and EndInvoke in the callback returns the result.
        /// AsyncCopyfile carries the copier's result, AsyncGetDummyKey the licence lookup and
        /// Asyncshowinternetspeed the speed probe.
        /// </summary>
        private delegate bool AsyncCopyfile(UI_Progress uiprogress, System.Windows.Threading.Dispatcher dispatcher);
        private delegate void AsyncGetDummyKey();
        private delegate bool Asyncshowinternetspeed(UI_InternetSpeedProgress uiprogress, System.Windows.Threading.Dispatcher dispatcher);
        /// <summary>
        /// Runs on the pool thread when showinternetspeed returns. The cast to AsyncResult recovers
        /// the delegate, so EndInvoke can return the slow-connection flag. That flag is passed on
        /// as slowspeed, with the network marked as available.
        /// </summary>
        void LoadInternetSpeedProgress_callback(IAsyncResult ar)
        {
            AsyncResult ret = (AsyncResult)ar;
            Asyncshowinternetspeed worker = (Asyncshowinternetspeed)ret.AsyncDelegate;
            bool progress = worker.EndInvoke(ar);

            // LoadUIRegistrera posts its work to the dispatcher, so calling it from this extra
            // thread still builds the page on the UI thread.
            Thread thread = new Thread(() => LoadUIRegistrera(progress, true));
            thread.Start();



        }

        /// <summary>
        /// Shows the speed-check page and starts the probe. With no network, the registration page
        /// is loaded at once with slowspeed true and network false. The method returns true in both
        /// cases, before the probe finishes.
        /// </summary>
        public bool LoadInternetSpeedProgress()
        {

            dockPanel1.Children.Clear();

            var page = new UI_InternetSpeedProgress();


            page.SetValue(DockPanel.DockProperty, Dock.Top);


            dockPanel1.Children.Add(page);


            // IsNetworkAvailable decides whether the probe runs at all.
            var getlicensedata = new GetLicenseBL();
            if (getlicensedata.IsNetworkAvailable())
            {
                Asyncshowinternetspeed worker = new Asyncshowinternetspeed(showinternetspeed);
                // The probe receives the page and this window's dispatcher, and the callback
                // receives its outcome.
                worker.BeginInvoke(page, Dispatcher, new System.AsyncCallback(LoadInternetSpeedProgress_callback), null);

            }
            else
            {
                LoadUIRegistrera(true, false);
            }



            return true;
        }
        /// <summary>
        /// Posts a value change for the bar to the UI thread at Background priority, so callers on
        /// worker threads never touch the control.
        /// </summary>
        void SetProgressBarValue(System.Windows.Controls.ProgressBar progressbar, double value)
        {
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, new System.Threading.SendOrPostCallback((object state) =>
            {
                progressbar.SetValue(System.Windows.Controls.Primitives.RangeBase.ValueProperty, value);

            }), null);
        }

        /// <summary>
        /// Starts the licence lookup in the background and loops until GblVal.ThreadCompleted turns
        /// true, updating the bar on each pass. It returns true, meaning slow, as soon as the
        /// elapsed time reaches GblVal.SlowSpeedCutOff milliseconds, and false if the flag turns
        /// true first.
        /// </summary>
        public bool showinternetspeed(UI_InternetSpeedProgress uiprogress, System.Windows.Threading.Dispatcher _dispatcher)
        {

            // TickCount is stored as a double, so the difference and the percentage below are
            // computed in floating point rather than by integer division.
            double start = System.Environment.TickCount;

            var getlicensedata = new GetLicenseBL();
            // The lookup is started and never awaited here; the loop below watches
            // GblVal.ThreadCompleted instead of the delegate's result.
            AsyncGetDummyKey getDummyKey = new AsyncGetDummyKey(getlicensedata.GetDummyKey);
            getDummyKey.BeginInvoke(null, null);
            // With a cutoff of zero, the first pass already satisfies elapsed >= cutoff, and the
            // probe reports slow at once.
            var cutoff = Convert.ToInt32(GblVal.SlowSpeedCutOff);
            while (!GblVal.ThreadCompleted)
            {
                double stop = Environment.TickCount;

                if ((stop - start) >= cutoff)
                {
                    return true;
                }
                else
                {
                    // Percent of the cutoff used so far. With a cutoff of 4000 and 1000 ms
                    // elapsed, 1000 * 100 / 4000 = 25.
                    int percentage = Convert.ToInt32(((stop - start) * 100.0) / cutoff);
                    // Each pass starts a short thread that posts the value, and the UI thread
                    // applies the posted values in the order they were posted.
                    Thread thread = new Thread(() => SetProgressBarValue(uiprogress.progressBar1, percentage));
                    thread.Start();

                }



            }
            return false;

        }
        /// <summary>
        /// Shows the registration page on the UI thread and passes both flags to it. Because the
        /// work is posted, the method returns true before the page exists, and it may be called
        /// from any thread.
        /// </summary>
        public bool LoadUIRegistrera(bool slowspeed, bool IsNetworkavailable)
        {
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, new System.Threading.SendOrPostCallback((object state) =>
            {

                dockPanel1.Children.Clear();
                btn_Next.Content = "Nästa";
                btn_Back.IsEnabled = true;
                btn_Next.IsEnabled = false;


                var page = new UI_Registera(btn_Next, slowspeed, IsNetworkavailable);

                page.SetValue(DockPanel.DockProperty, Dock.Top);


                dockPanel1.Children.Add(page);
                // Both layouts point at the progress entry: index 4 with the licence page, 3
                // without it.
                if (Vars.showlicterms) CurrentPage = Pages[4];
                else CurrentPage = Pages[3];
            }), null);
            return true;
        }

        /// <summary>
        /// Shows the page used for an unregistered LT product instead of starting the copy;
        /// LoadProgress calls it. Next stays disabled, and the page indicator shows the progress
        /// entry.
        /// </summary>
        private bool LoadUIBuyLT()
        {
            dockPanel1.Children.Clear();
            btn_Next.Content = "Nästa";
            btn_Back.IsEnabled = true;
            btn_Next.IsEnabled = false;


            var page = new UI_BuyLT();


            page.SetValue(DockPanel.DockProperty, Dock.Top);


            dockPanel1.Children.Add(page);
            if (Vars.showlicterms) CurrentPage = Pages[4];
            else CurrentPage = Pages[3];
            return true;

        }


        #region Before Install Subroutine May 14 2015
        /// <summary>
        /// Sets Vars.isElevated and Vars.showlicterms from the current identity and from whether
        /// any version is already recorded in the Uninstall registry key. Both flags are reset
        /// first, so a failure leaves them false.
        /// </summary>
        void CheckAlreadyInstalled()
        {
            Vars.isElevated = false;
            Vars.showlicterms = false;
            try
            {
                var identity = WindowsIdentity.GetCurrent();
                var principal = new WindowsPrincipal(identity);
                Vars.isElevated = principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch (Exception ex)
            {

                System.Windows.MessageBox.Show("Error isElevated " + ex.Message + " " + ex.StackTrace);
            }

            // Uninstall entries live under this HKLM key, one subkey per version name. Their
            // UnstLogPath value marks an installation made by this setup.
            var uninstallKey = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Uninstall";
            string UninstallPath = null;

            try
            {
                UninstallPath = RFunct.ReadValue(Microsoft.Win32.Registry.LocalMachine,
                uninstallKey + "\\" + Vars.vvsdirektVersion, "UnstLogPath");
            }
            catch (Exception ex)
            {

                System.Windows.MessageBox.Show("Error UnstLogPath " + ex.Message + " " + ex.StackTrace);
            }



            // Earlier version names are tried only when the current version is absent, in array
            // order. The loop stops at the first one with an UnstLogPath, and a read that throws
            // is reported and skipped.
            if (UninstallPath == null)
            {
                for (var i = 0; i < Vars.vvsdirektVersionPrevious.Length; ++i)
                {
                    try
                    {
                        UninstallPath = RFunct.ReadValue(Microsoft.Win32.Registry.LocalMachine,
                        uninstallKey + "\\" + Vars.vvsdirektVersionPrevious[i], "UnstLogPath");
                        if (UninstallPath != null)
                        {
                            break;
                        }
                    }
                    catch (Exception ex)
                    {

                        System.Windows.Forms.MessageBox.Show("Error UnstLogPath " + ex.Message + " " + ex.StackTrace);
                    }
                }


            }

            var alreadyInstalled = false;
            if (UninstallPath != null)
            {
                alreadyInstalled = true;
            }


            try
            {
                // Only an elevated first-time install shows the licence page; an update or an
                // unelevated run skips it.
                if (Vars.isElevated && !alreadyInstalled)
                {
                    Vars.showlicterms = true;
                }
            }
            catch (Exception ex)
            {

                System.Windows.MessageBox.Show("Error if (isElevated && !alreadyInstalled) " + ex.Message + " " + ex.StackTrace);
            }

        }
        #endregion Before Install Subroutine May 14 2015








        private void btn_psg_Click(object sender, RoutedEventArgs e)
        {
        }


        #region Install Subroutine May 14 2015
        /// <summary>
        /// Reads the file description of the setup executable already in Vars.IxdeRopath, removes
        /// the product base name, and treats a remainder starting with 1., 2. or 3. as an old
        /// version. For example, " 3.2" trims to "3.2" and returns true, while "4.0" returns false.
        /// With no such executable the result is false.
        /// </summary>
        private bool IsSelectedPathisOldVersion()
        {
            if (File.Exists(Vars.IxdeRopath + "\\" + Vars.setupname + ".exe"))
            {
                FileVersionInfo fvi = FileVersionInfo.GetVersionInfo(
                    Vars.IxdeRopath + "\\" + Vars.setupname + ".exe");
                var productname = fvi.FileDescription.ToLower().Replace(Vars.vvsdirektWithoutVersion.ToLower(), string.Empty);
                if (productname.Trim().StartsWith("1."))
                {
                    return true;
                }
                if (productname.Trim().StartsWith("2."))
                {
                    return true;
                }
                if (productname.Trim().StartsWith("3."))
                {
                    return true;
                }



            }
            return false;
        }


        /// <summary>
        /// Moves the wizard on according to the page shown. The welcome page is recognised by
        /// index, the others by comparing the ToString text of dockPanel1's first child with a full
        /// type name.
        /// </summary>
        private void btn_Next_Click(object sender, RoutedEventArgs e)
        {
            #region Change Save NEW

            if (CurrentPageIndex == 0)
            {
                // Loads the licence or version page before the switch below reads the panel.
                btn_Install_Click(null, null);
            }



            var shownPage = dockPanel1.Children[0];
            switch (shownPage.ToString())
            {
                case "BrameTro.UI_PreFinishSub":
                    // The pre-finish page leads to the finish page. Back and Next are both
                    // disabled there, so leaving the finish page goes through btn_Cancel_Click.
                    UpdateMainWindowDockpanelTrue(dockPanel1);
                    btn_Back.IsEnabled = false;
                    btn_Next.IsEnabled = false;
                    break;
                case "BrameTro.UI_Version":
                    // The version page leads to the product list, which may first offer to repair
                    // or remove an existing installation.
                    LoadAcadList();
                    btn_Back.IsEnabled = false;
                    btn_Next.IsEnabled = false;
                    break;
                case "BrameTro.UI_AcadList":
                    // The screen scaling factors and resolution are logged before installing.
                    LogBL.WriteLog("Screen scaling factor : " + frmStatus.GetScalingFactorScreen());
                    LogBL.WriteLog("Dpi scaling factor : " + frmStatus.GetScalingFactorDpi());
                    LogBL.WriteLog("Screen resolution W : " + frmStatus.GetScreenResolution()[0]);
                    LogBL.WriteLog("Screen resolution H : " + frmStatus.GetScreenResolution()[1]);
                    // Copying starts only after the dummy keys have been written to the CAD
                    // program's registry. A false result leaves the product list on screen.
                    if (RegistryExt.WriteDummyKeysToCADAppRegistry())
                    {
                        LoadProgress();
                    }
                    break;
            }
            #endregion Change Save NEW


        }

        /// <summary>
        /// Handles the cancel button. With the label Avsluta or Slutför installation it finishes or
        /// quits: on the finish page it shows a short progress animation, runs FinishSetup and
        /// closes, and on any other page it just closes. With any other label it asks for
        /// confirmation.
        /// </summary>
        private void btn_Cancel_Click(object sender, RoutedEventArgs e)
        {
            var button = (Button)sender;
            if (button.Content.ToString() == "Avsluta" || button.Content.ToString() == "Slutför installation")
            {

                #region Change Save New

                var shownPage = dockPanel1.Children[0];


                if (shownPage.ToString() == "BrameTro.UI_Finish")
                {
                    btn_Cancel.IsEnabled = false;
                    dockPanel1.Children.Clear();
                    var uiprogressfinish = new UI_FinishProgress();

                    uiprogressfinish.SetValue(DockPanel.DockProperty, Dock.Top);


                    dockPanel1.Children.Add(uiprogressfinish);


                    // showProgress runs on a pool thread while FinishSetup runs here on the UI
                    // thread. The bar updates are posted at Background priority, so they are
                    // applied once the UI thread is free again.
                    AsyncShowProgress workerfinish = new AsyncShowProgress(showProgress);
                    workerfinish.BeginInvoke(uiprogressfinish, null, null);


                    // shownPage is the UI_Finish page taken from the panel before it was cleared,
                    // so CreateShortcut can still read its check boxes.
                    FinishSetup(shownPage, uiprogressfinish);
                }

                // This is not reached when FinishSetup opens the CAD program, because OpenCADApp
                // ends the process after starting it.
                Close();

                #endregion Change Save New



            }
            else
            {
                // The licence page is recognised by its view model's display name, and its overlay
                // is hidden before the question is shown.
                if (CurrentPage.DisplayName.ToLower() == "acceptera licens")
                {
                    UI_License.getInstance().overlay.HideForm();
                }
                // The question is shown through UI_YesOrNo inside the dock panel. This handler
                // does not act on the answer itself.
                var question = new UI_YesOrNo("Vill ni avbryta?", true);

                question.ShowDialog(dockPanel1);
            }



        }
        /// <summary>
        /// Works out the process name of the chosen product and shows UI_Retry only while such a
        /// process is running. Names containing "progecad" map to pcad for the listed years and to
        /// icad otherwise, and "bricscad" and "autocad" names map to their own executables. Any
        /// other name leaves the process name empty; no running process matches that, so nothing is
        /// shown.
        /// </summary>
        public void showRetry()
        {
            // Vars.acadList entries are string arrays whose first element is the product name.
            // checkedIndex holds indexes into that list, and only the first is used.
            var item = (String[])Vars.acadList[Convert.ToInt32(Vars.checkedIndex[0])];
            var processName = string.Empty;
            if (item[0].ToLower().Contains("progecad"))
            {
                if (item[0].ToLower().Contains("2017") || item[0].ToLower().Contains("2018") ||
                    item[0].ToLower().Contains("2019") || item[0].ToLower().Contains("2020") ||
                    item[0].ToLower().Contains("2021") || item[0].ToLower().Contains("2022") || item[0].ToLower().Contains("2024"))
                {
                    processName = "pcad";
                }
                else
                {
                    processName = "icad";
                }

            }
            else if (item[0].ToLower().Contains("bricscad"))
            {
                processName = "bricscad";
            }
            else if (item[0].ToLower().Contains("autocad"))
            {
                processName = "acad";
            }

            // The comparison is case-insensitive, and ProcessName carries no .exe extension, which
            // fits the bare names chosen above.
            var processes = Process.GetProcesses().Where(p => (p.ProcessName.ToLower() == processName.ToLower())).ToArray();

            var uiretry = new UI_Retry();
            uiretry.MESSAGE = "Innan avinstallation av " + Vars.vvscaption + " kan utföras måste " + item[0] + " stängas.";
            if (processes.Length != 0)
                uiretry.ShowDialog(dockPanel1);
        }
        /// <summary>
        /// Delegate that lets showProgress run through BeginInvoke on a pool thread.
        /// </summary>
        private delegate void AsyncShowProgress(UI_FinishProgress fuiprogress);

        /// <summary>
        /// Steps the finish bar to 25, 50, 75 and 100 with 500 ms pauses between steps, about 1.5 s
        /// in all. Each value is posted to the UI thread through SetProgressBarValuefinish.
        /// </summary>
        private void showProgress(UI_FinishProgress fuiprogress)
        {
            Thread thread = new Thread(() => SetProgressBarValuefinish(fuiprogress.progressBar1, 25));
            thread.Start();
            System.Threading.Thread.Sleep(500);
            thread = new Thread(() => SetProgressBarValuefinish(fuiprogress.progressBar1, 50));
            thread.Start();

            System.Threading.Thread.Sleep(500);
            thread = new Thread(() => SetProgressBarValuefinish(fuiprogress.progressBar1, 75));
            thread.Start();
            System.Threading.Thread.Sleep(500);

            thread = new Thread(() => SetProgressBarValuefinish(fuiprogress.progressBar1, 100));
            thread.Start();


        }

        /// <summary>
        /// Works like SetProgressBarValue: the value change is posted to the dispatcher at
        /// Background priority.
        /// </summary>
        void SetProgressBarValuefinish(System.Windows.Controls.ProgressBar progressbar, double value)
        {
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, new System.Threading.SendOrPostCallback((object state) =>
            {
                progressbar.SetValue(System.Windows.Controls.Primitives.RangeBase.ValueProperty, value);

            }), null);
        }

        /// <summary>
        /// Completes installation after the finish page. It registers DLLs, creates shortcuts and
        /// carries out the finish-page options, then tells the shell to refresh and sets the PDF
        /// writer's icon. Errors in the first two steps are shown or logged, and the rest still
        /// runs. It returns true whenever it returns.
        /// </summary>
        private bool FinishSetup(UIElement ui, UI_FinishProgress fuiprogress)
        {
            try
            {
                RegisterDlls();
            }
            catch (Exception ex)
            {

                System.Windows.MessageBox.Show(ex.Message + " " + ex.StackTrace);
            }

            try
            {
                // ui must be the UI_Finish page, whose check boxes control the shortcuts, the
                // manual and opening the CAD program. When that last option is ticked and the
                // start succeeds, the process ends inside this call, so the steps below run only
                // otherwise.
                CreateShortcut((UI_Finish)ui);
            }
            catch (Exception ex)
            {

                Class.LogBL.WriteLog("Error Ln 648 " + ex.Message + " " + ex.StackTrace);
            }



            // 0x08000000 is SHCNE_ASSOCCHANGED and 0x1000 is SHCNF_FLUSH. The shell is told that
            // associations changed, and the call waits for the notification to be processed, which
            // makes Explorer reload icons.
            SHChangeNotify(0x08000000, 0x1000, System.IntPtr.Zero, System.IntPtr.Zero);
            // When the PDF writer is installed, its icon is copied from the install folder into
            // the writer's own location, and that copy is recorded as the writer's uninstall
            // DisplayIcon.
            if (Vars.cutepdfistalled)
            {
                var pdfinstalledpath = RFunct.ReadValue(Microsoft.Win32.Registry.LocalMachine,
                @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\IxdeRo PDF Writer", "InstallLocation");
                File.Copy(Vars.IxdeRopath + "\\IxdeRoPDFWriter\\cutepdfwriter.ico",
                    pdfinstalledpath + "\\cutepdfwriter.ico", true);
                RFunct.WriteValue(Microsoft.Win32.Registry.LocalMachine,
                        @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\IxdeRo PDF Writer", "DisplayIcon", pdfinstalledpath + "\\cutepdfwriter.ico");
            }

            return true;
        }
        /// <summary>
        /// Registers IcadAuto.dll from the product folder with regsvr32 and waits for it to finish.
        /// This happens only when CurrentCADProductPath contains "progecad" in any letter case. For
        /// other products, or when the DLL is missing, the method logs and returns.
        /// </summary>
        public void RegisterDlls()
        {
            if (!CurrentCADProductPath.ToLower().Contains("progecad"))
            {
                LogBL.WriteLog("Registar_Dlls not required for autocad application");
                return;
            }
            LogBL.WriteLog("Registar_Dlls required for progecad application");
            var icadAuto = new FileInfo(CurrentCADProductPath + "\\IcadAuto.dll");
            if (!icadAuto.Exists)
            {
                LogBL.WriteLog(icadAuto.FullName + " file not found");
                return;
            }
            LogBL.WriteLog(icadAuto.FullName + " file found");
            try
            {
                // The DLL path is quoted so that a folder with spaces reaches regsvr32 as one
                // argument, and /s suppresses regsvr32's message boxes.
                string arguments = @"/s ""{0}""";
                arguments = String.Format(arguments, icadAuto.FullName);

                System.Diagnostics.Process pProcess = new System.Diagnostics.Process();
                pProcess.StartInfo.FileName = "regsvr32.exe";
                pProcess.StartInfo.Arguments = arguments;
                // UseShellExecute must be false for output redirection, and no window is shown.
                pProcess.StartInfo.UseShellExecute = false;
                pProcess.StartInfo.CreateNoWindow = true;
                pProcess.StartInfo.RedirectStandardOutput = true;
                pProcess.Start();
                pProcess.WaitForExit();
                pProcess.Close();
            }
            catch (Exception ex)
            {

                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Carries out the finish-page options. For names containing "autocad" it first finds the
        /// product's own Start menu shortcut and the path of this add-on's entry. Then, if the
        /// shortcut script was written, it copies or creates shortcuts and runs the generated
        /// scripts. After that it opens the manual if asked, and finally opens the CAD program if
        /// asked.
        /// </summary>
        private void CreateShortcut(UI_Finish uifinish)
        {
            var desktop = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            FileInfo acadshortcut = null;
            FileInfo acadstartshortcut = null;
            if (CurrentProductName.ToLower().Contains("autocad"))
            {
                try
                {
                    DirectoryInfo odir = null;
                    // Vars.ProgramData is joined without a separator, so it must not end with a
                    // backslash.
                    var acadodir = new DirectoryInfo(Vars.ProgramData + "\\Microsoft\\Windows\\Start Menu\\Programs\\Autodesk\\");
                    if (acadodir != null && acadodir.Exists)
                    {
                        // The folder is matched case-insensitively on a name prefix, but the
                        // shortcut file below is matched case-sensitively. When no folder under
                        // Autodesk matches, the Programs folder one level up is searched the same
                        // way.
                        odir = acadodir.GetDirectories().Where(d => d.Name.ToLower().StartsWith(CurrentProductName.ToLower())).FirstOrDefault();
                        FileInfo[] Files = new FileInfo[0];
                        if (odir != null && odir.Exists)
                        {
                            Files = odir.GetFiles("*.*");
                            acadstartshortcut = Files.Where(f => f.Name.StartsWith(CurrentProductName)).FirstOrDefault();
                        }
                        else
                        {
                            odir = acadodir.Parent.GetDirectories().Where(d => d.Name.ToLower().StartsWith(CurrentProductName.ToLower())).FirstOrDefault();
                            if (odir != null && odir.Exists)
                            {
                                Files = odir.GetFiles("*.*");
                                acadstartshortcut = Files.Where(f => f.Name.StartsWith(CurrentProductName)).FirstOrDefault();
                            }
                        }
                    }
                    else
                    {
                        LogBL.WriteLog("Error Ln493 odir is null || odir not exists Ln 479");
                    }

                    var acaddir = new DirectoryInfo(Vars.ProgramData + "\\Microsoft\\Windows\\Start Menu\\Programs\\IxdeRo\\" + Vars.vvscaption + "\\");


                    // Destination for the copied shortcut: Programs\IxdeRo\<caption>\<caption> for
                    // <product>.lnk, the same name the generated scripts use.
                    acadshortcut = new FileInfo(acaddir.FullName + "\\" + Vars.vvscaption + " for " + CurrentProductName + ".lnk");
                }
                catch (Exception ex)
                {

                    LogBL.WriteLog("Error Ln493 " + ex.Message + " " + ex.StackTrace);
                }
            }


            // doShortcut writes Shortcut.vbs and startup.scr. Shortcuts are made only when that
            // succeeds, but the manual and the CAD launch below run either way.
            if (doShortcut(uifinish.chk_create_start_menu_shortcut.IsChecked.Value, uifinish.chk_create_desktop_icon.IsChecked.Value))
            {
                var acadshortcuttaken = false;
                if (CurrentProductName.ToLower().Contains("autocad"))
                {
                    if (uifinish.chk_create_start_menu_shortcut.IsChecked.Value)
                    {
                        try
                        {
                            if (acadstartshortcut != null && acadstartshortcut.Exists)
                            {
                                // The IxdeRo\<caption> Start menu folder may not exist yet, so it
                                // is created before the copy.
                                if (acadshortcut != null && !acadshortcut.Directory.Exists) acadshortcut.Directory.Create();
                                if (!IsAutoCADLT)
                                {
                                    // A non-LT product gets a copy of the product's own shortcut
                                    // under this add-on's name, overwriting any earlier copy.
                                    acadstartshortcut.CopyTo(acadshortcut.FullName, true);
                                }
                                else
                                {
                                    // For LT, the desktop shortcut made by the LT script is looked
                                    // for on the user's desktop first, then on the public desktop.
                                    // Vars.Windows is joined without a separator, so it must end
                                    // with a backslash.
                                    var ltfile = new FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) + "\\" + Vars.brandfilename + "LT 1.0.0.lnk");
                                    if (!ltfile.Exists)
                                    {
                                        ltfile = new FileInfo(Vars.Windows + "Users\\Public\\Desktop\\" + Vars.brandfilename + "LT 1.0.0.lnk");
                                    }
                                    if (ltfile.Exists)
                                    {
                                        ltfile.CopyTo(acadshortcut.Directory.FullName + "\\" + ltfile.Name, true);
                                    }
                                }
                                // Records that a product shortcut was found and copied, so
                                // doShortcutacad only changes that shortcut's icon instead of
                                // setting a new target.
                                acadshortcuttaken = true;
                            }
                            else
                            {
                                LogBL.WriteLog("else of (acadshortcut != null && acadshortcut.Exists) Ln 521");
                            }
                        }
                        catch (Exception ex)
                        {

                            LogBL.WriteLog("Error 526 " + ex.Message + " " + ex.StackTrace);
                        }


                    }
                }


                try
                {
                    int timeout = 5000;
                    ProcessStartInfo start = new ProcessStartInfo();
                    // Process.Start with default settings opens the .vbs through its file
                    // association, so Windows Script Host runs it.
                    start.FileName = Vars.IxdeRopath + "\\Shortcut.vbs";

                    Process proc = Process.Start(start);
                    proc.WaitForInputIdle();
                    // The script gets five seconds. A process still running after that is asked to
                    // close its main window, or killed if it does not respond.
                    proc.WaitForExit(timeout);//5 second
                    if (!proc.HasExited)
                        if (proc.Responding)
                            proc.CloseMainWindow();
                        else
                            proc.Kill();

                    // The script is deleted right after use so the second script can be written
                    // under the same name.
                    File.Delete(Vars.IxdeRopath + "\\Shortcut.vbs");
                    if (CurrentProductName.ToLower().Contains("autocad"))
                    {
                        // The second script, used only for names containing "autocad", adds or
                        // adjusts the Start menu entry and can copy it to the desktop.
                        if (doShortcutacad(uifinish.chk_create_start_menu_shortcut.IsChecked.Value, uifinish.chk_create_desktop_icon.IsChecked.Value, acadshortcuttaken))
                        {
                            try
                            {
                                timeout = 5000;
                                start = new ProcessStartInfo();
                                start.FileName = Vars.IxdeRopath + "\\Shortcut.vbs";

                                proc = Process.Start(start);
                                proc.WaitForInputIdle();
                                proc.WaitForExit(timeout);//5 second
                                if (!proc.HasExited)
                                    if (proc.Responding)
                                        proc.CloseMainWindow();
                                    else
                                        proc.Kill();

                                File.Delete(Vars.IxdeRopath + "\\Shortcut.vbs");
                            }
                            catch (Exception ex)
                            {

                                LogBL.WriteLog("Error 622 " + ex.Message + " " + ex.StackTrace);
                            }


                        }
                    }

                }
                catch (Exception ex)
                {

                    LogBL.WriteLog("Error 931 " + ex.Message + " " + ex.StackTrace);
                }
                try
                {
                    // Deleted again here in case an exception above skipped the earlier deletes;
                    // the file may already be gone.
                    File.Delete(Vars.IxdeRopath + "\\Shortcut.vbs");
                }
                catch (Exception ex)
                {

                    LogBL.WriteLog("Error 639 " + ex.Message + " " + ex.StackTrace);
                }

            }

            // The LT edition opens its own manual from the install folder. The file is opened
            // through the shell, so the program associated with PDF files shows it.
            var usermanual = "IxdeRo_BRAND_manual.pdf";
            if (IsAutoCADLT)
            {
                usermanual = "IxdeRo_BRAND_LT_manual.pdf";
            }
            if (uifinish.chk_open_usermanual.IsChecked.Value)
            {


                ProcessStartInfo startInfo = new ProcessStartInfo
                {
                    UseShellExecute = true,
                    WorkingDirectory = Environment.CurrentDirectory,
                    FileName = Vars.IxdeRopath + "\\" + usermanual
                };

                try
                {
                    Process.Start(startInfo);
                }
                catch (Exception ex)
                {

                    LogBL.WriteLog("Error 667 " + ex.Message + " " + ex.StackTrace);
                }
            }

            var filename = string.Empty;

            if (CurrentProductName.ToLower().Contains("progecad"))
            {
                if (CurrentProductName.ToLower().Contains("2017") || CurrentProductName.ToLower().Contains("2018") ||
                CurrentProductName.ToLower().Contains("2019") || CurrentProductName.ToLower().Contains("2020") ||
                CurrentProductName.ToLower().Contains("2021") || CurrentProductName.ToLower().Contains("2022") || CurrentProductName.ToLower().Contains("2024"))
                    filename = Vars.InstalledCurrentCADProductPath + "\\pcad.exe";
                else
                    filename = Vars.InstalledCurrentCADProductPath + "\\icad.exe";



            }
            else
            {
                if (IsAutoCADLT)
                {
                    var ltfile = new FileInfo(Vars.Windows + "Users\\Public\\Desktop\\" + Vars.brandfilename + "LT 1.0.0.lnk");
                    filename = ltfile.FullName;

                    ltfile = new FileInfo(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) + "\\" + Vars.brandfilename + "LT 1.0.0.lnk");
                    if (!ltfile.Exists)
                    {
                        ltfile = new FileInfo(Vars.Windows + "Users\\Public\\Desktop\\" + Vars.brandfilename + "LT 1.0.0.lnk");
                    }
                    // Only a Start menu shortcut that was asked for makes the Start menu folder.
                    if (ltfile.Exists && uifinish.chk_create_start_menu_shortcut.IsChecked.Value)
                    {
                        ltfile.CopyTo(acadshortcut.Directory.FullName + "\\" + ltfile.Name, true);
                    }
                }
                else
                {
                    filename = Vars.InstalledCurrentCADProductPath + "\\acad.exe";
                }


            }
            if (CurrentProductName.ToLower().Contains("zwcad"))
            {
                filename = Vars.InstalledCurrentCADProductPath + "\\zwcad.exe";
            }
            else if (CurrentProductName.ToLower().Contains("bricscad"))
            {
                filename = Vars.InstalledCurrentCADProductPath + "\\bricscad.exe";
            }

            // OpenCADApp ends this process once the CAD program starts, so this must stay the
            // final step.
            if (uifinish.chk_open_ixderovvs.IsChecked.Value)
            {

                OpenCADApp();
            }
        }

        /// <summary>
        /// The executable comes from Vars.InstalledCurrentCADProductPath. A progeCAD path
        /// containing 2017–2022 or 2024 uses pcad.exe, any other progeCAD path uses icad.exe,
        /// BricsCAD uses bricscad.exe, a ZWCAD product (by its name) uses zwcad.exe and everything
        /// else uses acad.exe. The CAD program is not started directly. Its quoted path is passed
        /// to IxdeRoBRAND_Startup.exe.
        /// </summary>
        public void OpenCADApp()
        {
            var filename = string.Empty;

            if (Vars.InstalledCurrentCADProductPath.ToLower().Contains("progecad"))
            {
                if (Vars.InstalledCurrentCADProductPath.ToLower().Contains("2017") || Vars.InstalledCurrentCADProductPath.ToLower().Contains("2018") ||
                Vars.InstalledCurrentCADProductPath.ToLower().Contains("2019") || Vars.InstalledCurrentCADProductPath.ToLower().Contains("2020") ||
                Vars.InstalledCurrentCADProductPath.ToLower().Contains("2021") || Vars.InstalledCurrentCADProductPath.ToLower().Contains("2022") || Vars.InstalledCurrentCADProductPath.ToLower().Contains("2024"))
                    filename = Vars.InstalledCurrentCADProductPath + "\\pcad.exe";
                else
                    filename = Vars.InstalledCurrentCADProductPath + "\\icad.exe";
            }
            else if (Vars.InstalledCurrentCADProductPath.ToLower().Contains("bricscad"))
            {
                filename = Vars.InstalledCurrentCADProductPath + "\\bricscad.exe";
            }
            else if (Vars.InstalledProductName.ToLower().Contains("zwcad"))
            {
                filename = Vars.InstalledCurrentCADProductPath + "\\zwcad.exe";
            }
            else
            {
                filename = Vars.InstalledCurrentCADProductPath + "\\acad.exe";
            }

            // UseShellExecute false starts the launcher directly as an executable rather than
            // through a file association.
            ProcessStartInfo startInfo = new ProcessStartInfo
            {
                UseShellExecute = false,
                WorkingDirectory = Environment.CurrentDirectory,
                FileName = filename
            };

            try
            {
                startInfo.FileName = Vars.IxdeRopath + "\\IxdeRoBRAND_Startup.exe";
                // The CAD path is wrapped in quotes so that a folder with spaces reaches
                // IxdeRoBRAND_Startup.exe as one argument.
                startInfo.Arguments = "\"" + filename + "\"";
                Process.Start(startInfo);
                // Setup ends as soon as the launcher has started. If the start fails, the error is
                // logged and the method returns to its caller.
                System.Environment.Exit(0);
            }
            catch (Exception ex)
            {

                LogBL.WriteLog("Error 3618 " + ex.Message + " " + ex.StackTrace);
            }
        }

        /// <summary>
        /// Writes Shortcut.vbs, for WScript.Shell, and startup.scr into the install folder, and
        /// returns true; on any exception it logs and returns false. The script lists its calls
        /// before the Sub definitions, which works because VBScript can call a Sub before its
        /// definition is reached. A Sub that is defined but never called does nothing.
        /// </summary>
        private bool doShortcut(bool startmenu, bool desktop)
        {
            try
            {
                var stream = new FileStream(Vars.IxdeRopath + "\\Shortcut.vbs", FileMode.Create);
                // UTF-16 with a byte order mark, which Windows Script Host reads, so folder names
                // outside ASCII keep their characters.
                var fs = new StreamWriter(stream, Encoding.Unicode);
                // For "progecad" names the desktop Sub is called only when the desktop box is
                // ticked and the product is not LT. For "zwcad" and "bricscad" names it is called
                // whatever the desktop box says.
                if (desktop && !IsAutoCADLT && CurrentProductName.ToLower().Contains("progecad"))
                {
                    fs.WriteLine("CreateELDesktopicon()");
                }

                if (CurrentProductName.ToLower().Contains("zwcad") || CurrentProductName.ToLower().Contains("bricscad"))
                {
                    fs.WriteLine("CreateELDesktopicon()");
                }
                // LT gets a separate desktop shortcut named <brandfilename>LT 1.0.0.lnk.
                // ShortCutPath and TargetPath are each assigned twice in the script, so only the
                // second value counts: the all-users desktop, and the LT executable in the install
                // folder started with /b and the startup.scr written below.
                if (IsAutoCADLT)
                {
                    fs.WriteLine("CreateLTDesktopicon()");
                    fs.WriteLine("sub CreateLTDesktopicon()");
                    fs.WriteLine("Dim VbsObj");
                    fs.WriteLine("Set VbsObj = CreateObject(\"WScript.Shell\")");
                    fs.WriteLine("Dim MyShortcut");
                    fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"Desktop\")");
                    fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"AllUsersDesktop\")");
                    fs.WriteLine("Set MyShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.brandfilename + "LT 1.0.0.lnk\")");
                    fs.WriteLine("MyShortcut.TargetPath = \"" + Vars.installedpath + "\" & \"\\acadlt.exe\"");
                    fs.WriteLine("MyShortcut.TargetPath = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.brandfilename + "LT.exe\"");
                    fs.WriteLine("MyShortcut.Arguments = \" /b \" & \"" + Vars.IxdeRopath + "\" & \"\\startup.scr\"");
                    fs.WriteLine("MyShortcut.WorkingDirectory = \"" + Vars.installedpath + "\"");
                    // WindowStyle 3 opens the program maximised.
                    fs.WriteLine("MyShortcut.WindowStyle = 3");
                    fs.WriteLine("MyShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                    fs.WriteLine("MyShortcut.Save");
                    fs.WriteLine("end sub");
                }
                // This Sub makes a desktop shortcut named after the full version string, pointing
                // at the CAD executable chosen by product name, plus a <caption> Verktyg shortcut
                // to BrameTro.exe in the install folder. As above, the AllUsersDesktop assignment
                // overrides the user desktop.
                fs.WriteLine("sub CreateELDesktopicon()");
                fs.WriteLine("Dim VbsObj");
                fs.WriteLine("Set VbsObj = CreateObject(\"WScript.Shell\")");
                fs.WriteLine("Dim MyShortcut");
                fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"Desktop\")");
                fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"AllUsersDesktop\")");
                fs.WriteLine("Set MyShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.vvsdirektVersion + ".lnk\")");
                // The executable is chosen as in OpenCADApp, but from the product name rather than
                // the install path. Progecad names with one of the listed years use pcad.exe, and
                // other progecad names use icad.exe.
                if (CurrentProductName.ToLower().Contains("progecad"))
                {
                    if (CurrentProductName.ToLower().Contains("2017") || CurrentProductName.ToLower().Contains("2018") ||
                        CurrentProductName.ToLower().Contains("2019") || CurrentProductName.ToLower().Contains("2020") ||
                        CurrentProductName.ToLower().Contains("2021") || CurrentProductName.ToLower().Contains("2022") || CurrentProductName.ToLower().Contains("2024"))
                        fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\pcad.exe\"");
                    else
                        fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\icad.exe\"");
                }
                else if (CurrentProductName.ToLower().Contains("zwcad"))
                {
                    fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\zwcad.exe\"");
                }
                else if (CurrentProductName.ToLower().Contains("bricscad"))
                {
                    fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\bricscad.exe\"");
                }
                else
                {
                    fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\acad.exe\"");
                }
                fs.WriteLine("MyShortcut.WorkingDirectory = \"" + CurrentCADProductPath + "\"");
                fs.WriteLine("MyShortcut.WindowStyle = 0");

                fs.WriteLine("MyShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                fs.WriteLine("MyShortcut.Save");
                fs.WriteLine("Set UninstallShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.vvscaption + " Verktyg.lnk\")");
                fs.WriteLine("UninstallShortcut.TargetPath = \"" + Vars.IxdeRopath + "\" & \"\\BrameTro.exe\"");
                fs.WriteLine("UninstallShortcut.WorkingDirectory = \"" + Vars.IxdeRopath + "\"");
                fs.WriteLine("UninstallShortcut.WindowStyle = 0");

                fs.WriteLine("UninstallShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                fs.WriteLine("UninstallShortcut.Save");
                fs.WriteLine("end sub");
                // The Start menu Sub runs only when the Start menu box is ticked.
                if (startmenu)
                {
                    fs.WriteLine("CreateDesktopicon()");
                }

                fs.WriteLine("sub CreateDesktopicon()");
                fs.WriteLine("Dim VbsObj");
                fs.WriteLine("Set VbsObj = CreateObject(\"WScript.Shell\")");
                fs.WriteLine("Dim MyShortcut");
                // The Start menu entries go under AllUsersPrograms\IxdeRo\<caption>. Each folder
                // level is created in turn, because CreateFolder does not create missing parent
                // folders.
                fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"AllUsersPrograms\")");
                fs.WriteLine("ShortCutPath = ShortCutPath & \"\\IxdeRo\\\"");


                fs.WriteLine("Set fso = CreateObject(\"Scripting.FileSystemObject\")");
                fs.WriteLine("If Not fso.FolderExists(ShortCutPath) Then");
                fs.WriteLine("fso.CreateFolder ShortCutPath");
                fs.WriteLine("End If");

                fs.WriteLine("ShortCutPath = ShortCutPath & \"\\" + Vars.vvscaption + "\\\"");

                fs.WriteLine("If Not fso.FolderExists(ShortCutPath) Then");
                fs.WriteLine("fso.CreateFolder ShortCutPath");
                fs.WriteLine("End If");


                // For names containing "autocad", acadshortcutfound is cleared by a missing
                // Autodesk\<product> folder, an empty folder, a folder with no file starting with
                // the product name, or any error while looking. The file name match is
                // case-sensitive.
                if (CurrentProductName.ToLower().Contains("autocad"))
                {

                    var acadodir = new DirectoryInfo(Vars.ProgramData + "\\Microsoft\\Windows\\Start Menu\\Programs\\Autodesk\\" + CurrentProductName);

                    try
                    {

                        if (!acadodir.Exists)
                        {
                            acadshortcutfound = false;
                        }

                        if (acadodir.Exists)
                        {
                            var Files = acadodir.GetFiles("*.*");
                            if (Files.Length == 0) acadshortcutfound = false;
                            var AutocadFile = Files.Where(f => f.Name.StartsWith(CurrentProductName)).FirstOrDefault();
                            if (AutocadFile == null) acadshortcutfound = false;
                        }

                    }
                    catch (Exception ex)
                    {
                        LogBL.WriteLog("Error 821 " + ex.Message + " " + ex.StackTrace);

                        acadshortcutfound = false;
                    }

                }

                FileInfo acadshortcut = null;

                // Without the product's own shortcut, the script creates this add-on's Start menu
                // entry itself. The target follows the same name tests as above; an LT name gets
                // the LT executable with startup.scr, and any non-LT entry starts maximised in the
                // product's UserDataCache folder.
                if (!acadshortcutfound && CurrentProductName.ToLower().Contains("autocad"))
                {
                    fs.WriteLine("Set MyShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.vvscaption + " for " + CurrentProductName + ".lnk\")");

                    if (CurrentProductName.ToLower().Contains("progecad"))
                    {
                        if (CurrentProductName.ToLower().Contains("2017") || CurrentProductName.ToLower().Contains("2018") ||
                            CurrentProductName.ToLower().Contains("2019") || CurrentProductName.ToLower().Contains("2020") ||
                            CurrentProductName.ToLower().Contains("2021") || CurrentProductName.ToLower().Contains("2022") || CurrentProductName.ToLower().Contains("2024"))
                            fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\pcad.exe\"");
                        else
                            fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\icad.exe\"");
                    }
                    else if (CurrentProductName.ToLower().Contains("zwcad"))
                    {
                        fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\zwcad.exe\"");
                    }
                    else if (CurrentProductName.ToLower().Contains("bricscad"))
                    {
                        fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\bricscad.exe\"");
                    }
                    else if (IsAutoCADLT)
                    {
                        fs.WriteLine("MyShortcut.TargetPath = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.brandfilename + "LT.exe\"");
                        fs.WriteLine("MyShortcut.Arguments = \" /b \" & \"" + Vars.IxdeRopath + "\" & \"\\startup.scr\"");
                        fs.WriteLine("MyShortcut.WorkingDirectory = \"" + Vars.installedpath + "\"");
                        fs.WriteLine("MyShortcut.WindowStyle = 3");

                    }
                    else
                    {
                        fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\acad.exe\"");
                    }

                    if (!IsAutoCADLT)
                    {

                        fs.WriteLine("MyShortcut.WorkingDirectory = \"" + CurrentCADProductPath + "\\UserDataCache\\\"");


                        fs.WriteLine("MyShortcut.WindowStyle = 3");
                    }

                    fs.WriteLine("MyShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                    fs.WriteLine("MyShortcut.Save");
                }
                // Names containing "progecad", "zwcad" or "bricscad" always get their Start menu
                // entry from this script. It targets the product executable and starts maximised
                // in the product folder.
                if (CurrentProductName.ToLower().Contains("progecad") || CurrentProductName.ToLower().Contains("zwcad") || CurrentProductName.ToLower().Contains("bricscad"))
                {
                    fs.WriteLine("Set MyShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.vvscaption + " for " + CurrentProductName + ".lnk\")");
                    if (CurrentProductName.ToLower().Contains("zwcad"))
                    {
                        fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\zwcad.exe\"");
                    }
                    else if (CurrentProductName.ToLower().Contains("bricscad"))
                    {
                        fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\bricscad.exe\"");
                    }
                    else
                    {
                        if (CurrentProductName.ToLower().Contains("2017") || CurrentProductName.ToLower().Contains("2018") ||
                            CurrentProductName.ToLower().Contains("2019") || CurrentProductName.ToLower().Contains("2020") ||
                            CurrentProductName.ToLower().Contains("2021") || CurrentProductName.ToLower().Contains("2022") || CurrentProductName.ToLower().Contains("2024"))
                            fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\pcad.exe\"");
                        else
                            fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\icad.exe\"");
                    }

                    fs.WriteLine("MyShortcut.WorkingDirectory = \"" + CurrentCADProductPath + "\"");
                    fs.WriteLine("MyShortcut.WindowStyle = 3");

                    fs.WriteLine("MyShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                    fs.WriteLine("MyShortcut.Save");
                }
                // The <caption> Verktyg entry, which reopens this setup program, is added to the
                // Start menu folder too.
                fs.WriteLine("Set UninstallShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.vvscaption + " Verktyg.lnk\")");
                fs.WriteLine("UninstallShortcut.TargetPath = \"" + Vars.IxdeRopath + "\" & \"\\BrameTro.exe\"");
                fs.WriteLine("UninstallShortcut.WorkingDirectory = \"" + Vars.IxdeRopath + "\"");
                fs.WriteLine("UninstallShortcut.WindowStyle = 0");

                fs.WriteLine("UninstallShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                fs.WriteLine("UninstallShortcut.Save");
                fs.WriteLine("end sub");

                fs.Close();
                stream.Close();

                // startup.scr is written whatever product was chosen, and rewritten on each
                // successful call. The LT shortcuts pass it to the CAD program with /b.
                var fstream = new StreamWriter(Vars.IxdeRopath + "\\startup.scr");
                fstream.WriteLine("filedia 0");
                fstream.WriteLine("cuiunload brandlt");
                fstream.WriteLine("cuiload " + Vars.brandfilename+"LT.cuix");
                fstream.WriteLine("filedia 1");
                fstream.WriteLine("menubar 1");
                fstream.WriteLine("insunits 4");
                fstream.WriteLine("workspace c");
                fstream.WriteLine("");
                fstream.Close();
                return true;
            }
            catch (Exception ex)
            {

                LogBL.WriteLog("Error 882 " + ex.Message + " " + ex.StackTrace);
                return false;
            }

        }

        /// <summary>
        /// Writes the second Shortcut.vbs, which CreateShortcut runs after the first one for names
        /// containing "autocad". Everything sits in one Sub that is called only when startmenu is
        /// true, so the desktop part also needs the Start menu box ticked. On any exception it logs
        /// and returns false.
        /// </summary>
        private bool doShortcutacad(bool startmenu, bool createdesktop, bool acadshortcutexists)
        {
            try
            {
                var stream = new FileStream(Vars.IxdeRopath + "\\Shortcut.vbs", FileMode.Create);
                var fs = new StreamWriter(stream, Encoding.Unicode);

                if (startmenu)
                {
                    fs.WriteLine("CreateDesktopicon()");
                }

                fs.WriteLine("sub CreateDesktopicon()");
                fs.WriteLine("Dim VbsObj");
                fs.WriteLine("Set VbsObj = CreateObject(\"WScript.Shell\")");
                fs.WriteLine("Dim MyShortcut");
                fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"AllUsersPrograms\")");
                fs.WriteLine("ShortCutPath = ShortCutPath & \"\\IxdeRo\\\"");
                fs.WriteLine("Set fso = CreateObject(\"Scripting.FileSystemObject\")");
                fs.WriteLine("If Not fso.FolderExists(ShortCutPath) Then");
                fs.WriteLine("fso.CreateFolder ShortCutPath");
                fs.WriteLine("End If");
                fs.WriteLine("ShortCutPath = ShortCutPath & \"\\" + Vars.vvscaption + "\\\"");
                fs.WriteLine("If Not fso.FolderExists(ShortCutPath) Then");
                fs.WriteLine("fso.CreateFolder ShortCutPath");
                fs.WriteLine("End If");

                // WScript.Shell's CreateShortcut opens an existing .lnk with its settings. So when
                // CreateShortcut has already copied the product shortcut here
                // (acadshortcutexists), only the icon is changed before saving.
                fs.WriteLine("Set MyShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.vvscaption + " for " + CurrentProductName + ".lnk\")");
                if (!IsAutoCADLT)
                {
                    // Without a copied product shortcut, the entry targets acad.exe in the product
                    // folder.
                    if (!acadshortcutexists)
                    {
                        fs.WriteLine("MyShortcut.TargetPath = \"" + CurrentCADProductPath + "\" & \"\\acad.exe\"");
                        fs.WriteLine("MyShortcut.WorkingDirectory = \"" + CurrentCADProductPath + "\"");
                        fs.WriteLine("MyShortcut.WindowStyle = 0");
                    }
                }
                else
                {
                    // LT entries point at the LT executable with /b and startup.scr. No Save is
                    // written for LT below, so this script leaves the LT Start menu entry as
                    // CreateShortcut copied it.
                    fs.WriteLine("MyShortcut.TargetPath = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.brandfilename + "LT.exe\"");
                    fs.WriteLine("MyShortcut.Arguments = \" /b \" & \"" + Vars.IxdeRopath + "\" & \"\\startup.scr\"");
                    fs.WriteLine("MyShortcut.WorkingDirectory = \"" + Vars.installedpath + "\"");
                    fs.WriteLine("MyShortcut.WindowStyle = 3");
                }

                fs.WriteLine("MyShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                if (!IsAutoCADLT)
                {
                    fs.WriteLine("MyShortcut.Save");
                }

                // The desktop copy, named after the full version string, is copied from the saved
                // Start menu entry, so it is made only for non-LT products. The <caption> Verktyg
                // shortcut goes onto the all-users desktop in both cases.
                if (createdesktop)
                {
                    fs.WriteLine("SrcShortCutPath = ShortCutPath & \"\\" + Vars.vvscaption + " for " + CurrentProductName + ".lnk\"");

                    fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"AllUsersDesktop\")");
                    fs.WriteLine("DestShortCutPath = ShortCutPath & \"\\" + Vars.vvsdirektVersion + ".lnk\"");


                    if (!IsAutoCADLT)
                    {
                        fs.WriteLine("fso.CopyFile SrcShortCutPath, DestShortCutPath");
                    }
                    fs.WriteLine("Set UninstallShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.vvscaption + " Verktyg.lnk\")");
                    fs.WriteLine("UninstallShortcut.TargetPath = \"" + Vars.IxdeRopath + "\" & \"\\BrameTro.exe\"");
                    fs.WriteLine("UninstallShortcut.WorkingDirectory = \"" + Vars.IxdeRopath + "\"");
                    fs.WriteLine("UninstallShortcut.WindowStyle = 0");

                    fs.WriteLine("UninstallShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                    fs.WriteLine("UninstallShortcut.Save");
                }

                fs.WriteLine("end sub");

                fs.Close();
                stream.Close();
                return true;
            }
            catch (Exception ex)
            {

                LogBL.WriteLog("Error 951 " + ex.Message + " " + ex.StackTrace);
                return false;
            }

        }
        private bool doShortcutacad_OLD(bool startmenu, bool createdesktop)
        {
            try
            {
                var stream = new FileStream(Vars.IxdeRopath + "\\Shortcut.vbs", FileMode.Create);
                var fs = new StreamWriter(stream, Encoding.Unicode);

                if (startmenu)
                {
                    fs.WriteLine("CreateDesktopicon()");
                }

                fs.WriteLine("sub CreateDesktopicon()");
                fs.WriteLine("Dim VbsObj");
                fs.WriteLine("Set VbsObj = CreateObject(\"WScript.Shell\")");
                fs.WriteLine("Dim MyShortcut");
                fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"AllUsersPrograms\")");
                fs.WriteLine("ShortCutPath = ShortCutPath & \"\\IxdeRo\\\"");
                fs.WriteLine("Set fso = CreateObject(\"Scripting.FileSystemObject\")");
                fs.WriteLine("If Not fso.FolderExists(ShortCutPath) Then");
                fs.WriteLine("fso.CreateFolder ShortCutPath");
                fs.WriteLine("End If");
                fs.WriteLine("ShortCutPath = ShortCutPath & \"\\" + Vars.vvscaption + "\\\"");
                fs.WriteLine("If Not fso.FolderExists(ShortCutPath) Then");
                fs.WriteLine("fso.CreateFolder ShortCutPath");
                fs.WriteLine("End If");

                fs.WriteLine("Set MyShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\" + Vars.vvscaption + " for " + CurrentProductName + ".lnk\")");
                fs.WriteLine("MyShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\" + Vars.eldirektfilename + ".ico\"");
                fs.WriteLine("MyShortcut.Save");

                if (createdesktop)
                {
                    fs.WriteLine("SrcShortCutPath = ShortCutPath & \"\\" + Vars.vvscaption + " for " + CurrentProductName + ".lnk\""); // Source File Path + File Name with Extention

                    fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"AllUsersDesktop\")");
                    fs.WriteLine("ShortCutPath = ShortCutPath & \"\\" + Vars.vvsdirektVersion + ".lnk\""); // Destination File Path + File Name with Extention
                    fs.WriteLine("fso.CopyFile SrcShortCutPath, ShortCutPath");
                }

                fs.WriteLine("end sub");

                fs.Close();
                stream.Close();
                return true;
            }
            catch
            {
                return false;
            }

        }

        private bool doShortcut_OLD()
        {
            try
            {
                var fs = new StreamWriter(Vars.IxdeRopath + "\\Shortcut.vbs");

                fs.WriteLine("CreateDesktopicon()");
                fs.WriteLine("sub CreateDesktopicon()");
                fs.WriteLine("Dim VbsObj");
                fs.WriteLine("Set VbsObj = CreateObject(\"WScript.Shell\")");
                fs.WriteLine("Dim MyShortcut");
                fs.WriteLine("ShortCutPath = VbsObj.SpecialFolders(\"Desktop\")");
                fs.WriteLine("Set MyShortcut = VbsObj.CreateShortcut(ShortCutPath & \"\\VVSdirekt 1.0.0.lnk\")");
                fs.WriteLine("MyShortcut.TargetPath = \"" + Vars.IxdeRopath + "\" & \"\\VVSdirekt.exe\"");
                fs.WriteLine("MyShortcut.WorkingDirectory = \"" + Vars.IxdeRopath + "\"");
                fs.WriteLine("MyShortcut.WindowStyle = 3");
                fs.WriteLine("MyShortcut.IconLocation = \"" + Vars.IxdeRopath + "\" & \"\\VVSdirekt.exe\" & \", 0\"");
                fs.WriteLine("MyShortcut.Save");
                fs.WriteLine("end sub");
                fs.Close();


                return false;
            }
            catch
            {
                return false;
            }
        }


        private void btn_isv_Click(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Shows the version page with Back disabled and the Next, Back and cancel buttons visible,
        /// and points the indicator at the version entry (index 2 with the licence page, 1
        /// without). Back from the product list and from the no-product page also returns here.
        /// </summary>
        public void LoadVersion()
        {
            dockPanel1.Children.Clear();
            var page = new UI_Version(Dispatcher, btn_Next);

            page.SetValue(DockPanel.DockProperty, Dock.Top);


            dockPanel1.Children.Add(page);

            if (Vars.showlicterms) CurrentPage = Pages[2];
            else CurrentPage = Pages[1];

            btn_Back.Visibility = Visibility.Visible;
            border_Back.Visibility = Visibility.Visible;
            btn_Back.IsEnabled = false;
            btn_Next.Visibility = Visibility.Visible;
            border_Next.Visibility = Visibility.Visible;
            btn_Next.Content = "Nästa";
            btn_Cancel.Visibility = Visibility.Visible;
            border_Exit.Visibility = Visibility.Visible;

        }

        /// <summary>
        /// LoadProgress expects the product list control to be the first child of the dock panel,
        /// because the cast below depends on it.
        /// </summary>
        private void LoadProgress()
        {
            // clear submitted resources
            UI_AcadList currentUIControl = (UI_AcadList)dockPanel1.Children[0];
            // This runs before any check, so a rejected selection has already had this cleanup
            // done while its page stays on screen.
            currentUIControl.UserControl_Unloaded(null, null);

            // check multple selection
            if (Vars.checkedIndex.Count == 0)
            {
                // No checked product stops here with a message, and more than one stops just
                // below; the list page stays shown in both cases.
                System.Windows.MessageBox.Show("Välj ett CAD program för installationav " + Vars.vvscaption, Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                return;
            }
            else if (Vars.checkedIndex.Count > 1)
            {
                System.Windows.MessageBox.Show("Please select One Product", Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                return;
            }



            // check special characters
            if (!IsValidPath(Vars.IxdeRopath))
            {
                // The install folder must be an absolute path that IsValidPath accepts; otherwise
                // setup stays on the product list.
                System.Windows.MessageBox.Show("Folder path contains an invalid character", Vars.vvsdirektVersion, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return;
            }



            // Entry layout used here: [0] product name, [1] install folder, [2] registry key that
            // holds the "Version number" value.
            var item = (String[])Vars.acadList[Convert.ToInt32(Vars.checkedIndex[0])];


            // security check
            if (item[0].ToLower().Contains("progecad"))
            {
                // Three progecad years are checked against the major number of their registered
                // version. A 2015 entry reporting "14.0.2" splits to "14", which is below 15, so
                // setup stops with an update message. A missing value leaves numbers null,
                // indexing it throws, and the error is shown before returning.
                if (item[0].Contains("2013"))
                {
                    var path = item[2];
                    var version = RFunct.ReadValue(Microsoft.Win32.Registry.LocalMachine,
                   path, "Version number");

                    var numbers = version?.Split('.');
                    try
                    {
                        if (Convert.ToInt32(numbers[0]) < 13)
                        {
                            System.Windows.MessageBox.Show("Dett är en äldre version av progeCAD. vänligen uppdatera till senaste version via menyn, Help -> Check for progeCAD update. Version för att installera " + Vars.vvscaption + " är progeCAD 2013", "Version för att installera " + Vars.vvscaption + " är progeCAD 2013");
                            return;
                        }
                    }
                    catch (Exception ex)
                    {
                        System.Windows.MessageBox.Show(ex.Message + " " + ex.StackTrace);
                        return;
                    }


                }
                else if (item[0].Contains("2015"))
                {
                    var path = item[2];
                    var version = RFunct.ReadValue(Microsoft.Win32.Registry.LocalMachine,
                   path, "Version number");

                    var numbers = version?.Split('.');
                    try
                    {
                        if (Convert.ToInt32(numbers[0]) < 15)
                        {
                            System.Windows.MessageBox.Show("Dett är en äldre version av progeCAD. vänligen uppdatera till senaste version via menyn, Help -> Check for progeCAD update. Version för att installera " + Vars.vvscaption + " är progeCAD 2015", "Version för att installera " + Vars.vvscaption + " är progeCAD 2015");
                            return;
                        }
                    }
                    catch (Exception ex)
                    {

                        System.Windows.MessageBox.Show(ex.Message + " " + ex.StackTrace);
                        return;
                    }

                }
                else if (item[0].Contains("2016"))
                {
                    var path = item[2];
                    var version = RFunct.ReadValue(Microsoft.Win32.Registry.LocalMachine,
                    path, "Version number");

                    var numbers = version?.Split('.');
                    try
                    {
                        if (Convert.ToInt32(numbers[0]) < 16)
                        {
                            System.Windows.MessageBox.Show("Dett är en äldre version av progeCAD. vänligen uppdatera till senaste version via menyn, Help -> Check for progeCAD update. Version för att installera " + Vars.vvscaption + " är progeCAD 2016", "Version för att installera " + Vars.vvscaption + " är progeCAD 2016");
                            return;
                        }

                    }
                    catch (Exception ex)
                    {
                        System.Windows.MessageBox.Show(ex.Message + " " + ex.StackTrace);
                        return;
                    }


                }
            }
            // The LT edition is detected by a case-sensitive "LT" in the name of the product
            // chosen now, not of one chosen before Back.
            IsAutoCADLT = item[0].Contains("LT");

            var already_registered = false;

            try
            {
                var regobj = new brandui.RegisterBL();
                // Loads the registration data saved as <brandfilename>.sys in the install folder.
                // A failure is shown, and setup continues.
                regobj.DeSerialise(Vars.IxdeRopath + "\\" + Vars.brandfilename + ".sys");
            }
            catch (Exception ex)
            {

                System.Windows.MessageBox.Show("regobj.DeSerialise " + ex.Message + " " + ex.StackTrace);
            }


            // Registration state comes from the current user's settings key: which CAD program was
            // registered, and whether it is registered, stored as the string "true".
            Vars.RegisteredProductName = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser,
                Vars.HKEY_CURRENT_USER_SETTINGS, "CADProgram");

            Vars.AlreadyRegistered = RFunct.ReadValue(Microsoft.Win32.Registry.CurrentUser,
             Vars.HKEY_CURRENT_USER_SETTINGS, "Registered");

            // Kept in fields for the shortcut code and copied into Vars, which OpenCADApp reads.
            CurrentProductName = item[0];
            CurrentCADProductPath = item[1];
            Vars.InstalledProductName = CurrentProductName;
            Vars.InstalledCurrentCADProductPath = CurrentCADProductPath;

            if (Convert.ToString(item[0]) != Vars.RegisteredProductName && Vars.AlreadyRegistered == "true")
            {
            }
            else if (File.Exists(Vars.IxdeRopath + "\\" + Vars.brandfilename + ".sys") && already_registered == false)
            {
                if (Convert.ToString(item[0]).Contains("LT")) IsAutoCADLT = true;
            }

            // A product that is already registered goes straight to copying. When it is not
            // registered, an LT product gets the page that tells it needs a bought licence and any
            // other product goes to copying.
            if (Vars.AlreadyRegistered == "true")
            {
                // StartCopy adds its page without clearing the panel, so the panel is cleared here
                // first.
                dockPanel1.Children.Clear();
                StartCopy();
            }
            else
            {
                if (Convert.ToString(item[0]).Contains("LT"))
                {
                    LoadUIBuyLT();
                }
                else
                {
                    dockPanel1.Children.Clear();
                    StartCopy();
                }
            }
        }

        /// <summary>
        /// Switches the window into copy mode and starts the copier on a pool thread. The buttons
        /// are disabled and the cancel button is relabelled Avsluta, which later makes
        /// btn_Cancel_Click finish instead of asking. The cursor stays Wait until a result page
        /// replaces the progress page.
        /// </summary>
        public void StartCopy()
        {
            Cursor = System.Windows.Input.Cursors.Wait;
            btn_Back.Visibility = Visibility.Visible;
            border_Back.Visibility = Visibility.Visible;
            btn_Back.IsEnabled = false;
            btn_Next.Visibility = Visibility.Visible;
            border_Next.Visibility = Visibility.Visible;
            btn_Next.Content = "Installera";
            btn_Next.IsEnabled = false;
            btn_Cancel.Visibility = Visibility.Visible;
            border_Exit.Visibility = Visibility.Visible;
            btn_Cancel.Content = "Avsluta";
            btn_Cancel.IsEnabled = false;
            uiprogress = new UI_Progress();
            uiprogress.SetValue(DockPanel.DockProperty, Dock.Top);


            dockPanel1.Children.Add(uiprogress);
            if (Vars.showlicterms) CurrentPage = Pages[4];
            else CurrentPage = Pages[3];
            // Layout is updated before the worker starts, so the progress page is already arranged
            // when the first updates are posted.
            dockPanel1.UpdateLayout();
            UpdateLayout();
            var ok = false;
            #region Original

            // The copier is chosen by the case-sensitive "LT" match of IsAutoCADLT, so a name
            // that only contains "lt", such as "Ultimate", is not taken for LT.
            if (IsAutoCADLT)
            {
                // CopyfileLT and Copyfile match the delegate's signature. Each gets the progress
                // page and the dispatcher, and its result reaches callback.
                CopyfileLT copyfile = new CopyfileLT();
                AsyncCopyfile worker = new AsyncCopyfile(copyfile.copy);
                worker.BeginInvoke(uiprogress, Dispatcher, new System.AsyncCallback(callback), null);
            }
            else
            {
                Copyfile copyfile = new Copyfile();
                AsyncCopyfile worker = new AsyncCopyfile(copyfile.copy);
                worker.BeginInvoke(uiprogress, Dispatcher, new System.AsyncCallback(callback), null);
            }

            #endregion Original
        }

        /// <summary>
        /// Runs on a pool thread when the copy returns. EndInvoke returns the copier's result and
        /// rethrows any exception the copier raised. True leads to the pre-finish page, false to
        /// the failure page.
        /// </summary>
        private void callback(System.IAsyncResult ar)
        {


            AsyncResult ret = (AsyncResult)ar;
            AsyncCopyfile worker = (AsyncCopyfile)ret.AsyncDelegate;
            bool copied = worker.EndInvoke(ar);

            if (copied)
            {
                Thread thread = new Thread(() => UpdateMainWindowDockpanelTruePre(dockPanel1));
                thread.Start();
            }
            else
            {
                Thread thread = new Thread(() => UpdateMainWindowDockpanelFalse(dockPanel1));
                thread.Start();
            }

        }

        /// <summary>
        /// Replaces the progress page with UI_PreFinishSub, enables Next with the label Fortsätt,
        /// and points the indicator at the finish entry (5 with the licence page, 4 without). The
        /// work is posted to the dispatcher, so the pool-thread caller never touches controls.
        /// </summary>
        private void UpdateMainWindowDockpanelTruePre(System.Windows.Controls.DockPanel dockPanel)
        {
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, new System.Threading.SendOrPostCallback((object state) =>
            {
                dockPanel.Children.Clear();
                var page = new UI_PreFinishSub(Dispatcher, btn_Next);

                btn_Back.IsEnabled = false;
                btn_Next.IsEnabled = true;
                btn_Next.Content = "Fortsätt";
                dockPanel.Children.Add(page);
                Cursor = System.Windows.Input.Cursors.Arrow;

                if (Vars.showlicterms) CurrentPage = Pages[5];
                else CurrentPage = Pages[4];
            }), null);

        }

        /// <summary>
        /// Reached from Next on the pre-finish page. It shows UI_Finish, whose check boxes
        /// FinishSetup reads when Avsluta is clicked.
        /// </summary>
        private void UpdateMainWindowDockpanelTrue(System.Windows.Controls.DockPanel dockPanel)
        {
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, new System.Threading.SendOrPostCallback((object state) =>
            {
                dockPanel.Children.Clear();
                var uifinish = new UI_Finish();

                dockPanel.Children.Add(uifinish);
                Cursor = System.Windows.Input.Cursors.Arrow;

                if (Vars.showlicterms) CurrentPage = Pages[5];
                else CurrentPage = Pages[4];
            }), null);

        }


        /// <summary>
        /// Shows the failure page after a failed copy. CurrentPage stays on the progress entry and
        /// the buttons keep the disabled state StartCopy gave them; only the cursor is restored.
        /// </summary>
        private void UpdateMainWindowDockpanelFalse(System.Windows.Controls.DockPanel dockPanel)
        {
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, new System.Threading.SendOrPostCallback((object state) =>
            {
                dockPanel.Children.Clear();
                var page = new UI_NoAutoCAD();
                page.lblNoAutoCAD.Text = Vars.vvscaption + " Installation Failed";

                dockPanel.Children.Add(page);
                Cursor = System.Windows.Input.Cursors.Arrow;
            }), null);
        }


        /// <summary>
        /// Shown when no supported CAD program is found. Back is enabled and leads to the version
        /// page through btn_Back_Click.
        /// </summary>
        private void LoadNoAutoCAD()
        {

            btn_Next.IsEnabled = false;
            btn_Back.IsEnabled = true;
            dockPanel1.Children.Clear();
            var page = new UI_NoAutoCAD();


            page.SetValue(DockPanel.DockProperty, Dock.Top);

            dockPanel1.Children.Add(page);
        }

        /// <summary>
        /// Shows a UI_Registera built with its parameterless constructor, with Next disabled and
        /// Back enabled, and leaves the page indicator unchanged.
        /// </summary>
        private void LoadRegistera()
        {

            btn_Next.IsEnabled = false;
            btn_Back.IsEnabled = true;
            dockPanel1.Children.Clear();
            var page = new UI_Registera();


            page.SetValue(DockPanel.DockProperty, Dock.Top);


            dockPanel1.Children.Add(page);
        }

        /// <summary>
        /// Checks the Uninstall registry key the way CheckAlreadyInstalled does, and offers the
        /// repair form first if an installation exists. Then Vars.acadList is rebuilt by
        /// Regfun.DoReg, and the product list page is shown, or the no-product page when the list
        /// is empty.
        /// </summary>
        private void LoadAcadList()
        {
            Vars.IsRepairMode = InstallMode.Install;
            var uninstallKey = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Uninstall";
            var UninstallPath = RFunct.ReadValue(Microsoft.Win32.Registry.LocalMachine,
            uninstallKey + "\\" + Vars.vvsdirektVersion, "UnstLogPath");
            if (UninstallPath == null)
            {
                for (var i = 0; i < Vars.vvsdirektVersionPrevious.Length; ++i)
                {
                    try
                    {
                        UninstallPath = RFunct.ReadValue(Microsoft.Win32.Registry.LocalMachine,
                        uninstallKey + "\\" + Vars.vvsdirektVersionPrevious[i], "UnstLogPath");
                        if (UninstallPath != null)
                        {
                            break;
                        }
                    }
                    catch (Exception ex)
                    {

                        System.Windows.Forms.MessageBox.Show("Error UnstLogPath " + ex.Message + " " + ex.StackTrace);
                    }
                }


            }
            if (UninstallPath != null)
            {
                var dialog = System.Windows.Forms.DialogResult.Cancel;
                using (var frm = new frmRepair())
                {
                    dialog = frm.ShowDialog();

                }
                // OK and Ignore both uninstall first, by calling the uninstall form's button
                // handler directly, and a failed uninstall ends setup. After a successful
                // uninstall, OK ends setup, while Ignore returns to Install mode and lists
                // products for a fresh install.
                if (System.Windows.Forms.DialogResult.OK == dialog || System.Windows.Forms.DialogResult.Ignore == dialog)
                {
                    Cursor = System.Windows.Input.Cursors.Wait;
                    Vars.IsRepairMode = InstallMode.UnInstall;
                    using (var uninstall = new frm_pslUninstall())
                    {
                        uninstall.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                        uninstall.btn_UnInstall_Click(null, null);
                        if (!Vars.UnInstallResult)
                        {
                            System.Windows.Forms.MessageBox.Show(Vars.vvscaption + " installationen avbruten", Vars.vvsdirektVersion, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                            System.Environment.Exit(0);
                        }
                        if (System.Windows.Forms.DialogResult.OK == dialog) System.Environment.Exit(0);
                    }
                    Cursor = System.Windows.Input.Cursors.Arrow;
                    Vars.IsRepairMode = InstallMode.Install;
                }
                else if (System.Windows.Forms.DialogResult.Retry == dialog)
                {
                    // Repair reuses the folder that holds the uninstall log as the install
                    // location. Its .in list names the product installed there (folder$name$key).
                    Vars.RepairPath = (new FileInfo(UninstallPath)).Directory.FullName;
                    // Repair installs into the same folder, so IxdeRopath points there before the
                    // product list and copying.
                    Vars.IxdeRopath = Vars.RepairPath;
                    if (File.Exists(Vars.RepairPath + "\\" + Vars.vvsfilename + ".in"))
                    {
                        // Only the first line is read. If the file is missing, ProductToRepair and
                        // RepairRegKey keep their earlier values.
                        var installed = File.ReadAllLines(Vars.RepairPath + "\\" + Vars.vvsfilename + ".in")[0].Split('$');
                        Vars.ProductToRepair = installed[1];
                        Vars.RepairRegKey = installed[2];
                    }
                    Vars.IsRepairMode = InstallMode.Repair;
                }
                else
                {
                    // Cancel, or any other result, ends setup with a message.
                    System.Windows.Forms.MessageBox.Show(Vars.vvscaption + " installationen avbruten", Vars.vvsdirektVersion, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                    System.Environment.Exit(0);
                }
            }
            // The lists are replaced with new instances before DoReg runs, so nothing from an
            // earlier visit remains.
            Vars.acadList = new ArrayList();
            Vars.thirdPartyList = new ArrayList();
            Vars.thirdPartyCheck = new ArrayList();
            var rg = new Regfun();
            rg.DoReg();

            if (Vars.acadList.Count == 0)
            {
                LoadNoAutoCAD();
            }
            else
            {
                if (Vars.IsRepairMode == InstallMode.Repair)
                {
                    String[] regitem = null;
                    // Looks for the entry whose registry key matches the one being repaired, and
                    // the loop stops at the match. If none matches, regitem is left on the last
                    // entry, and that entry is the one kept.
                    for (var i = 0; i < Vars.acadList.Count; ++i)
                    {
                        regitem = (string[])Vars.acadList[i];
                        if (regitem[2] == Vars.RepairRegKey) break;

                    }
                    Vars.acadList.Clear();
                    Vars.acadList.Add(regitem);
                    // Index 0 is pre-selected here so that the automatic Next below passes the
                    // "exactly one product" check in LoadProgress.
                    Vars.checkedIndex = new ArrayList();
                    Vars.checkedIndex.Add(0);

                }
                dockPanel1.Children.Clear();
                btn_Next.Content = "Nästa";
                btn_Back.IsEnabled = true;
                // The list page receives btn_Next. Next then reaches LoadProgress through the
                // UI_AcadList case of btn_Next_Click.
                var page = new UI_AcadList(btn_Next);


                page.SetValue(DockPanel.DockProperty, Dock.Top);


                dockPanel1.Children.Add(page);
                if (Vars.showlicterms) CurrentPage = Pages[3];
                else CurrentPage = Pages[2];
                if (Vars.IsRepairMode == InstallMode.Repair)
                {
                    // In repair mode the list is passed by a Next click made in code, which goes
                    // straight to LoadProgress with the single pre-selected entry.
                    btn_Next_Click(null, null);
                }
            }
        }

        /// <summary>
        /// Accepts an absolute path: a drive letter and colon, or a leading backslash, followed by
        /// a lone backslash or by segments that each start with a backslash and a non-backslash
        /// character. The later characters of a segment may include backslashes but none of / : * ?
        /// &lt; &gt; " |. So "C:\Program Files\Tool" and "C:\Tools\" pass, while "C:\Tools\a*b",
        /// "C:" and "Tools\x" fail.
        /// </summary>
        private bool IsValidPath(string path)
        {
            // The "@" symbol prevents the need to escape the "\" symbols, which are very common in path names.

            Regex r = new Regex(@"^(([a-zA-Z]\:)|(\\))(\\{1}|((\\{1})[^\\]([^/:*?<>""|]*))+)$");
            return r.IsMatch(path);
        }


        /// <summary>
        /// Goes back according to the page type. The product list and the no-product page return to
        /// the version page; on the version page, and on any other page, Back does nothing.
        /// </summary>
        private void btn_Back_Click(object sender, RoutedEventArgs e)
        {
            var shownPage = dockPanel1.Children[0];
            switch (shownPage.ToString())
            {
                case "BrameTro.UI_Version":
                    break;
                case "BrameTro.UI_AcadList":
                    LoadVersion();
                    break;

                case "BrameTro.UI_NoAutoCAD":
                    LoadVersion();
                    break;
            }
        }
        #endregion Install Subroutine May 14 2015


        #region Properties and Commands

        /// <summary>
        /// Builds the step list for the page indicator. With the licence page the indexes are 0
        /// welcome, 1 licence, 2 version, 3 product list, 4 progress, 5 finish; without it, every
        /// step after welcome moves down by one. That is why callers choose between two indexes
        /// based on Vars.showlicterms. The registration and LT purchase pages reuse the progress
        /// entry.
        /// </summary>
        private void CreatePages()
        {
            var pages = new List<PageViewModelBase>();
            pages.Add(new UI_WelcomeViewModel());
            if (Vars.showlicterms)
            {
                pages.Add(new UI_LicenseViewModel());
            }

            pages.Add(new UI_VersionViewModel());

            pages.Add(new UI_AcadListViewModel());

            pages.Add(new UI_ProgressViewModel());

            pages.Add(new UI_FinishViewModel());


            _pages = new ReadOnlyCollection<PageViewModelBase>(pages);
        }

        private ReadOnlyCollection<PageViewModelBase> _pages;

        /// <summary>
        /// Built on first read and never rebuilt afterwards.
        /// </summary>
        public ReadOnlyCollection<PageViewModelBase> Pages
        {
            get
            {
                if (_pages == null)
                    CreatePages();

                return _pages;
            }
        }

        private PageViewModelBase _currentPage;

        /// <summary>
        /// Position of CurrentPage in Pages, or -1, after a debug assertion, when no page is
        /// current. btn_Next_Click uses 0 to recognise the welcome page.
        /// </summary>
        private int CurrentPageIndex
        {
            get
            {
                if (CurrentPage == null)
                {
                    Debug.Fail("Why is the current page null?");
                    return -1;
                }

                return this.Pages.IndexOf(CurrentPage);
            }
        }

        /// <summary>
        /// The private setter keeps the old and new pages' IsCurrentPage flags in step and notifies
        /// bindings. Setting the same page again does nothing and raises no events. IsOnLastPage is
        /// raised together with CurrentPage.
        /// </summary>
        public PageViewModelBase CurrentPage
        {
            get { return _currentPage; }
            private set
            {
                if (value == _currentPage)
                    return;

                if (_currentPage != null)
                    _currentPage.IsCurrentPage = false;

                _currentPage = value;

                if (_currentPage != null)
                    _currentPage.IsCurrentPage = true;

                OnPropertyChanged("CurrentPage");
                OnPropertyChanged("IsOnLastPage");
            }
        }
        #endregion



        private void hyperlink_Click(object sender, RoutedEventArgs e)
        {
            Process.Start("iexplore.exe", "http://www.setupmaker.example");
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The handler is copied to a local first, so a subscriber removed on another thread
        /// between the null check and the call cannot cause a null invocation.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            var prop = PropertyChanged;
            if (prop != null)
                prop(this, new PropertyChangedEventArgs(propertyName));
        }
    }



}
