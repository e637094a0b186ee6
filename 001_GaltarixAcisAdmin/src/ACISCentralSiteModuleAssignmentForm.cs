/*
 * Lets the user choose, for one batch class, between default routing and overridden routing, which
 * has its own rescan location and retain-images flag. The constructor keeps the batch class and
 * loads its module list into the routing control, and Load copies the class's current state into
 * the controls. Routing edits go into the class's overridden modules as soon as the control
 * reports them. OK then writes the rescan location and retain flag, or clears all overrides, and
 * sets m_bPressOKButton for the caller to read after ShowDialog.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Galtarix.ACIS.ACISConfiguration;
using ACISInterface = Galtarix.ACIS.ACISInterface;
using Galtarix.RENLETEC.Error;

namespace Galtarix.Acis.Admin
{
    public partial class ACISCentralSiteModuleAssignmentForm : System.Windows.Forms.Form
    {
        private System.Windows.Forms.RadioButton optOverrideRouting;
        private System.Windows.Forms.RadioButton optDefaultRouting;
        private AcisProfileBatchClass m_oBatchClass = null;
        private IAcisProfileManager m_oProfileManager = null;
        /// <summary>
        /// ACISCentralSiteProfileForm reads this after ShowDialog; only cmdOK_Click sets it,
        /// because Close() on a modal form without a DialogResult makes ShowDialog return Cancel.
        /// </summary>
        public bool m_bPressOKButton = false;
        private int m_lHelpID = 61715;
        private ACISBatchRoutingCtrl ctrlBatchRouting;
        private System.Windows.Forms.Button cmdHelp;
        private System.Windows.Forms.Button cmdCancel;
        private System.Windows.Forms.Button cmdOK;
        private System.Windows.Forms.CheckBox chkRetainImages;
        private System.Windows.Forms.GroupBox grpRescanLocation;
        private System.Windows.Forms.RadioButton optErrorSite;
        private System.Windows.Forms.RadioButton optCentralSite;

        public ACISCentralSiteModuleAssignmentForm(AcisProfileBatchClass oBatch, IAcisProfileManager oProfileManager)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            m_oBatchClass = oBatch;
            m_oProfileManager = oProfileManager;

            ctrlBatchRouting.Init(oProfileManager, m_oBatchClass.ModuleList(), true);			
        }

        /// <summary>
        /// Only optDefaultRouting is wired to this handler, but the two routing options share one
        /// container, so switching either way raises it and the override controls follow
        /// optOverrideRouting.
        /// </summary>
        private void optRoutingOption_CheckedChanged(object sender, System.EventArgs e)
        {
            ctrlBatchRouting.Enabled = optOverrideRouting.Checked;
			grpRescanLocation.Enabled = optOverrideRouting.Checked;
			chkRetainImages.Enabled = optOverrideRouting.Checked;
        }

        private void ACISCentralSiteModuleAssignmentForm_Load(object sender, System.EventArgs e)
        {
            optOverrideRouting.Checked = m_oBatchClass.IsOverriden();
			// Called directly because setting Checked to false when it is already false (the
			// designer default) raises no CheckedChanged, which would leave the override controls
			// enabled.
			optRoutingOption_CheckedChanged(this, System.EventArgs.Empty);
			chkRetainImages.Checked = m_oBatchClass.RetainImages;

			// Originating site has no radio button of its own and shows as central site; any other
			// value keeps the designer default of central site.
			switch(m_oBatchClass.RescanLocation)
			{
				case ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_ORIGINATING_SITE:
				case ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_CENTRAL_SITE:
					optCentralSite.Checked = true;
					break;

				case ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_ERROR_SITE:
					optErrorSite.Checked = true;
					break;
			}

			Text = string.Format(new ACISCentralAdminRes().GetString(ACISCentralAdminRes.cm_strCentralSiteOverrideTitle), m_oBatchClass.BatchClassName);
        }

        private void cmdOK_Click(object sender, System.EventArgs e)
        {
			if (optOverrideRouting.Checked)
			{
				// Creates the overridden module list when the user chose override without touching
				// the routing control, the same step ctrlBatchRouting_ContentChanged takes.
				if (!m_oBatchClass.IsOverriden())
					m_oBatchClass.InitOverriddenModuleList();

				m_oBatchClass.RescanLocation = GetRescanLocation();
				m_oBatchClass.RetainImages = chkRetainImages.Checked;
			}
			else
			{
				m_oBatchClass.RemoveAllOverriddenModules();
			}

            m_bPressOKButton = true;

            Close();
        }

        private void ACISCentralSiteModuleAssignmentForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            ACISGuiUtility.ShowHelp(m_lHelpID);

            hlpevent.Handled = true;        
        }

        private void cmdHelp_Click(object sender, System.EventArgs e)
        {
            ACISGuiUtility.ShowHelp(m_lHelpID);
        }

		private void ctrlBatchRouting_ContentChanged(object oObject)
		{
			AcisProfileModule oModule = (AcisProfileModule) oObject;
			string strUniqueID = oModule.UniqueID;

			if (!m_oBatchClass.IsOverriden())
				m_oBatchClass.InitOverriddenModuleList();

			AcisProfileModule oCentralModule = m_oBatchClass.GetOverriddenModuleByID(strUniqueID);

			oCentralModule.Location = oModule.Location;

			// SiteGUID is copied only for the error-site location; for any other location the
			// overridden module keeps the SiteGUID it already had.
			if (oCentralModule.Location == ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_ERROR_SITE)
				oCentralModule.SiteGUID = oModule.SiteGUID;
		}

		private ACISInterface.ACIProcessLocationEnum GetRescanLocation()
		{
			if (optCentralSite.Checked)
				return ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_CENTRAL_SITE;
			if (optErrorSite.Checked)
				return ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_ERROR_SITE;
			
			// Reached only when neither rescan radio button is checked.
			return ACISInterface.ACIProcessLocationEnum.ACIS_PROCESS_LOCATION_ORIGINATING_SITE;
		}
    }
}
