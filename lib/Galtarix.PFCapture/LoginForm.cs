/*
 * Shows a modal dialog that prefills the user ID and checks each OK against
 * ProfileData.ValidateUser. Only a valid login sets DialogResult to OK, which ends ShowDialog;
 * ProfileCapture.ValidateUser reads any other result as Cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Galtarix.PrivateProfileData;

namespace Galtarix.PFCapture
{
    /// <summary>
    /// The login dialog of ProfileCapture.ValidateUser(true, ...): OK checks the user ID and password
    /// against the profiles and closes only when they are valid; Cancel closes it.
    /// </summary>
    internal class LoginForm : Form
    {
        private readonly ProfileData m_oProfile;
        internal readonly TextBox txtUserID = new TextBox { Name = "txtUserID", Location = new Point(100, 15), Width = 180 };
        internal readonly TextBox txtPassword = new TextBox { Name = "txtPassword", Location = new Point(100, 45), Width = 180, UseSystemPasswordChar = true };
        /// <summary>
        /// OK has no DialogResult of its own, so clicking it closes nothing until OnOK sets one.
        /// </summary>
        internal readonly Button btnOK = new Button { Name = "btnOK", Text = "OK", Location = new Point(124, 80) };
        /// <summary>
        /// Cancel closes the dialog through its DialogResult alone, with no handler, so ShowDialog
        /// answers Cancel.
        /// </summary>
        internal readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", Location = new Point(205, 80), DialogResult = DialogResult.Cancel };

        public LoginForm(ProfileData oProfile, string strUserID)
        {
            m_oProfile = oProfile;
            Name = "LoginForm";
            Text = "Login";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new Size(300, 118);
            txtUserID.Text = strUserID;
            Controls.AddRange(new Control[] {
                new Label { Text = "User ID:", Location = new Point(12, 18), AutoSize = true }, txtUserID,
                new Label { Text = "Password:", Location = new Point(12, 48), AutoSize = true }, txtPassword,
                btnOK, btnCancel });
            // Enter runs OnOK through AcceptButton, and Escape closes with Cancel through
            // CancelButton.
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            btnOK.Click += OnOK;
            // When a user ID is already given, typing starts in the password box.
            if (!string.IsNullOrEmpty(strUserID))
                ActiveControl = txtPassword;
        }

        private void OnOK(object sender, EventArgs e)
        {
            if (m_oProfile.ValidateUser(txtUserID.Text, txtPassword.Text))
            {
                // Setting DialogResult on a modal form closes it and makes ShowDialog answer OK.
                DialogResult = DialogResult.OK;
                return;
            }
            MessageBox.Show(this, "The user ID or password is not valid.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            // The form stays open after a failed login, and selecting the password lets the user
            // retype it at once.
            txtPassword.SelectAll();
            txtPassword.Focus();
        }
    }
}
