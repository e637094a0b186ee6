/*
 * Edits the site system profile. The constructor fetches it from the profile manager, loads its
 * module list into the routing control, lists the batch classes and sets the rescan and
 * retain-images controls from it. Each control handler writes straight into m_oCurrentProfile and
 * sets ProfileChanged. The override button passes a batch class to
 * ACISCentralSiteModuleAssignmentForm and stores it back in the profile on OK. OK saves only when
 * ProfileChanged is set, and ChangeNotified reports whether that save succeeded; Cancel closes
 * without calling UpdateProfile.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Galtarix.ACIS.ACISConfiguration;
using ACISInterface = Galtarix.ACIS.ACISInterface;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Forms;

namespace Galtarix.Acis.Admin
{
    public partial class ACISCentralSiteProfileForm : System.Windows.Forms.Form
    {
        
		private IAcisProfileManager		m_oProfileManager = null;
        private AcisSiteProfile   m_oCurrentProfile = null;
        private bool					m_bNeedToNotifyServices = false;
        private bool					m_bProfileChanged = false;
  
		private int		                m_lHelpID = 61713;
		private System.Windows.Forms.Button cmdHelp;
        private System.Windows.Forms.Button cmdCancel;
        private System.Windows.Forms.Button cmdOK;
        private System.Windows.Forms.TabControl ctrlTab;
		private System.Windows.Forms.ColumnHeader clmBatchClassName;
		private System.Windows.Forms.ColumnHeader clmOverridenModule;
		private System.Windows.Forms.Label lblAvailableBatchClasses;
		private System.Windows.Forms.Label lblBatchDescription;
		private System.Windows.Forms.TextBox txtBatchDescription;
		private System.Windows.Forms.ListView lvwAvailableBatch;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.Button cmdOverride;
		private System.Windows.Forms.TabPage tabBatchRouting;
		private System.Windows.Forms.TabPage tabBatchClassOverride;
		private ACISBatchRoutingCtrl ctrlBatchRouting;
		private System.Windows.Forms.CheckBox chkRetainImages;
		private System.Windows.Forms.RadioButton optErrorSite;
		private System.Windows.Forms.RadioButton optCentralSite;
		private System.Windows.Forms.GroupBox grpRescanLocation;

		public ACISCentralSiteProfileForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Runs after InitializeComponent so that the texts applied from the form's resources
			// are already in place.
			DorvolinFormResourceManager.ReplaceProductTokens(this);
		}

		public ACISCentralSiteProfileForm(IAcisProfileManager oProfileManager) : this()
		{
			m_oProfileManager = oProfileManager;
            m_oCurrentProfile = (AcisSiteProfile) oProfileManager.GetSystemProfile(ProfileEnum.ACIS_PROFILE_SITE);
			FillBatchRoutingTab();
			FillBatchClassOverrideTab();
			// Must run after m_oCurrentProfile is assigned, because setting the controls here can
			// raise the CheckedChanged handlers, which write into the profile.
			InitRescanLocationAndRetainImages();

		}

        #region Properties
        private bool NeedToNotifyServices
        {
            get { return m_bNeedToNotifyServices; }    
            set { m_bNeedToNotifyServices = value; }
        }

        /// <summary>
        /// True only after UpdateProfile has succeeded in cmdOK_Click.
        /// </summary>
        public bool ChangeNotified
        {
            get { return NeedToNotifyServices; }
        }
 
        private bool ProfileChanged
        {
            get { return m_bProfileChanged; }
            set { m_bProfileChanged = value; }
        }
        #endregion

		private void FillBatchRoutingTab()
		{
			ctrlBatchRouting.Init(m_oProfileManager, m_oCurrentProfile.ModuleList, true);
		}

		private void FillBatchClassOverrideTab()
		{
			lvwAvailableBatch.Items.Clear();

			foreach (AcisProfileBatchClass oBatchClass in m_oCurrentProfile.BatchClassList)
			{
				AddBatchClass(oBatchClass);
			}

            // Batch classes not yet in the profile are wrapped in new AcisProfileBatchClass
            // objects that live only in the list item's Tag until an override dialog is confirmed.
            foreach (ACBatchClass oACBatchClass in m_oProfileManager.GetACBatchClassList())
            {
                if (!m_oCurrentProfile.ContainsBatchClass(oACBatchClass.BatchClassID))
                {
                    AcisProfileBatchClass oProfileBatchClass = new AcisProfileBatchClass(oACBatchClass, m_oCurrentProfile);
                    AddBatchClass(oProfileBatchClass);
                }
            }
		}

		private void cmdOverride_Click(object sender, System.EventArgs e)
		{
			// Assumes an item is selected; lvwAvailableBatch_SelectedIndexChanged enables this
			// button only while one is.
			ListViewItem oListItem = lvwAvailableBatch.SelectedItems[0];
			AcisProfileBatchClass oBatchClass = (AcisProfileBatchClass) oListItem.Tag;

			using(ACISCentralSiteModuleAssignmentForm oAssignmentForm = new ACISCentralSiteModuleAssignmentForm(oBatchClass, m_oProfileManager))
			{
				oAssignmentForm.ShowDialog();

				if (oAssignmentForm.m_bPressOKButton)
				{
					if (oBatchClass.IsOverriden())
						oListItem.SubItems[1].Text = new ACISCentralAdminRes().GetString(ACISCentralAdminRes.cm_strBatchRouting);
					else
						oListItem.SubItems[1].Text = string.Empty;
				
					ProfileChanged = true;
					// Removing and then adding replaces any entry with the same ID, so a class
					// wrapped in FillBatchClassOverrideTab enters the profile once and an existing
					// one is not duplicated; this also happens when the dialog cleared the
					// override.
					m_oCurrentProfile.RemoveBatchClass(oBatchClass.BatchClassID);
					m_oCurrentProfile.AddBatchClass(oBatchClass);
				}
			}
		}

		private void lvwAvailableBatch_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lvwAvailableBatch.SelectedItems.Count > 0)
			{
				cmdOverride.Enabled = true;
				txtBatchDescription.Text = ((AcisProfileBatchClass) lvwAvailableBatch.SelectedItems[0].Tag).Description;
			}
			else
			{
				cmdOverride.Enabled = false;
				txtBatchDescription.Clear();
			}
		}

        private void cmdOK_Click(object sender, System.EventArgs e)
        {
			if (ProfileChanged)
			{
				try
				{
					// The manager is refreshed before the write. NeedToNotifyServices is set only
					// if UpdateProfile throws no AcisConfigException, and the form closes whether
					// or not the save failed.
					m_oProfileManager.Refresh();
					m_oProfileManager.UpdateProfile(m_oCurrentProfile, false);
					NeedToNotifyServices = true;
				}
				catch(AcisConfigException oEx)
				{
					ACISGuiUtility.HandleException(this, this.Name + ".cmdOK_Click", 5100, oEx, false, new ACISCentralAdminRes());
				}
			}

            Close();
        }

		private void ctrlBatchRouting_ContentChanged(object oObject)
		{
			AcisProfileModule	oModuleToChange = (AcisProfileModule) oObject;
			AcisProfileModule	oCentralModule = m_oCurrentProfile.GetModuleByID(oModuleToChange.UniqueID);

			oCentralModule.Location = oModuleToChange.Location;
			// Unlike the module assignment form, this copies both Location and SiteGUID whatever
			// the location is.
			oCentralModule.SiteGUID = oModuleToChange.SiteGUID;
			ProfileChanged = true;
		}

		private void ctrlTab_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The cases match the designer's tab names; a tab with another name falls through and
			// keeps the previous help ID.
			switch (ctrlTab.SelectedTab.Name)
			{
				case "tabBatchRouting":
					m_lHelpID = 61713;
					break;
				
				case "tabBatchClassOverride":
					m_lHelpID = 61714;
					break;
			}
		}

		private void ACISCentralSiteProfileForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			ACISGuiUtility.ShowHelp(m_lHelpID);	
			hlpevent.Handled = true;		
		}

		private void cmdHelp_Click(object sender, System.EventArgs e)
		{
			ACISGuiUtility.ShowHelp(m_lHelpID);
		}

		/// <summary>
		/// Switching the rescan location raises this handler and optErrorSite_CheckedChanged once
		/// each; UpdateRescanLocation reads the current checked state, so the order of the two
		/// calls does not matter.
		/// </summary>
		private void optCentralSite_CheckedChanged(object sender, System.EventArgs e)
		{
			UpdateRescanLocation();
			ProfileChanged = true;
		}

		private void optErrorSite_CheckedChanged(object sender, System.EventArgs e)
		{
			UpdateRescanLocation();
			ProfileChanged = true;
		}

		private void chkRetainImages_CheckedChanged(object sender, System.EventArgs e)
		{
			// Also raised from InitRescanLocationAndRetainImages when the stored value differs
			// from the designer default of checked, so loading a profile whose RetainImages is
			// false marks it changed.
			m_oCurrentProfile.RetainImages = chkRetainImages.Checked;
			ProfileChanged = true;
		}

		private void UpdateRescanLocation()
		{
			// With neither button checked, the profile's RescanLocation is left unchanged.
			if (optCentralSite.Checked)
				m_oCurrentProfile.RescanLocation = ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_CENTRAL_SITE;
			else if (optErrorSite.Checked)
				m_oCurrentProfile.RescanLocation = ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_ERROR_SITE;
		}

		private void InitRescanLocationAndRetainImages()
		{
			switch (m_oCurrentProfile.RescanLocation)
			{
				case ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_CENTRAL_SITE:
					optCentralSite.Checked = true;
					break;

				// Originating site maps to the central-site button; that button is already checked
				// by default, so no event fires and the profile keeps its originating value until
				// the user switches.
				case ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_ORIGINATING_SITE:
					optCentralSite.Checked = true;
					break;

				case ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_ERROR_SITE:
					optErrorSite.Checked = true;
					break;
			}

			chkRetainImages.Checked = m_oCurrentProfile.RetainImages;
		}

		private void AddBatchClass(AcisProfileBatchClass oBatchClass)
		{
			ListViewItem oListItem = new ListViewItem(oBatchClass.BatchClassName);

			// The second column shows the batch routing text for overridden classes and stays
			// empty otherwise; cmdOverride_Click later refreshes it from the batch class's own
			// IsOverriden.
			if (m_oCurrentProfile.IsBatchRoutingOverridden(oBatchClass.BatchClassID))
				oListItem.SubItems.Add(new ACISCentralAdminRes().GetString(ACISCentralAdminRes.cm_strBatchRouting));
			else
				oListItem.SubItems.Add("");

			oListItem.Tag = oBatchClass;
			lvwAvailableBatch.Items.Add(oListItem);
		}
    }
}
