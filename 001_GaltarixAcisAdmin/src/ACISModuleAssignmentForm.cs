/*
 * A dialog that edits the routing override of one batch class. The constructor hands the batch
 * class's module list to the routing control. Load then copies the override flag, the
 * retain-images setting, the rescan location and a title into the controls. Each edit in the
 * routing control is written straight into the batch class's overridden module list as it happens,
 * so those writes are already made before OK or Cancel. OK either keeps the override, storing the
 * rescan location and retain-images setting, or removes all overridden modules.
 */
namespace Galtarix.Acis.Admin
{
    using Galtarix.ACIS.ACISConfiguration;
    using Galtarix.ACIS.ACISInterface;
    using Galtarix.RENLETEC.Error;
    using Galtarix.RENLETEC.Log;
    using Galtarix.KHelpFinder;
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    public class ACISModuleAssignmentForm : Form
    {
        private AcisProfileBatchClass m_oBatchClass;
        /// <summary>
        /// Set to true only in cmdOK_Click; it stays false when the dialog closes through Cancel or
        /// the window's close box.
        /// </summary>
        public bool m_bPressOKButton;
        private Button cmdHelp;
        private Button cmdCancel;
        private Button cmdOK;
        private ACISBatchRoutingCtrl ctrlBatchRouting;
        private RadioButton optOverrideRouting;
        private RadioButton optDefaultRouting;
        private CheckBox chkRetainImages;
        private RadioButton optCentralSite;
        private RadioButton optErrorSite;
        private RadioButton optBatchCreationSite;
        private GroupBox grpRescanLocation;
        private Container components = null;
        /// <summary>
        /// The F1 key and the Help button both open this topic.
        /// </summary>
        private int m_lHelpID = 0xf10a;

        public ACISModuleAssignmentForm(AcisProfileBatchClass oBatch, IAcisProfileManager oProfileManager)
        {
            this.InitializeComponent();
            this.m_oBatchClass = oBatch;
            this.ctrlBatchRouting.Init(oProfileManager, this.m_oBatchClass.ModuleList(), false);
        }

        private void ACISModuleAssignmentForm_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            ACISGuiUtility.ShowHelp(this.m_lHelpID);
            // Marking the event handled keeps it from passing on to parent controls.
            hlpevent.Handled = true;
        }

        private void ACISModuleAssignmentForm_Load(object sender, EventArgs e)
        {
            // For an overridden class, checking this radio raises CheckedChanged, which enables
            // the routing control, the rescan group and the checkbox.
            this.optOverrideRouting.Checked = this.m_oBatchClass.IsOverriden();
            this.chkRetainImages.Checked = this.m_oBatchClass.RetainImages;
            // A location outside these three cases keeps the designer default, the batch creation
            // site.
            switch (this.m_oBatchClass.RescanLocation)
            {
                case ACIProcessLocationEnum.ACIS_LOCATION_CENTRAL:
                    this.optCentralSite.Checked = true;
                    break;

                case ACIProcessLocationEnum.ACIS_LOCATION_EXPORT:
                    this.optBatchCreationSite.Checked = true;
                    break;

                case ACIProcessLocationEnum.ACIS_LOCATION_ERROR:
                    this.optErrorSite.Checked = true;
                    break;
            }
            // The title is resource IDS_4001 formatted with the batch class name as argument {0}.
            this.Text = string.Format(new ACISCentralAdminRes().GetString("IDS_4001"), new object[] { this.m_oBatchClass.BatchClassName });
        }

        private void cmdCancel_Click(object sender, EventArgs e)
        {
            base.Close();
        }

        private void cmdHelp_Click(object sender, EventArgs e)
        {
            ACISGuiUtility.ShowHelp(this.m_lHelpID);
        }

        private void cmdOK_Click(object sender, EventArgs e)
        {
            // On override, the overridden list is created once if it is missing, and then the
            // rescan location and retain images are stored. On default routing, every overridden
            // module is removed, which discards any edits made in the routing control.
            if (this.optOverrideRouting.Checked)
            {
                if (!this.m_oBatchClass.IsOverriden())
                {
                    this.m_oBatchClass.InitOverriddenModuleList();
                }
                this.m_oBatchClass.RescanLocation = this.GetRescanLocation();
                this.m_oBatchClass.RetainImages = this.chkRetainImages.Checked;
            }
            else
            {
                this.m_oBatchClass.RemoveAllOverriddenModules();
            }
            this.m_bPressOKButton = true;
            base.Close();
        }

        /// <summary>
        /// The changed module's location and site GUID are copied onto the overridden module with
        /// the same UniqueID. The overridden list is created first if needed, so the lookup has a
        /// list to search.
        /// </summary>
        private void ctrlBatchRouting_ContentChanged(object oObject)
        {
            AcisProfileModule module = (AcisProfileModule) oObject;
            string uniqueID = module.UniqueID;
            if (!this.m_oBatchClass.IsOverriden())
            {
                this.m_oBatchClass.InitOverriddenModuleList();
            }
            AcisProfileModule overriddenModuleByID = this.m_oBatchClass.GetOverriddenModuleByID(uniqueID);
            overriddenModuleByID.Location = module.Location;
            overriddenModuleByID.SiteGUID = module.SiteGUID;
        }

        protected override void Dispose(bool disposing)
        {
            // The batch class reference is released before the components and the base form are
            // disposed.
            this.m_oBatchClass = null;
            if (disposing && ((this.components != null)))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// This reverses the mapping in Load: central, then error, and otherwise the batch creation
        /// site, which maps to ACIS_LOCATION_EXPORT.
        /// </summary>
        private ACIProcessLocationEnum GetRescanLocation()
        {
            if (this.optCentralSite.Checked)
            {
                return ACIProcessLocationEnum.ACIS_LOCATION_CENTRAL;
            }
            if (this.optErrorSite.Checked)
            {
                return ACIProcessLocationEnum.ACIS_LOCATION_ERROR;
            }
            return ACIProcessLocationEnum.ACIS_LOCATION_EXPORT;
        }

        private void InitializeComponent()
        {
            ComponentResourceManager manager = new ComponentResourceManager(typeof(ACISModuleAssignmentForm));
            this.cmdHelp = new Button();
            this.cmdCancel = new Button();
            this.cmdOK = new Button();
            this.ctrlBatchRouting = new ACISBatchRoutingCtrl();
            this.optOverrideRouting = new RadioButton();
            this.optDefaultRouting = new RadioButton();
            this.chkRetainImages = new CheckBox();
            this.grpRescanLocation = new GroupBox();
            this.optCentralSite = new RadioButton();
            this.optErrorSite = new RadioButton();
            this.optBatchCreationSite = new RadioButton();
            this.grpRescanLocation.SuspendLayout();
            base.SuspendLayout();
            manager.ApplyResources(this.cmdHelp, "cmdHelp");
            this.cmdHelp.Name = "cmdHelp";
            this.cmdHelp.Click += new EventHandler(this.cmdHelp_Click);
            this.cmdCancel.DialogResult = DialogResult.Cancel;
            manager.ApplyResources(this.cmdCancel, "cmdCancel");
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.Click += new EventHandler(this.cmdCancel_Click);
            manager.ApplyResources(this.cmdOK, "cmdOK");
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.Click += new EventHandler(this.cmdOK_Click);
            manager.ApplyResources(this.ctrlBatchRouting, "ctrlBatchRouting");
            this.ctrlBatchRouting.Name = "ctrlBatchRouting";
            this.ctrlBatchRouting.ContentChanged += new BatchRoutingCtrlEventHandler(this.ctrlBatchRouting_ContentChanged);
            manager.ApplyResources(this.optOverrideRouting, "optOverrideRouting");
            this.optOverrideRouting.Name = "optOverrideRouting";
            this.optOverrideRouting.CheckedChanged += new EventHandler(this.optRoutingOption_CheckedChanged);
            manager.ApplyResources(this.optDefaultRouting, "optDefaultRouting");
            this.optDefaultRouting.Checked = true;
            this.optDefaultRouting.Name = "optDefaultRouting";
            this.optDefaultRouting.TabStop = true;
            this.optDefaultRouting.CheckedChanged += new EventHandler(this.optRoutingOption_CheckedChanged);
            manager.ApplyResources(this.chkRetainImages, "chkRetainImages");
            this.chkRetainImages.Checked = true;
            this.chkRetainImages.CheckState = CheckState.Checked;
            this.chkRetainImages.Name = "chkRetainImages";
            this.grpRescanLocation.Controls.Add(this.optCentralSite);
            this.grpRescanLocation.Controls.Add(this.optErrorSite);
            this.grpRescanLocation.Controls.Add(this.optBatchCreationSite);
            manager.ApplyResources(this.grpRescanLocation, "grpRescanLocation");
            this.grpRescanLocation.Name = "grpRescanLocation";
            this.grpRescanLocation.TabStop = false;
            manager.ApplyResources(this.optCentralSite, "optCentralSite");
            this.optCentralSite.Name = "optCentralSite";
            manager.ApplyResources(this.optErrorSite, "optErrorSite");
            this.optErrorSite.Name = "optErrorSite";
            this.optBatchCreationSite.Checked = true;
            manager.ApplyResources(this.optBatchCreationSite, "optBatchCreationSite");
            this.optBatchCreationSite.Name = "optBatchCreationSite";
            this.optBatchCreationSite.TabStop = true;
            this.AcceptButton = this.cmdOK;
            manager.ApplyResources(this, "$this");
            this.CancelButton = this.cmdCancel;
            this.Controls.Add(this.chkRetainImages);
            this.Controls.Add(this.grpRescanLocation);
            this.Controls.Add(this.optOverrideRouting);
            this.Controls.Add(this.optDefaultRouting);
            this.Controls.Add(this.ctrlBatchRouting);
            this.Controls.Add(this.cmdHelp);
            this.Controls.Add(this.cmdCancel);
            this.Controls.Add(this.cmdOK);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ACISModuleAssignmentForm";
            this.ShowInTaskbar = false;
            this.Load += new EventHandler(this.ACISModuleAssignmentForm_Load);
            this.HelpRequested += new HelpEventHandler(this.ACISModuleAssignmentForm_HelpRequested);
            this.grpRescanLocation.ResumeLayout(false);
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// Both routing radios share this handler; the three override controls are enabled only
        /// while override routing is checked.
        /// </summary>
        private void optRoutingOption_CheckedChanged(object sender, EventArgs e)
        {
            this.ctrlBatchRouting.Enabled = this.optOverrideRouting.Checked;
            this.grpRescanLocation.Enabled = this.optOverrideRouting.Checked;
            this.chkRetainImages.Enabled = this.optOverrideRouting.Checked;
        }
    }
}
