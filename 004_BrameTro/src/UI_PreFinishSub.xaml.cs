/*
 * Shows a summary of the upgrade and its license keys in the txt_version rich text box. When the
 * control loads, it clears the box and then runs SetInformation asynchronously through a delegate,
 * off the UI thread. SetInformation builds the whole text in a StringBuilder and passes it to
 * AppendToRichTextBox. AppendToRichTextBox queues the change on the stored Dispatcher at
 * Background priority. Vars.DaysLeftInfoVisible and the serial key fields that are set decide
 * which text is built. The host window's Next button is passed in so the same dispatcher can
 * change its enabled state from a background thread.
 */
using System;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using BrameTro.Class;

namespace BrameTro
{
    public partial class UI_PreFinishSub : UserControl
    {
        /// <summary>
        /// The UI thread's dispatcher, captured at construction. Every control change made from
        /// SetInformation goes through it, because that method runs off the UI thread.
        /// </summary>
        private Dispatcher dispatcher;
        private Button MainWindow_btn_Next;
        /// <summary>
        /// Set to the most recently constructed instance. Each new construction replaces it.
        /// </summary>
        private static UI_PreFinishSub current;
        

        /// <summary>
        /// The caller owns both the dispatcher and the Next button. This control only stores them
        /// for later use.
        /// </summary>
        public UI_PreFinishSub(Dispatcher _dispatcher,System.Windows.Controls.Button btn_Next)
        {
            this.InitializeComponent();
            current = this;
            this.dispatcher = _dispatcher;
            this.MainWindow_btn_Next = btn_Next;
        }

        private void UI_PreFinishSub_Loaded(object sender, RoutedEventArgs e)
        {
            // Cleared on the UI thread before the background work starts, so text from an earlier
            // load does not stay in front of the new summary.
            txt_version.Document.Blocks.Clear();
            AsyncSetInformation setInformation = new AsyncSetInformation(SetInformation);
            // The delegate is called asynchronously with no callback or state, so nothing observes
            // when it finishes. Exceptions are caught inside SetInformation itself.
            setInformation.BeginInvoke(null, null);
           
        }

        private delegate void AsyncSetInformation();

        /// <summary>
        /// An empty message clears the box instead of appending. Any other message is appended
        /// after a newline. Both paths are queued with BeginInvoke, so the method returns before
        /// the UI changes.
        /// </summary>
        private void AppendToRichTextBox(RichTextBox richtxt, string msg)
        {
            if (msg == String.Empty)//if blank delete all the text and return
            {
                dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background,
                                     new Action<object>((x) =>
                                     {
                                         richtxt.SelectAll();
                                         richtxt.Selection.Text = string.Empty;

                                     }), null);
            }
            else
            {
                dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background,
                                     new Action<object>((x) =>
                                     {
                                         richtxt.AppendText(Environment.NewLine + msg);


                                     }), null);
            }
        }

        /// <summary>
        /// Queues a change to the Next button's IsEnabled on the dispatcher, so a background thread
        /// can call this.
        /// </summary>
        private void SetEnableMainWindow_btn_Next(bool value)
        {
            dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background,
                                    new Action<object>((x) =>
                                    {
                                        this.MainWindow_btn_Next.SetValue(System.Windows.Controls.Button.IsEnabledProperty, value);

                                    }), null);
        }

        private void SetInformation()
        {
            
            try
            {
                StringBuilder strmsg = new StringBuilder();
              
                // DaysLeftInfoVisible chooses between two texts. One says the old key is
                // inactivated and shows the new key with its remaining days. The other says the
                // old key is not valid and an evaluation period is active.
                if (Vars.DaysLeftInfoVisible)
                {
      
                    strmsg.AppendLine("Installation av uppgraderingen är nu genomförd.");

                    if (!string.IsNullOrEmpty(Vars.SerialKey2xy))
                    {
                        // The second dash-separated segment is read as a number. For a key like
                        // AA-2500-BB it is 2500, which falls in 2001–2999 and gives the version 2
                        // text; 3001–3999 gives version 3. A value of exactly 2000, exactly 3000
                        // or anything else appends nothing for this key. A key with no dash, or a
                        // non-numeric segment, throws and lands in the catch below.
                        if (Convert.ToInt32(Vars.SerialKey2xy.Split(new char[] { '-' })[1]) > 2000
                            && Convert.ToInt32(Vars.SerialKey2xy.Split(new char[] { '-' })[1]) < 3000)
                        {
                            // When the old key equals the new key and CopiedFrom is set,
                            // CopiedFrom names the version in the message instead of the fixed
                            // number.
                            if (Vars.SerialKey2xy == Vars.SerialKey4xy)
                            {
                                if (!string.IsNullOrEmpty(Vars.CopiedFrom))
                                {
                                    strmsg.AppendLine("Er licensnyckel ver " + Vars.CopiedFrom + " är inaktiverad.");
                                }
                                else
                                {
                                    strmsg.AppendLine("Er licensnyckel ver 2. är inaktiverad.");
                                }
                               
                            }
                            else
                            {
                                 strmsg.AppendLine("Er licensnyckel ver 2. är inaktiverad.");
                            }
                            strmsg.AppendLine(Vars.SerialKey2xy);
                        }
                        else if (Convert.ToInt32(Vars.SerialKey2xy.Split(new char[] { '-' })[1]) > 3000
                            && Convert.ToInt32(Vars.SerialKey2xy.Split(new char[] { '-' })[1]) < 4000)
                        {
                            if (Vars.SerialKey2xy == Vars.SerialKey4xy)
                            {
                                if (!string.IsNullOrEmpty(Vars.CopiedFrom))
                                {
                                    strmsg.AppendLine("Er licensnyckel ver " + Vars.CopiedFrom + " är inaktiverad.");
                                }
                                else
                                {
                                    strmsg.AppendLine("Er licensnyckel ver 3. är inaktiverad.");
                                }
                                
                            }
                            else
                            {
                                strmsg.AppendLine("Er licensnyckel ver 3. är inaktiverad.");
                            }
                            strmsg.AppendLine(Vars.SerialKey2xy);
                        }
                    }
                    else if (!string.IsNullOrEmpty(Vars.SerialKey1xy))
                    {
                        strmsg.AppendLine("Er licensnyckel ver 1. är inaktiverad.");
                        strmsg.AppendLine(Vars.SerialKey1xy);
                    }
                     
                    // A blank line separates the old key from the new one.
                    strmsg.AppendLine(String.Empty);
                    strmsg.AppendLine("Detta är er nya licensnyckel ver 4.");
                    strmsg.AppendLine(Vars.SerialKey4xy);

                    // Both branches below ask getdaysleft for the days left on SerialKey4xy. The
                    // returned string goes into the sentence as it is.
                    brandui.GetLicenseBL getLicenseBl = new brandui.GetLicenseBL();
                    string daysleft = String.Empty;
                   

                    if (!string.IsNullOrEmpty(Vars.SerialKey1xy))
                    {
                        strmsg.AppendLine(String.Empty);
                        daysleft = getLicenseBl.getdaysleft(Vars.SerialKey4xy);
                        strmsg.AppendLine("Uppgraderad " + Vars.SetupVersion + "-version har " + daysleft + " dagar kvar på innevarande licensperiod.");
                    }
                    else
                    {
                        strmsg.AppendLine(String.Empty);
                        daysleft = getLicenseBl.getdaysleft(Vars.SerialKey4xy);
                        strmsg.AppendLine("Uppgraderad " + Vars.SetupVersion + "-version har " + daysleft + " dagar kvar på innevarande licensperiod.");
                    }

                    
                }
                else
                {
    
                    // Here the text reports the old key as not valid for version 4 and says a
                    // 30-day evaluation period is active. The same 2001–2999 and 3001–3999 ranges
                    // pick the version shown.
                    strmsg.AppendLine("Installation av uppgraderingen är nu genomförd.");
                    if (!string.IsNullOrEmpty(Vars.SerialKey2xy))
                    {
                        if (Convert.ToInt32(Vars.SerialKey2xy.Split(new char[] { '-' })[1]) > 2000
                            && Convert.ToInt32(Vars.SerialKey2xy.Split(new char[] { '-' })[1]) < 3000)
                        {
                            strmsg.AppendLine("Er licensnyckel ver 2.");
                            strmsg.AppendLine(Vars.SerialKey2xy);
                            strmsg.AppendLine(String.Empty);
                            strmsg.AppendLine("Er registrerade licens är inte glitig licensnyckel för ver 4.");
                            strmsg.AppendLine("Och måste därför uppgraderas.");
                        }
                        else if (Convert.ToInt32(Vars.SerialKey2xy.Split(new char[] { '-' })[1]) > 3000
                            && Convert.ToInt32(Vars.SerialKey2xy.Split(new char[] { '-' })[1]) < 4000)
                        {
                            strmsg.AppendLine("Er licensnyckel ver 3.");
                            strmsg.AppendLine(Vars.SerialKey2xy);
                            strmsg.AppendLine(String.Empty);
                            strmsg.AppendLine("Er registrerade licens är inte glitig licensnyckel för ver 4.");
                            strmsg.AppendLine("Och måste därför uppgraderas.");
                        }
                    }
                    else if (!string.IsNullOrEmpty(Vars.SerialKey1xy))
                    {
                        strmsg.AppendLine("Er licensnyckel ver 1.");
                        strmsg.AppendLine(Vars.SerialKey1xy);
                        strmsg.AppendLine(String.Empty);
                        strmsg.AppendLine("Er registrerade licens är inte glitig licensnyckel för ver 4.");
                        strmsg.AppendLine("Och måste därför uppgraderas.");
                    }
                    // These closing lines are appended whichever key was found, and also when none
                    // was.
                    strmsg.AppendLine("Utvärderingsperiod om 30 dagar är aktiverad.");
                    strmsg.AppendLine(String.Empty);
                    strmsg.AppendLine("Uppgradering kan endast ske till hyrlicens.");
                    strmsg.AppendLine("Kontakta er återförsäljare eller IxdeRo");
                    strmsg.AppendLine("info@leverantor.example");
                }
 
                // The whole text is sent in one call. It is never empty at this point, so it
                // appends rather than clears.
                AppendToRichTextBox(txt_version, strmsg.ToString());
            }
            catch (Exception ex)
            {
                // Failures are logged and also shown in the box with their stack trace, so the
                // user sees them in place of the summary.
                LogBL.WriteLog(ex.Message + " " + ex.StackTrace);
                AppendToRichTextBox(txt_version, ex.Message + " " + ex.StackTrace);
            }
           
        }
    }
}
