using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace iutility.Tests
{
    /// <summary>Closes each message box the code under test shows (a modal box would block the
    /// test) and records its text.</summary>
    static class MessageBoxes
    {
        public static readonly List<string> Shown = new List<string>();

        static MessageBoxes()
        {
            var closed = new HashSet<Form>();
            new Thread(() =>
            {
                while (true)
                {
                    Thread.Sleep(20);
                    try
                    {
                        foreach (var box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm" && f.IsHandleCreated && f.Visible && closed.Add(f)).ToArray())
                        {
                            // Mono keeps the message in this field; the caption is the form's Text.
                            var text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(box);
                            lock (Shown) Shown.Add((string)text ?? box.Text);
                            box.BeginInvoke((MethodInvoker)box.Close);
                        }
                    }
                    catch (System.InvalidOperationException) { } // the form list changed meanwhile
                }
            }) { IsBackground = true }.Start();
        }
    }
}
