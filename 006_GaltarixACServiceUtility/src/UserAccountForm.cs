/*
 * Lets the user pick a Windows account from the local computer or the current domain and returns
 * the choice through UserName and Domain. On load the combo box gets the computer name and, if
 * different, the current user's domain. Selecting an entry lists that machine's or domain's user
 * accounts through the WinNT directory provider. Defaults passed to the second constructor choose
 * the first domain and user, and the Help button and F1 open the same help topic.
 */
using System;
using Microsoft.Win32;

using System.ComponentModel;
using System.Windows.Forms;
using System.DirectoryServices;

namespace Galtarix.ACService.Utility
{
	/// <summary>
	/// Summary description for UserAccountForm.
	/// </summary>
	public class UserAccountForm : System.Windows.Forms.Form
	{
		private const int cm_nHelpID = 25709;
		string		m_strDefaultDomain;
		string		m_strDefaultUser;
		private System.Windows.Forms.ListBox lstUsers;
		private System.Windows.Forms.ComboBox cboServers;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.Label lblLookIn;
		private System.Windows.Forms.Button cmdOK;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.Button cmdHelp;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public UserAccountForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public UserAccountForm ( string strDefaultDomain, string strDefaultUser ) : this ()
		{
			m_strDefaultDomain = strDefaultDomain;
			m_strDefaultUser = strDefaultUser;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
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
			System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserAccountForm));
			this.lblLookIn = new System.Windows.Forms.Label();
			this.cboServers = new System.Windows.Forms.ComboBox();
			this.lstUsers = new System.Windows.Forms.ListBox();
			this.lblName = new System.Windows.Forms.Label();
			this.cmdOK = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdHelp = new System.Windows.Forms.Button();
			tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tableLayoutPanel1
			// 
			resources.ApplyResources(tableLayoutPanel1, "tableLayoutPanel1");
			tableLayoutPanel1.Controls.Add(this.lblLookIn, 0, 0);
			tableLayoutPanel1.Controls.Add(this.cboServers, 1, 0);
			tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// lblLookIn
			// 
			resources.ApplyResources(this.lblLookIn, "lblLookIn");
			this.lblLookIn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblLookIn.Name = "lblLookIn";
			// 
			// cboServers
			// 
			resources.ApplyResources(this.cboServers, "cboServers");
			this.cboServers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboServers.Name = "cboServers";
			this.cboServers.SelectedIndexChanged += new System.EventHandler(this.cboServers_SelectedIndexChanged);
			// 
			// lstUsers
			// 
			resources.ApplyResources(this.lstUsers, "lstUsers");
			this.lstUsers.Name = "lstUsers";
			// 
			// lblName
			// 
			this.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// cmdOK
			// 
			this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.cmdOK, "cmdOK");
			this.cmdOK.Name = "cmdOK";
			// 
			// cmdCancel
			// 
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.cmdCancel, "cmdCancel");
			this.cmdCancel.Name = "cmdCancel";
			// 
			// cmdHelp
			// 
			resources.ApplyResources(this.cmdHelp, "cmdHelp");
			this.cmdHelp.Name = "cmdHelp";
			this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
			// 
			// UserAccountForm
			// 
			this.AcceptButton = this.cmdOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cmdCancel;
			this.Controls.Add(tableLayoutPanel1);
			this.Controls.Add(this.cmdHelp);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.lstUsers);
			this.Controls.Add(this.lblName);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UserAccountForm";
			this.ShowInTaskbar = false;
			this.Load += new System.EventHandler(this.UserAccountForm_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.UserAccountForm_HelpRequested);
			tableLayoutPanel1.ResumeLayout(false);
			tableLayoutPanel1.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

		#region Properties
		/// <summary>
		/// Returns an empty string unless exactly one user is selected.
		/// </summary>
		public string UserName
		{
			get
			{
				if ( lstUsers.SelectedItems.Count == 1 )
					return lstUsers.SelectedItem.ToString();
				else
					return "";
			}
		}

		public string Domain
		{
			get
			{
				return cboServers.Text;
			}
		}
		#endregion


		/// <summary>
		/// Clears and repaints the list before the directory query so the empty list shows while it
		/// runs, then adds only children whose schema class is User and skips every other class.
		/// </summary>
		private void FillUser ( string strDomain )
		{
			Cursor = Cursors.WaitCursor;
			lstUsers.Items.Clear();
			lstUsers.Refresh();
			//Gets all users IDs.
			DirectoryEntry dirEntry = new DirectoryEntry ( "WinNT://"+strDomain );
			
			foreach ( DirectoryEntry objChild in dirEntry.Children )
			{
				if ( objChild.SchemaClassName == "User" )
				{
					lstUsers.Items.Add ( objChild.Name );
				}
			}

			Cursor = Cursors.Default;
		}

		#region Event handlers
		private void cboServers_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			FillUser ( cboServers.Text );
		}


		private void UserAccountForm_Load(object sender, System.EventArgs e)
		{
			string	strServerName;

			strServerName = System.Windows.Forms.SystemInformation.ComputerName;
			cboServers.Items.Add ( strServerName );

			string strCurrUser = System.Security.Principal.WindowsIdentity.GetCurrent().Name;
			string strCurrDomainName = strCurrUser.Substring ( 0, strCurrUser.IndexOf("\\") );

			if ( strCurrDomainName != strServerName )
			{
				cboServers.Items.Add ( strCurrDomainName );
			}

			// Setting Text on the drop-down list selects the matching item, which raises
			// SelectedIndexChanged and fills the user list before the next lines select a user;
			// the default domain is used only when it is one of the listed entries.
			if ( m_strDefaultDomain != null && m_strDefaultDomain.Length > 0 && cboServers.FindStringExact(m_strDefaultDomain) >= 0 )
				cboServers.Text = m_strDefaultDomain;
			else
				cboServers.Text = strServerName;

			lstUsers.SelectedIndex = 0;

			// FindString matches by prefix and returns -1 when nothing matches, which clears the
			// selection so UserName then returns an empty string.
			if ( m_strDefaultUser != null && m_strDefaultUser.Length > 0 )
				lstUsers.SelectedIndex = lstUsers.FindString ( m_strDefaultUser );

		}

		private void cmdHelp_Click(object sender, System.EventArgs e)
		{
			EnableServiceForm.ShowHelp ( cm_nHelpID );
		}

		private void UserAccountForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			EnableServiceForm.ShowHelp ( cm_nHelpID );
			
			hlpevent.Handled = true;
		}

		#endregion
	}
}
