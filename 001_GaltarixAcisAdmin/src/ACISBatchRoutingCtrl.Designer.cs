using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Reflection;
using System.Resources;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.ACISConfiguration;

namespace Galtarix.Acis.Admin
{
	/// <summary>
	/// ACIS Administration Batch Routing Control.
	/// This control contains contains a list of ACIS modules and the remote site
	/// each modules must be executed on. It also contains a combo-box to select a new
	/// remote site for each module.
	/// </summary>

	[Obfuscation(Exclude=true, ApplyToMembers=true)]
	[ComVisible(false)]
  	internal class ACISBatchRoutingCtrl : UserControl
	{
		private System.Windows.Forms.ListView lvwModules;
		private System.Windows.Forms.ComboBox cboSites;

		#region Required Designer variable
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.ColumnHeader colModule;
		private System.Windows.Forms.ColumnHeader colAssignedSite;
		private System.Windows.Forms.Label lblModuleDes;
		private System.Windows.Forms.TextBox txtModuleDes;
		private System.Windows.Forms.Label lblModuleAssignments;
		#endregion

		#region our own 
		private IAcisProfileManager m_oProfileManager;
		private bool m_bCentralSite;

		// Content Changed event.
		public event BatchRoutingCtrlEventHandler ContentChanged;
		private int m_nOldSiteProfileIndex = -1;
		private int m_nNewSiteProfileIndex = -1;
		private int m_nSelectedIndex = -1;
		private int m_nPrevSelectedIndex = -1;
		#endregion

		public ACISBatchRoutingCtrl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

		}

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

		#region Designer

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(global::Galtarix.Acis.Admin.ACISBatchRoutingCtrl));
			this.cboSites = new System.Windows.Forms.ComboBox();
			this.lvwModules = new System.Windows.Forms.ListView();
			this.colModule = new System.Windows.Forms.ColumnHeader();
			this.colAssignedSite = new System.Windows.Forms.ColumnHeader();
			this.lblModuleDes = new System.Windows.Forms.Label();
			this.txtModuleDes = new System.Windows.Forms.TextBox();
			this.lblModuleAssignments = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// cboSites
			// 
			this.cboSites.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboSites, "cboSites");
			this.cboSites.Items.AddRange(new object[] {
            resources.GetString("cboSites.Items"),
            resources.GetString("cboSites.Items1"),
            resources.GetString("cboSites.Items2"),
            resources.GetString("cboSites.Items3")});
			this.cboSites.Name = "cboSites";
			this.cboSites.Sorted = true;
			this.cboSites.SelectedIndexChanged += new System.EventHandler(this.cboSites_SelectedIndexChanged);
			this.cboSites.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.cboSites_KeyPress);
			this.cboSites.SelectionChangeCommitted += new System.EventHandler(this.cboSites_SelectionChangeCommitted);
			this.cboSites.Leave += new System.EventHandler(this.cboSites_Leave);
			// 
			// lvwModules
			// 
			resources.ApplyResources(this.lvwModules, "lvwModules");
			this.lvwModules.AccessibleRole = System.Windows.Forms.AccessibleRole.List;
			this.lvwModules.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colModule,
            this.colAssignedSite});
			this.lvwModules.FullRowSelect = true;
			this.lvwModules.GridLines = true;
			this.lvwModules.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lvwModules.MultiSelect = false;
			this.lvwModules.Name = "lvwModules";
			this.lvwModules.UseCompatibleStateImageBehavior = false;
			this.lvwModules.View = System.Windows.Forms.View.Details;
			this.lvwModules.SelectedIndexChanged += new System.EventHandler(this.lvwModules_SelectedIndexChanged);
			this.lvwModules.Click += new System.EventHandler(this.lvwModules_Click);
			// 
			// colModule
			// 
			resources.ApplyResources(this.colModule, "colModule");
			// 
			// colAssignedSite
			// 
			resources.ApplyResources(this.colAssignedSite, "colAssignedSite");
			// 
			// lblModuleDes
			// 
			resources.ApplyResources(this.lblModuleDes, "lblModuleDes");
			this.lblModuleDes.Name = "lblModuleDes";
			// 
			// txtModuleDes
			// 
			resources.ApplyResources(this.txtModuleDes, "txtModuleDes");
			this.txtModuleDes.Name = "txtModuleDes";
			this.txtModuleDes.ReadOnly = true;
			// 
			// lblModuleAssignments
			// 
			resources.ApplyResources(this.lblModuleAssignments, "lblModuleAssignments");
			this.lblModuleAssignments.Name = "lblModuleAssignments";
			// 
			// ACISBatchRoutingCtrl
			// 
			this.Controls.Add(this.lblModuleAssignments);
			this.Controls.Add(this.lblModuleDes);
			this.Controls.Add(this.txtModuleDes);
			this.Controls.Add(this.cboSites);
			this.Controls.Add(this.lvwModules);
			this.Name = "ACISBatchRoutingCtrl";
			resources.ApplyResources(this, "$this");
			this.EnabledChanged += new System.EventHandler(this.ACISBatchRoutingCtrl_EnabledChanged);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		
		/// <summary>
		/// Initialize the control based on the passed parameters
		/// </summary>
		/// <param name="oProfileManager">
		/// the profileManager that is the current profile manager object
		/// </param>
		/// <param name="oColAcisProfileModules">
		///the ProfileModulesList corresponding to the current profile
		/// </param>
		/// <param name="bCentralSite"> Is the caller for a central site profile? Call Init also.</param>
		public void Init(IAcisProfileManager oProfileManager, ICollection oColAcisProfileModules,  bool bCentralSite )	
		{
			m_oProfileManager = oProfileManager;
			m_bCentralSite = bCentralSite;

			InitModuleList(oColAcisProfileModules);
		}

		/// <summary>
		/// The method will initialize the list of modules
		/// </summary>
		/// <param name="oCollection">
		/// The oCollection is a collection of the modules associated with the current profile
		/// </param>
		/// <remarks>
		/// This methods with the combobox will display the moudles associatd with the profile
		/// and the assignment to each site along with the select for selecting the site. 
		/// </remarks>
		private void InitModuleList(ICollection oCollection )
		{
			// Clear all previous items
			lvwModules.Items.Clear();
			cboSites.Items.Clear();

			string sCentralSite = new ACISCentralAdminRes().GetString("CentralSite");
			string sBatchSite = m_bCentralSite ? sCentralSite :  new ACISCentralAdminRes().GetString("BatchCreationSite");

			// Populate the combobox with following sites:
			//	1) CentralSite 
			//  2) Batch Creation Site (defined only in case of remote site profiles)
			//	3) All other remote sites
			cboSites.Items.Add(sCentralSite);	// Central site

			if (!m_bCentralSite)
			{
				cboSites.Items.Add(sBatchSite);	// Batch Creation site
			}

			foreach (AcisRemoteSiteInfo oSiteInfo in m_oProfileManager.GetSites())	// remote sites
			{
				cboSites.Items.Add(oSiteInfo.SiteName);
			}

			lvwModules.ListViewItemSorter = new ModuleListViewSorter(m_oProfileManager.GetACModuleList());

			ListViewItem oItem;
			// Add Items for each module
			foreach(AcisProfileModule profMod in oCollection)
			{
					oItem = new ListViewItem(profMod.ModuleName );
					oItem.Tag = new AcisProfileModule(profMod);
					string sSiteAssigned = "";
					switch(profMod.Location)
					{
						case ACIProcessLocationEnum.ACIProcessLocationECM:
							sSiteAssigned = sCentralSite;
							break;
						case ACIProcessLocationEnum.ACIProcessLocationRAC:
							sSiteAssigned = sBatchSite;
							break;
						case ACIProcessLocationEnum.ACIProcessLocationUser:
							IAcisRemoteSiteInfo acisRemoteSiteInfo = m_oProfileManager.GetSiteByID(profMod.SiteGUID);
							sSiteAssigned = acisRemoteSiteInfo.SiteName;
							break;
					}//switch

				oItem.SubItems.Add(sSiteAssigned);
				lvwModules.Items.Add(oItem);
			}//foreach

			// Update controls
			UpdateControls();

		}//end InitModuleList


		/// <summary>
		/// Occurs when the user clicks a list item.
		/// This event fires when the combo-box for "Assign to" is to be displayed
		/// </summary>
		private void lvwModules_Click(object sender, System.EventArgs e)
		{
			if (m_nSelectedIndex < 0)
			{
				return;
			}

			if (m_nSelectedIndex != m_nPrevSelectedIndex)
			{
				// Don't show the assignment combo box if user just changed the selection 
				m_nPrevSelectedIndex = m_nSelectedIndex;
				return;
			}

			lvwModules.EnsureVisible(m_nSelectedIndex);

			// Check if mouse pointer is on the selected item. If not return.
			Point ptMousePosition = lvwModules.PointToClient(Cursor.Position);
			if( lvwModules.GetItemAt(ptMousePosition.X,ptMousePosition.Y) != lvwModules.Items[m_nSelectedIndex]  )
			{
				return;
			}
			// The scan module cannot be assigned to any site
			if(((AcisProfileModule)(lvwModules.Items[m_nSelectedIndex].Tag)).UniqueID == "scan.exe")
			{
				return;
			}

			Rectangle rcBounds = lvwModules.Items[m_nSelectedIndex].Bounds;
			rcBounds.X += lvwModules.Columns[0].Width ;
			rcBounds.Y -= 3 ;
			rcBounds.Width -= lvwModules.Columns[0].Width ;

			ptMousePosition = lvwModules.PointToClient(Cursor.Position);
			if(!rcBounds.Contains(ptMousePosition) )		// Don't be too easy- Use mouse position instaed of SelectedItems index
			{
				return;
			}

			// Make the combo-box visible and position it
			cboSites.Bounds = rcBounds;
			cboSites.Visible = true;
			cboSites.Parent = lvwModules;

			// Select the current site in the combo-box
			cboSites.SelectedIndex = cboSites.FindStringExact(lvwModules.Items[m_nSelectedIndex].SubItems[1].Text);

			cboSites.Focus();

			m_nOldSiteProfileIndex = cboSites.SelectedIndex;
			m_nNewSiteProfileIndex = cboSites.SelectedIndex;

		}

		/// <summary>
		/// Occurs whenever the site for a module changes.
		/// </summary>
		private void cboSites_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			m_nNewSiteProfileIndex = cboSites.SelectedIndex;
		}


		/// <summary>
		/// Occurs after the site for a module changes.
		/// </summary>
		private void cboSites_SelectionChangeCommitted(object sender, System.EventArgs e)

		{
			
			// Update the site in the ListViewItem subItems
			m_nOldSiteProfileIndex = cboSites.SelectedIndex;
			m_nNewSiteProfileIndex = cboSites.SelectedIndex;

			string strSelRemoteSite = cboSites.SelectedItem.ToString();
			lvwModules.Items[m_nSelectedIndex].SubItems[1].Text = strSelRemoteSite ;

			// Now update the ModuleProfile
			string sCentralSiteName = new ACISCentralAdminRes().GetString("CentralSite");
			string sBatchSiteName =  new ACISCentralAdminRes().GetString("BatchCreationSite");

			AcisProfileModule newProfMod = (AcisProfileModule) lvwModules.Items[m_nSelectedIndex].Tag;
			// Initially clear the SiteGUID
			newProfMod.SiteGUID = string.Empty;

			if (strSelRemoteSite.CompareTo(sCentralSiteName) == 0)
			{
				newProfMod.Location = ACIProcessLocationEnum.ACIProcessLocationECM;
			}
			else if (strSelRemoteSite.CompareTo(sBatchSiteName) == 0)
			{
				newProfMod.Location = ACIProcessLocationEnum.ACIProcessLocationRAC;
			}
			else
			{
				newProfMod.Location = ACIProcessLocationEnum.ACIProcessLocationUser;
				IAcisRemoteSiteInfo oAcisRemoteSiteInfo = m_oProfileManager.GetSiteByName(strSelRemoteSite);
				newProfMod.SiteGUID = oAcisRemoteSiteInfo.SiteGUID;
			}
			//end of changing profmode

			cboSites.Visible = false;
		
			// Event specific Code 
			if (ContentChanged != null)
			{
				ContentChanged(lvwModules.Items[m_nSelectedIndex].Tag);
			}

		}


		private void cboSites_Leave(object sender, System.EventArgs e)
		{
			if (m_nOldSiteProfileIndex != m_nNewSiteProfileIndex )
			{
				cboSites_SelectionChangeCommitted(sender, e);
			}

			lvwModules.Select();

			cboSites.Visible = false;

		}

		/// <summary>
		/// Handle ESC when cbo is visible
		/// </summary>
		private void cboSites_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if( (int) e.KeyChar == 27 ) // ESC key
			{
				cboSites.Visible = false ;
			}
		}


		private void lvwModules_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lvwModules.SelectedIndices.Count > 0)
			{
				m_nSelectedIndex = lvwModules.SelectedIndices[0];
				txtModuleDes.Text = ((AcisProfileModule) lvwModules.Items[m_nSelectedIndex].Tag).Description;
			}
			else
			{
				m_nSelectedIndex = -1;
				txtModuleDes.Clear();
			}
		}

		// Based on state of the ACIS Profile group, the control is disabled/enabled.
		private void ACISBatchRoutingCtrl_EnabledChanged(object sender, System.EventArgs e)
		{
			UpdateControls();
		}

		private void UpdateControls()
		{
			// List item's backcolor indicates status (disabled/enabled)
			foreach(ListViewItem li in lvwModules.Items)
			{
				li.BackColor = (this.Enabled == true) ? SystemColors.Window : SystemColors.Control;
			}
		}
		
	}

	#region ModuleListViewSorter definition

	/// <summary>
	/// Arranges Modules in the order in which they appear in the given module list.
	/// </summary>
	class ModuleListViewSorter : IComparer
	{
		public ModuleListViewSorter(ICollection  oColModuleList)
		{	
			m_oModulesOrder = new Hashtable();
			int itemPosition = 0;
			
			foreach(ACModule oACModuleInfo in oColModuleList)
			{
				m_oModulesOrder.Add(oACModuleInfo.UniqueID, itemPosition++);
			}
		}

		public int  Compare(object oLeftHandSide, object oRightHandSide)
		{
			ListViewItem oListItemLHS = (ListViewItem) oLeftHandSide;
			ListViewItem oListItemRHS = (ListViewItem) oRightHandSide;

			AcisProfileModule oProfModuleLHS = (AcisProfileModule) oListItemLHS.Tag;
			AcisProfileModule oProfModuleRHS = (AcisProfileModule) oListItemRHS.Tag;

			int iRetVal = 0;
			if (m_oModulesOrder.ContainsKey(oProfModuleLHS.UniqueID) && m_oModulesOrder.ContainsKey(oProfModuleRHS.UniqueID))
			{
				int nPosLHS = (int) m_oModulesOrder[oProfModuleLHS.UniqueID] ;
				int nPosRHS = (int) m_oModulesOrder[oProfModuleRHS.UniqueID] ;	

				if (nPosLHS > nPosRHS)
				{
					iRetVal = 1;
				}
				else if (nPosLHS < nPosRHS)
				{
					iRetVal = -1;
				}

			}
			return iRetVal;

		}

		Hashtable m_oModulesOrder;
	}//ModuleListViewSorter

	#endregion

}
