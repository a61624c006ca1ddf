using System.Windows.Forms;

namespace BrameTro
{
    /// <summary>
    /// Asked when the product is already installed. The result says what to do: Retry repairs,
    /// OK uninstalls, Ignore uninstalls and installs again, Cancel stops the setup.
    /// </summary>
    public class frmRepair : Form
    {
        public frmRepair()
        {
            Text = Vars.vvsdirektVersion;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            FlowLayoutPanel panel = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, Padding = new Padding(12) };
            panel.Controls.Add(new Label { Text = Vars.vvscaption + " är redan installerat. Vad vill ni göra?", AutoSize = true });
            panel.Controls.Add(new Button { Text = "Reparera", DialogResult = DialogResult.Retry, AutoSize = true });
            panel.Controls.Add(new Button { Text = "Avinstallera", DialogResult = DialogResult.OK, AutoSize = true });
            panel.Controls.Add(new Button { Text = "Installera om", DialogResult = DialogResult.Ignore, AutoSize = true });
            Button cancel = new Button { Text = "Avbryt", DialogResult = DialogResult.Cancel, AutoSize = true };
            panel.Controls.Add(cancel);
            CancelButton = cancel;
            Controls.Add(panel);
        }
    }
}
