/*
 * Dialog that asks for one central site's URL, normalizes it and queries the site through the
 * network client for its GUID and name. The result is stored as a CentralSite for the caller to
 * read after an OK result. The check runs in the URL box's Validating handler, which
 * okButton_Click triggers through ValidateChildren because automatic validation is disabled; a
 * cancelled validation keeps the dialog open. In add mode the site's GUID must not already be in
 * the shared list, and in edit mode it must match the edited site. A 401 response prompts for
 * credentials and retries the lookup.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using Galtarix.ACIS.Remote;
using Galtarix.ACIS.ACISInterface;
using Galtarix.RENLETEC.Error;
using System.Collections.Generic;
using System.Net;
using System.Resources;

namespace Galtarix.Acis.Admin
{
	/// <summary>
	/// This form is used to get add and edit information about a central site.
	/// </summary>
	internal sealed class CentralSiteForm : System.Windows.Forms.Form
	{
		private ACISCentralAdminRes acisCentralAdminRes;
		private IACINetworkClient aciNetworkClient;
		private CentralSite m_oCentralSite;
		private List<CentralSite> m_oSitesList;
		private bool m_bAddMode;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button okButton;
		private System.Windows.Forms.Button cancelButton;
		private System.Windows.Forms.TextBox urlTextBox;
		private System.Windows.Forms.Label urlLabel;
		private System.Windows.Forms.Button helpButton;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;

		/// <summary>
		/// This constructor is used to add an alternate site.
		/// </summary>
		public CentralSiteForm(IACINetworkClient aciNetworkClient, List<CentralSite> sites)
			: this(aciNetworkClient, sites, new CentralSite(Guid.Empty))
		{
			// This runs after the chained constructor, which sets add mode to false, so the
			// assignment must stay here for add mode to take effect.
			m_bAddMode=true;
		}

		/// <summary>
		/// This constructor is used to edit an alternate site.
		/// </summary>
		public CentralSiteForm(IACINetworkClient aciNetworkClient, List<CentralSite> sites, CentralSite site)
		{
			InitializeComponent();

			this.aciNetworkClient = aciNetworkClient;
			m_oSitesList = sites;
			// In edit mode, the fetched site's GUID must match this site's GUID. In add mode it is
			// an empty-GUID placeholder with an empty URL.
			m_oCentralSite = site;
			urlTextBox.Text = site.Url;
			m_bAddMode=false;
		}

		/// <summary>
		/// Gets one of the central sites that results from completing the form.
		/// </summary>
		public CentralSite CentralSite
		{
			get
			{
				return m_oCentralSite;
			}
		}

		private void urlTextBox_TextChanged(object sender, System.EventArgs e)
		{
			// OK is enabled only for non-empty text that differs from the current site's URL, so
			// an unchanged URL in edit mode cannot be confirmed.
			okButton.Enabled = ((urlTextBox.Text.Length>0) && urlTextBox.Text!=m_oCentralSite.Url);
		}

		/// <summary>
		/// Makes sure the URL has the correct scheme and ends in the appropriate path to ACIS.
		/// </summary>
		private static string NormalizeUrl(string url)
		{
			// Make sure there's a URL scheme.
			if (!url.Contains(Uri.SchemeDelimiter))
			{
				url = Uri.UriSchemeHttp + Uri.SchemeDelimiter + url;
			}
			else if (url.IndexOf(Uri.UriSchemeHttp+Uri.SchemeDelimiter, StringComparison.CurrentCultureIgnoreCase)!=0 
				&& url.IndexOf(Uri.UriSchemeHttps+Uri.SchemeDelimiter, StringComparison.CurrentCultureIgnoreCase)!=0)
			{
				throw new UriFormatException();
			}

			// Determine the virtual directory suffix appropriately.
			string strVirtDirSuffix;
			if (url.EndsWith("/acis/", StringComparison.CurrentCultureIgnoreCase) ||
				url.EndsWith("/acis", StringComparison.CurrentCultureIgnoreCase))
			{
				strVirtDirSuffix=string.Empty;
			}
			else
			{
				if (url.EndsWith("/", StringComparison.CurrentCultureIgnoreCase))
				{
					strVirtDirSuffix = "acis";
				}
				else
				{
					strVirtDirSuffix = "/acis";
				}
			}

			// Append the necessary parts to the URL.
			url += strVirtDirSuffix;
			return url;
		}

		private ResourceManager ACISResourceManager
		{
			get
			{
				if (null == acisCentralAdminRes)
				{
					acisCentralAdminRes = new ACISCentralAdminRes();
				}
				return acisCentralAdminRes;
			}
		}

		private void helpButton_Click(object sender, System.EventArgs e)
		{
			ShowHelp();
		}

		private void urlTextBox_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			bool bFirstTry = true;
			AddCentralSite(sender, e, bFirstTry);
		}

		private void AddCentralSite(object sender, System.ComponentModel.CancelEventArgs e, bool bGetCredentialsIfAuthError)
		{
			try
			{
				System.Windows.Forms.Cursor.Current=Cursors.WaitCursor;

				// The normalized URL is written back into the box first, so the lookup, the error
				// message and the stored site all use the same string.
				urlTextBox.Text = NormalizeUrl(urlTextBox.Text);
				IACIRemoteInfo oSiteInfo = aciNetworkClient.GetCentralSiteInfo(urlTextBox.Text);

				if (m_bAddMode)
				{
					// Contains accepts a Guid through the implicit conversion. It matches any
					// listed site with that GUID, because CentralSite equality compares GUIDs
					// only.
					if (m_oSitesList.Contains(oSiteInfo.SiteGuid))
					{
						System.Windows.Forms.MessageBox.Show(
							 ACISResourceManager.GetString("SiteAlreadySelected"),
							 DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
							 MessageBoxButtons.OK,
							 MessageBoxIcon.Exclamation);
						e.Cancel=true;
						return;
					}
				}
				else
				{
					// Editing may change the URL of a site but not which site the URL points to.
					if (m_oCentralSite.Guid!=oSiteInfo.SiteGuid)
					{
						System.Windows.Forms.MessageBox.Show(
							ACISResourceManager.GetString("CannotEditNewSite"),
							DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
							MessageBoxButtons.OK,
							MessageBoxIcon.Exclamation);
						e.Cancel=true;
						return;
					}
				}

				// This check runs in both modes. It ignores the site's own GUID, so an edited site
				// does not clash with its own name.
				if (DuplicateSiteName(oSiteInfo))
				{
					System.Windows.Forms.MessageBox.Show(
						ACISResourceManager.GetString("SiteAlreadySelected"),
						DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
						MessageBoxButtons.OK,
						MessageBoxIcon.Exclamation);
					e.Cancel=true;
					return;
				}

				// The stored site is replaced only when every check passes. On any cancel, the
				// caller still sees the previous value.
				m_oCentralSite=new CentralSite(oSiteInfo.SiteGuid, oSiteInfo.SiteName, urlTextBox.Text);
			}
			catch (Exception ex)
			{
				bool bContinueAuthentication = false;
				// Credentials are requested only when this call allows it and the client's last
				// HTTP error was 401. The client's URL is set first so that ValidateURL in the
				// loop checks the address just entered.
				if (bGetCredentialsIfAuthError && aciNetworkClient.LastHttpError==401)
				{
					aciNetworkClient.URL=urlTextBox.Text;
					bContinueAuthentication = DoAuthenticationLoop();
				}

				if (bContinueAuthentication)
				{
					// The whole lookup is retried with the new credentials. Because true is passed
					// again, another 401 repeats the prompt until it succeeds or the user cancels.
					AddCentralSite(sender, e, bContinueAuthentication);
				}
				else
				{
					e.Cancel = true;
					// Validation is cancelled in every failure path. Format and web errors become
					// an invalid-URL message box, and any other exception is rethrown.
					if (ex is UriFormatException || ex is WebException)
					{
						System.Windows.Forms.MessageBox.Show(
							string.Format(ACISResourceManager.GetString("InvalidUrl"), urlTextBox.Text),
							DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
							MessageBoxButtons.OK,
							MessageBoxIcon.Hand);
					}
					else
					{
						throw;
					}
				}
			}
			finally
			{
				System.Windows.Forms.Cursor.Current=Cursors.Default;
			}
		}

		/// <summary>
		/// This gets user account info.
		/// </summary>
		private bool DoAuthenticationLoop()
		{
			// loop until user cancels dialog or we get valid URL
			bool bValidationSucceed=false;
			bool bUserCanceled =false;
			// The loop ends either when ValidateURL accepts the URL with the entered credentials
			// or when the user cancels the dialog. Only a cancel makes the method return false.
			while(!bValidationSucceed)
			{
				if(aciNetworkClient.ShowAuthDialog(this.Handle.ToInt32()))
				{
					// Get the user account info
					aciNetworkClient.UserAccountInfo(
						aciNetworkClient.UserName
						,aciNetworkClient.Password
						);
					// if URL is correct after changing user info
					// or if URL already correct
					// exit loop
					if(aciNetworkClient.ValidateURL(aciNetworkClient.URL))
						bValidationSucceed=true;
				}
				else
				{
					// user canceled
					bValidationSucceed=true;
					bUserCanceled = true;
				}
			}
			return !bUserCanceled;
		}

		private void okButton_Click(object sender, System.EventArgs e)
		{
			// ValidateChildren raises Validating on the URL box, which performs the lookup. The
			// dialog closes with OK only if that validation was not cancelled.
			if (ValidateChildren())
			{
				DialogResult=System.Windows.Forms.DialogResult.OK;
			}
		}

		private void CentralSiteForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			hlpevent.Handled=true;
			ShowHelp();
		}

		private void ShowHelp()
		{
			Galtarix.Acis.Admin.ACISGuiUtility.ShowHelp(61718);
		}

		/// <summary>
		/// Determines if the site name is already used by a site in the list of sites.
		/// </summary>
		private bool DuplicateSiteName(IACIRemoteInfo oSiteToCheck)
		{
			// A name match counts only for a different GUID, and names are compared
			// case-insensitively.
			foreach (CentralSite oSiteInList in m_oSitesList)
			{
				if (oSiteToCheck.SiteGuid!=oSiteInList.Guid 
					&& oSiteInList.Name.Equals(oSiteToCheck.SiteName, StringComparison.CurrentCultureIgnoreCase))
				{
					return true;
				}
			}

			return false;
		}

		private void CentralSiteForm_Shown(object sender, System.EventArgs e)
		{
			urlTextBox.Focus();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CentralSiteForm));
			this.okButton = new System.Windows.Forms.Button();
			this.cancelButton = new System.Windows.Forms.Button();
			this.urlTextBox = new System.Windows.Forms.TextBox();
			this.urlLabel = new System.Windows.Forms.Label();
			this.helpButton = new System.Windows.Forms.Button();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// okButton
			// 
			resources.ApplyResources(this.okButton, "okButton");
			this.okButton.Name = "okButton";
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// cancelButton
			// 
			resources.ApplyResources(this.cancelButton, "cancelButton");
			this.cancelButton.CausesValidation = false;
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.Name = "cancelButton";
			// 
			// urlTextBox
			// 
			resources.ApplyResources(this.urlTextBox, "urlTextBox");
			this.urlTextBox.Name = "urlTextBox";
			this.urlTextBox.TextChanged += new System.EventHandler(this.urlTextBox_TextChanged);
			this.urlTextBox.Validating += new System.ComponentModel.CancelEventHandler(this.urlTextBox_Validating);
			// 
			// urlLabel
			// 
			resources.ApplyResources(this.urlLabel, "urlLabel");
			this.urlLabel.Name = "urlLabel";
			// 
			// helpButton
			// 
			resources.ApplyResources(this.helpButton, "helpButton");
			this.helpButton.Name = "helpButton";
			this.helpButton.Click += new System.EventHandler(this.helpButton_Click);
			// 
			// tableLayoutPanel1
			// 
			resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
			this.tableLayoutPanel1.Controls.Add(this.urlTextBox, 1, 0);
			this.tableLayoutPanel1.Controls.Add(this.urlLabel, 0, 0);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// CentralSiteForm
			// 
			this.AcceptButton = this.okButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoValidate = System.Windows.Forms.AutoValidate.Disable;
			this.CancelButton = this.cancelButton;
			this.Controls.Add(this.tableLayoutPanel1);
			this.Controls.Add(this.helpButton);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.okButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CentralSiteForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.Shown += new System.EventHandler(this.CentralSiteForm_Shown);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.CentralSiteForm_HelpRequested);
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			this.ResumeLayout(false);
		}
	}
}
