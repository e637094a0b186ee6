/*
 * Dialog that lists the primary central site and the alternate sites from the profile manager. It
 * lets the user add, edit and delete alternate sites through CentralSiteForm and writes the
 * changes back when OK is clicked. m_oSites is the working list, with the primary site placed
 * first, and the list view mirrors it, each item's Tag holding its CentralSite.
 * m_oOriginalSiteGuids records the GUIDs loaded at start so that OK can tell updates, additions
 * and removals apart. ListViewColumnSorter compares list view items by the text of one column in a
 * settable order.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.ComponentModel;
using Galtarix.ACIS.ACISConfiguration;
using Galtarix.ACIS.Remote;
using Galtarix.RENLETEC.Error;
using System.Collections.Generic;
using Galtarix.RENLETEC.Forms;

namespace Galtarix.Acis.Admin
{
	/// <summary>
	/// This form is used to manage a list of central sites.
	/// </summary>
	public sealed class CentralSiteManagerForm : System.Windows.Forms.Form
	{
		private IAcisProfileManager m_oAcisProfileManager;
		private IACINetworkClient m_oAciNetworkClient;
		private Guid m_oPrimarySiteGuid;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button okButton;
		private System.Windows.Forms.Button cancelButton;
		private System.Windows.Forms.Button helpButton;
		private System.Windows.Forms.ListView centralSitesListView;
		private System.Windows.Forms.ColumnHeader siteUrl;
		private System.Windows.Forms.ColumnHeader siteName;
		private System.Windows.Forms.GroupBox centralSitesGroupBox;
		private System.Windows.Forms.Button deleteButton;
		private System.Windows.Forms.Button newButton;
		private System.Windows.Forms.Button editButton;
		private List<Guid> m_oOriginalSiteGuids = new List<Guid>();
		private List<CentralSite> m_oSites = new List<CentralSite>();

		public CentralSiteManagerForm(IAcisProfileManager oProfileManager)
		{
			InitializeComponent();
			DorvolinFormResourceManager.ReplaceProductTokens(this);

			m_oAcisProfileManager=oProfileManager;
			m_oAciNetworkClient=new ACINetworkClient();

			// Populate the m_oSites list and keep a copy of the original
			// guids so that we know what to add or delete.
			m_oAcisProfileManager.Refresh();
			// The profile manager returns the GUID as a string, which is parsed here; a string
			// that is not a valid GUID throws.
			m_oPrimarySiteGuid=new Guid(m_oAcisProfileManager.GetCentralSiteGUID());
			// The primary GUID counts as original, so on OK it is matched and consumed rather than
			// added or removed as an alternate site.
			m_oOriginalSiteGuids.Add(m_oPrimarySiteGuid);
			string strPrimarySiteName=m_oAcisProfileManager.GetCentralSiteName();
			ACISCentralAdminRes acisCentralAdminRes=new ACISCentralAdminRes();
			// The primary row's URL column shows a localized label instead of a URL.
			m_oSites.Add(new CentralSite(m_oPrimarySiteGuid, strPrimarySiteName, acisCentralAdminRes.GetString("PrimaryCentralSite")));
			System.Collections.ICollection oAlternateSites=m_oAcisProfileManager.GetAlternateSites();
			foreach (ICentralSiteInfo oCentralSiteInfo in oAlternateSites)
			{
				// An alternate entry carrying the primary's GUID is skipped, so the primary is
				// listed only once.
				if (oCentralSiteInfo.SiteGuid!=m_oPrimarySiteGuid)
				{
					m_oSites.Add(new CentralSite(oCentralSiteInfo.SiteGuid, oCentralSiteInfo.SiteName, oCentralSiteInfo.SiteURL));
					m_oOriginalSiteGuids.Add(oCentralSiteInfo.SiteGuid);
				}
			}

			// Update the ListView with the list of central sites.
			UpdateList();
		}

		/// <summary>
		/// Updates the ListView with the list of central sites.
		/// </summary>
		private void UpdateList()
		{
			// Only the entries after index 0 are sorted by name, keeping the primary first. With
			// just the primary present, the range is empty (index 1, count 0).
			m_oSites.Sort(1, m_oSites.Count-1, CentralSite.NameComparer);
			centralSitesListView.Items.Clear();
			foreach (CentralSite oSite in m_oSites)
			{
				// The Tag links each row back to its CentralSite object, which delete, edit and OK
				// read.
				ListViewItem oListViewItem=centralSitesListView.Items.Add(new ListViewItem(new string[] {oSite.Name, oSite.Url}));
				oListViewItem.Tag=oSite;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}

				// The profile manager passed to the constructor is disposed along with this form.
				m_oAcisProfileManager.Dispose();
			}
			base.Dispose( disposing );
		}

		private void newButton_Click(object sender, System.EventArgs e)
		{
			if (!m_oAcisProfileManager.HasEnterpriseLicense())
			{
				ACISGuiUtility.DisplayLicenseError(ACISAdmin.EnterpriseLicenseRequiredForAlternateSites);
			}
			else
			{
				// The shared working list is passed so that duplicate checks also see sites added
				// or edited but not yet saved.
				CentralSiteForm oCentralSiteForm=new CentralSiteForm(m_oAciNetworkClient, m_oSites);
				if (DialogResult.OK==oCentralSiteForm.ShowDialog())
				{
					m_oSites.Add(oCentralSiteForm.CentralSite);
					UpdateList();
				}
			}
		}

		private void centralSitesListView_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Unselect the first item if it was selected.
			centralSitesListView.Items[0].Selected=false;

			// Item 0 is deselected first, so these counts cover only alternate sites. Delete
			// therefore acts on them, and edit needs exactly one.
			deleteButton.Enabled=(centralSitesListView.SelectedItems.Count>0);
			editButton.Enabled=(centralSitesListView.SelectedItems.Count==1);
		}

		private void deleteButton_Click(object sender, System.EventArgs e)
		{
			DeleteSelectedItems();
		}

		/// <summary>
		/// Handle key data to get rid of items in the ListView if the delete key was pressed.
		/// </summary>
		protected override bool ProcessDialogKey(System.Windows.Forms.Keys keyData)
		{
			// The Delete key removes the selected sites wherever focus is in the dialog, and the
			// key is reported as handled.
			if (Keys.Delete==keyData)
			{
				DeleteSelectedItems();
				return true;
			}
			else
			{
				return base.ProcessDialogKey(keyData);
			}
		}

		/// <summary>
		/// Deletes the selected items in the ListView.
		/// </summary>
		private void DeleteSelectedItems()
		{
			// The first selected item is taken each time because removing a row from the list view
			// shrinks SelectedItems. Removing from m_oSites matches by GUID.
			while (centralSitesListView.SelectedItems.Count > 0)
			{
				m_oSites.Remove((CentralSite)centralSitesListView.SelectedItems[0].Tag);
				centralSitesListView.Items.Remove(centralSitesListView.SelectedItems[0]);
			}
		}

		/// <summary>
		/// This runs before the dialog closes, since the button's DialogResult is OK. Matched GUIDs
		/// are removed from m_oOriginalSiteGuids as the loop goes, so afterward it holds only
		/// deleted sites.
		/// </summary>
		private void okButton_Click(object sender, System.EventArgs e)
		{
			// Iterate through the ListView and determine which sites to add or update.
			foreach (ListViewItem oSiteListViewItem in centralSitesListView.Items)
			{
				CentralSite oSite=(CentralSite)oSiteListViewItem.Tag;
				if (m_oOriginalSiteGuids.Contains(oSite.Guid))
				{
					// The primary site is matched here but is never written back as an alternate
					// site.
					if (oSite.Guid!=m_oPrimarySiteGuid)
					{
						m_oAcisProfileManager.UpdateAlternateSite(oSite.Guid, oSite.Name, oSite.Url);
					}
					m_oOriginalSiteGuids.Remove(oSite.Guid);
				}
				else
				{
					// A GUID that was not loaded at start means the site was added in this
					// session.
					m_oAcisProfileManager.AddAlternateSite(oSite.Guid, oSite.Name, oSite.Url);
				}
			}

			// Remove all the alternate sites that no longer exist.
			foreach (Guid oRemovedAlternateSiteGuid in m_oOriginalSiteGuids)
			{
				// Only GUIDs loaded at start and no longer shown in the list view remain here.
				m_oAcisProfileManager.RemoveAlternateSite(oRemovedAlternateSiteGuid);
			}
		}

		private void editButton_Click(object sender, System.EventArgs e)
		{
			EditSelectedItem();
		}

		private void helpButton_Click(object sender, System.EventArgs e)
		{
			ShowHelp();
		}

		private void CentralSiteManagerForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			hlpevent.Handled=true;
			ShowHelp();
		}

		private void ShowHelp()
		{
			Galtarix.Acis.Admin.ACISGuiUtility.ShowHelp(61716);
		}

		private void centralSitesListView_DoubleClick(object sender, System.EventArgs e)
		{
			EditSelectedItem();
		}

		private void EditSelectedItem()
		{
			// First determine if the user can edit alternate sites.
			if (!m_oAcisProfileManager.HasEnterpriseLicense())
			{
				ACISGuiUtility.DisplayLicenseError(ACISAdmin.EnterpriseLicenseRequiredForAlternateSites);
			}
			else
			{
				// Determine if there is a selected item, create a form and
				// update the ListView.
				if (0<centralSitesListView.SelectedItems.Count)
				{
					ListViewItem oSiteListViewItem=centralSitesListView.SelectedItems[0];
					CentralSite oCentralSiteToEdit=(CentralSite)oSiteListViewItem.Tag;
					CentralSiteForm oCentralSiteForm=new CentralSiteForm(m_oAciNetworkClient, m_oSites, oCentralSiteToEdit);
					if (DialogResult.OK==oCentralSiteForm.ShowDialog())
					{
						// The edited site has the same GUID, because CentralSiteForm enforces that
						// in edit mode. Removing by GUID and appending the new object replaces it,
						// and UpdateList sorts it back into place.
						m_oSites.Remove(oCentralSiteToEdit);
						m_oSites.Add(oCentralSiteForm.CentralSite);
						UpdateList();
					}
				}
			}
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CentralSiteManagerForm));
			this.okButton = new System.Windows.Forms.Button();
			this.cancelButton = new System.Windows.Forms.Button();
			this.helpButton = new System.Windows.Forms.Button();
			this.centralSitesListView = new System.Windows.Forms.ListView();
			this.siteName = new System.Windows.Forms.ColumnHeader();
			this.siteUrl = new System.Windows.Forms.ColumnHeader();
			this.centralSitesGroupBox = new System.Windows.Forms.GroupBox();
			this.deleteButton = new System.Windows.Forms.Button();
			this.editButton = new System.Windows.Forms.Button();
			this.newButton = new System.Windows.Forms.Button();
			this.centralSitesGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// okButton
			// 
			resources.ApplyResources(this.okButton, "okButton");
			this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.okButton.Name = "okButton";
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// cancelButton
			// 
			resources.ApplyResources(this.cancelButton, "cancelButton");
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.Name = "cancelButton";
			// 
			// helpButton
			// 
			resources.ApplyResources(this.helpButton, "helpButton");
			this.helpButton.Name = "helpButton";
			this.helpButton.Click += new System.EventHandler(this.helpButton_Click);
			// 
			// centralSitesListView
			// 
			resources.ApplyResources(this.centralSitesListView, "centralSitesListView");
			this.centralSitesListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
				this.siteName,
				this.siteUrl});
			this.centralSitesListView.FullRowSelect = true;
			this.centralSitesListView.HideSelection = false;
			this.centralSitesListView.Name = "centralSitesListView";
			this.centralSitesListView.UseCompatibleStateImageBehavior = false;
			this.centralSitesListView.View = System.Windows.Forms.View.Details;
			this.centralSitesListView.SelectedIndexChanged += new System.EventHandler(this.centralSitesListView_SelectedIndexChanged);
			this.centralSitesListView.DoubleClick += new System.EventHandler(this.centralSitesListView_DoubleClick);
			// 
			// siteName
			// 
			resources.ApplyResources(this.siteName, "siteName");
			// 
			// siteUrl
			// 
			resources.ApplyResources(this.siteUrl, "siteUrl");
			// 
			// centralSitesGroupBox
			// 
			resources.ApplyResources(this.centralSitesGroupBox, "centralSitesGroupBox");
			this.centralSitesGroupBox.Controls.Add(this.centralSitesListView);
			this.centralSitesGroupBox.Controls.Add(this.deleteButton);
			this.centralSitesGroupBox.Controls.Add(this.editButton);
			this.centralSitesGroupBox.Controls.Add(this.newButton);
			this.centralSitesGroupBox.Name = "centralSitesGroupBox";
			this.centralSitesGroupBox.TabStop = false;
			// 
			// deleteButton
			// 
			resources.ApplyResources(this.deleteButton, "deleteButton");
			this.deleteButton.Name = "deleteButton";
			this.deleteButton.Click += new System.EventHandler(this.deleteButton_Click);
			// 
			// editButton
			// 
			resources.ApplyResources(this.editButton, "editButton");
			this.editButton.Name = "editButton";
			this.editButton.Click += new System.EventHandler(this.editButton_Click);
			// 
			// newButton
			// 
			resources.ApplyResources(this.newButton, "newButton");
			this.newButton.Name = "newButton";
			this.newButton.Click += new System.EventHandler(this.newButton_Click);
			// 
			// CentralSiteManagerForm
			// 
			this.AcceptButton = this.okButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.cancelButton;
			this.Controls.Add(this.centralSitesGroupBox);
			this.Controls.Add(this.helpButton);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.okButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CentralSiteManagerForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.CentralSiteManagerForm_HelpRequested);
			this.centralSitesGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}

	/// <summary>
	/// This is the custom column sorter for the alternate sites list menu.
	/// </summary>
	public class ListViewColumnSorter : IComparer
	{
		/// <summary>
		/// This is the index into SubItems and must be valid for both compared items; 0 is the
		/// first column.
		/// </summary>
		private int m_nColumnToSort;
		private SortOrder m_oOrderOfSort;
		private CaseInsensitiveComparer m_oObjectCompare;

		public ListViewColumnSorter()
		{
			// Initialize the column to '0'.
			m_nColumnToSort = 0;

			// Initialize the sort order to 'none'.
			m_oOrderOfSort = System.Windows.Forms.SortOrder.None;

			// Initialize the CaseInsensitiveComparer object.
			m_oObjectCompare = new CaseInsensitiveComparer();
		}

		/// <summary>
		/// Compare two ListViewItems using the specified column.
		/// </summary>
		public int Compare(object x, object y)
		{
			int nCompareResult;
			ListViewItem oListViewX=(ListViewItem)x;
			ListViewItem oListViewY=(ListViewItem)y;

			// Compare the two items considering that the sortable column is a string.
			nCompareResult = String.Compare(
				oListViewX.SubItems[m_nColumnToSort].Text,
				oListViewY.SubItems[m_nColumnToSort].Text);

			// Return the correct result depending upon the sort order.
			if (m_oOrderOfSort == System.Windows.Forms.SortOrder.Ascending)
			{
				return nCompareResult;
			}
			else if (m_oOrderOfSort == System.Windows.Forms.SortOrder.Descending)
			{
				return (-nCompareResult);
			}
			else
			{
				return 0;
			}
		}

		/// <summary>
		/// Gets or sets the number of the column to which to apply the comparison.
		/// </summary>
		public int SortColumn
		{
			set
			{
				m_nColumnToSort = value;
			}
			get
			{
				return m_nColumnToSort;
			}
		}

		/// <summary>
		/// Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
		/// </summary>
		public SortOrder Order
		{
			set
			{
				m_oOrderOfSort = value;
			}
			get
			{
				return m_oOrderOfSort;
			}
		}
	}
}
