// Stand-in for the scanner driver's scanner configuration window (ScannerConfigUI.ConfigureScanner
// in the driver's folder), where a user adds a scanner as a scan source. No scanner is here: the
// window says so, and OK or Cancel closes it with that answer.
using System.Drawing;
using System.Windows.Forms;

namespace ScannerConfigUI
{
    public class ConfigureScanner : Form
    {
        public ConfigureScanner()
        {
            Name = "ConfigureScanner";
            Text = "Configure Scanner";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(320, 90);
            Button cmdOK = new Button { Name = "cmdOK", Text = "OK", Location = new Point(152, 55), DialogResult = DialogResult.OK };
            Button cmdCancel = new Button { Name = "cmdCancel", Text = "Cancel", Location = new Point(233, 55), DialogResult = DialogResult.Cancel };
            Controls.AddRange(new Control[] {
                new Label { Name = "lblNoScanner", Text = "No scanner is attached to this computer.", Location = new Point(12, 15), Size = new Size(296, 30) },
                cmdOK, cmdCancel });
            AcceptButton = cmdOK;
            CancelButton = cmdCancel;
        }

        /// <summary>Set when the capture suite, not the driver's own tools, opens the window.</summary>
        public bool RunFromAscent { get; set; }
    }
}
