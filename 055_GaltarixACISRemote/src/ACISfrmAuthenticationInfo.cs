using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;
using Galtarix.RENLETEC.Configuration;
using System.Resources;
using System.Runtime.InteropServices;
using System.Text;

namespace Galtarix.ACIS.Remote
{
	/// <summary>
	/// Contains the UI elements for getting authentication information from the user.
	/// </summary>
	public class ACISfrmAuthenticationInfo : System.Windows.Forms.Form
	{		
		/// <summary> 
		/// Command Values that are passed to the CredUIPromptForCredentials member function.
		/// </summary>
		public enum CREDUI_FLAGS : int
		{
			INCORRECT_PASSWORD			= 0x1,
			DO_NOT_PERSIST				= 0x2,
			REQUEST_ADMINISTRATOR		= 0x4,
			EXCLUDE_CERTIFICATES		= 0x8,
			REQUIRE_CERTIFICATE			= 0x10,
			SHOW_SAVE_CHECK_BOX			= 0x40,
			ALWAYS_SHOW_UI				= 0x80,
			REQUIRE_SMARTCARD			= 0x100,
			PASSWORD_ONLY_OK			= 0x200,
			VALIDATE_USERNAME			= 0x400,
			COMPLETE_USERNAME			= 0x800,
			PERSIST						= 0x1000,
			SERVER_CREDENTIAL			= 0x4000,
			EXPECT_CONFIRMATION			= 0x20000,
			GENERIC_CREDENTIALS			= 0x40000,
			USERNAME_TARGET_CREDENTIALS	= 0x80000,
			KEEP_USERNAME				= 0x100000,
		}
		
		/// <summary> 
		/// CREDUI_INFO struct.
		/// Contains the text displayed in the credentials dialog box.
		/// </summary>
		public struct CREDUI_INFO
		{
			/// <summary> Size of the structure, in bytes.</summary>
			public int nSize;
			/// <summary> Parent window.</summary>
			public int nHwndParent;
			/// <summary> Message part of the dialog box.</summary>
			public string strMessageText;
			/// <summary> Title of the dialog box.</summary>
			public string strCaptionText;
			/// <summary> Handle of banner bitmap in the dialog box.</summary>
			public int nBanner;
		}
		
		/// <summary> 
		/// Return codes from CredUIPromptForCredentials.
		/// </summary>
		public enum CredUIReturnCodes : int
		{
			NO_ERROR						= 0,
			ERROR_CANCELLED					= 1223,
			ERROR_NO_SUCH_LOGON_SESSION		= 1312,
			ERROR_NOT_FOUND					= 1168,
			ERROR_INVALID_ACCOUNT_NAME		= 1315,
			ERROR_INSUFFICIENT_BUFFER		= 122,
			ERROR_INVALID_PARAMETER			= 87,
			ERROR_INVALID_FLAGS				= 1004,
		} 
		
		#region Private Data members

		/// <summary>
		/// Label for displaying the User name field.
		/// </summary>
		private System.Windows.Forms.Label lblUserName;
		/// <summary>
		/// Label for displaying the Password field.
		/// </summary>
		private System.Windows.Forms.Label lblPassword;
		/// <summary>
		/// Text box for entering  the username
		/// </summary>
		private System.Windows.Forms.TextBox txtUserName;
		/// <summary>
		/// Text box for entering the password
		/// </summary>
		private System.Windows.Forms.TextBox txtPassword;
		/// <summary>
		/// Button for confirming the Authentication entered.
		/// </summary>
		private System.Windows.Forms.Button btnOK;
		/// <summary>
		/// Button for canceling the Authentication dialog.
		/// </summary>
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Message for entering Authentication.
		/// </summary>
		private System.Windows.Forms.Label lblEnterCredentials;

		/// <summary>
		/// Container for the fields
		/// </summary>
		private System.ComponentModel.Container components;

		/// <summary>
		/// Username
		/// </summary>
		private string m_strUserName;
		/// <summary>
		/// Password
		/// </summary>
		private string m_strPassword;
		/// <summary>
		/// Central site host name
		/// </summary>
		private string m_strCentralSiteHostName;

		/// <summary>
		/// Buffer string Size used in CredUIPromptForCredentials.
		/// </summary>
		private static readonly int m_cnCreduiStringSize		= 256;
		/// <summary> Major version number of Windows.</summary>
		private static readonly int m_cnWindowsXPMajorVersion	= 5;
		/// <summary> Minor version number of Windows.</summary>
		private static readonly int m_cnWindowsXPMinorVersion	= 1;
		/// <summary>
		/// Import the Windows API CredUIPromptForCredentials. This function creates and displays the system-provided 
		/// dialog box for entering credentials.
		/// </summary>
		/// <param name="creditUR">CREDUI_INFO value.</param>
		/// <param name="targetName">String containing the target for which the credentials are required.</param>
		/// <param name="reserved1">Reserved, must be NULL.</param>
		/// <param name="iError">Error code (if any) for the credentials entered.</param>
		/// <param name="userName">String value for the user name.</param>
		/// <param name="maxUserName">Maximum size of the userName string.</param>
		/// <param name="password">String value for the password.</param>
		/// <param name="maxPassword">Maximum size of the password string.</param>
		/// <param name="pfSave">TRUE if the save check box was selected or false if unselected.</param>
		/// <param name="flags">Value that affects the behavior of the dialog box.</param>
		/// <returns>CredUIReturnCodes</returns> 
		[DllImport("credui",	EntryPoint="CredUIPromptForCredentials")]
		private static extern CredUIReturnCodes CredUIPromptForCredentials(ref CREDUI_INFO creditUR,
			string targetName,IntPtr reserved1,int iError,
			StringBuilder userName,int maxUserName,
			StringBuilder password,int maxPassword,
			[MarshalAs(UnmanagedType.Bool)] ref bool pfSave,
			CREDUI_FLAGS flags);
		#endregion

		#region Construction, Finalization, Initialization
        /// <summary>
        /// Parameterless constructor for the form.
        /// </summary>
        public ACISfrmAuthenticationInfo()
		{
			// The UI language is set before InitializeComponent so that ApplyResources loads
			// strings for that culture.
			AscentInfo.SetThreadUILanguage(Thread.CurrentThread);

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}

			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ACISfrmAuthenticationInfo));
			this.lblUserName = new System.Windows.Forms.Label();
			this.lblPassword = new System.Windows.Forms.Label();
			this.txtUserName = new System.Windows.Forms.TextBox();
			this.txtPassword = new System.Windows.Forms.TextBox();
			this.lblEnterCredentials = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tableLayoutPanel1
			// 
			resources.ApplyResources(tableLayoutPanel1, "tableLayoutPanel1");
			tableLayoutPanel1.Controls.Add(this.lblUserName, 0, 0);
			tableLayoutPanel1.Controls.Add(this.lblPassword, 0, 1);
			tableLayoutPanel1.Controls.Add(this.txtUserName, 1, 0);
			tableLayoutPanel1.Controls.Add(this.txtPassword, 1, 1);
			tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// lblUserName
			// 
			resources.ApplyResources(this.lblUserName, "lblUserName");
			this.lblUserName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblUserName.Name = "lblUserName";
			// 
			// lblPassword
			// 
			resources.ApplyResources(this.lblPassword, "lblPassword");
			this.lblPassword.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblPassword.Name = "lblPassword";
			// 
			// txtUserName
			// 
			resources.ApplyResources(this.txtUserName, "txtUserName");
			this.txtUserName.Name = "txtUserName";
			// 
			// txtPassword
			// 
			resources.ApplyResources(this.txtPassword, "txtPassword");
			this.txtPassword.Name = "txtPassword";
			// 
			// lblEnterCredentials
			// 
			this.lblEnterCredentials.FlatStyle = System.Windows.Forms.FlatStyle.System;
			resources.ApplyResources(this.lblEnterCredentials, "lblEnterCredentials");
			this.lblEnterCredentials.Name = "lblEnterCredentials";
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Name = "btnOK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// ACISfrmAuthenticationInfo
			// 
			this.AcceptButton = this.btnOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.btnCancel;
			this.Controls.Add(tableLayoutPanel1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.lblEnterCredentials);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ACISfrmAuthenticationInfo";
			tableLayoutPanel1.ResumeLayout(false);
			tableLayoutPanel1.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

		#endregion

		#region Public/Protected Methods
		/// <summary>
		/// Shows the credentials dialog
		/// </summary>
		/// <param name="nHwndParent">Handle to the parent window.</param>
		/// <returns>DialogResult</returns>
		internal DialogResult ShowCredentialDialog(int nHwndParent)
		{
			// On Windows NT 5.1 or later the system credential dialog is used and this form is
			// never shown. DialogResult is then set by CredUIPrompt rather than by ShowDialog.
			// Older systems fall back to this form with the localized prompt.
			if(IsPlatformXPOrHigher())
			{
				CredUIPrompt(nHwndParent);
				return DialogResult;
			}
			ResourceManager oResources = new AciNetClRes();
			lblEnterCredentials.Text= 
				string.Format(oResources.GetString(AciNetClRes.cm_strCredentialDialogPrompt), CentralSiteHostName); 

			return ShowDialog();
		}
		#endregion

		#region Public properties
		/// <summary>
		/// Username.
		/// </summary>
		public string UserName
		{
			get
			{
				return m_strUserName;
			}
			set
			{
				m_strUserName = value;
			}
		}
		/// <summary>
		/// Password
		/// </summary>
		public string Password
		{
			get
			{
				return m_strPassword;
			}
			set
			{
				m_strPassword = value;
			}
		}

		/// <summary>
		/// Central site host name
		/// </summary>
		public string CentralSiteHostName
		{
			get
			{
				return m_strCentralSiteHostName;
			}
			set
			{
				m_strCentralSiteHostName = value;
			}
		}
		#endregion

		/// <summary> 
		/// Displays the credentials required to access the remote site.
		/// </summary>
		/// <param name="nHwndParent">Handle to the parent window.</param>
		private void CredUIPrompt(int nHwndParent) 
		{
			CREDUI_INFO	credUI = new CREDUI_INFO();
			ResourceManager oResources = new AciNetClRes();

			credUI.strCaptionText		= oResources.GetString(AciNetClRes.cm_strCredentialDialogCaption);
			// CentralSiteHostName must be set before the call; it fills the prompt text and is
			// also the target name.
			credUI.strMessageText		= string.Format(oResources.GetString(AciNetClRes.cm_strCredentialDialogPrompt), CentralSiteHostName); 
			credUI.nHwndParent			= nHwndParent;
			// DO_NOT_PERSIST keeps the entered credentials out of the Windows credential store.
			// SHOW_SAVE_CHECK_BOX is not set, so save stays false.
			CREDUI_FLAGS m_TestFlag	= CREDUI_FLAGS.DO_NOT_PERSIST 
				| CREDUI_FLAGS.GENERIC_CREDENTIALS;

			
			string username		= string.Empty;
			string password		= string.Empty;
			bool save			= false;
			
			// Error code 0 means the dialog shows no previous failure.
			CredUIReturnCodes returnCode = PromptForCredentials(
				ref credUI,	
				CentralSiteHostName,
				0,
				ref username,
				ref password,
				ref save,
				m_TestFlag
				);
			
			// Only NO_ERROR counts as success. Every other code, including ERROR_CANCELLED, gives
			// Cancel, and UserName and Password keep their earlier values.
			if(returnCode == CredUIReturnCodes.NO_ERROR)
			{
				UserName = username.ToString();
				Password = password.ToString();
				DialogResult = DialogResult.OK;
				return;
			}
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Calls CredUIPromptForCredentials function to display the UI dialog and 
		/// retrieve the username and password.
		/// </summary>
		/// <param name="creditUI">CREDUI_INFO value</param>
		/// <param name="targetName">String containing the target for which the credentials are required.</param>
		/// <param name="netError">Error code (if any) for the credentials entered.</param>
		/// <param name="userName">String value for the user name.</param>
		/// <param name="password">String value for the password.</param>
		/// <param name="save">TRUE if the save check box was selected or false if unselected.</param>
		/// <param name="flags">Value that affects the behavior of the dialog box.</param>
		/// <returns>CredUIReturnCodes</returns>
		private static CredUIReturnCodes PromptForCredentials( 
			ref CREDUI_INFO creditUI,
			string			targetName,
			int				netError, 
			ref	string		userName,
			ref	string		password, 
			ref	bool		save,
			CREDUI_FLAGS	flags)
		{
			// Each buffer's capacity equals the maximum length passed to the native call, 256
			// characters.
			StringBuilder	userBuilder		= new StringBuilder(m_cnCreduiStringSize);
			StringBuilder	passwordBuilder	= new StringBuilder(m_cnCreduiStringSize);
			
			// nSize must hold the marshalled size before the call. The field order of CREDUI_INFO
			// defines the native layout.
			creditUI.nSize = Marshal.SizeOf(creditUI);
			
			CredUIReturnCodes returnCode = CredUIPromptForCredentials(ref creditUI,
				targetName,
				System.IntPtr.Zero,
				netError,
				userBuilder,
				m_cnCreduiStringSize,
				passwordBuilder,
				m_cnCreduiStringSize,
				ref save,
				flags);
			
			userName = userBuilder.ToString();
			password = passwordBuilder.ToString();
			return returnCode;
		}

		/// <summary>
		/// Determines whether the Platform is XP Or Higher
		/// </summary>
		/// <returns> true in case platform is xp or higher, otherwise false.</returns>
		private bool IsPlatformXPOrHigher()
		{
			if(Environment.OSVersion.Platform==PlatformID.Win32NT)
			{
				// For example, 5.0 gives false, while 5.1 and 6.x give true. Only Win32NT
				// platforms can pass.
				if((Environment.OSVersion.Version.Major>m_cnWindowsXPMajorVersion) || 
					(Environment.OSVersion.Version.Major==m_cnWindowsXPMajorVersion && Environment.OSVersion.Version.Minor>= m_cnWindowsXPMinorVersion))
				{
					return true;
				}
		
			}
			return false;
		}

		#region Private Event Handlers
		/// <summary>
		/// Called when the OK button is clicked on the dialog box.
		/// </summary>
		/// <param name="sender">Button that generated the event.</param>
		/// <param name="e">Referenc to EventArgs.</param>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Values are copied only on OK. Cancel leaves UserName and Password as they were.
			UserName			= txtUserName.Text;
			Password			= txtPassword.Text;
			DialogResult		= DialogResult.OK;
		}

		/// <summary>
		/// Called when the Cancel button is clicked on the dialog box.
		/// </summary>
		/// <param name="sender">Button that generate the event.</param>
		/// <param name="e">Reference to EventArgs.</param>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult		= DialogResult.Cancel;
		}
		#endregion
	}
}
