/*
 * Shows a modal dialog that asks for a profile name to save under, and offers the existing normal
 * profiles from the profile manager as choices. The typed or picked name goes to Accept, which
 * decides the outcome. A new name closes the dialog with IsNew true. An existing normal profile
 * closes it with IsNew false once the user confirms. A system profile, a refused confirmation or a
 * blank name keep the dialog open. Callers read GetProfileName and IsNew afterwards.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Galtarix.ACIS.ACISConfiguration;

namespace Galtarix.Acis.Admin
{
	/// <summary>
	/// Summary description for SaveAsForm.
	/// </summary>
	public class ACISSaveAsForm : System.Windows.Forms.Form
	{
        /// <summary>
        /// Set only by the constructor that takes a manager, and Load and Accept both call it, so
        /// the form must be built with that constructor before it is shown.
        /// </summary>
        private IAcisProfileManager m_oProfileManager;

        #region GetProfileName
        /// <summary>
        /// GetProfileName returns the profile name entered by the user.
        /// </summary>
        public string GetProfileName()
        {
            return txtProfileName.Text;
        }
        #endregion

        private System.Windows.Forms.Button cmdOK;
        private System.Windows.Forms.Button cmdCancel;
        private System.Windows.Forms.Button cmdHelp;
        private System.Windows.Forms.TextBox txtProfileName;
        private System.Windows.Forms.ListBox lstProfileName;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        ACISCentralAdminRes m_oRes = new ACISCentralAdminRes();
        /// <summary>
        /// Help topic passed to ACISGuiUtility.ShowHelp by both the Help button and the F1 handler.
        /// </summary>
        private int m_lHelpID = 61704;
		private bool m_bIsNew;
		/// <summary>
		/// One-shot veto: when false, the next Closing event is cancelled and the flag goes back to
		/// true.
		/// </summary>
		private bool m_bCloseThisForm = true;

        #region ACISSaveAsForm
        /// <summary>
        /// public ACISSaveAsForm is the constructor.
        /// </summary>
        public ACISSaveAsForm( )
        {
            InitializeComponent();
        }

        /// <summary>
        /// public ACISSaveAsForm is the constructor.
        /// </summary>
        /// <param name="oProfileManager">IAcisProfileManager. Profile Manager Object</param>
        public ACISSaveAsForm(IAcisProfileManager oProfileManager)
        {
            InitializeComponent();
            m_oProfileManager = oProfileManager;
        }

        #endregion

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            m_oProfileManager = null;
			m_oRes = null;

            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region InitializeComponent
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ACISSaveAsForm));
			this.cmdOK = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdHelp = new System.Windows.Forms.Button();
			this.txtProfileName = new System.Windows.Forms.TextBox();
			this.lstProfileName = new System.Windows.Forms.ListBox();
			this.SuspendLayout();
			// 
			// cmdOK
			// 
			this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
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
			// txtProfileName
			// 
			resources.ApplyResources(this.txtProfileName, "txtProfileName");
			this.txtProfileName.Name = "txtProfileName";
			this.txtProfileName.TextChanged += new System.EventHandler(this.txtProfileName_TextChanged);
			// 
			// lstProfileName
			// 
			resources.ApplyResources(this.lstProfileName, "lstProfileName");
			this.lstProfileName.Name = "lstProfileName";
			this.lstProfileName.Sorted = true;
			this.lstProfileName.SelectedIndexChanged += new System.EventHandler(this.lstProfileName_SelectedIndexChanged);
			this.lstProfileName.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lstProfileName_MouseDown);
			// 
			// ACISSaveAsForm
			// 
			this.AcceptButton = this.cmdOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cmdCancel;
			this.Controls.Add(this.lstProfileName);
			this.Controls.Add(this.txtProfileName);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.cmdHelp);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ACISSaveAsForm";
			this.ShowInTaskbar = false;
			this.Activated += new System.EventHandler(this.ACISSaveAsForm_Activated);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.ACISSaveAsForm_Closing);
			this.Load += new System.EventHandler(this.SaveAsForm_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ACISSaveAsForm_HelpRequested);
			this.ResumeLayout(false);
			this.PerformLayout();

        }
        #endregion

        #region SaveAsForm_Load
        /// <summary>
        /// private void SaveAsForm_Load is the event handler for when the form is loaded.
        /// </summary>
		/// <param name="sender">System.Object</param>
		/// <param name="e">System.EventArgs</param>
        /// <returns>nothing.</returns>
        private void SaveAsForm_Load(System.Object sender, System.EventArgs e)
        {
            m_oProfileManager.GetProfileNames();
            lstProfileName.Items.Clear();

            // Only profiles whose SystemProfile is Normal are listed, because Accept refuses to
            // save over the others.
            ICollection oCol = m_oProfileManager.GetProfiles();

            foreach (AcisSiteProfile oProfile in oCol)
            {
                if (oProfile.SystemProfile == ProfileEnum.Normal)
                {
                    lstProfileName.Items.Add(oProfile.Name);
                }
            }

            // OK stays disabled until the text box holds something non-empty.
            cmdOK.Enabled = false;
        }
        #endregion

        #region Event handlers

        private void cmdCancel_Click(System.Object sender, System.EventArgs e)
		{
			// Clearing the text means GetProfileName returns an empty string after the dialog is
			// cancelled.
			txtProfileName.Clear();
		}

		private void cmdOK_Click(System.Object sender, System.EventArgs e)
		{
			Accept();
		}

		private void Accept()
		{
			// Trimming first makes whitespace-only input count as blank, so "  " becomes "" and
			// takes the branch that keeps the dialog open.
			txtProfileName.Text=txtProfileName.Text.Trim();
			if( txtProfileName.Text.Length != 0)
			{
				IAcisSiteProfile oProfile = m_oProfileManager.GetProfileByName(txtProfileName.Text);

				if(oProfile != null)
				{
					// Replaces the typed name with the name stored on the found profile, so that
					// stored spelling is what GetProfileName returns.
					txtProfileName.Text = oProfile.Name;
					if (oProfile.SystemProfile != ProfileEnum.Normal)
					{
						string strErr;
						strErr = string.Format(m_oRes.GetString("IDS_4008"), txtProfileName.Text);
						MessageBox.Show(
							this, 
							strErr,
							Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
							MessageBoxButtons.OK, 
							MessageBoxIcon.Error);

						txtProfileName.Clear();
						// Resetting the result stops the OK button's dialog result from closing
						// the form, so the user can enter another name.
						DialogResult = DialogResult.None;
						return;
					}
					string strMsg;
					strMsg = string.Format(m_oRes.GetString("IDS_4003"),txtProfileName.Text);
					DialogResult res = MessageBox.Show(
						this, 
						strMsg,
						Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
						MessageBoxButtons.YesNo, 
						MessageBoxIcon.Question);

					if (res == DialogResult.Yes)
					{
						m_bIsNew = false;
						Close();
					}
					else if (res == DialogResult.No)
					{
						// The OK button's DialogResult would still close the form after this
						// handler, so the Closing handler is told to cancel that close once.
						m_bCloseThisForm = false;
					}
				}
				else
				{
					// No profile has this name, so the caller is told to save it as a new profile.
					m_bIsNew = true;
					Close();
				}
			}
			else
			{
				m_bCloseThisForm = false;
			}
		}

		#endregion

		private void lstProfileName_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			txtProfileName.Text = lstProfileName.SelectedItem.ToString();
		}

		private void txtProfileName_TextChanged(object sender, System.EventArgs e)
		{
			// Whitespace alone still enables OK, and Accept then trims it and keeps the form open.
			cmdOK.Enabled = (txtProfileName.Text!="");
		}

		private void ACISSaveAsForm_Activated(object sender, System.EventArgs e)
		{
			txtProfileName.Focus();		
		}

        private void lstProfileName_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // A double click accepts the picked name as if OK were pressed: the OK result is set
            // first, so the form closes unless Accept resets it or vetoes the close.
            if (e.Clicks > 1)
            {
                DialogResult = DialogResult.OK;
                Accept();
            }
        }

        private void cmdHelp_Click(object sender, System.EventArgs e)
        {
            ACISGuiUtility.ShowHelp(m_lHelpID);
        }

        private void ACISSaveAsForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            ACISGuiUtility.ShowHelp(m_lHelpID);
            // Marking the event handled keeps it from passing on to the parent once this form has
            // shown its own help topic.
            hlpevent.Handled = true;
        }

		private void ACISSaveAsForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			if (!m_bCloseThisForm)
			{
				e.Cancel = true;
				// Resetting the flag lets the next close attempt, such as a later Cancel, go
				// through.
				m_bCloseThisForm = true;
			}
		}

		#region IsNew is read-only property to tell the caller wheter it's saving or saving as a new profile
        /// <summary>
        /// This property tells whether the profile is saved as a new profile.
        /// </summary>
		public bool IsNew
		{
			get
			{
				return m_bIsNew;
			}
		}
		#endregion
	}
}
