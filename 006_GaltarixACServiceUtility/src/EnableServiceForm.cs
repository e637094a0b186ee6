/*
 * Dialog that asks how a chosen service should log on, either under the built-in account or as a
 * named user with a password and domain, and shows the service's resource requirements read-only.
 * The caller sets the display name, handler, credential and options through write-only properties
 * before showing it. On OK the user fields are checked and a NetworkCredential is built or
 * updated, then the supplied handler is called with that credential or with null. If the handler
 * succeeds the form reports it and closes with DialogResult.OK. Failures from the handler are
 * shown in a resource message dialog and the form stays open for another try.
 */
using System;
using System.Drawing;
using System.Net;
using System.Windows.Forms;

using Galtarix.KHelpFinder;

namespace Galtarix.ACService.Utility
{
    /// <summary>Form to select service and user account.
    /// </summary>
    public class EnableServiceForm : System.Windows.Forms.Form
    {
        /// <summary>Handler of service enablement processing.
        /// </summary>
        /// <param name="oNetworkCredential">NetworkCredential of selected user account.
        /// null when local system account selected.</param>
        public delegate void EnableServiceHandlerDelegate(NetworkCredential oNetworkCredential);

        /// <summary>Logon User Account Type.
        /// </summary>
        public enum eLocalOrNetworkService { Local, Network, NetworkService = Network };

        /// <summary>Name of Service selected.
        /// </summary>
        private string m_strServiceDisplayName;

        /// <summary>Whether to skip resource validation.
        /// </summary>
        private bool m_bSkipResourceValidation = false;

        /// <summary>UserName, Password and Domain.
        /// </summary>
        private NetworkCredential m_oNetworkCredential;

        /// <summary>Help Id for Help button.
        /// </summary>
        private int m_nHelpId = -1;

        /// <summary>Help file.
        /// </summary>
        private string m_strHelpFile;

        /// <summary>Handler of service enablement processing.
        /// </summary>
        private EnableServiceHandlerDelegate m_oEnableServiceHandler = null;

		/// <summary>Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

        private System.Windows.Forms.Label lblPrompt;
        private System.Windows.Forms.TextBox txtResources;
        private System.Windows.Forms.GroupBox grpLogonAs;
        private System.Windows.Forms.TextBox txtDomain;
        private System.Windows.Forms.Label lblDomain;
        private System.Windows.Forms.TextBox txtPassword;
        private System.Windows.Forms.Label lblPassword;
        private System.Windows.Forms.RadioButton optUserAccount;
        private System.Windows.Forms.RadioButton optLocalSystemAccount;
        private System.Windows.Forms.TextBox txtUserName;
        private System.Windows.Forms.Button cmdBrowse;
        private System.Windows.Forms.Button cmdOK;
        private System.Windows.Forms.Button cmdCancel;
        private System.Windows.Forms.Button cmdHelp;
        /// <summary>
        /// Inside the group box, the grid places the built-in account option in row 0 across all
        /// three columns. Row 1 holds the user-account option, the user name and Browse, row 2 the
        /// password and row 3 the domain.
        /// </summary>
        private System.Windows.Forms.TableLayoutPanel tlpUserInfo;

        /// <summary>Initializes the form.
        /// </summary>
        /// <param name="strServiceDisplayName">String containing user selected service display name.</param>
        public EnableServiceForm(string strServiceDisplayName)
        {
            // Must run first, because every control field is null until it creates them.
            InitializeComponent();

            // A read-only TextBox draws with the control colour by default, so the window colour
            // is forced to keep the requirements text looking like an ordinary text area.
            this.txtResources.BackColor = SystemColors.Window;

            m_strServiceDisplayName = strServiceDisplayName;

            // The title is the localized Enable text, a space and the display name. The prompt
            // uses its resource text as a format, with the name as {0}.
            this.Text = string.Format("{0} {1}", new ACSvcUtlRes().GetString(ACSvcUtlRes.cm_strEnable),
                m_strServiceDisplayName);

            lblPrompt.Text = string.Format(new ACSvcUtlRes().GetString(ACSvcUtlRes.cm_strEnableServicePrompt),
                m_strServiceDisplayName);
        }

        /// <summary>Help Id for Help button. 
        /// </summary>
        public int HelpID
        {
            set
            {
                m_nHelpId = value;
            }
        }

        /// <summary>Help file. 
        /// </summary>
        public string HelpFile
        {
            set
            {
                m_strHelpFile = value;
            }
        }

        /// <summary>Handler of service enablement processing. 
        /// </summary>
        /// <value>Handler of service enablement processing to process user selection.</value>
        public EnableServiceHandlerDelegate EnableServiceHandler
        {
            set
            {
                m_oEnableServiceHandler = value;
            }
        }

        /// <summary>Change local system account to local service or network service. 
        /// </summary>
        public eLocalOrNetworkService LocalOrNetworkService
        {
            set
            {
                // Only the caption of the built-in account option changes. The handler still
                // receives null for that option either way. These keys are literal strings with no
                // constant in ACSvcUtlRes.
                if (value == eLocalOrNetworkService.Network)
                    optLocalSystemAccount.Text = new ACSvcUtlRes().GetString("NetworkService");
                else
                    optLocalSystemAccount.Text = new ACSvcUtlRes().GetString("LocalSystem");
            }
        }

        /// <summary>Resource requirements in string format. 
        /// </summary>
        /// <value>Resource requirements provided by the service component created by vendor.</value>
        public string ResourceRequirements
        {
            set
            {
                txtResources.Text = value;
            }
        }

        /// <summary>User Account information.
        /// </summary>
        public NetworkCredential Credential
        {
            get
            {
                // Returns the stored credential only while the user-account option is checked. A
                // credential set earlier is kept, but hidden, when the user switches back to the
                // built-in account.
                if (optUserAccount.Checked)
                    return m_oNetworkCredential;
                else
                    return null;
            }
            set
            {
                // The object is kept by reference, so VerifyUserAccount later writes the edited
                // user name, password and domain into the caller's own instance. A non-null value
                // fills the three boxes and checks the user-account option. Through the radio
                // group this unchecks the built-in option and enables the fields. Passing null
                // leaves the boxes unchanged.
                m_oNetworkCredential = value;
                if (m_oNetworkCredential != null)
                {
                    txtUserName.Text = m_oNetworkCredential.UserName;
                    txtPassword.Text = m_oNetworkCredential.Password;
                    txtDomain.Text = m_oNetworkCredential.Domain;
                }
                optUserAccount.Checked = (value != null);
            }
        }

        /// <summary>Whether to skip resource validation. 
        /// </summary>
        /// <value>True to skip resource validation; false to validate resources.</value>
        public bool SkipResourceValidation
        {
            set
            {
                m_bSkipResourceValidation = value;
            }
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EnableServiceForm));
            this.lblPrompt = new System.Windows.Forms.Label();
            this.txtResources = new System.Windows.Forms.TextBox();
            this.grpLogonAs = new System.Windows.Forms.GroupBox();
            this.tlpUserInfo = new System.Windows.Forms.TableLayoutPanel();
            this.optLocalSystemAccount = new System.Windows.Forms.RadioButton();
            this.lblDomain = new System.Windows.Forms.Label();
            this.lblPassword = new System.Windows.Forms.Label();
            this.optUserAccount = new System.Windows.Forms.RadioButton();
            this.txtDomain = new System.Windows.Forms.TextBox();
            this.txtPassword = new System.Windows.Forms.TextBox();
            this.txtUserName = new System.Windows.Forms.TextBox();
            this.cmdBrowse = new System.Windows.Forms.Button();
            this.cmdOK = new System.Windows.Forms.Button();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.cmdHelp = new System.Windows.Forms.Button();
            this.grpLogonAs.SuspendLayout();
            this.tlpUserInfo.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblPrompt
            // 
            this.lblPrompt.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblPrompt, "lblPrompt");
            this.lblPrompt.Name = "lblPrompt";
            // 
            // txtResources
            // 
            resources.ApplyResources(this.txtResources, "txtResources");
            this.txtResources.Name = "txtResources";
            this.txtResources.ReadOnly = true;
            this.txtResources.TabStop = false;
            // 
            // grpLogonAs
            // 
            this.grpLogonAs.Controls.Add(this.tlpUserInfo);
            this.grpLogonAs.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.grpLogonAs, "grpLogonAs");
            this.grpLogonAs.Name = "grpLogonAs";
            this.grpLogonAs.TabStop = false;
            // 
            // tlpUserInfo
            // 
            resources.ApplyResources(this.tlpUserInfo, "tlpUserInfo");
            this.tlpUserInfo.Controls.Add(this.optLocalSystemAccount, 0, 0);
            this.tlpUserInfo.Controls.Add(this.lblDomain, 0, 3);
            this.tlpUserInfo.Controls.Add(this.lblPassword, 0, 2);
            this.tlpUserInfo.Controls.Add(this.optUserAccount, 0, 1);
            this.tlpUserInfo.Controls.Add(this.txtDomain, 1, 3);
            this.tlpUserInfo.Controls.Add(this.txtPassword, 1, 2);
            this.tlpUserInfo.Controls.Add(this.txtUserName, 1, 1);
            this.tlpUserInfo.Controls.Add(this.cmdBrowse, 2, 1);
            this.tlpUserInfo.Name = "tlpUserInfo";
            // 
            // optLocalSystemAccount
            // 
            resources.ApplyResources(this.optLocalSystemAccount, "optLocalSystemAccount");
            this.optLocalSystemAccount.Checked = true;
            this.tlpUserInfo.SetColumnSpan(this.optLocalSystemAccount, 3);
            this.optLocalSystemAccount.Name = "optLocalSystemAccount";
            this.optLocalSystemAccount.TabStop = true;
            this.optLocalSystemAccount.CheckedChanged += new System.EventHandler(this.optLocalSystemAccount_CheckedChanged);
            // 
            // lblDomain
            // 
            resources.ApplyResources(this.lblDomain, "lblDomain");
            this.lblDomain.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblDomain.Name = "lblDomain";
            // 
            // lblPassword
            // 
            resources.ApplyResources(this.lblPassword, "lblPassword");
            this.lblPassword.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblPassword.Name = "lblPassword";
            // 
            // optUserAccount
            // 
            resources.ApplyResources(this.optUserAccount, "optUserAccount");
            this.optUserAccount.Name = "optUserAccount";
            this.optUserAccount.CheckedChanged += new System.EventHandler(this.optUserAccount_CheckedChanged);
            // 
            // txtDomain
            // 
            resources.ApplyResources(this.txtDomain, "txtDomain");
            this.txtDomain.Name = "txtDomain";
            // 
            // txtPassword
            // 
            resources.ApplyResources(this.txtPassword, "txtPassword");
            this.txtPassword.Name = "txtPassword";
            // 
            // txtUserName
            // 
            resources.ApplyResources(this.txtUserName, "txtUserName");
            this.txtUserName.Name = "txtUserName";
            // 
            // cmdBrowse
            // 
            resources.ApplyResources(this.cmdBrowse, "cmdBrowse");
            this.cmdBrowse.Name = "cmdBrowse";
            this.cmdBrowse.Click += new System.EventHandler(this.cmdBrowse_Click);
            // 
            // cmdOK
            // 
            resources.ApplyResources(this.cmdOK, "cmdOK");
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
            // 
            // cmdCancel
            // 
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.cmdCancel, "cmdCancel");
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
            // 
            // cmdHelp
            // 
            resources.ApplyResources(this.cmdHelp, "cmdHelp");
            this.cmdHelp.Name = "cmdHelp";
            this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
            // 
            // EnableServiceForm
            // 
            this.AcceptButton = this.cmdOK;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.cmdCancel;
            this.Controls.Add(this.cmdHelp);
            this.Controls.Add(this.cmdCancel);
            this.Controls.Add(this.cmdOK);
            this.Controls.Add(this.grpLogonAs);
            this.Controls.Add(this.txtResources);
            this.Controls.Add(this.lblPrompt);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.Name = "EnableServiceForm";
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.EnableServiceForm_HelpRequested);
            this.grpLogonAs.ResumeLayout(false);
            this.tlpUserInfo.ResumeLayout(false);
            this.tlpUserInfo.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion

        private void optLocalSystemAccount_CheckedChanged(object sender, System.EventArgs e)
        {
            // The user fields and Browse are enabled only while the built-in account option is
            // unchecked.
            txtUserName.Enabled = !optLocalSystemAccount.Checked;
            cmdBrowse.Enabled = !optLocalSystemAccount.Checked;
            txtPassword.Enabled = !optLocalSystemAccount.Checked;
            txtDomain.Enabled = !optLocalSystemAccount.Checked;
        }


        private void optUserAccount_CheckedChanged(object sender, System.EventArgs e)
        {
            // Delegates to the other handler, so a change to either option re-evaluates the
            // enabled state from the built-in option alone.
            optLocalSystemAccount_CheckedChanged(sender, e);
        }

        private void cmdBrowse_Click(object sender, System.EventArgs e)
        {
            UserAccountForm oUserAccountForm = new UserAccountForm(txtDomain.Text, txtUserName.Text);

            this.Cursor = Cursors.WaitCursor;

            // On OK the picked names replace the boxes. The password box is then focused with its
            // text selected, so typing overwrites any old or placeholder password. The password
            // itself never comes from the picker.
            if (oUserAccountForm.ShowDialog(this) == DialogResult.OK)
            {
                txtDomain.Text = oUserAccountForm.Domain;
                txtUserName.Text = oUserAccountForm.UserName;

                txtPassword.Focus();
                txtPassword.SelectAll();
            }

            this.Cursor = Cursors.Default;
        }

        private void cmdOK_Click(object sender, System.EventArgs e)
        {
            // Nothing happens if validation fails; VerifyUserAccount has already shown the reason
            // and left the form open.
            if (VerifyUserAccount())
            {
                // The controls are disabled so the handler cannot be started twice while it runs.
                // The finally block turns them back on in every outcome, including after a
                // successful Close.
                grpLogonAs.Enabled = false;
                cmdOK.Enabled = false;
                cmdCancel.Enabled = false;
                cmdHelp.Enabled = false;

                try
                {
                    this.Cursor = Cursors.WaitCursor;

                    if (m_oEnableServiceHandler != null)
                    {
                        // The handler receives null for the built-in account, or the credential
                        // that VerifyUserAccount has just filled in for a user account.
                        NetworkCredential oNetworkCredential = null;

                        if (optUserAccount.Checked)
                            oNetworkCredential = m_oNetworkCredential;

                        m_oEnableServiceHandler(oNetworkCredential);

                        string strMessage = string.Format(new ACSvcUtlRes().GetString(ACSvcUtlRes.cm_strServiceComponentStartSuccess),
                            m_strServiceDisplayName);
                        MessageBox.Show(this, strMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }

                    // This is also reached when no handler was set; the form then closes with OK
                    // and shows no success message.
                    DialogResult = DialogResult.OK;
                    Close();
                }
                catch (ServicesMMCOpenException ex)
                {
                    // Each failure leaves the form open with its controls re-enabled, so the user
                    // can change the account and try again.
                    DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum.ERR_MSG, ex.Message);
                }
                catch (EnableServiceException ex)
                {
                    // When validation is skipped, this failure is passed over with no message and
                    // the form stays open. Otherwise HasErrors selects the error or the warning
                    // heading. The combined text is shown first in a plain message box and then in
                    // the resource dialog.
                    if (!m_bSkipResourceValidation)
                    {
                        ResourceMessageForm.MsgTypeEnum eMsgType = ex.HasErrors() ?
                            ResourceMessageForm.MsgTypeEnum.ERR_MSG : ResourceMessageForm.MsgTypeEnum.WARNING_MSG;
                        string strMessage = ex.ValidationMessage;

                        MessageBox.Show(strMessage);
                        DisplayErrorOrWarningMessage(eMsgType, strMessage);
                    }
                }
                catch (System.Exception ex)
                {
                    DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum.ERR_MSG, ex.Message);
                }
                finally
                {
                    this.Cursor = Cursors.Default;

                    cmdHelp.Enabled = true;
                    cmdCancel.Enabled = true;
                    cmdOK.Enabled = true;
                    grpLogonAs.Enabled = true;

                    this.Refresh();
                }
            }
        }

        private void cmdCancel_Click(object sender, System.EventArgs e)
        {
            // This button is also the form's CancelButton, and the designer gives it
            // DialogResult.Cancel, so pressing Escape ends here with Cancel as well.
            Close();
        }

        private void cmdHelp_Click(object sender, System.EventArgs e)
        {
            ShowHelp(m_nHelpId);
        }

        private void EnableServiceForm_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            ShowHelp(m_nHelpId);

            // Marking the event handled stops the F1 request from bubbling up to parent controls.
            hlpevent.Handled = true;
        }


        #region Processing

        private bool VerifyUserAccount()
        {
            // Only the user-account option is checked. With the built-in account selected, this
            // returns true and leaves the credential untouched.
            bool bRetVal = true;

            if (optUserAccount.Checked)
            {
                if (txtUserName.Text.Length == 0)
                {
                    MessageBox.Show(this, new ACSvcUtlRes().GetString(ACSvcUtlRes.cm_strUserNameEmpty), Text,
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    txtUserName.Focus();

                    bRetVal = false;
                }
                else 
                {
				    if (txtUserName.Text.Length != 0 && txtDomain.Text.Length == 0)
			        {
					    // An empty domain defaults to this computer's name. Refresh shows the
					    // filled-in value before any message box appears.
					    txtDomain.Text = SystemInformation.ComputerName;
					    this.Refresh();
				    }

                    // verify password only if user information is changed.
                    if (m_oNetworkCredential != null)
                    {
                        if (m_oNetworkCredential.UserName != txtUserName.Text ||
                            m_oNetworkCredential.Domain != txtDomain.Text)
                        {
                            // This applies when an existing credential's user or domain has been
                            // edited but the password box still holds this literal; a freshly
                            // typed password is then demanded. If the names are unchanged, the
                            // literal passes and is written back as the password below. A
                            // brand-new credential skips this check.
                            if (txtPassword.Text == "***************")
                            {
                                MessageBox.Show(this, new ACSvcUtlRes().GetString(ACSvcUtlRes.cm_strEnterValidPassword), Text,
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning);

                                bRetVal = false;
                            }
                        }
                    }
                }

                if (bRetVal)
                {
                    // A first-time user account gets a new credential; an existing one is updated
                    // in place. An empty password is accepted.
                    if (m_oNetworkCredential == null)
                        m_oNetworkCredential = new NetworkCredential(txtUserName.Text,
                            txtPassword.Text, txtDomain.Text);
                    else
                    {
                        m_oNetworkCredential.UserName = txtUserName.Text;
                        m_oNetworkCredential.Password = txtPassword.Text;
                        m_oNetworkCredential.Domain = txtDomain.Text;
                    }
                }
            }

            return bRetVal;
        }

        public static void ShowHelp(int nHelpId)
        {
            // The method is static, so it can be called without a form instance. The help path is
            // the entry assembly's folder plus its name and ".chm": an assembly named N in folder
            // D gives D\N.chm. Exceptions reach the caller, but the finally block first releases
            // the helper if it is a COM object.
            KChmHlp obKChmHlp = new KChmHlpClass();

            try
            {
                string strHelpFile = System.Reflection.Assembly.GetEntryAssembly().Location;

                // The entry assembly's folder, to which Path.Combine then appends the file name.
                strHelpFile = System.IO.Path.GetDirectoryName(strHelpFile);
                strHelpFile = System.IO.Path.Combine(strHelpFile, System.Reflection.Assembly.GetEntryAssembly().GetName().Name + ".chm");

                obKChmHlp.ShowHelp(strHelpFile, nHelpId);
            }
            finally
            {
                if (System.Runtime.InteropServices.Marshal.IsComObject(obKChmHlp))
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(obKChmHlp);
            }
        }

        /// <summary>Display the resource error dialog.
        /// </summary>
        /// <param name="eMsgType">Error or warning message.</param>
        /// <param name="strMessage">Error or warning message text.</param>
        private void DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum eMsgType, string strMessage)
        {
            // A new modal dialog is created for each message and takes the form's caption. Only
            // ERR_MSG selects the error heading; any other type gets the warning heading.
            ResourceMessageForm oResourceMessageForm = new ResourceMessageForm();

            oResourceMessageForm.Caption = this.Text;

            oResourceMessageForm.Heading = new ACSvcUtlRes().GetString(
                (eMsgType == ResourceMessageForm.MsgTypeEnum.ERR_MSG) ? ACSvcUtlRes.cm_strResourceErrorHeading : ACSvcUtlRes.cm_strResourceWarningHeading);

            oResourceMessageForm.Message = strMessage;

            oResourceMessageForm.ShowDialog(this);
        }

        #endregion Processing
    }
}
