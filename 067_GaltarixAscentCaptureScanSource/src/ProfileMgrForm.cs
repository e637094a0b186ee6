/*
 * One dialog serves three actions. Each Show method sets the title, the button text and whether
 * the name box is read-only, then fills the list from ProfileFolder, preselects SelectedProfile
 * and shows the dialog modally. Callers set CurrentSource, ProfileFolder and SelectedProfile
 * first, and read SelectedProfile after an OK result.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.ScanSource
{
    /// <summary>
    /// Lists a source's scan profiles (the .ini files of its profile folder, by their original
    /// names) to load, save or delete one. Load and Delete take a listed profile; Save also takes a
    /// new name. OK closes only with a profile chosen, which SelectedProfile then holds.
    /// </summary>
    internal class ProfileMgrForm : Form
    {
        private readonly Label lblProfiles = new Label { Name = "lblProfiles", Location = new Point(12, 9), Size = new Size(296, 18) };
        /// <summary>
        /// The list is sorted, so profiles appear alphabetically whatever order the folder returns
        /// them in.
        /// </summary>
        private readonly ListBox lstProfiles = new ListBox { Name = "lstProfiles", Location = new Point(12, 30), Size = new Size(296, 134), Sorted = true };
        private readonly Label lblName = new Label { Name = "lblName", Text = "Profile &name:", Location = new Point(12, 173), Size = new Size(90, 18) };
        private readonly TextBox txtName = new TextBox { Name = "txtName", Location = new Point(104, 170), Size = new Size(204, 20) };
        /// <summary>
        /// This button has no DialogResult of its own. cmdOK_Click sets OK only when a name was
        /// given, so pressing Enter with an empty name leaves the dialog open.
        /// </summary>
        private readonly Button cmdOK = new Button { Name = "cmdOK", Location = new Point(152, 204) };
        private readonly Button cmdCancel = new Button { Name = "cmdCancel", Text = "Cancel", Location = new Point(233, 204), DialogResult = DialogResult.Cancel };

        public ProfileMgrForm()
        {
            Name = "ProfileMgrForm";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(320, 239);
            Controls.AddRange(new Control[] { lblProfiles, lstProfiles, lblName, txtName, cmdOK, cmdCancel });
            AcceptButton = cmdOK;
            CancelButton = cmdCancel;
            // Selecting a profile copies its name into the box. Clearing the selection leaves the
            // typed name as it was.
            lstProfiles.SelectedIndexChanged += delegate { if (lstProfiles.SelectedItem != null) txtName.Text = (string)lstProfiles.SelectedItem; };
            lstProfiles.DoubleClick += delegate { cmdOK.PerformClick(); };
            cmdOK.Click += cmdOK_Click;
        }

        public string CurrentSource { get; set; }

        public string ProfileFolder { get; set; }

        public string SelectedProfile { get; set; }

        public DialogResult ShowLoadDialog()
        {
            return ShowProfiles("Load Profile", "&Load", true);
        }

        public DialogResult ShowSaveDialog()
        {
            return ShowProfiles("Save Profile", "&Save", false);
        }

        public DialogResult ShowDeleteDialog()
        {
            return ShowProfiles("Delete Profile", "&Delete", true);
        }

        private DialogResult ShowProfiles(string strTitle, string strAction, bool bListedOnly)
        {
            Text = strTitle;
            cmdOK.Text = strAction;
            lblProfiles.Text = "&Profiles of " + CurrentSource + ":";
            txtName.ReadOnly = bListedOnly;
            lstProfiles.Items.Clear();
            if (Directory.Exists(ProfileFolder))
                foreach (string strFile in Directory.GetFiles(ProfileFolder, "*.ini"))
                    lstProfiles.Items.Add(FileNameConverter.OriginalName(Path.GetFileNameWithoutExtension(strFile)));
            // Setting a name that is not in the list, or null, leaves nothing selected.
            lstProfiles.SelectedItem = SelectedProfile;
            // For Load and Delete the box, which is read-only there, shows a name only if that
            // name is listed. For Save the previous name stays as a default the user can edit.
            txtName.Text = bListedOnly && lstProfiles.SelectedItem == null ? "" : SelectedProfile;
            return ShowDialog();
        }

        private void cmdOK_Click(object sender, EventArgs e)
        {
            // The name is trimmed, so a name of only spaces counts as empty and " A " is stored as
            // "A".
            string strName = txtName.Text.Trim();
            if (strName.Length > 0)
            {
                SelectedProfile = strName;
                DialogResult = DialogResult.OK;
            }
        }
    }
}
