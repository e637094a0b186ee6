namespace Galtarix.Acis.Admin
{

#region Using Directives

using System;
using System.Drawing;
using System.ComponentModel;
using System.Collections;
using System.Windows.Forms;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.ACISConfiguration;
using Galtarix.ACEngine;
using Galtarix.RENLETEC.CommonUIComponents;
using Galtarix.RENLETEC.Forms;
using Galtarix.RENLETEC.Error;
using Galtarix.ACIS.Debug;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.ACLicDefsLib;
using System.Resources;

#endregion

#region class ACISProfileForm

/// <summary>
/// Dialog for editing the site profiles.
/// </summary>
public class ACISProfileForm : System.Windows.Forms.Form
{
    /// <summary>
    /// True when the form was built with only the manager, so Load selects the first combo entry.
    /// False when a profile name was passed in: Load then selects that name, and DoValidation runs
    /// its remote-site license check.
    /// </summary>
    private bool    m_bInvokeFromMenu     = true;
    /// <summary>
    /// Reentrancy guard. It is set while the code itself writes cboProfileName.Text to put back the
    /// previous selection, so the SelectedIndexChanged that write raises returns at once instead of
    /// prompting again.
    /// </summary>
    private bool    m_bCancelSaveAs       = false;
    private System.Windows.Forms.TabPage tabBatchClassFiltering;
    private System.Windows.Forms.TabPage tabPolling;
    private System.Windows.Forms.TabPage tabModules;

    // this is the interface to the AcisSiteProfile Manager
    //
    private Galtarix.ACIS.ACISConfiguration.IAcisProfileManager    m_oProfileManager;

    // the current profile
    //
    private Galtarix.ACIS.ACISConfiguration.AcisSiteProfile        m_oCurrentProfile;

    // assigned site number
    private int m_nAssignedSiteCount;

    // resource object which holds strings for all languages
    //
    private ACISCentralAdminRes m_oRes;

    // the profile name passed in when the dialog is invoked
    //
    private string  m_strProfileName;

    // flag to check if the profile data has been changed
    //
    private bool    m_bProfileChanged = false;

    // contains the changed license. Keys are ID's or the license and values are the instances of AcisProfileFeatureLicense
    //
    private Hashtable    m_oLicChangeHash;

    // flag to check if any volume license limit has been changed
    //
    private bool m_bLicVolumeChanged = false;

    // The cuurent tab index chosen by the user;
    //
    private int m_nCurrentTab = 0;

    //flag to check if in editing mode of volume license limits
    //
    private bool    m_bEditing = false;
    /// <summary>
    /// Set by Esc in txtCell_KeyPress so that txtCell_Leave drops the typed value instead of
    /// validating it and copying it into the list.
    /// </summary>
    private bool    m_bEditCanceled = false;
    /// <summary>
    /// Holds the form's CancelButton while the cell editor is open. The property is cleared so Esc
    /// reaches txtCell instead of closing the dialog, and txtCell_Leave puts it back.
    /// </summary>
    private IButtonControl m_oCancelButtonSave;

    /// <summary>
    /// Row index in lvwAppliedLimits of the cell being edited. lvwAppliedLimits_Click sets it and
    /// txtCell_Leave reads it back.
    /// </summary>
    private int     m_nCurrentRow;
    /// <summary>
    /// Subitem index of the edited cell: 2 for the periodic limit, 3 for the absolute limit, as
    /// chosen by GetSelectedCellRect.
    /// </summary>
    private int     m_nCurrentColumn;

    private System.Windows.Forms.TabPage tabStationLicensing;
    private System.Windows.Forms.Label lblAdvisory;
    private System.Windows.Forms.TabControl tabProperties;
    private System.Windows.Forms.Button cmdRefresh;
    private System.Windows.Forms.Button cmdDelete;
    private System.Windows.Forms.RadioButton optSelectedBatch;
    private System.Windows.Forms.RadioButton optAllBatch;
    private System.Windows.Forms.Label lblAvailBatch;
    private System.Windows.Forms.Button cmdRemoveAll;
    private System.Windows.Forms.Button cmdRemoveBatch;
    private System.Windows.Forms.Button cmdAddAll;
    private System.Windows.Forms.Button cmdAddBatch;
    private System.Windows.Forms.Label lblAssignedBatch;
    private System.Windows.Forms.ListView lvwAssignedBatch;
    private System.Windows.Forms.Button cmdAddLicense;
    private System.Windows.Forms.Label lblAssignedLicense;
    private System.Windows.Forms.Label lblAvailLicense;
    private System.Windows.Forms.GroupBox grpPollingSetting;
    private System.Windows.Forms.ComboBox cboTimeType1;
    private System.Windows.Forms.RadioButton optPollEvery;
    private System.Windows.Forms.RadioButton optNeverPoll;
    private System.Windows.Forms.GroupBox grpPollingControl;
    private System.Windows.Forms.RadioButton optRemote;
    private System.Windows.Forms.RadioButton optCentral;
    private System.Windows.Forms.Button cmdHelp;
    private System.Windows.Forms.Button cmdSaveAs;
    private System.Windows.Forms.Button cmdSave;
    private System.Windows.Forms.Button cmdClose;
    private System.Windows.Forms.DateTimePicker ctlStartTime;
    private Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect updPollEvery;
    private System.Windows.Forms.DateTimePicker ctlStartDate;
    private System.Windows.Forms.GroupBox grbConnectionFails;
    private Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect updRetryEvery;
    private System.Windows.Forms.ComboBox cboTimeType2;
    private System.Windows.Forms.RadioButton optNeverRetry;
    private System.Windows.Forms.RadioButton optTryEvery;
    private System.Windows.Forms.GroupBox grbBatchSetting;
    private Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect updCheckEvery;
    private System.Windows.Forms.ComboBox cboTimeType4;
    private System.Windows.Forms.Label lblCheckEvery;
    private Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect updUpto;
    private System.Windows.Forms.ComboBox cboTimeType3;
    private System.Windows.Forms.Label lblUpto;
    private System.Windows.Forms.ComboBox cboProfileName;
    private System.Windows.Forms.Label lblProfileName;
    private System.Windows.Forms.Button cmdOverride;
    private System.Windows.Forms.Label lblBatchDes;
    private System.Windows.Forms.TextBox txtBatchDes;
    private System.Windows.Forms.ColumnHeader clmAssignedLicense;
    private System.Windows.Forms.ColumnHeader clmCount;
    private System.Windows.Forms.ColumnHeader clmAvailLicense;
    private System.Windows.Forms.ColumnHeader clmAvailable;
    private System.Windows.Forms.ColumnHeader clmMax;
    private System.Windows.Forms.ColumnHeader clmBatchClassName;
    private System.Windows.Forms.ColumnHeader clmOverridenModule;
    private System.Windows.Forms.Label lblStartTime;
    private System.Windows.Forms.Label lblStartDate;
    private System.Windows.Forms.ColumnHeader columnHeader3;
    private System.Windows.Forms.ListView lvwAvailBatch;
    private System.Windows.Forms.Button cmdRemoveLicense;
    private System.Windows.Forms.Panel ctlBatchPanel;
    private System.Windows.Forms.TabPage tabVolumeLicensing;
    private System.Windows.Forms.Label lblLicenseLimits;
    private System.Windows.Forms.Label lblAvialableLicenses;
    /// <summary>
    /// Floating text box that lvwAppliedLimits_Click re-parents and places over one limit cell to
    /// act as an in-place editor.
    /// </summary>
    private System.Windows.Forms.TextBox txtCell;
    private System.Windows.Forms.ColumnHeader colAppliedLimitsName;
    private System.Windows.Forms.ColumnHeader colAppliedLimitsPeriod;
    private System.Windows.Forms.ColumnHeader colAppliedLimitsPeriodLimit;
    private System.Windows.Forms.ColumnHeader colAppliedLimitsOTU;
    private System.Windows.Forms.ColumnHeader colAvailableName;
    private System.Windows.Forms.ColumnHeader colAvailablePeriod;
    private System.Windows.Forms.ColumnHeader colAvailableRemaining;
    private System.Windows.Forms.ColumnHeader colAvailableFullCount;
    private System.Windows.Forms.ColumnHeader colAvailableRemainingOTU;
    private System.Windows.Forms.ColumnHeader colAvailableFullCountOTU;
    private System.Windows.Forms.Button cmdRefreshAvailableLicense;
    /// <summary>
    /// Server-side volume licenses. Each item's Tag holds the AcisVolumeLicense, and
    /// InitAppliedLicenseLimits builds one applied-limit row per item here.
    /// </summary>
    private System.Windows.Forms.ListView lvwAvailVolumeLicense;
    /// <summary>
    /// Checkable rows, one per available volume license. A checked row carries a periodic limit
    /// (subitem 2) and an absolute limit (subitem 3) that a save writes into the profile.
    /// </summary>
    private System.Windows.Forms.ListView lvwAppliedLimits;
    /// <summary>
    /// Each item's Tag is the integer license ID and subitem 1 is the assigned count.
    /// </summary>
    private System.Windows.Forms.ListView lvwAssignedFeatureLicense;
    /// <summary>
    /// Each item's Tag is the integer license ID, subitem 1 the count still available to assign,
    /// and subitem 2 the maximum.
    /// </summary>
    private System.Windows.Forms.ListView lvwAvailFeatureLicense;
    private System.Windows.Forms.CheckBox chkRetainImages;
    private System.Windows.Forms.GroupBox grpRescanLocation;
    private System.Windows.Forms.RadioButton optCentralSite;
    private System.Windows.Forms.RadioButton optErrorSite;
    private System.Windows.Forms.RadioButton optBatchCreationSite;
    private ACISBatchRoutingCtrl ctrlBatchRouting;
    private System.Windows.Forms.TabPage tabBusinessContinuity;
    private System.Windows.Forms.GroupBox groupBox1;
    private System.Windows.Forms.RadioButton rdButtonPriority;
    private System.Windows.Forms.RadioButton rdButtonAuto;
    /// <summary>
    /// Central sites not in the priority list. The list is sorted ascending, so sites moved back
    /// here land in name order.
    /// </summary>
    private System.Windows.Forms.ListView lvwAvailableCentralSites;
    private System.Windows.Forms.ColumnHeader columnHeader1;
    private System.Windows.Forms.Label lblAvailableCentralSites;
    /// <summary>
    /// Central sites in priority order: the row position, plus one, becomes the stored priority.
    /// The list is not sorted, so Up, Down and drag reorder it.
    /// </summary>
    private System.Windows.Forms.ListView lvwAssignedCentralSites;
    private System.Windows.Forms.ColumnHeader columnHeader2;
    private System.Windows.Forms.Label label1;
    private ColumnHeader columnHeader4;
    private Button cmdRemoveAssignedCentralSite;
    private Button cmdAddAssignedCentralSite;
    private Button cmdAssignedCentralSiteDown;
    private Button cmdAssignedCentralSiteUp;
    private Container components;

    /// <summary>
    /// Help topic passed to ACISGuiUtility.ShowHelp by the Help button and by F1.
    /// tabProperties_SelectedIndexChanged replaces it each time a tab is shown.
    /// </summary>
    int m_lHelpID = 61707; //used to allow context sesnsitive help.  Value should reflect current tab.
    /// <summary>
    /// Reads this form's own resources. The Enable*Accelerator methods use it to restore the button
    /// captions that the Disable*Accelerator methods blank.
    /// </summary>
    ResourceManager m_oResources = new System.Resources.ResourceManager(typeof(ACISProfileForm));

    /////////////////////////
    private ACISProfileForm()
    {
        //
        // Required for Windows Form Designer support
        //
        InitializeComponent();

        // token replace the product names
        DorvolinFormResourceManager.ReplaceProductTokens(this);

        // set control for central admin res obj
        m_oRes = new ACISCentralAdminRes();
        //init license changed Hashtable
        m_oLicChangeHash = new Hashtable();
        // All four interval unit combo boxes are filled before any profile is loaded, so
        // FillPollingTab can set SelectedIndex from the unit index that PollingUtility.ConvertTime
        // returns.
        ComboBox[] arrBoxes = {cboTimeType1, cboTimeType2, cboTimeType3, cboTimeType4};
        PollingUtility.InitComboBox(arrBoxes);
    }

    /////////////////////////
    public ACISProfileForm(IAcisProfileManager oProfileManager) : this()
    {
        // The menu entry point: no profile name is kept, and Load later selects the first entry of
        // the combo.
        m_oProfileManager = oProfileManager;
        m_bInvokeFromMenu = true;
    }

    /////////////////////////
    public ACISProfileForm(IAcisProfileManager oProfileManager, string strProfileName) : this()
    {
        // Kept name that Load selects after refreshing the manager.
        m_oProfileManager = oProfileManager;
        m_strProfileName = strProfileName;
        // Besides choosing the start profile, this flag makes DoValidation check remote-site
        // licensing for a profile that has no saved feature licenses.
        m_bInvokeFromMenu = false;
    }

    /////////////////////////
    /// Clean up any resources being used.
    protected override void Dispose(bool disposing)
    {
        // Drops the references to the manager, the current profile, the license delta table and
        // the resources before the designer components are disposed.
        m_oProfileManager = null;
        m_oCurrentProfile = null;
        m_oLicChangeHash = null;
        m_oRes = null;
        m_strProfileName = null;

        // Designer components are disposed only on an explicit Dispose, not when called from a
        // finalizer.
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    #region Windows Form Designer generated code
    /////////////////////////
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ACISProfileForm));
      this.tabProperties = new System.Windows.Forms.TabControl();
      this.tabModules = new System.Windows.Forms.TabPage();
      this.chkRetainImages = new System.Windows.Forms.CheckBox();
      this.grpRescanLocation = new System.Windows.Forms.GroupBox();
      this.optCentralSite = new System.Windows.Forms.RadioButton();
      this.optErrorSite = new System.Windows.Forms.RadioButton();
      this.optBatchCreationSite = new System.Windows.Forms.RadioButton();
      this.ctrlBatchRouting = new Galtarix.Acis.Admin.ACISBatchRoutingCtrl();
      this.tabBatchClassFiltering = new System.Windows.Forms.TabPage();
      this.ctlBatchPanel = new System.Windows.Forms.Panel();
      this.optSelectedBatch = new System.Windows.Forms.RadioButton();
      this.optAllBatch = new System.Windows.Forms.RadioButton();
      this.lvwAvailBatch = new System.Windows.Forms.ListView();
      this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
      this.lblAvailBatch = new System.Windows.Forms.Label();
      this.lblBatchDes = new System.Windows.Forms.Label();
      this.txtBatchDes = new System.Windows.Forms.TextBox();
      this.cmdRemoveAll = new System.Windows.Forms.Button();
      this.cmdRemoveBatch = new System.Windows.Forms.Button();
      this.cmdAddAll = new System.Windows.Forms.Button();
      this.cmdAddBatch = new System.Windows.Forms.Button();
      this.lblAssignedBatch = new System.Windows.Forms.Label();
      this.lvwAssignedBatch = new System.Windows.Forms.ListView();
      this.clmBatchClassName = new System.Windows.Forms.ColumnHeader();
      this.clmOverridenModule = new System.Windows.Forms.ColumnHeader();
      this.cmdOverride = new System.Windows.Forms.Button();
      this.tabStationLicensing = new System.Windows.Forms.TabPage();
      this.cmdRemoveLicense = new System.Windows.Forms.Button();
      this.cmdAddLicense = new System.Windows.Forms.Button();
      this.cmdRefresh = new System.Windows.Forms.Button();
      this.lvwAssignedFeatureLicense = new System.Windows.Forms.ListView();
      this.clmAssignedLicense = new System.Windows.Forms.ColumnHeader();
      this.clmCount = new System.Windows.Forms.ColumnHeader();
      this.lvwAvailFeatureLicense = new System.Windows.Forms.ListView();
      this.clmAvailLicense = new System.Windows.Forms.ColumnHeader();
      this.clmAvailable = new System.Windows.Forms.ColumnHeader();
      this.clmMax = new System.Windows.Forms.ColumnHeader();
      this.lblAssignedLicense = new System.Windows.Forms.Label();
      this.lblAvailLicense = new System.Windows.Forms.Label();
      this.lblAdvisory = new System.Windows.Forms.Label();
      this.tabVolumeLicensing = new System.Windows.Forms.TabPage();
      this.cmdRefreshAvailableLicense = new System.Windows.Forms.Button();
      this.lblLicenseLimits = new System.Windows.Forms.Label();
      this.lblAvialableLicenses = new System.Windows.Forms.Label();
      this.txtCell = new System.Windows.Forms.TextBox();
      this.lvwAppliedLimits = new System.Windows.Forms.ListView();
      this.colAppliedLimitsName = new System.Windows.Forms.ColumnHeader();
      this.colAppliedLimitsPeriod = new System.Windows.Forms.ColumnHeader();
      this.colAppliedLimitsPeriodLimit = new System.Windows.Forms.ColumnHeader();
      this.colAppliedLimitsOTU = new System.Windows.Forms.ColumnHeader();
      this.lvwAvailVolumeLicense = new System.Windows.Forms.ListView();
      this.colAvailableName = new System.Windows.Forms.ColumnHeader();
      this.colAvailablePeriod = new System.Windows.Forms.ColumnHeader();
      this.colAvailableRemaining = new System.Windows.Forms.ColumnHeader();
      this.colAvailableFullCount = new System.Windows.Forms.ColumnHeader();
      this.colAvailableRemainingOTU = new System.Windows.Forms.ColumnHeader();
      this.colAvailableFullCountOTU = new System.Windows.Forms.ColumnHeader();
      this.tabPolling = new System.Windows.Forms.TabPage();
      this.grbBatchSetting = new System.Windows.Forms.GroupBox();
      this.updCheckEvery = new Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect();
      this.cboTimeType4 = new System.Windows.Forms.ComboBox();
      this.lblCheckEvery = new System.Windows.Forms.Label();
      this.grpPollingSetting = new System.Windows.Forms.GroupBox();
      this.lblStartTime = new System.Windows.Forms.Label();
      this.ctlStartTime = new System.Windows.Forms.DateTimePicker();
      this.updPollEvery = new Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect();
      this.lblStartDate = new System.Windows.Forms.Label();
      this.ctlStartDate = new System.Windows.Forms.DateTimePicker();
      this.cboTimeType1 = new System.Windows.Forms.ComboBox();
      this.optPollEvery = new System.Windows.Forms.RadioButton();
      this.optNeverPoll = new System.Windows.Forms.RadioButton();
      this.grbConnectionFails = new System.Windows.Forms.GroupBox();
      this.updRetryEvery = new Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect();
      this.updUpto = new Galtarix.AscentCapture.UserInterface.NumericUpDownWithSelect();
      this.cboTimeType3 = new System.Windows.Forms.ComboBox();
      this.cboTimeType2 = new System.Windows.Forms.ComboBox();
      this.lblUpto = new System.Windows.Forms.Label();
      this.optNeverRetry = new System.Windows.Forms.RadioButton();
      this.optTryEvery = new System.Windows.Forms.RadioButton();
      this.grpPollingControl = new System.Windows.Forms.GroupBox();
      this.optRemote = new System.Windows.Forms.RadioButton();
      this.optCentral = new System.Windows.Forms.RadioButton();
      this.tabBusinessContinuity = new System.Windows.Forms.TabPage();
      this.groupBox1 = new System.Windows.Forms.GroupBox();
      this.cmdAssignedCentralSiteDown = new System.Windows.Forms.Button();
      this.cmdAssignedCentralSiteUp = new System.Windows.Forms.Button();
      this.cmdRemoveAssignedCentralSite = new System.Windows.Forms.Button();
      this.cmdAddAssignedCentralSite = new System.Windows.Forms.Button();
      this.lvwAssignedCentralSites = new System.Windows.Forms.ListView();
      this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
      this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
      this.label1 = new System.Windows.Forms.Label();
      this.lvwAvailableCentralSites = new System.Windows.Forms.ListView();
      this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
      this.lblAvailableCentralSites = new System.Windows.Forms.Label();
      this.rdButtonPriority = new System.Windows.Forms.RadioButton();
      this.rdButtonAuto = new System.Windows.Forms.RadioButton();
      this.cmdHelp = new System.Windows.Forms.Button();
      this.cmdDelete = new System.Windows.Forms.Button();
      this.cmdSaveAs = new System.Windows.Forms.Button();
      this.cmdSave = new System.Windows.Forms.Button();
      this.lblProfileName = new System.Windows.Forms.Label();
      this.cboProfileName = new System.Windows.Forms.ComboBox();
      this.cmdClose = new System.Windows.Forms.Button();
      this.tabProperties.SuspendLayout();
      this.tabModules.SuspendLayout();
      this.grpRescanLocation.SuspendLayout();
      this.tabBatchClassFiltering.SuspendLayout();
      this.ctlBatchPanel.SuspendLayout();
      this.tabStationLicensing.SuspendLayout();
      this.tabVolumeLicensing.SuspendLayout();
      this.tabPolling.SuspendLayout();
      this.grbBatchSetting.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.updCheckEvery)).BeginInit();
      this.grpPollingSetting.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.updPollEvery)).BeginInit();
      this.grbConnectionFails.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.updRetryEvery)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.updUpto)).BeginInit();
      this.grpPollingControl.SuspendLayout();
      this.tabBusinessContinuity.SuspendLayout();
      this.groupBox1.SuspendLayout();
      this.SuspendLayout();
      // 
      // tabProperties
      // 
      this.tabProperties.Controls.Add(this.tabModules);
      this.tabProperties.Controls.Add(this.tabBatchClassFiltering);
      this.tabProperties.Controls.Add(this.tabStationLicensing);
      this.tabProperties.Controls.Add(this.tabVolumeLicensing);
      this.tabProperties.Controls.Add(this.tabPolling);
      this.tabProperties.Controls.Add(this.tabBusinessContinuity);
      resources.ApplyResources(this.tabProperties, "tabProperties");
      this.tabProperties.Name = "tabProperties";
      this.tabProperties.SelectedIndex = 0;
      this.tabProperties.SelectedIndexChanged += new System.EventHandler(this.tabProperties_SelectedIndexChanged);
      // 
      // tabModules
      // 
      this.tabModules.Controls.Add(this.chkRetainImages);
      this.tabModules.Controls.Add(this.grpRescanLocation);
      this.tabModules.Controls.Add(this.ctrlBatchRouting);
      resources.ApplyResources(this.tabModules, "tabModules");
      this.tabModules.Name = "tabModules";
      this.tabModules.UseVisualStyleBackColor = true;
      // 
      // chkRetainImages
      // 
      resources.ApplyResources(this.chkRetainImages, "chkRetainImages");
      this.chkRetainImages.Checked = true;
      this.chkRetainImages.CheckState = System.Windows.Forms.CheckState.Checked;
      this.chkRetainImages.Name = "chkRetainImages";
      this.chkRetainImages.CheckedChanged += new System.EventHandler(this.chkRetainImages_CheckedChanged);
      // 
      // grpRescanLocation
      // 
      this.grpRescanLocation.Controls.Add(this.optCentralSite);
      this.grpRescanLocation.Controls.Add(this.optErrorSite);
      this.grpRescanLocation.Controls.Add(this.optBatchCreationSite);
      resources.ApplyResources(this.grpRescanLocation, "grpRescanLocation");
      this.grpRescanLocation.Name = "grpRescanLocation";
      this.grpRescanLocation.TabStop = false;
      // 
      // optCentralSite
      // 
      resources.ApplyResources(this.optCentralSite, "optCentralSite");
      this.optCentralSite.Name = "optCentralSite";
      this.optCentralSite.CheckedChanged += new System.EventHandler(this.optCentralSite_CheckedChanged);
      // 
      // optErrorSite
      // 
      resources.ApplyResources(this.optErrorSite, "optErrorSite");
      this.optErrorSite.Name = "optErrorSite";
      this.optErrorSite.CheckedChanged += new System.EventHandler(this.optErrorSite_CheckedChanged);
      // 
      // optBatchCreationSite
      // 
      this.optBatchCreationSite.Checked = true;
      resources.ApplyResources(this.optBatchCreationSite, "optBatchCreationSite");
      this.optBatchCreationSite.Name = "optBatchCreationSite";
      this.optBatchCreationSite.TabStop = true;
      this.optBatchCreationSite.CheckedChanged += new System.EventHandler(this.optBatchCreationSite_CheckedChanged);
      // 
      // ctrlBatchRouting
      // 
      resources.ApplyResources(this.ctrlBatchRouting, "ctrlBatchRouting");
      this.ctrlBatchRouting.Name = "ctrlBatchRouting";
      this.ctrlBatchRouting.ContentChanged += new Galtarix.Acis.Admin.BatchRoutingCtrlEventHandler(this.ctrlBatchRouting_ContentChanged);
      // 
      // tabBatchClassFiltering
      // 
      this.tabBatchClassFiltering.Controls.Add(this.ctlBatchPanel);
      this.tabBatchClassFiltering.Controls.Add(this.lvwAvailBatch);
      this.tabBatchClassFiltering.Controls.Add(this.lblAvailBatch);
      this.tabBatchClassFiltering.Controls.Add(this.lblBatchDes);
      this.tabBatchClassFiltering.Controls.Add(this.txtBatchDes);
      this.tabBatchClassFiltering.Controls.Add(this.cmdRemoveAll);
      this.tabBatchClassFiltering.Controls.Add(this.cmdRemoveBatch);
      this.tabBatchClassFiltering.Controls.Add(this.cmdAddAll);
      this.tabBatchClassFiltering.Controls.Add(this.cmdAddBatch);
      this.tabBatchClassFiltering.Controls.Add(this.lblAssignedBatch);
      this.tabBatchClassFiltering.Controls.Add(this.lvwAssignedBatch);
      this.tabBatchClassFiltering.Controls.Add(this.cmdOverride);
      resources.ApplyResources(this.tabBatchClassFiltering, "tabBatchClassFiltering");
      this.tabBatchClassFiltering.Name = "tabBatchClassFiltering";
      this.tabBatchClassFiltering.UseVisualStyleBackColor = true;
      // 
      // ctlBatchPanel
      // 
      this.ctlBatchPanel.Controls.Add(this.optSelectedBatch);
      this.ctlBatchPanel.Controls.Add(this.optAllBatch);
      resources.ApplyResources(this.ctlBatchPanel, "ctlBatchPanel");
      this.ctlBatchPanel.Name = "ctlBatchPanel";
      // 
      // optSelectedBatch
      // 
      resources.ApplyResources(this.optSelectedBatch, "optSelectedBatch");
      this.optSelectedBatch.Checked = true;
      this.optSelectedBatch.Name = "optSelectedBatch";
      this.optSelectedBatch.TabStop = true;
      this.optSelectedBatch.CheckedChanged += new System.EventHandler(this.optSelectedBatch_CheckedChanged);
      this.optSelectedBatch.GotFocus += new System.EventHandler(this.optSelectedBatch_GotFocus);
      // 
      // optAllBatch
      // 
      resources.ApplyResources(this.optAllBatch, "optAllBatch");
      this.optAllBatch.Name = "optAllBatch";
      this.optAllBatch.CheckedChanged += new System.EventHandler(this.optAllBatch_CheckedChanged);
      this.optAllBatch.GotFocus += new System.EventHandler(this.optAllBatch_GotFocus);
      // 
      // lvwAvailBatch
      // 
      resources.ApplyResources(this.lvwAvailBatch, "lvwAvailBatch");
      this.lvwAvailBatch.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader3});
      this.lvwAvailBatch.FullRowSelect = true;
      this.lvwAvailBatch.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
      this.lvwAvailBatch.HideSelection = false;
      this.lvwAvailBatch.Name = "lvwAvailBatch";
      this.lvwAvailBatch.Sorting = System.Windows.Forms.SortOrder.Ascending;
      this.lvwAvailBatch.UseCompatibleStateImageBehavior = false;
      this.lvwAvailBatch.View = System.Windows.Forms.View.Details;
      this.lvwAvailBatch.SelectedIndexChanged += new System.EventHandler(this.lvwAvailBatch_SelectedIndexChanged);
      this.lvwAvailBatch.Click += new System.EventHandler(this.lvwBatch_Click);
      this.lvwAvailBatch.DoubleClick += new System.EventHandler(this.lvwAvailBatch_DoubleClick);
      this.lvwAvailBatch.Enter += new System.EventHandler(this.lvwAvailBatch_Enter);
      // 
      // columnHeader3
      // 
      resources.ApplyResources(this.columnHeader3, "columnHeader3");
      // 
      // lblAvailBatch
      // 
      resources.ApplyResources(this.lblAvailBatch, "lblAvailBatch");
      this.lblAvailBatch.Name = "lblAvailBatch";
      // 
      // lblBatchDes
      // 
      resources.ApplyResources(this.lblBatchDes, "lblBatchDes");
      this.lblBatchDes.Name = "lblBatchDes";
      // 
      // txtBatchDes
      // 
      resources.ApplyResources(this.txtBatchDes, "txtBatchDes");
      this.txtBatchDes.Name = "txtBatchDes";
      this.txtBatchDes.ReadOnly = true;
      // 
      // cmdRemoveAll
      // 
      resources.ApplyResources(this.cmdRemoveAll, "cmdRemoveAll");
      this.cmdRemoveAll.Name = "cmdRemoveAll";
      this.cmdRemoveAll.Click += new System.EventHandler(this.cmdRemoveAll_Click);
      // 
      // cmdRemoveBatch
      // 
      resources.ApplyResources(this.cmdRemoveBatch, "cmdRemoveBatch");
      this.cmdRemoveBatch.Name = "cmdRemoveBatch";
      this.cmdRemoveBatch.Click += new System.EventHandler(this.cmdRemoveBatch_Click);
      // 
      // cmdAddAll
      // 
      resources.ApplyResources(this.cmdAddAll, "cmdAddAll");
      this.cmdAddAll.Name = "cmdAddAll";
      this.cmdAddAll.Click += new System.EventHandler(this.cmdAddAll_Click);
      // 
      // cmdAddBatch
      // 
      resources.ApplyResources(this.cmdAddBatch, "cmdAddBatch");
      this.cmdAddBatch.Name = "cmdAddBatch";
      this.cmdAddBatch.Click += new System.EventHandler(this.cmdAddBatch_Click);
      // 
      // lblAssignedBatch
      // 
      resources.ApplyResources(this.lblAssignedBatch, "lblAssignedBatch");
      this.lblAssignedBatch.Name = "lblAssignedBatch";
      // 
      // lvwAssignedBatch
      // 
      resources.ApplyResources(this.lvwAssignedBatch, "lvwAssignedBatch");
      this.lvwAssignedBatch.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.clmBatchClassName,
            this.clmOverridenModule});
      this.lvwAssignedBatch.FullRowSelect = true;
      this.lvwAssignedBatch.HideSelection = false;
      this.lvwAssignedBatch.Name = "lvwAssignedBatch";
      this.lvwAssignedBatch.Sorting = System.Windows.Forms.SortOrder.Ascending;
      this.lvwAssignedBatch.UseCompatibleStateImageBehavior = false;
      this.lvwAssignedBatch.View = System.Windows.Forms.View.Details;
      this.lvwAssignedBatch.SelectedIndexChanged += new System.EventHandler(this.lvwAssignedBatch_SelectedIndexChanged);
      this.lvwAssignedBatch.Click += new System.EventHandler(this.lvwBatch_Click);
      this.lvwAssignedBatch.DoubleClick += new System.EventHandler(this.lvwAssignedBatch_DoubleClick);
      this.lvwAssignedBatch.Enter += new System.EventHandler(this.lvwAssignedBatch_Enter);
      // 
      // clmBatchClassName
      // 
      resources.ApplyResources(this.clmBatchClassName, "clmBatchClassName");
      // 
      // clmOverridenModule
      // 
      resources.ApplyResources(this.clmOverridenModule, "clmOverridenModule");
      // 
      // cmdOverride
      // 
      resources.ApplyResources(this.cmdOverride, "cmdOverride");
      this.cmdOverride.Name = "cmdOverride";
      this.cmdOverride.Click += new System.EventHandler(this.cmdOverride_Click);
      // 
      // tabStationLicensing
      // 
      this.tabStationLicensing.Controls.Add(this.cmdRemoveLicense);
      this.tabStationLicensing.Controls.Add(this.cmdAddLicense);
      this.tabStationLicensing.Controls.Add(this.cmdRefresh);
      this.tabStationLicensing.Controls.Add(this.lvwAssignedFeatureLicense);
      this.tabStationLicensing.Controls.Add(this.lvwAvailFeatureLicense);
      this.tabStationLicensing.Controls.Add(this.lblAssignedLicense);
      this.tabStationLicensing.Controls.Add(this.lblAvailLicense);
      this.tabStationLicensing.Controls.Add(this.lblAdvisory);
      resources.ApplyResources(this.tabStationLicensing, "tabStationLicensing");
      this.tabStationLicensing.Name = "tabStationLicensing";
      this.tabStationLicensing.UseVisualStyleBackColor = true;
      // 
      // cmdRemoveLicense
      // 
      resources.ApplyResources(this.cmdRemoveLicense, "cmdRemoveLicense");
      this.cmdRemoveLicense.Name = "cmdRemoveLicense";
      this.cmdRemoveLicense.Click += new System.EventHandler(this.cmdRemoveLicense_Click);
      // 
      // cmdAddLicense
      // 
      resources.ApplyResources(this.cmdAddLicense, "cmdAddLicense");
      this.cmdAddLicense.Name = "cmdAddLicense";
      this.cmdAddLicense.Click += new System.EventHandler(this.cmdAddLicense_Click);
      // 
      // cmdRefresh
      // 
      resources.ApplyResources(this.cmdRefresh, "cmdRefresh");
      this.cmdRefresh.Name = "cmdRefresh";
      this.cmdRefresh.Click += new System.EventHandler(this.cmdRefresh_Click);
      // 
      // lvwAssignedFeatureLicense
      // 
      resources.ApplyResources(this.lvwAssignedFeatureLicense, "lvwAssignedFeatureLicense");
      this.lvwAssignedFeatureLicense.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.clmAssignedLicense,
            this.clmCount});
      this.lvwAssignedFeatureLicense.FullRowSelect = true;
      this.lvwAssignedFeatureLicense.HideSelection = false;
      this.lvwAssignedFeatureLicense.MultiSelect = false;
      this.lvwAssignedFeatureLicense.Name = "lvwAssignedFeatureLicense";
      this.lvwAssignedFeatureLicense.Sorting = System.Windows.Forms.SortOrder.Ascending;
      this.lvwAssignedFeatureLicense.UseCompatibleStateImageBehavior = false;
      this.lvwAssignedFeatureLicense.View = System.Windows.Forms.View.Details;
      this.lvwAssignedFeatureLicense.SelectedIndexChanged += new System.EventHandler(this.lvwAssignedLicense_SelectedIndexChanged);
      this.lvwAssignedFeatureLicense.DoubleClick += new System.EventHandler(this.lvwAssignedLicense_DoubleClick);
      this.lvwAssignedFeatureLicense.Enter += new System.EventHandler(this.lvwAssignedLicense_Enter);
      // 
      // clmAssignedLicense
      // 
      resources.ApplyResources(this.clmAssignedLicense, "clmAssignedLicense");
      // 
      // clmCount
      // 
      resources.ApplyResources(this.clmCount, "clmCount");
      // 
      // lvwAvailFeatureLicense
      // 
      resources.ApplyResources(this.lvwAvailFeatureLicense, "lvwAvailFeatureLicense");
      this.lvwAvailFeatureLicense.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.clmAvailLicense,
            this.clmAvailable,
            this.clmMax});
      this.lvwAvailFeatureLicense.FullRowSelect = true;
      this.lvwAvailFeatureLicense.HideSelection = false;
      this.lvwAvailFeatureLicense.MultiSelect = false;
      this.lvwAvailFeatureLicense.Name = "lvwAvailFeatureLicense";
      this.lvwAvailFeatureLicense.Sorting = System.Windows.Forms.SortOrder.Ascending;
      this.lvwAvailFeatureLicense.UseCompatibleStateImageBehavior = false;
      this.lvwAvailFeatureLicense.View = System.Windows.Forms.View.Details;
      this.lvwAvailFeatureLicense.SelectedIndexChanged += new System.EventHandler(this.lvwAvailLicense_SelectedIndexChanged);
      this.lvwAvailFeatureLicense.DoubleClick += new System.EventHandler(this.lvwAvailLicense_DoubleClick);
      this.lvwAvailFeatureLicense.Enter += new System.EventHandler(this.lvwAvailLicense_Enter);
      // 
      // clmAvailLicense
      // 
      resources.ApplyResources(this.clmAvailLicense, "clmAvailLicense");
      // 
      // clmAvailable
      // 
      resources.ApplyResources(this.clmAvailable, "clmAvailable");
      // 
      // clmMax
      // 
      resources.ApplyResources(this.clmMax, "clmMax");
      // 
      // lblAssignedLicense
      // 
      resources.ApplyResources(this.lblAssignedLicense, "lblAssignedLicense");
      this.lblAssignedLicense.Name = "lblAssignedLicense";
      // 
      // lblAvailLicense
      // 
      resources.ApplyResources(this.lblAvailLicense, "lblAvailLicense");
      this.lblAvailLicense.Name = "lblAvailLicense";
      // 
      // lblAdvisory
      // 
      resources.ApplyResources(this.lblAdvisory, "lblAdvisory");
      this.lblAdvisory.Name = "lblAdvisory";
      // 
      // tabVolumeLicensing
      // 
      this.tabVolumeLicensing.Controls.Add(this.cmdRefreshAvailableLicense);
      this.tabVolumeLicensing.Controls.Add(this.lblLicenseLimits);
      this.tabVolumeLicensing.Controls.Add(this.lblAvialableLicenses);
      this.tabVolumeLicensing.Controls.Add(this.txtCell);
      this.tabVolumeLicensing.Controls.Add(this.lvwAppliedLimits);
      this.tabVolumeLicensing.Controls.Add(this.lvwAvailVolumeLicense);
      resources.ApplyResources(this.tabVolumeLicensing, "tabVolumeLicensing");
      this.tabVolumeLicensing.Name = "tabVolumeLicensing";
      this.tabVolumeLicensing.UseVisualStyleBackColor = true;
      // 
      // cmdRefreshAvailableLicense
      // 
      resources.ApplyResources(this.cmdRefreshAvailableLicense, "cmdRefreshAvailableLicense");
      this.cmdRefreshAvailableLicense.Name = "cmdRefreshAvailableLicense";
      this.cmdRefreshAvailableLicense.Click += new System.EventHandler(this.cmdRefreshAvailableLicense_Click);
      // 
      // lblLicenseLimits
      // 
      resources.ApplyResources(this.lblLicenseLimits, "lblLicenseLimits");
      this.lblLicenseLimits.Name = "lblLicenseLimits";
      // 
      // lblAvialableLicenses
      // 
      resources.ApplyResources(this.lblAvialableLicenses, "lblAvialableLicenses");
      this.lblAvialableLicenses.Name = "lblAvialableLicenses";
      // 
      // txtCell
      // 
      this.txtCell.AcceptsReturn = true;
      this.txtCell.AcceptsTab = true;
      this.txtCell.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      resources.ApplyResources(this.txtCell, "txtCell");
      this.txtCell.Name = "txtCell";
      this.txtCell.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtCell_KeyPress);
      this.txtCell.Leave += new System.EventHandler(this.txtCell_Leave);
      // 
      // lvwAppliedLimits
      // 
      resources.ApplyResources(this.lvwAppliedLimits, "lvwAppliedLimits");
      this.lvwAppliedLimits.AccessibleRole = System.Windows.Forms.AccessibleRole.List;
      this.lvwAppliedLimits.CheckBoxes = true;
      this.lvwAppliedLimits.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colAppliedLimitsName,
            this.colAppliedLimitsPeriod,
            this.colAppliedLimitsPeriodLimit,
            this.colAppliedLimitsOTU});
      this.lvwAppliedLimits.FullRowSelect = true;
      this.lvwAppliedLimits.GridLines = true;
      this.lvwAppliedLimits.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
      this.lvwAppliedLimits.HideSelection = false;
      this.lvwAppliedLimits.MultiSelect = false;
      this.lvwAppliedLimits.Name = "lvwAppliedLimits";
      this.lvwAppliedLimits.Sorting = System.Windows.Forms.SortOrder.Ascending;
      this.lvwAppliedLimits.UseCompatibleStateImageBehavior = false;
      this.lvwAppliedLimits.View = System.Windows.Forms.View.Details;
      this.lvwAppliedLimits.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.lvwAppliedLimits_ItemChecked);
      this.lvwAppliedLimits.Click += new System.EventHandler(this.lvwAppliedLimits_Click);
      // 
      // colAppliedLimitsName
      // 
      resources.ApplyResources(this.colAppliedLimitsName, "colAppliedLimitsName");
      // 
      // colAppliedLimitsPeriod
      // 
      resources.ApplyResources(this.colAppliedLimitsPeriod, "colAppliedLimitsPeriod");
      // 
      // colAppliedLimitsPeriodLimit
      // 
      resources.ApplyResources(this.colAppliedLimitsPeriodLimit, "colAppliedLimitsPeriodLimit");
      // 
      // colAppliedLimitsOTU
      // 
      resources.ApplyResources(this.colAppliedLimitsOTU, "colAppliedLimitsOTU");
      // 
      // lvwAvailVolumeLicense
      // 
      resources.ApplyResources(this.lvwAvailVolumeLicense, "lvwAvailVolumeLicense");
      this.lvwAvailVolumeLicense.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colAvailableName,
            this.colAvailablePeriod,
            this.colAvailableRemaining,
            this.colAvailableFullCount,
            this.colAvailableRemainingOTU,
            this.colAvailableFullCountOTU});
      this.lvwAvailVolumeLicense.FullRowSelect = true;
      this.lvwAvailVolumeLicense.GridLines = true;
      this.lvwAvailVolumeLicense.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
      this.lvwAvailVolumeLicense.HideSelection = false;
      this.lvwAvailVolumeLicense.MultiSelect = false;
      this.lvwAvailVolumeLicense.Name = "lvwAvailVolumeLicense";
      this.lvwAvailVolumeLicense.Sorting = System.Windows.Forms.SortOrder.Ascending;
      this.lvwAvailVolumeLicense.UseCompatibleStateImageBehavior = false;
      this.lvwAvailVolumeLicense.View = System.Windows.Forms.View.Details;
      // 
      // colAvailableName
      // 
      resources.ApplyResources(this.colAvailableName, "colAvailableName");
      // 
      // colAvailablePeriod
      // 
      resources.ApplyResources(this.colAvailablePeriod, "colAvailablePeriod");
      // 
      // colAvailableRemaining
      // 
      resources.ApplyResources(this.colAvailableRemaining, "colAvailableRemaining");
      // 
      // colAvailableFullCount
      // 
      resources.ApplyResources(this.colAvailableFullCount, "colAvailableFullCount");
      // 
      // colAvailableRemainingOTU
      // 
      resources.ApplyResources(this.colAvailableRemainingOTU, "colAvailableRemainingOTU");
      // 
      // colAvailableFullCountOTU
      // 
      resources.ApplyResources(this.colAvailableFullCountOTU, "colAvailableFullCountOTU");
      // 
      // tabPolling
      // 
      this.tabPolling.Controls.Add(this.grbBatchSetting);
      this.tabPolling.Controls.Add(this.grpPollingSetting);
      this.tabPolling.Controls.Add(this.grbConnectionFails);
      this.tabPolling.Controls.Add(this.grpPollingControl);
      resources.ApplyResources(this.tabPolling, "tabPolling");
      this.tabPolling.Name = "tabPolling";
      this.tabPolling.UseVisualStyleBackColor = true;
      // 
      // grbBatchSetting
      // 
      resources.ApplyResources(this.grbBatchSetting, "grbBatchSetting");
      this.grbBatchSetting.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
      this.grbBatchSetting.Controls.Add(this.updCheckEvery);
      this.grbBatchSetting.Controls.Add(this.cboTimeType4);
      this.grbBatchSetting.Controls.Add(this.lblCheckEvery);
      this.grbBatchSetting.Name = "grbBatchSetting";
      this.grbBatchSetting.TabStop = false;
      // 
      // updCheckEvery
      // 
      resources.ApplyResources(this.updCheckEvery, "updCheckEvery");
      this.updCheckEvery.AccessibleRole = System.Windows.Forms.AccessibleRole.List;
      this.updCheckEvery.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
      this.updCheckEvery.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.updCheckEvery.Name = "updCheckEvery";
      this.updCheckEvery.NumericOnly = true;
      this.updCheckEvery.Value = new decimal(new int[] {
            5,
            0,
            0,
            0});
      this.updCheckEvery.ValueChanged += new System.EventHandler(this.updCheckEvery_ValueChanged);
      this.updCheckEvery.Click += new System.EventHandler(this.updCheckEvery_Enter);
      this.updCheckEvery.DoubleClick += new System.EventHandler(this.updCheckEvery_Enter);
      this.updCheckEvery.Enter += new System.EventHandler(this.updCheckEvery_Enter);
      this.updCheckEvery.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlUpDown_KeyPress);
      // 
      // cboTimeType4
      // 
      resources.ApplyResources(this.cboTimeType4, "cboTimeType4");
      this.cboTimeType4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboTimeType4.Name = "cboTimeType4";
      this.cboTimeType4.SelectedIndexChanged += new System.EventHandler(this.cboTimeType4_SelectedIndexChanged);
      // 
      // lblCheckEvery
      // 
      resources.ApplyResources(this.lblCheckEvery, "lblCheckEvery");
      this.lblCheckEvery.Name = "lblCheckEvery";
      // 
      // grpPollingSetting
      // 
      resources.ApplyResources(this.grpPollingSetting, "grpPollingSetting");
      this.grpPollingSetting.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
      this.grpPollingSetting.Controls.Add(this.lblStartTime);
      this.grpPollingSetting.Controls.Add(this.ctlStartTime);
      this.grpPollingSetting.Controls.Add(this.updPollEvery);
      this.grpPollingSetting.Controls.Add(this.lblStartDate);
      this.grpPollingSetting.Controls.Add(this.ctlStartDate);
      this.grpPollingSetting.Controls.Add(this.cboTimeType1);
      this.grpPollingSetting.Controls.Add(this.optPollEvery);
      this.grpPollingSetting.Controls.Add(this.optNeverPoll);
      this.grpPollingSetting.Name = "grpPollingSetting";
      this.grpPollingSetting.TabStop = false;
      // 
      // lblStartTime
      // 
      resources.ApplyResources(this.lblStartTime, "lblStartTime");
      this.lblStartTime.Name = "lblStartTime";
      // 
      // ctlStartTime
      // 
      resources.ApplyResources(this.ctlStartTime, "ctlStartTime");
      this.ctlStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
      this.ctlStartTime.Name = "ctlStartTime";
      this.ctlStartTime.ShowUpDown = true;
      this.ctlStartTime.ValueChanged += new System.EventHandler(this.ctlStartTime_ValueChanged);
      // 
      // updPollEvery
      // 
      resources.ApplyResources(this.updPollEvery, "updPollEvery");
      this.updPollEvery.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
      this.updPollEvery.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.updPollEvery.Name = "updPollEvery";
      this.updPollEvery.NumericOnly = true;
      this.updPollEvery.Value = new decimal(new int[] {
            24,
            0,
            0,
            0});
      this.updPollEvery.ValueChanged += new System.EventHandler(this.updPollEvery_ValueChanged);
      this.updPollEvery.Click += new System.EventHandler(this.updPollEvery_Enter);
      this.updPollEvery.DoubleClick += new System.EventHandler(this.updPollEvery_Enter);
      this.updPollEvery.Enter += new System.EventHandler(this.updPollEvery_Enter);
      this.updPollEvery.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlUpDown_KeyPress);
      // 
      // lblStartDate
      // 
      resources.ApplyResources(this.lblStartDate, "lblStartDate");
      this.lblStartDate.Name = "lblStartDate";
      // 
      // ctlStartDate
      // 
      resources.ApplyResources(this.ctlStartDate, "ctlStartDate");
      this.ctlStartDate.Name = "ctlStartDate";
      this.ctlStartDate.ValueChanged += new System.EventHandler(this.ctlStartDate_ValueChanged);
      // 
      // cboTimeType1
      // 
      resources.ApplyResources(this.cboTimeType1, "cboTimeType1");
      this.cboTimeType1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboTimeType1.Name = "cboTimeType1";
      this.cboTimeType1.SelectedIndexChanged += new System.EventHandler(this.cboTimeType1_SelectedIndexChanged);
      // 
      // optPollEvery
      // 
      this.optPollEvery.Checked = true;
      resources.ApplyResources(this.optPollEvery, "optPollEvery");
      this.optPollEvery.Name = "optPollEvery";
      this.optPollEvery.TabStop = true;
      this.optPollEvery.CheckedChanged += new System.EventHandler(this.optPollEvery_CheckedChanged);
      // 
      // optNeverPoll
      // 
      resources.ApplyResources(this.optNeverPoll, "optNeverPoll");
      this.optNeverPoll.Name = "optNeverPoll";
      this.optNeverPoll.CheckedChanged += new System.EventHandler(this.optNeverPoll_CheckedChanged);
      // 
      // grbConnectionFails
      // 
      resources.ApplyResources(this.grbConnectionFails, "grbConnectionFails");
      this.grbConnectionFails.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
      this.grbConnectionFails.Controls.Add(this.updRetryEvery);
      this.grbConnectionFails.Controls.Add(this.updUpto);
      this.grbConnectionFails.Controls.Add(this.cboTimeType3);
      this.grbConnectionFails.Controls.Add(this.cboTimeType2);
      this.grbConnectionFails.Controls.Add(this.lblUpto);
      this.grbConnectionFails.Controls.Add(this.optNeverRetry);
      this.grbConnectionFails.Controls.Add(this.optTryEvery);
      this.grbConnectionFails.Name = "grbConnectionFails";
      this.grbConnectionFails.TabStop = false;
      // 
      // updRetryEvery
      // 
      resources.ApplyResources(this.updRetryEvery, "updRetryEvery");
      this.updRetryEvery.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
      this.updRetryEvery.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.updRetryEvery.Name = "updRetryEvery";
      this.updRetryEvery.NumericOnly = true;
      this.updRetryEvery.Value = new decimal(new int[] {
            5,
            0,
            0,
            0});
      this.updRetryEvery.ValueChanged += new System.EventHandler(this.updRetryEvery_ValueChanged);
      this.updRetryEvery.Click += new System.EventHandler(this.updRetryEvery_Enter);
      this.updRetryEvery.DoubleClick += new System.EventHandler(this.updRetryEvery_Enter);
      this.updRetryEvery.Enter += new System.EventHandler(this.updRetryEvery_Enter);
      this.updRetryEvery.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlUpDown_KeyPress);
      // 
      // updUpto
      // 
      resources.ApplyResources(this.updUpto, "updUpto");
      this.updUpto.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
      this.updUpto.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.updUpto.Name = "updUpto";
      this.updUpto.NumericOnly = true;
      this.updUpto.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
      this.updUpto.ValueChanged += new System.EventHandler(this.updUpto_ValueChanged);
      this.updUpto.Click += new System.EventHandler(this.updUpto_Enter);
      this.updUpto.DoubleClick += new System.EventHandler(this.updUpto_Enter);
      this.updUpto.Enter += new System.EventHandler(this.updUpto_Enter);
      this.updUpto.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlUpDown_KeyPress);
      // 
      // cboTimeType3
      // 
      resources.ApplyResources(this.cboTimeType3, "cboTimeType3");
      this.cboTimeType3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboTimeType3.Name = "cboTimeType3";
      this.cboTimeType3.SelectedIndexChanged += new System.EventHandler(this.cboTimeType3_SelectedIndexChanged);
      // 
      // cboTimeType2
      // 
      resources.ApplyResources(this.cboTimeType2, "cboTimeType2");
      this.cboTimeType2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboTimeType2.Name = "cboTimeType2";
      this.cboTimeType2.SelectedIndexChanged += new System.EventHandler(this.cboTimeType2_SelectedIndexChanged);
      // 
      // lblUpto
      // 
      resources.ApplyResources(this.lblUpto, "lblUpto");
      this.lblUpto.Name = "lblUpto";
      // 
      // optNeverRetry
      // 
      resources.ApplyResources(this.optNeverRetry, "optNeverRetry");
      this.optNeverRetry.Name = "optNeverRetry";
      this.optNeverRetry.CheckedChanged += new System.EventHandler(this.optNeverRetry_CheckedChanged);
      // 
      // optTryEvery
      // 
      this.optTryEvery.Checked = true;
      resources.ApplyResources(this.optTryEvery, "optTryEvery");
      this.optTryEvery.Name = "optTryEvery";
      this.optTryEvery.TabStop = true;
      this.optTryEvery.CheckedChanged += new System.EventHandler(this.optTryEvery_CheckedChanged);
      // 
      // grpPollingControl
      // 
      resources.ApplyResources(this.grpPollingControl, "grpPollingControl");
      this.grpPollingControl.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
      this.grpPollingControl.Controls.Add(this.optRemote);
      this.grpPollingControl.Controls.Add(this.optCentral);
      this.grpPollingControl.Name = "grpPollingControl";
      this.grpPollingControl.TabStop = false;
      // 
      // optRemote
      // 
      resources.ApplyResources(this.optRemote, "optRemote");
      this.optRemote.Name = "optRemote";
      this.optRemote.CheckedChanged += new System.EventHandler(this.optRemote_CheckedChanged);
      // 
      // optCentral
      // 
      resources.ApplyResources(this.optCentral, "optCentral");
      this.optCentral.Checked = true;
      this.optCentral.Name = "optCentral";
      this.optCentral.TabStop = true;
      this.optCentral.CheckedChanged += new System.EventHandler(this.optCentral_CheckedChanged);
      // 
      // tabBusinessContinuity
      // 
      this.tabBusinessContinuity.Controls.Add(this.groupBox1);
      resources.ApplyResources(this.tabBusinessContinuity, "tabBusinessContinuity");
      this.tabBusinessContinuity.Name = "tabBusinessContinuity";
      this.tabBusinessContinuity.UseVisualStyleBackColor = true;
      // 
      // groupBox1
      // 
      resources.ApplyResources(this.groupBox1, "groupBox1");
      this.groupBox1.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
      this.groupBox1.Controls.Add(this.cmdAssignedCentralSiteDown);
      this.groupBox1.Controls.Add(this.cmdAssignedCentralSiteUp);
      this.groupBox1.Controls.Add(this.cmdRemoveAssignedCentralSite);
      this.groupBox1.Controls.Add(this.cmdAddAssignedCentralSite);
      this.groupBox1.Controls.Add(this.lvwAssignedCentralSites);
      this.groupBox1.Controls.Add(this.label1);
      this.groupBox1.Controls.Add(this.lvwAvailableCentralSites);
      this.groupBox1.Controls.Add(this.lblAvailableCentralSites);
      this.groupBox1.Controls.Add(this.rdButtonPriority);
      this.groupBox1.Controls.Add(this.rdButtonAuto);
      this.groupBox1.Name = "groupBox1";
      this.groupBox1.TabStop = false;
      // 
      // cmdAssignedCentralSiteDown
      // 
      this.cmdAssignedCentralSiteDown.BackColor = System.Drawing.SystemColors.Control;
      resources.ApplyResources(this.cmdAssignedCentralSiteDown, "cmdAssignedCentralSiteDown");
      this.cmdAssignedCentralSiteDown.Name = "cmdAssignedCentralSiteDown";
      this.cmdAssignedCentralSiteDown.UseVisualStyleBackColor = true;
      this.cmdAssignedCentralSiteDown.Click += new System.EventHandler(this.cmdAssignedCentralSiteDown_Click);
      // 
      // cmdAssignedCentralSiteUp
      // 
      this.cmdAssignedCentralSiteUp.BackColor = System.Drawing.SystemColors.Control;
      resources.ApplyResources(this.cmdAssignedCentralSiteUp, "cmdAssignedCentralSiteUp");
      this.cmdAssignedCentralSiteUp.ForeColor = System.Drawing.SystemColors.ControlText;
      this.cmdAssignedCentralSiteUp.Name = "cmdAssignedCentralSiteUp";
      this.cmdAssignedCentralSiteUp.UseVisualStyleBackColor = true;
      this.cmdAssignedCentralSiteUp.Click += new System.EventHandler(this.cmdAssignedCentralSiteUp_Click);
      // 
      // cmdRemoveAssignedCentralSite
      // 
      resources.ApplyResources(this.cmdRemoveAssignedCentralSite, "cmdRemoveAssignedCentralSite");
      this.cmdRemoveAssignedCentralSite.Name = "cmdRemoveAssignedCentralSite";
      this.cmdRemoveAssignedCentralSite.Click += new System.EventHandler(this.cmdRemoveAssignedCentralSite_Click);
      // 
      // cmdAddAssignedCentralSite
      // 
      resources.ApplyResources(this.cmdAddAssignedCentralSite, "cmdAddAssignedCentralSite");
      this.cmdAddAssignedCentralSite.Name = "cmdAddAssignedCentralSite";
      this.cmdAddAssignedCentralSite.Click += new System.EventHandler(this.cmdAddAssignedCentralSite_Click);
      // 
      // lvwAssignedCentralSites
      // 
      resources.ApplyResources(this.lvwAssignedCentralSites, "lvwAssignedCentralSites");
      this.lvwAssignedCentralSites.AllowColumnReorder = true;
      this.lvwAssignedCentralSites.AllowDrop = true;
      this.lvwAssignedCentralSites.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader2,
            this.columnHeader4});
      this.lvwAssignedCentralSites.FullRowSelect = true;
      this.lvwAssignedCentralSites.HideSelection = false;
      this.lvwAssignedCentralSites.MultiSelect = false;
      this.lvwAssignedCentralSites.Name = "lvwAssignedCentralSites";
      this.lvwAssignedCentralSites.UseCompatibleStateImageBehavior = false;
      this.lvwAssignedCentralSites.View = System.Windows.Forms.View.Details;
      this.lvwAssignedCentralSites.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lvwAssignedCentralSites_ItemDrag);
      this.lvwAssignedCentralSites.SelectedIndexChanged += new System.EventHandler(this.lvwAssignedCentralSites_SelectedIndexChanged);
      this.lvwAssignedCentralSites.DragDrop += new System.Windows.Forms.DragEventHandler(this.lvwAssignedCentralSites_DragDrop);
      this.lvwAssignedCentralSites.DragEnter += new System.Windows.Forms.DragEventHandler(this.lvwAssignedCentralSites_DragEnter);
      this.lvwAssignedCentralSites.DoubleClick += new System.EventHandler(this.lvwAssignedCentralSites_DoubleClick);
      // 
      // columnHeader2
      // 
      resources.ApplyResources(this.columnHeader2, "columnHeader2");
      // 
      // columnHeader4
      // 
      resources.ApplyResources(this.columnHeader4, "columnHeader4");
      // 
      // label1
      // 
      resources.ApplyResources(this.label1, "label1");
      this.label1.Name = "label1";
      // 
      // lvwAvailableCentralSites
      // 
      resources.ApplyResources(this.lvwAvailableCentralSites, "lvwAvailableCentralSites");
      this.lvwAvailableCentralSites.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
      this.lvwAvailableCentralSites.FullRowSelect = true;
      this.lvwAvailableCentralSites.HideSelection = false;
      this.lvwAvailableCentralSites.MultiSelect = false;
      this.lvwAvailableCentralSites.Name = "lvwAvailableCentralSites";
      this.lvwAvailableCentralSites.Sorting = System.Windows.Forms.SortOrder.Ascending;
      this.lvwAvailableCentralSites.UseCompatibleStateImageBehavior = false;
      this.lvwAvailableCentralSites.View = System.Windows.Forms.View.Details;
      this.lvwAvailableCentralSites.SelectedIndexChanged += new System.EventHandler(this.lvwAvailableCentralSites_SelectedIndexChanged);
      this.lvwAvailableCentralSites.DoubleClick += new System.EventHandler(this.lvwAvailableCentralSites_DoubleClick);
      // 
      // columnHeader1
      // 
      resources.ApplyResources(this.columnHeader1, "columnHeader1");
      // 
      // lblAvailableCentralSites
      // 
      resources.ApplyResources(this.lblAvailableCentralSites, "lblAvailableCentralSites");
      this.lblAvailableCentralSites.Name = "lblAvailableCentralSites";
      // 
      // rdButtonPriority
      // 
      resources.ApplyResources(this.rdButtonPriority, "rdButtonPriority");
      this.rdButtonPriority.Checked = true;
      this.rdButtonPriority.Name = "rdButtonPriority";
      this.rdButtonPriority.TabStop = true;
      this.rdButtonPriority.CheckedChanged += new System.EventHandler(this.rdButtonPriority_CheckedChanged);
      // 
      // rdButtonAuto
      // 
      resources.ApplyResources(this.rdButtonAuto, "rdButtonAuto");
      this.rdButtonAuto.Name = "rdButtonAuto";
      this.rdButtonAuto.CheckedChanged += new System.EventHandler(this.rdButtonAuto_CheckedChanged);
      // 
      // cmdHelp
      // 
      resources.ApplyResources(this.cmdHelp, "cmdHelp");
      this.cmdHelp.Name = "cmdHelp";
      this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
      // 
      // cmdDelete
      // 
      resources.ApplyResources(this.cmdDelete, "cmdDelete");
      this.cmdDelete.Name = "cmdDelete";
      this.cmdDelete.Click += new System.EventHandler(this.cmdDelete_Click);
      // 
      // cmdSaveAs
      // 
      resources.ApplyResources(this.cmdSaveAs, "cmdSaveAs");
      this.cmdSaveAs.Name = "cmdSaveAs";
      this.cmdSaveAs.Click += new System.EventHandler(this.cmdSaveAs_Click);
      // 
      // cmdSave
      // 
      resources.ApplyResources(this.cmdSave, "cmdSave");
      this.cmdSave.Name = "cmdSave";
      this.cmdSave.Click += new System.EventHandler(this.cmdSave_Click);
      // 
      // lblProfileName
      // 
      resources.ApplyResources(this.lblProfileName, "lblProfileName");
      this.lblProfileName.Name = "lblProfileName";
      // 
      // cboProfileName
      // 
      this.cboProfileName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      resources.ApplyResources(this.cboProfileName, "cboProfileName");
      this.cboProfileName.Name = "cboProfileName";
      this.cboProfileName.Sorted = true;
      this.cboProfileName.SelectedIndexChanged += new System.EventHandler(this.cboProfileName_SelectedIndexChanged);
      // 
      // cmdClose
      // 
      this.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      resources.ApplyResources(this.cmdClose, "cmdClose");
      this.cmdClose.Name = "cmdClose";
      this.cmdClose.Click += new System.EventHandler(this.cmdClose_Click);
      // 
      // ACISProfileForm
      // 
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.cmdClose);
      this.Controls.Add(this.cmdHelp);
      this.Controls.Add(this.cmdDelete);
      this.Controls.Add(this.cmdSaveAs);
      this.Controls.Add(this.cmdSave);
      this.Controls.Add(this.lblProfileName);
      this.Controls.Add(this.cboProfileName);
      this.Controls.Add(this.tabProperties);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "ACISProfileForm";
      this.ShowInTaskbar = false;
      this.Closing += new System.ComponentModel.CancelEventHandler(this.ACISProfileForm_Closing);
      this.Load += new System.EventHandler(this.ACISProfileForm_Load);
      this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ACISProfileForm_HelpRequested);
      this.tabProperties.ResumeLayout(false);
      this.tabModules.ResumeLayout(false);
      this.tabModules.PerformLayout();
      this.grpRescanLocation.ResumeLayout(false);
      this.tabBatchClassFiltering.ResumeLayout(false);
      this.tabBatchClassFiltering.PerformLayout();
      this.ctlBatchPanel.ResumeLayout(false);
      this.ctlBatchPanel.PerformLayout();
      this.tabStationLicensing.ResumeLayout(false);
      this.tabStationLicensing.PerformLayout();
      this.tabVolumeLicensing.ResumeLayout(false);
      this.tabVolumeLicensing.PerformLayout();
      this.tabPolling.ResumeLayout(false);
      this.grbBatchSetting.ResumeLayout(false);
      this.grbBatchSetting.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.updCheckEvery)).EndInit();
      this.grpPollingSetting.ResumeLayout(false);
      this.grpPollingSetting.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.updPollEvery)).EndInit();
      this.grbConnectionFails.ResumeLayout(false);
      this.grbConnectionFails.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.updRetryEvery)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.updUpto)).EndInit();
      this.grpPollingControl.ResumeLayout(false);
      this.grpPollingControl.PerformLayout();
      this.tabBusinessContinuity.ResumeLayout(false);
      this.groupBox1.ResumeLayout(false);
      this.groupBox1.PerformLayout();
      this.ResumeLayout(false);

    }
    #endregion

    /////////////////////////
    private void ACISProfileForm_Load(object sender, EventArgs e)
    {
        // Cleared first so that loading the form again does not duplicate the names.
        cboProfileName.Items.Clear();

        // The profile list comes from the manager on each load, so profiles removed elsewhere do
        // not appear.
        ICollection profiles = m_oProfileManager.GetProfiles();

        // With no profiles the method returns before any tab is filled or any entry selected, so
        // m_oCurrentProfile stays unset.
        if (0 == profiles.Count)// A delete operation will remove a profile, so handle the case where there are none
        {
            return;
        }

        // Every profile except the current remote system profile is listed, so that profile cannot
        // be opened for editing here.
        foreach (AcisSiteProfile profile in profiles)
        {
            // filter out the remote profile
            //
            if (profile.SystemProfile != ProfileEnum.SITE_PROFILE_CURRENT_REMOTE)
            {
                cboProfileName.Items.Add( profile.Name );
            }
        }

        // Restores the tab kept in m_nCurrentTab, which is 0 on the first load.
        tabProperties.SelectedIndex = m_nCurrentTab;
        // Blanking these buttons' captions removes their mnemonic shortcuts while their tab is not
        // shown. The captions return from m_oResources when the tab is selected.
        DisableTabBatchClassAccelerator();
        DisableTabStationLicensingAccelerator();

        // Setting SelectedIndex or SelectedItem raises cboProfileName_SelectedIndexChanged, and
        // that handler calls InitStatus to load and show the profile.
        if (m_bInvokeFromMenu)
        {
            cboProfileName.SelectedIndex = 0;
        }
        else
        {
            // In the named-profile path the manager is refreshed before the name is selected, so
            // InitStatus looks the profile up in the refreshed list.
            m_oProfileManager.Refresh();
            cboProfileName.SelectedItem = m_strProfileName;
        }
    }

    /////////////////////////
    private void tabProperties_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        // The switch is on the designer Name of each tab, so renaming a tab page skips its case.
        // RestoreCurrentTab also calls this handler with null arguments, which is allowed because
        // they are never read.
        switch (tabProperties.SelectedTab.Name)
        {
            // The modules tab has no accelerator buttons, so all three tab-specific sets are
            // blanked.
            case "tabModules":
                DisableTabStationLicensingAccelerator();
                DisableTabBatchClassAccelerator();
                DisableTabVolumeLicensingAccelerator();

                m_lHelpID = 61707;
                break;
            
            // Only this tab's add, remove and override buttons get captions (and mnemonics) while
            // it is shown.
            case "tabBatchClassFiltering":
                DisableTabStationLicensingAccelerator();
                DisableTabVolumeLicensingAccelerator();
                EnableTabBatchClassAccelerator();
                    // When nothing is selected, the first available class is selected and its
                    // description shown, so the description box is not empty on entry.
                    if ((this.lvwAvailBatch.Items.Count > 0)
                            && (this.lvwAvailBatch.SelectedItems.Count == 0))
                    {
                        this.lvwAvailBatch.Items[0].Selected=true;
                        // Tags in both batch lists are AcisProfileBatchClass objects set by
                        // FillBatchClassTab and AddBatchClass.
                        this.txtBatchDes.Text =( (AcisProfileBatchClass)  this.lvwAvailBatch.Items[0].Tag).Description;                    
                    }
                    // Focus goes to whichever mode radio is checked, so keyboard users start on
                    // the active choice.
                    if (optAllBatch.Checked)
                    {
                        optAllBatch.Focus();
                    }
                    else
                    {
                        optSelectedBatch.Focus();
                    }

                m_lHelpID = 61709;
                break;
            
            // Each visit reloads the available feature licenses from the server and recounts the
            // licensed sites, so the counts reflect other changes made since the last visit.
            case "tabStationLicensing":
                DisableTabBatchClassAccelerator();
                DisableTabVolumeLicensingAccelerator();
                EnableTabStationLicensingAccelerator();
                    this.RefreshAvailableListView();
                    // When nothing is selected, the first available license is selected so the Add
                    // button can be enabled.
                    if ((lvwAvailFeatureLicense.Items.Count > 0) && (lvwAvailFeatureLicense.SelectedItems.Count == 0))
                    {
                        lvwAvailFeatureLicense.Items[0].Selected = true;
                    }
                    // Focus goes to the tab page that holds the list rather than to the list
                    // itself.
                    lvwAvailFeatureLicense.Parent.Focus();

                m_lHelpID = 61708;
                break;
            
            case "tabVolumeLicensing":
                DisableTabBatchClassAccelerator();
                DisableTabStationLicensingAccelerator();
                EnableTabVolumeLicensingAccelerator();

                // just set the focus for eaily scrolling
                lvwAvailVolumeLicense.Parent.Focus();
                // Only the volume tab's refresh button gets its caption back here.
                m_lHelpID = 61712;
                break;
            
            case "tabPolling":
                DisableTabStationLicensingAccelerator();
                DisableTabBatchClassAccelerator();
                DisableTabVolumeLicensingAccelerator();
                // Focus goes to whichever polling-control radio is checked.
                if (optCentral.Checked)
                {
                    optCentral.Focus();
                }
                else
                {
                    optRemote.Focus();
                }

                m_lHelpID = 61710;
                break;

            // The tab stays visible without the enterprise license. The only effect here is the
            // error message shown each time the tab is selected.
            case "tabBusinessContinuity":
                m_lHelpID = 61717;

                if (m_oProfileManager.HasEnterpriseLicense() == false)
                {
                    ACISGuiUtility.DisplayLicenseError(ACISAdmin.EnterpriseLicenseRequiredForBatchUploadSettings);
                }

                break;
        }
    }
    
    /////////////////////////
    private void cboProfileName_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        // show the confirmation box when the change and save operation come from cboProfileName_SelectedIndexChanged
        if (m_bCancelSaveAs)
        {
            return;
        }

        // Pending edits are either ProfileChanged or a non-zero license delta or volume-limit
        // change. Without any, the method skips straight to loading the newly selected profile.
        if (ProfileChanged || IsLicenseChanged())
        {
            // IDS_4002 is formatted with the name of the profile being left as its only argument.
            string strFormat = m_oRes.GetString("IDS_4002");
            object[] arrArgs = { m_oCurrentProfile.Name };
            string strMsg = String.Format(strFormat, arrArgs);
            DialogResult result = MessageBox.Show(this, strMsg, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                                MessageBoxButtons.YesNoCancel,
                                                MessageBoxIcon.Question);
            switch (result)
            {
                // restore the old selection
                case DialogResult.Cancel:
                    // Cancel keeps the user on the old profile. Writing its name back re-selects
                    // it in the drop-down list, and the raised event returns because of the guard.
                    // The finally block clears the guard even if the write throws.
                    try
                    {
                        m_bCancelSaveAs = true;
                        cboProfileName.Text = m_oCurrentProfile.Name;
                    }
                    finally
                    {
                        m_bCancelSaveAs = false;
                    }
                    return;
                
                // discard the save, load the new profile
                case DialogResult.No:
                    // Discard: the change flags are cleared so nothing is saved, and InitStatus
                    // below loads the newly selected profile. Pending license deltas are cleared
                    // by InitStatus.
                    CancelAllChange();
                    break;

                // save first, load the new profile
                case DialogResult.Yes:
                    // Save first: a validation failure restores the old selection the same way as
                    // Cancel, leaving the edits in place.
                    try
                    {
                        // validation first
                        if (!DoValidation())
                        {
                            try
                            {
                                m_bCancelSaveAs = true;
                                cboProfileName.Text = m_oCurrentProfile.Name;
                            }
                            finally
                            {
                                m_bCancelSaveAs = false;
                            }
                            return;
                        }

                        // The form stays disabled while the save runs, and the finally block
                        // re-enables it on every path.
                        this.Enabled = false;

                        // System site can not be updated, so need to do save as
                        //
                        if (m_oCurrentProfile.SystemProfile != ProfileEnum.SITE_PROFILE_CURRENT_LOCAL)
                        {
                            // the last tab is polling
                            this.UpdatePollingSetting(m_oCurrentProfile.PollingSetting);
                            bool bLicenseChanged = this.UpdateAppliedVolumeLimits(m_oCurrentProfile);
                            bLicenseChanged |= UpdateLicense(m_oCurrentProfile);
                            this.UpdateCurrentProfile(m_oCurrentProfile, bLicenseChanged);

                            // notify the service has been changed
                            m_oProfileManager.BroadcastChangeNotification();
                            // UpdateCurrentProfile has already reloaded the form. Clearing the
                            // flags here keeps the load at the end of this method from seeing
                            // leftover changes.
                            this.CancelAllChange();
                        }
                        else
                        {
                            // only do save as on purpose, should not cancel the batch class tab
                            // when user choose save as from selectedindexchanged
                            if(DialogResult.Cancel == ChooseSave())
                            {
                                SaveCurrentTab();
                                InitStatus();
                                RestoreCurrentTab();
                                return;
                            }
                        }
                    }
                    catch (Exception exc)
                    {
                        // A failed save is reported, and the method returns without loading the
                        // newly selected profile.
                        ACISGuiUtility.HandleException(this, this.Name + ".cboProfileName_SelectedIndexChanged", 5100, exc, false, m_oRes);
                        return;
                    }
                    finally
                    {
                        this.Enabled = true;
                    }
                    break;
         }
      }

        // The tab index is kept before InitStatus because filling the volume tab may select that
        // tab and call SaveCurrentTab itself to show a warning. In that case RestoreCurrentTab
        // keeps the volume tab shown instead of going back.
        SaveCurrentTab();
        InitStatus();
        RestoreCurrentTab();
    }

    /// <summary>
    /// Called before operations that reload the tabs, so RestoreCurrentTab can bring back the same
    /// page.
    /// </summary>
    private void SaveCurrentTab()
    {
        //Keep track of the currently viewed tab so it can be restored after profile change
        m_nCurrentTab = tabProperties.SelectedIndex;
    }

    /// <summary>
    /// Nothing happens when the kept tab is already selected. Otherwise the tab is changed and the
    /// tab handler is run directly to reset the accelerators, focus and help topic.
    /// </summary>
    private void RestoreCurrentTab()
    {
        if (tabProperties.SelectedIndex != m_nCurrentTab)
        {
            tabProperties.SelectedIndex = m_nCurrentTab;
            tabProperties_SelectedIndexChanged(null, null);
        }
    }

    /////////////////////////
    private void cmdSave_Click(object sender, System.EventArgs e)
    {
        // The wait cursor is reset in the finally block of the save.
        Cursor.Current = Cursors.WaitCursor;

        // Validation failures show their own message and focus the failing control.
        if (!DoValidation())
        {
            return;
        }

        this.Enabled = false;

        try
        {
            // the last tab is polling

            if (ValidateProfileLicensing())
            {
                // Same save order as the profile-switch path: polling, volume limits, then feature
                // license deltas, with the two license results ORed.
                this.UpdatePollingSetting(m_oCurrentProfile.PollingSetting);
                bool bLicenseChanged = this.UpdateAppliedVolumeLimits(m_oCurrentProfile);
                bLicenseChanged |= UpdateLicense(m_oCurrentProfile);
                this.UpdateCurrentProfile(m_oCurrentProfile, bLicenseChanged);

                // notify the service has been changed
                m_oProfileManager.BroadcastChangeNotification();
                CancelAllChange();
            }
            else
            {
                // the current profile may have been deleted after the validation. If so we have to go back to the local profile.
                // See AlwaysSTAME1_484 for detail.
                IAcisSiteProfile oProfile = m_oProfileManager.GetSystemProfile( ProfileEnum.SITE_PROFILE_CURRENT_LOCAL );
                // Selecting the local system profile raises cboProfileName_SelectedIndexChanged,
                // which reloads the form on that profile.
                this.cboProfileName.SelectedItem = oProfile.Name;
                m_oProfileManager.BroadcastChangeNotification();
            }
        }
        catch (Exception exc)
        {
            ACISGuiUtility.HandleException(this, this.Name + ".Save", 5100, exc, false, m_oRes);
        }
        finally
        {
            this.Enabled = true;
            Cursor.Current = Cursors.Default;
        }
    }

    /////////////////////////
    private void cmdSaveAs_Click(object sender, System.EventArgs e)
    {
        // The tab is kept first because ChooseSave changes the combo text, and that reloads every
        // tab.
        SaveCurrentTab();

        // The kept tab is restored only after a completed Save As. On Cancel or failed validation
        // the form was not reloaded.
        if (DialogResult.OK == ChooseSave())
        {
            RestoreCurrentTab();
        }
    }

    /////////////////////////
    private DialogResult ChooseSave()
    {
        // the last tab is polling

        if (!DoValidation())
        {
            // None means validation failed. Callers treat only Cancel as the user backing out.
            return DialogResult.None;
        }

        DialogResult result;

        // The dialog is disposed when the block ends, whatever the result.
        using (ACISSaveAsForm dlgSave = new ACISSaveAsForm(m_oProfileManager))
        {
            result = dlgSave.ShowDialog(this);

            if (result == DialogResult.OK)
            {
                string strNewProfile = dlgSave.GetProfileName();

                try
                {
                    this.Enabled= false;

                    AcisSiteProfile oProfile = null;
                    // For a new name, the current profile is copied through the copy constructor
                    // and then renamed.
                    if (dlgSave.IsNew) // new profile
                    {
                        oProfile = new AcisSiteProfile(m_oCurrentProfile);
                        oProfile.Name = strNewProfile;
                    }
                    else              // existing profile
                    {
                        // For an existing name, the stored profile is overwritten in place with
                        // CopyFrom from the current one.
                        oProfile = (AcisSiteProfile)(m_oProfileManager.GetProfileByName(strNewProfile));
                        oProfile.CopyFrom(m_oCurrentProfile);
                    }

                    // The target is marked as an ordinary profile, so a copy of a system profile
                    // can later be saved and deleted like any other.
                    oProfile.SystemProfile = ProfileEnum.SITE_PROFILE_ANY;
                    // UpdateLicense empties m_oLicChangeHash, and UpdateAppliedVolumeLimits resets
                    // m_bLicVolumeChanged. After these calls no pending license change remains.
                    this.UpdatePollingSetting(oProfile.PollingSetting); // the last tab is polling
                    UpdateLicense(oProfile);
                    UpdateAppliedVolumeLimits(oProfile);
                    // A new profile is added to the manager after a refresh and appended to the
                    // combo. An existing one goes through UpdateCurrentProfile with the license
                    // flag forced to true.
                    if (dlgSave.IsNew)
                    {
                        m_oProfileManager.Refresh();
                        m_oProfileManager.AddProfile(oProfile);
                        this.cboProfileName.Items.Add( strNewProfile );
                    }
                    else
                    {
                        this.UpdateCurrentProfile(oProfile,true);
                    }

                    // The flags are cleared before the combo text changes. The
                    // SelectedIndexChanged raised by selecting the new name therefore finds
                    // nothing pending and only reloads the tabs for that profile.
                    m_oProfileManager.BroadcastChangeNotification();
                    CancelAllChange();
                    m_oCurrentProfile = oProfile;
                    cboProfileName.Text = strNewProfile;
                }
                catch (Exception exc)
                {
                    ACISGuiUtility.HandleException(this, this.Name + ".SaveAs", 5100, exc, false, m_oRes);
                }
                finally
                {
                    this.Enabled = true;
                }
            }
        }

        // OK, Cancel or whatever the Save As dialog returned. Exceptions during the copy are
        // reported and do not change this result.
        return result;
    }

    /////////////////////////
    private void cmdDelete_Click(object sender, System.EventArgs e)
    {
        // IDS_4004 asks for confirmation. Any answer except Yes leaves the profile untouched.
        string strMsg = m_oRes.GetString("IDS_4004");
        DialogResult result = MessageBox.Show(this, strMsg, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                                MessageBoxButtons.YesNo,
                                                MessageBoxIcon.Question);
        if(DialogResult.Yes == result)
        {
            // A profile used by at least one remote site with licenses assigned cannot be deleted.
            // IDS_4005 names it.
            if( m_nAssignedSiteCount > 0)
            {
                strMsg = m_oRes.GetString("IDS_4005");
                object[] arrArgs = { m_oCurrentProfile.Name };
                strMsg =  String.Format(strMsg, arrArgs);
                MessageBox.Show(this, strMsg, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Warning );
                return;
            }
            // A failure to remove the profile on the server is reported, but the method still goes
            // on to drop the entry from the combo.
            try
            {
                // delete the profile from the server
                m_oProfileManager.RemoveProfile( m_oCurrentProfile.Name );
            }
            catch (Exception exc)
            {
                ACISGuiUtility.HandleException(this, this.Name + ".Delete", 5100, exc, false, m_oRes);
            }

            // Pending feature license deltas belong to the deleted profile and are thrown away.
            if( (m_oLicChangeHash != null)  && ( m_oLicChangeHash.Count > 0 ))
            {
                m_oLicChangeHash.Clear();
            }
            RemoveSelectedIndex();
        }

    }

    private void RemoveSelectedIndex()
    {
        // The removed entry's index decides which neighbour gets selected next.
        int nSelIndex = cboProfileName.SelectedIndex;

        // delete from the combo control
        cboProfileName.Items.RemoveAt( nSelIndex );

        // Flags are cleared before the new selection, so the SelectedIndexChanged it raises loads
        // the neighbour without prompting. Example: removing index 3 selects index 2. Removing
        // index 0 selects the entry that is now first.
        if (cboProfileName.Items.Count > 0)
        {
            CancelAllChange();
            if (nSelIndex == 0)
            {
                cboProfileName.SelectedIndex = 0;
            }
            else
            {
                cboProfileName.SelectedIndex = nSelIndex - 1;
            }
        }
        else
        {
            // After the last profile goes, no profile is current and nothing is selected.
            m_oCurrentProfile = null;
        }
    }

    /////////////////////////
    private void cmdClose_Click(object sender, System.EventArgs e)
    {
        // While a volume-limit cell is being edited, the click does not call Close.
        if (!m_bEditing)
        {
            Close();
        }
    }

    /////////////////////////
    private void CancelAllChange()
    {
        // Going through the property also refreshes the Save button. The feature license deltas in
        // m_oLicChangeHash are not touched here.
        this.ProfileChanged = false;
        this.m_bLicVolumeChanged = false;
    }

    /////////////////////////
    private void InitStatus()
    {
        // The form is disabled while the tabs are refilled and enabled again at the end.
        this.Enabled = false;

        // update current active profile
        AcisSiteProfile oProfile = (AcisSiteProfile)(m_oProfileManager.GetProfileByName( cboProfileName.Text ));

        // user may delete the existing profile
        // the user must be able to pick another profile - AlwaysSTAME1_880
        if( null == oProfile )
        {
            // remove the profile from the screen
            RemoveSelectedIndex();
            // get another profile
            oProfile = (AcisSiteProfile)(m_oProfileManager.GetProfileByName(cboProfileName.Text));
        }

        // Every tab filler below reads this profile.
        m_oCurrentProfile = oProfile;

        // clear current license changed Hashtable
        m_oLicChangeHash.Clear();

        // get the count of assigned remote site
        ArrayList alSites = (ArrayList)m_oProfileManager.GetAssignedSites( m_oCurrentProfile );
        // Only sites with licenses assigned are counted. This count multiplies every feature
        // license change on the station licensing tab.
        m_nAssignedSiteCount = 0;
        foreach ( IAcisRemoteSiteInfo aRemoteSite in alSites )
        {
            if( aRemoteSite.HasLicensesAssigned )
            {
                 m_nAssignedSiteCount++;
            }
        }

        // Filling order matters: the volume tab reads the server licenses, and the filling steps
        // raise CheckedChanged handlers that set ProfileChanged.
        FillModuleTab();
        FillBatchClassTab();
        FillStationLicensingTab();
        FillVolumeLicensingTab();
        FillPollingTab();
        FillBusinessContinuityTab();
        InitRescanLocationAndRetainImages();

        // no change
        ProfileChanged = false;
        UpdateSaveButton();

        // if the current profile is one of the two system profiles, disable the delete button.
        cmdDelete.Enabled = true;
        // Names are compared without regard to case against the current local and default remote
        // system profiles, and Delete is disabled for both.
        bool bIsSysProfile = ( String.Compare( m_oCurrentProfile.Name, m_oProfileManager.GetSystemProfile( ProfileEnum.SITE_PROFILE_CURRENT_LOCAL ).Name, StringComparison.OrdinalIgnoreCase ) == 0 ||
                               String.Compare( m_oCurrentProfile.Name, m_oProfileManager.GetSystemProfile( ProfileEnum.SITE_PROFILE_DEFAULT_REMOTE ).Name, StringComparison.OrdinalIgnoreCase ) == 0);
        if (bIsSysProfile)
        {
            cmdDelete.Enabled = false;
        }

        this.Enabled = true;
    }

    /////////////////////////
    public string GetCurrentProfile()
    {
        // Name of the profile loaded by the last InitStatus or Save As.
        return m_oCurrentProfile.Name;
    }    

    /////////////////////////
    private void FillModuleTab()
    {
        // Routing edits made in the control come back through ctrlBatchRouting_ContentChanged,
        // which copies them into the profile.
        ctrlBatchRouting.Init( m_oProfileManager, m_oCurrentProfile.ModuleList, false);
    }

    /////////////////////////

    private void optAllBatch_CheckedChanged(object sender, System.EventArgs e)
    {
        // The new mode is written straight into the current profile, and the lists and buttons are
        // greyed out.
        this.DisableBatchTab();
        this.ProfileChanged = true;
        m_oCurrentProfile.AllBatchClasses = true;
    }

    /// <summary>
    /// Getting focus sets the mode again without marking the profile changed.
    /// </summary>
    private void optAllBatch_GotFocus( object sender, System.EventArgs e)
    {
        this.DisableBatchTab();
        m_oCurrentProfile.AllBatchClasses = true;
    }

    /// <summary>
    /// Re-enables both lists and writes the selected-classes mode into the profile.
    /// </summary>
    private void optSelectedBatch_CheckedChanged(object sender, System.EventArgs e)
    {
        this.EnableBatchTab();
        this.ProfileChanged = true;
        m_oCurrentProfile.AllBatchClasses = false;
        // Stale focus marks are cleared so the description box does not show an item from before.
        ClearFocused();
    }

    private void optSelectedBatch_GotFocus(object sender, System.EventArgs e)
    {
        this.EnableBatchTab();
        m_oCurrentProfile.AllBatchClasses = false;
        ClearFocused();
    }

    /// <summary>
    /// Clears the Focused mark on every item in both lists, because GetFocusedItemDescription reads
    /// the focused item, not the selected one.
    /// </summary>
    private void ClearFocused( )
    {
        foreach( ListViewItem lvi in this.lvwAvailBatch.Items ) 
        {
            lvi.Focused = false;
        }
        
        foreach( ListViewItem lvi in this.lvwAssignedBatch.Items ) 
        {
            lvi.Focused = false;
        }
    }

    /// <summary>
    /// The description box and the buttons follow the focused item of whichever list changed.
    /// </summary>
    private void lvwAssignedBatch_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        this.txtBatchDes.Text = GetFocusedItemDescription(this.lvwAssignedBatch );
        UpdateButtons();
    }

    private void lvwAvailBatch_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        this.txtBatchDes.Text = GetFocusedItemDescription( this.lvwAvailBatch );
        UpdateButtons();
    }

    private void FillBatchClassTab()
    {
        // Both lists are rebuilt from scratch for the current profile.
        this.lvwAvailBatch.Items.Clear();
        this.lvwAssignedBatch.Items.Clear();

        // First handle the assigned batches
        foreach (AcisProfileBatchClass oBatchClass in m_oCurrentProfile.BatchClassList)
        {
            // Each assigned row carries the profile's own batch class object as its Tag.
            ListViewItem lviAssignedBatch = new ListViewItem(oBatchClass.BatchClassName);

            lviAssignedBatch.Tag = oBatchClass;

            // IDS_4010 marks a class whose module assignment is overridden. Otherwise the column
            // is blank.
            lviAssignedBatch.SubItems.Add(oBatchClass.IsOverriden() ? m_oRes.GetString("IDS_4010") : string.Empty);

            // An assigned class is shown only if a batch class with the same ID still exists on
            // the server. Entries without a match stay in the profile but are not listed.
            foreach (ACBatchClass oBatchClassinServer in m_oProfileManager.GetACBatchClassList())
            {
                if (oBatchClass.BatchClassID == oBatchClassinServer.BatchClassID)
                {
                    this.lvwAssignedBatch.Items.Add(lviAssignedBatch);
                    break;
                }
            }
        }
        
        // Second, handle the available batches
        foreach(ACBatchClass oBatchClass in m_oProfileManager.GetACBatchClassList() )
        {
            // Server classes the profile does not contain become available rows, each wrapped in a
            // new AcisProfileBatchClass tied to the current profile.
            if( false == m_oCurrentProfile.ContainsBatchClass( oBatchClass.BatchClassID ) )
            {
                AcisProfileBatchClass oProfileBatchClass = new AcisProfileBatchClass(oBatchClass, m_oCurrentProfile);
                ListViewItem lvi = new ListViewItem(oProfileBatchClass.BatchClassName);
                lvi.Tag = oProfileBatchClass;
                this.lvwAvailBatch.Items.Add(lvi);
            }
        }

        // Setting Checked raises the radio handlers, which write the mode back and set
        // ProfileChanged. InitStatus clears that flag afterwards.
        if( m_oCurrentProfile.AllBatchClasses )
        {
            DisableBatchTab();
            this.optAllBatch.Checked = true;
        }
        else 
        {
            EnableBatchTab();
            this.optSelectedBatch.Checked = true;
        }
        UpdateButtons();
    }


    private void cmdAddBatch_Click(object sender, System.EventArgs e)
    {
        ProfileChanged = true;

        // The selection is copied because AddBatchClass clears it and removes items from the list
        // while iterating.
        ArrayList alist = new ArrayList( this.lvwAvailBatch.SelectedItems );
        AddBatchClass( alist );
        
        // After an add the assigned list has at least one row, so Remove All can be enabled.
        this.cmdRemoveAll.Enabled = true;
        // The description box switches to the row just added, which AddBatchClass leaves focused.
        this.txtBatchDes.Text = GetFocusedItemDescription( this.lvwAssignedBatch );

        UpdateButtons();
    }
    
    private void cmdRemoveBatch_Click(object sender, System.EventArgs e)
    {
        ProfileChanged = true;

        // Copied for the same reason as in cmdAddBatch_Click: RemoveBatchClass clears the
        // selection and removes rows.
        ArrayList alist = new ArrayList( this.lvwAssignedBatch.SelectedItems );
        RemoveBatchClass( alist );
        
        // Remove All is disabled once no classes remain assigned.
        if (this.lvwAssignedBatch.Items.Count == 0)
            this.cmdRemoveAll.Enabled = false;

        this.txtBatchDes.Text = GetFocusedItemDescription( this.lvwAvailBatch );

        UpdateButtons();
    }

    private void cmdAddAll_Click(object sender, System.EventArgs e)
    {
        ProfileChanged = true;
        
        // A copy of every available row, so the list can be emptied while iterating.
        ArrayList alist = new ArrayList( this.lvwAvailBatch.Items );
        AddBatchClass( alist );
        
        this.cmdRemoveAll.Enabled = true;

        UpdateButtons();
    }
    
    private void cmdRemoveAll_Click(object sender, System.EventArgs e)
    {
        ProfileChanged = true;
        
        // A copy of every assigned row, so the list can be emptied while iterating.
        ArrayList alist = new ArrayList( this.lvwAssignedBatch.Items );
        RemoveBatchClass( alist );
        
        this.cmdRemoveAll.Enabled = false;

        UpdateButtons();
    }

    private void lvwAvailBatch_DoubleClick(object sender, System.EventArgs e)
    {
        // Double-clicking an available class adds the selection, same as the Add button.
        cmdAddBatch_Click(sender, e);
    }

    private void lvwAssignedBatch_DoubleClick(object sender, System.EventArgs e)
    {
        // Double-clicking an assigned class removes the selection, same as the Remove button.
        cmdRemoveBatch_Click(sender, e);
    }

    private void AddBatchClass( ArrayList oList )
    {
        ListViewItem oListItem, oSourceItem;
        AcisProfileBatchClass oBatchClass;

        // Both selections are cleared first so that afterwards only the moved rows are selected,
        // in the assigned list.
        lvwAvailBatch.SelectedItems.Clear();
        lvwAssignedBatch.Focus();
        lvwAssignedBatch.SelectedItems.Clear();

        foreach( var item in oList )
        {
            oSourceItem = (ListViewItem)item;
            // A new row with the same Tag replaces the source row. Its override column is blank
            // even when the class was overridden before.
            oListItem = new ListViewItem( oSourceItem.Text );
            oListItem.Tag = oSourceItem.Tag;
            oListItem.SubItems.Add("");
            lvwAssignedBatch.Items.Add( oListItem ).Selected = true;
            oListItem.Focused = true;
            lvwAvailBatch.Items.Remove( oSourceItem );
            
            ProfileChanged = true;
            oBatchClass = (AcisProfileBatchClass)oSourceItem.Tag;
            // The profile is updated row by row, so the profile and the list stay in step.
            m_oCurrentProfile.AddBatchClass(oBatchClass);
        }

    }

    private void RemoveBatchClass( ArrayList oList )
    {
        ListViewItem oListItem, oSourceItem;
        AcisProfileBatchClass oBatchClass;
        
        // Same pattern as AddBatchClass, in the other direction.
        lvwAssignedBatch.SelectedItems.Clear();
        lvwAvailBatch.Focus();
        lvwAvailBatch.SelectedItems.Clear();

        foreach( var item in oList )
        {
            oSourceItem = (ListViewItem)item;
            oListItem = new ListViewItem( oSourceItem.Text );
            oListItem.Tag = oSourceItem.Tag;
            // Available rows have a single column, so no override subitem is added.
            lvwAvailBatch.Items.Add( oListItem  ).Selected = true;
            oListItem.Focused = true;
            lvwAssignedBatch.Items.Remove( oSourceItem );
            
            ProfileChanged = true;
            oBatchClass = (AcisProfileBatchClass)oSourceItem.Tag;
            // Removal from the profile is by batch class ID.
            m_oCurrentProfile.RemoveBatchClass(oBatchClass.BatchClassID);
        }
    }

    private void cmdOverride_Click(object sender, System.EventArgs e)
    {
        // UpdateButtons enables Override only when exactly one assigned row is selected, so index
        // 0 is that row.
        ListViewItem oItem = lvwAssignedBatch.SelectedItems[0];
        AcisProfileBatchClass oBatchClass = (AcisProfileBatchClass)oItem.Tag;

        // The dialog edits oBatchClass, the profile's own object, in place.
        using (ACISModuleAssignmentForm dlg = new ACISModuleAssignmentForm( oBatchClass, m_oProfileManager ))
        {
            dlg.ShowDialog();
            
            // The override marker and profile entry are updated only when the dialog was closed
            // with OK.
            if (dlg.m_bPressOKButton)
            {
                if (oBatchClass.IsOverriden())
                {
                    oItem.SubItems[1].Text = m_oRes.GetString("IDS_4010");
                }
                else
                {
                    oItem.SubItems[1].Text = string.Empty;
                }
                ProfileChanged = true;

                // Remove then add replaces the profile's entry for this ID with the edited object.
                m_oCurrentProfile.RemoveBatchClass(oBatchClass.BatchClassID);
                m_oCurrentProfile.AddBatchClass(oBatchClass);
            }
        }
    }

    private void DisableBatchTab()
    {
        // Disabling the lists does not grey item backgrounds, so each item is painted with the
        // control colour by hand.
        this.lvwAvailBatch.Enabled = false;
        this.lvwAssignedBatch.Enabled = false;
        foreach( ListViewItem lvi in this.lvwAvailBatch.Items ) 
        {
            lvi.BackColor = System.Drawing.SystemColors.Control; 
        }
        foreach( ListViewItem lvi in this.lvwAssignedBatch.Items ) 
        {
            lvi.BackColor = System.Drawing.SystemColors.Control; 
        }
        UpdateButtons();
    }

    private void EnableBatchTab()
    {
        this.lvwAvailBatch.Enabled = true;
        this.lvwAssignedBatch.Enabled = true;
        // Remove All is enabled only when assigned rows exist; UpdateButtons below applies the
        // same rule.
        this.cmdRemoveAll.Enabled = true;
        if (this.lvwAssignedBatch.Items.Count == 0)
            this.cmdRemoveAll.Enabled = false;

        foreach( ListViewItem lvi in this.lvwAvailBatch.Items ) 
        {
            lvi.BackColor = System.Drawing.SystemColors.Window;
        }
        foreach( ListViewItem lvi in this.lvwAssignedBatch.Items ) 
        {
            lvi.BackColor = System.Drawing.SystemColors.Window;
        }
        UpdateButtons();
    }

    private void FillStationLicensingTab()
    {
        // UpdateLicensingText runs first because it refreshes the manager and recounts
        // m_nAssignedSiteCount, which InitAvailableFeatureLicense uses in its arithmetic.
        this.UpdateLicensingText();
        this.InitAssignedFeatureLicense();
        this.InitAvailableFeatureLicense();
        this.UpdateRemoveFeatureLicenseButton();
        this.UpdateAddFeatureLicenseButton(); 	
    }

    private void FillVolumeLicensingTab()
    {
        // Available licenses must be filled first, because InitAppliedLicenseLimits builds one
        // applied row per available row. Passing true applies the stored profile limits and checks
        // them against the server.
        this.InitAvailableVolumeLicense();
        this.InitAppliedLicenseLimits( true );
        this.ValidateAppliedLicenseLimits(true);
    }

    private void cmdAddLicense_Click(object sender, System.EventArgs e)
    {
        // Add is enabled only with exactly one available license selected.
        ListViewItem oSelectedItem = lvwAvailFeatureLicense.SelectedItems[0];
        // The Tag is the license ID, and subitem 1 the count still shown as available.
        int nLicenseTypeID = Convert.ToInt32(oSelectedItem.Tag);
        int nAvailableLicensedCount = Convert.ToInt32(oSelectedItem.SubItems[1].Text);
        int nRemainedLicensedCount = m_oProfileManager.GetLicenseRemainingCountByID( nLicenseTypeID );

        // The smaller of the shown count and the server's remaining count is used. Example: shown
        // 5, server 3 gives 3.
        if( nRemainedLicensedCount < nAvailableLicensedCount )
        {
            nAvailableLicensedCount = nRemainedLicensedCount;
        }

        // Each licensed site needs one license, and at least one is needed even with no sites.
        // Example: 3 licensed sites and 2 available shows IDS_4007 and corrects the shown count to
        // 2.
        if(nAvailableLicensedCount < AdjustedAssignedSiteCount)
        {
            string strError = m_oRes.GetString("IDS_4007");
            // IDS_4007 receives the licensed site count for both of its placeholders.
            object[] arrArgs = {m_nAssignedSiteCount, m_nAssignedSiteCount};
            strError = String.Format(strError, arrArgs);
            MessageBox.Show(this, strError, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                   MessageBoxButtons.OK,
                                   MessageBoxIcon.Stop);

            oSelectedItem.SubItems[1].Text = nAvailableLicensedCount.ToString(); 
        }
        else
        {
            // The license id 37 comes from ACLicClient.interop, enumerate the license type: ACLicTypeEnumTag
            // ACLicTypeEnumTag.ACLIC_ACIS_CAPTURE_SITE = 37
            bool bAddLicense = true;

            // Issue: 4702. Removing call to CheckForSufficientACISCaptureSiteLicensing since License 
            // manager does not use CaptureSite licenses. ACLicTypeEnumTag.ACLIC_ACIS_CAPTURE_SITE = 37.
            // Alerts for insufficient licenses are displayed from validation activity when save is clicked.

            if (lvwAssignedFeatureLicense.Items.Count == 0)
            {
                // Check if RSA licenses are 0. 
                if (m_nAssignedSiteCount > 0 && (int)ACLicTypeEnumTag.ACLIC_ACIS_CAPTURE_SITE != nLicenseTypeID &&
                    (int)ACLicTypeEnumTag.ACLIC_SCANSTATION != nLicenseTypeID)
                {
                    // The remote-site check runs only when this is the profile's first listed
                    // license, licensed sites exist, and the license is neither capture-site nor
                    // scan station. A result of -1 means enough remote-site licenses exist;
                    // anything else is the ID of the missing license.
                    int nRemoteSiteLicTypeID = m_oProfileManager.CheckForSufficientACISRemoteSiteLicensing(m_oCurrentProfile, m_nAssignedSiteCount);
                    if (nRemoteSiteLicTypeID != -1)
                    {
                        string strMsg = String.Format(m_oRes.GetString("InsufficientACISRemoteSiteLicense"), m_oProfileManager.GetSystemLicenseName(nRemoteSiteLicTypeID));
                        MessageBox.Show(this, strMsg, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Stop);

                        bAddLicense = false;
                    }
                }
            }

            if (bAddLicense)
            {
                // The shown available count drops by the raw site count. Example: 5 available with
                // 2 licensed sites shows 3. With no licensed sites it stays unchanged.
                DecrementAvailableLicense(oSelectedItem, this.m_nAssignedSiteCount);
                IncrementAssignedLicense(oSelectedItem);

                // register a calling of incrementing method
                if (m_oLicChangeHash.ContainsKey(nLicenseTypeID))
                {
                    ((AcisProfileFeatureLicense)m_oLicChangeHash[nLicenseTypeID]).Count++;
                }
                else
                {
                    m_oLicChangeHash.Add(nLicenseTypeID, new AcisProfileFeatureLicense(nLicenseTypeID, oSelectedItem.Text, 1));
                }

                lvwAvailFeatureLicense.Focus();
            }
        }
        UpdateSaveButton();
    }

    private void cmdRemoveLicense_Click(object sender, System.EventArgs e)
    {
        // Remove is enabled only with exactly one assigned license selected.
        ListViewItem oSelectedItem = lvwAssignedFeatureLicense.SelectedItems[0];
        int nLicenseTypeID = Convert.ToInt32(oSelectedItem.Tag);

        // Find the corresponding license in the available license list
        foreach (ListViewItem oAvailLicenseItem in lvwAvailFeatureLicense.Items)
        {
            if (Convert.ToInt32(oAvailLicenseItem.Tag) == nLicenseTypeID && m_nAssignedSiteCount > 0)
            {
                int nAvailioableCount = Convert.ToInt32(oAvailLicenseItem.SubItems[1].Text);
                oAvailLicenseItem.SubItems[1].Text = Convert.ToString(nAvailioableCount + AdjustedAssignedSiteCount);
                break;
            }
        }

        // A count above one is decremented. The last unit removes the row and selects the matching
        // available license.
        int nCount = Convert.ToInt32(oSelectedItem.SubItems[1].Text);
        if(nCount > 1)
        {
            oSelectedItem.SubItems[1].Text = Convert.ToString(nCount - 1);
            lvwAssignedFeatureLicense.Focus();
        }
        else
        {
            lvwAssignedFeatureLicense.Items.Remove(oSelectedItem);
            foreach(ListViewItem lvi in lvwAvailFeatureLicense.Items)
            {
                lvi.Focused = false;
            }
            lvwAvailFeatureLicense.Focus();
            ListViewItem lvi2 = this.GetAvailableLicenseItem((int)oSelectedItem.Tag);
            if (lvi2 != null)
            {
                lvi2.Selected = true;
            }
        }

        // A license that was already in the saved profile gets a negative entry, which
        // UpdateLicense later turns into a removal.
        if (m_oLicChangeHash.ContainsKey(nLicenseTypeID))
        {
            ((AcisProfileFeatureLicense)m_oLicChangeHash[nLicenseTypeID]).Count--;
        }
        else
        {
            m_oLicChangeHash.Add(nLicenseTypeID, new AcisProfileFeatureLicense((int)nLicenseTypeID, oSelectedItem.Text, -1));
        }

        UpdateSaveButton();
    }

    private void lvwAssignedLicense_DoubleClick(object sender, System.EventArgs e)
    {
        cmdRemoveLicense_Click(sender, e);
    }

    private void lvwAvailLicense_DoubleClick(object sender, System.EventArgs e)
    {
        cmdAddLicense_Click(sender, e);
    }


    /////////////////////////
    private void cmdRefresh_Click(object sender, System.EventArgs e)
    {
        // The button is disabled while the refresh runs so a second click cannot start another
        // one.
        cmdRefresh.Enabled = false;
        this.RefreshAvailableListView(); 	
        cmdRefresh.Enabled = true;
    }

    private void RefreshAvailableListView()
    {
        // Refreshes the manager from the server and updates the licensed site count and the
        // advisory text before the list is rebuilt.
        UpdateLicensingText();

        // save the current selected row
        bool bIsSelected = false;
        // Selected license IDs are kept so the same licenses can be reselected after the list is
        // rebuilt.
        Hashtable hashSelected = new Hashtable();

        foreach( ListViewItem lvi in lvwAvailFeatureLicense.SelectedItems ) 
        {
             hashSelected.Add( (int)lvi.Tag, true );
             bIsSelected = true;
        }

        // refresh the list
        InitAvailableFeatureLicense();

        if( bIsSelected )
        {
            // restore the selected status
            lvwAvailFeatureLicense.Focus();
            foreach( ListViewItem lvi in lvwAvailFeatureLicense.Items ) 
            {
                if( hashSelected.ContainsKey( (int)lvi.Tag ) )
                {
                    lvi.Focused = true;
                    lvi.Selected = true;
                }
            }
        }
        
        // The button states depend on the rebuilt list and the restored selection.
        UpdateRemoveFeatureLicenseButton();
        UpdateAddFeatureLicenseButton(); 	
    }

    /////////////////////////
    private void lvwAssignedLicense_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        // Both feature license buttons follow the selection state of both lists.
        this.UpdateAddFeatureLicenseButton(); 
        this.UpdateRemoveFeatureLicenseButton(); 
    }

    private void lvwAvailLicense_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        this.UpdateAddFeatureLicenseButton(); 
        this.UpdateRemoveFeatureLicenseButton(); 
    }

    /////////////////////////
    private void InitAssignedFeatureLicense()
    {
        // Assigned rows come from the profile's saved feature licenses, without this session's
        // pending deltas. BeginUpdate and EndUpdate hold off repainting while the list is rebuilt.
        lvwAssignedFeatureLicense.BeginUpdate();
        lvwAssignedFeatureLicense.Items.Clear();

        foreach(AcisProfileFeatureLicense oFeature in m_oCurrentProfile.FeatureLicenseList)
        {
            ListViewItem lvi = new ListViewItem(oFeature.LicenseName);
            lvi.SubItems.Add(oFeature.Count.ToString());
            lvi.Tag = oFeature.LicenseID;
            lvwAssignedFeatureLicense.Items.Add(lvi);
        }

        lvwAssignedFeatureLicense.EndUpdate();
    }   

    /////////////////////////
    private void InitAvailableFeatureLicense()
    {
        // A failed server load is reported, and the list is still rebuilt from whatever licenses
        // the manager holds.
        try
        {
            m_oProfileManager.LoadLicenseFromServer();
        }
        catch(Exception exc)
        {
            ACISGuiUtility.HandleException(this, this.Name + ".InitAvailFeatureLicense", 5100, exc, false, m_oRes);
        }

        lvwAvailFeatureLicense.BeginUpdate();
        lvwAvailFeatureLicense.Items.Clear();

        foreach(AcisFeatureLicense oFeature in m_oProfileManager.GetAvailableFeatureLicenses())
        {
            // Hide the 'ACLIC_DTILITY' license id: 31 
            // Support does not handle 'ACLIC_DTILITY' license operations.
            // If this license is made visible through UI, user may assign this license if product is integrated in SharePoint.
            // Backplane will still find if the install is an SharePoint install. However, if user does not have this license
            // assigned the File System or SharePoint Export action modules will skip processing documents.
            
            if( 31 != oFeature.LicenseID )
            {
                // The Tag is the integer license ID that the add, remove and reselect code
                // compares against.
                int nLicenseID = oFeature.LicenseID;
                ListViewItem lvi = new ListViewItem(oFeature.LicenseType);
                ListViewItem lviAssignedFeatureLicense = GetAssignedLicenseItem(nLicenseID);
    
                // The count of an unassigned license is the available amount. The count of an assigned license 
                // must be adjusted (reduced) under following conditions :
                //      1. The license item is already displayed in the "assigned license" box (lviAssignedLicense != null)
                //              AND 
                //      2. The license item count (amount added to assigned licensees by user) is positive. This would make
                //              numCountRemainingToAssign smaller.
                int numCountRemainingToAssign = oFeature.Available;
                // Pending deltas count only for licenses shown as assigned. Example: 10 available,
                // pending Count 2, 3 licensed sites gives 10 - 2×3 = 4. A negative delta raises
                // the shown count.
                if (lviAssignedFeatureLicense != null && 
                    m_oLicChangeHash[nLicenseID] != null )
                {
                    numCountRemainingToAssign -= ((AcisProfileFeatureLicense)m_oLicChangeHash[nLicenseID]).Count * m_nAssignedSiteCount;
                }
            
                lvi.SubItems.Add( numCountRemainingToAssign.ToString() );
    
                // The maximum column shows the server's value unchanged.
                lvi.SubItems.Add(oFeature.Maximum.ToString());
                lvi.Tag = nLicenseID;
                lvwAvailFeatureLicense.Items.Add(lvi);
            }
        }

        lvwAvailFeatureLicense.EndUpdate();

    }

    /////////////////////////
    private void InitAvailableVolumeLicense()
    {
        // save the current selection
        ListViewItem oSelected = lvwAvailVolumeLicense.SelectedItems.Count > 0 ? 
                            lvwAvailVolumeLicense.SelectedItems[0] : null;

        // As with feature licenses, a load failure is reported and the list is rebuilt from what
        // the manager holds.
        try
        {
            m_oProfileManager.LoadLicenseFromServer();
        }
        catch(Exception exc)
        {
            ACISGuiUtility.HandleException(this, this.Name + ".InitAvailVolumeLicense", 5100, exc, false, m_oRes);
        }

        lvwAvailVolumeLicense.BeginUpdate();
        lvwAvailVolumeLicense.Items.Clear();

        foreach(AcisVolumeLicense oLicense in m_oProfileManager.GetAvailableVolumeLicenses())
        {

            // License ID 103 is never listed. ValidateAppliedLicenseLimits skips the same ID, and
            // the two checks must stay in step.
            if( 103 != oLicense.LicenseID)
            {
                ListViewItem lvi = new ListViewItem(oLicense.LicenseType);
                // Period text falls back to "None" for anything other than monthly or yearly.
                string strLimitType = m_oRes.GetString( "None" );
                if( oLicense.Period == ACLicPeriodEnumTag.ACLIC_PERIOD_MONTHLY )
                {
                    strLimitType = m_oRes.GetString("Monthly");
                }
                else if( oLicense.Period == ACLicPeriodEnumTag.ACLIC_PERIOD_YEARLY )
                {    
                    strLimitType = m_oRes.GetString("Yearly");
                }
                lvi.SubItems.Add(strLimitType);
                // An unlimited period has no periodic counts, so both periodic columns show 0.
                if( ACLicPeriodEnumTag.ACLIC_PERIOD_UNLIMITED != oLicense.Period )
                {
                    lvi.SubItems.Add(oLicense.PeriodicAvailable.ToString());
                    lvi.SubItems.Add(oLicense.PeriodicMaximum.ToString());
                }
                else
                {
                    lvi.SubItems.Add("0");
                    lvi.SubItems.Add("0");
                }
                lvi.SubItems.Add(oLicense.AbsoluteAvailable.ToString());
                // A negative absolute maximum is shown as 0.
                lvi.SubItems.Add( (oLicense.AbsoluteMaximum < 0) ? "0" : oLicense.AbsoluteMaximum.ToString());
                // The Tag keeps the whole AcisVolumeLicense, because the applied-limit rows and
                // validation compare period and maximums.
                lvi.Tag = oLicense;
                lvwAvailVolumeLicense.Items.Add(lvi);
                // The previous selection is found again by license ID, since the items themselves
                // were replaced.
                if (oSelected != null && oLicense.LicenseID == ((AcisVolumeLicense)oSelected.Tag).LicenseID)
                {
                    lvi.Selected = true;
                    lvi.Focused = true;
                }
            }
        }
        // Without a previous selection, the first row is selected so the list has a current item.
        if (oSelected == null && lvwAvailVolumeLicense.Items.Count > 0)
        {
            lvwAvailVolumeLicense.Items[0].Selected = true;
            lvwAvailVolumeLicense.Items[0].Focused = true;
        }

        lvwAvailVolumeLicense.EndUpdate();
        lvwAvailVolumeLicense.Parent.Focus();
    }

    /////////////////////////
    private void InitAppliedLicenseLimits(bool bProfileNameChanged)
    {
        // save the current selection
        ListViewItem oSelected = lvwAppliedLimits.SelectedItems.Count > 0 ? 
                        lvwAppliedLimits.SelectedItems[0] : null;

        // The list is disabled during the rebuild so that setting Checked below is ignored by
        // lvwAppliedLimits_ItemChecked. Without this, rows loaded from the profile would be reset
        // to 0 and flagged as changes.
        lvwAppliedLimits.BeginUpdate();
        lvwAppliedLimits.Enabled = false;
        lvwAppliedLimits.Items.Clear();

        // Every row starts unchecked with NoLimit in both limit columns (subitems 2 and 3).
        string strNoLimit = m_oRes.GetString("NoLimit");
        foreach(ListViewItem oLvi in lvwAvailVolumeLicense.Items)
        {           
            AcisVolumeLicense oLicense = oLvi.Tag as AcisVolumeLicense;
            ListViewItem oNewLvi = new ListViewItem(oLicense.LicenseType);
            oNewLvi.Tag = oLicense;
            string strLimitType = GetPeriodString(oLicense.Period);
            oNewLvi.SubItems.Add(strLimitType);
            oNewLvi.SubItems.Add(strNoLimit);
            oNewLvi.SubItems.Add(strNoLimit);

            // set the applied license info
            if( bProfileNameChanged )
            {
                foreach( AcisProfileVolLicenseLimit oLincenseLimit in m_oCurrentProfile.VolumeLicenseLimitList )
                {
                        if( oLincenseLimit.LicenseID == oLicense.LicenseID )
                        {
                            oNewLvi.Checked = true;
                            // A negative stored limit leaves that column at NoLimit even though
                            // the row is checked.
                            if( oLincenseLimit.PeriodicLimit >= 0)
                            {
                                oNewLvi.SubItems[2].Text = oLincenseLimit.PeriodicLimit.ToString();
                            }
                            if( oLincenseLimit.AbsoluteLimit >= 0)
                            {
                                oNewLvi.SubItems[3].Text = oLincenseLimit.AbsoluteLimit.ToString();
                            }

                            break;
                        }
                }
            }            
            lvwAppliedLimits.Items.Add(oNewLvi);
            // The previous selection is found again by license ID.
            if (oSelected != null && oLicense.LicenseID == ((AcisVolumeLicense)oSelected.Tag).LicenseID)
            {
                oNewLvi.Selected = true;
                oNewLvi.Focused = true;
            }
        }
        
        if (oSelected == null && lvwAppliedLimits.Items.Count > 0)
        {
            lvwAppliedLimits.Items[0].Selected = true;
            lvwAppliedLimits.Items[0].Focused = true;
        }

        lvwAppliedLimits.EndUpdate();
        // Re-enabled only after all Checked values are set, so later checks by the user reach the
        // handler.
        lvwAppliedLimits.Enabled = true;
        lvwAppliedLimits.Parent.Focus();
    }

    private void SetAppliedLimitsProperies( ICollection oLimits )
    {
        // Disabled for the same reason as in InitAppliedLicenseLimits: the Checked writes below
        // must not trigger the handler.
        lvwAppliedLimits.BeginUpdate();
        lvwAppliedLimits.Enabled = false;
        
        // oLimits are the checked rows captured before the rebuild.
        foreach(ListViewItem oChangedItem in oLimits)
        {           
            AcisVolumeLicense oChangedLicense = oChangedItem.Tag as AcisVolumeLicense;
            bool bExisting = false;
            foreach(ListViewItem oCurrentItem in lvwAppliedLimits.Items)
            {
                AcisVolumeLicense oCurrentLicense = oCurrentItem.Tag as AcisVolumeLicense;
                // A matching row takes the old checked state, limit texts and Tag. Keeping the old
                // license in the Tag lets ValidateAppliedLicenseLimits compare the old terms with
                // the server's.
                if( oCurrentLicense.LicenseID == oChangedLicense.LicenseID )
                {
                    bExisting = true;
                    oCurrentItem.Checked = true;
                    oCurrentItem.SubItems[2].Text  = oChangedItem.SubItems[2].Text;
                    oCurrentItem.SubItems[3].Text  = oChangedItem.SubItems[3].Text;
                    oCurrentItem.Tag = oChangedItem.Tag;
                    break;
                }
            }
            // A row for a license the server no longer offers is put back, so the validation that
            // follows can report it and remove it.
            if(!bExisting)
            {
                lvwAppliedLimits.Items.Add(oChangedItem);            
            }

        }

        lvwAppliedLimits.EndUpdate();
        lvwAppliedLimits.Enabled = true;
    }

    private void ValidateAppliedLicenseLimits(bool bProfileNameChanged)
    {
        // Names are collected as "Name, " pieces; the trailing separator is trimmed before
        // display.
        string strRemovedLicenses = "";
        string strInvalidLicenses = "";

        // Copied because rows may be removed from the list inside the loop.
        ArrayList oChangedList = new ArrayList(lvwAppliedLimits.Items.Count);
        oChangedList.AddRange(lvwAppliedLimits.Items);

        //validate the changed applied license limit properties
        ICollection oNewLicense = m_oProfileManager.GetAvailableVolumeLicenses();

        foreach(ListViewItem oChangedItem in oChangedList)
        {           
            AcisVolumeLicense oChangedLicense = oChangedItem.Tag as AcisVolumeLicense;
            bool bExisting = false;
            foreach(AcisVolumeLicense oNewLic in oNewLicense)
            {
                // Skipped here for the same reason the ID is left out of the available list.
                if( oNewLic.LicenseID == 103 )
                {
                    continue;
                }

                if( oChangedLicense.LicenseID == oNewLic.LicenseID)
                {
                    bExisting = true;

                    // A row whose license still has the same period and maximums is kept. Any
                    // difference resets the row to unchecked NoLimit and marks a pending volume
                    // change.
                    if( oChangedLicense.Period == oNewLic.Period && 
                        oChangedLicense.PeriodicMaximum == oNewLic.PeriodicMaximum &&
                        oChangedLicense.AbsoluteMaximum == oNewLic.AbsoluteMaximum )
                    {
                        break;
                    }
                    else
                    {
                        ResetAppliedVolumeLicenseLimit(oChangedItem, oNewLic, ref strInvalidLicenses);
                        ProfileChanged = true;
                        m_bLicVolumeChanged = true;

                        break;
                    }
                }
            }

            // A license missing from the server loses its row, its name is collected, and a
            // pending change is marked.
            if( !bExisting )
            {
                strRemovedLicenses += oChangedLicense.LicenseType + ", ";
                lvwAppliedLimits.Items.Remove(oChangedItem);
                ProfileChanged = true;
                m_bLicVolumeChanged = true;
            }

        }

        // validate other applied license limits
        // This needs only if bProfileName changed
        if( bProfileNameChanged )
        {
            ICollection oLimits = m_oCurrentProfile.VolumeLicenseLimitList;
            foreach( AcisProfileVolLicenseLimit oProfileLimit in oLimits )
            {
                bool bExisting = false;
                foreach( ListViewItem oLvi in oChangedList)
                {
                    AcisVolumeLicense oLicense = oLvi.Tag as AcisVolumeLicense;
                    if( oProfileLimit.LicenseID == oLicense.LicenseID )
                    {
                        bExisting = true;

                        if( oProfileLimit.Period == oLicense.Period)
                        {
                            break;
                        }
                        else
                        {
                            ResetAppliedVolumeLicenseLimit(oLvi, oLicense, ref strInvalidLicenses);
                            ProfileChanged = true;
                            m_bLicVolumeChanged = true;

                            break;
                        }
                    }
                }

                if( false == bExisting )
                {
                    strRemovedLicenses += m_oProfileManager.GetSystemLicenseName(oProfileLimit.LicenseID) + ", ";
                    ProfileChanged = true;
                    m_bLicVolumeChanged = true;
                }

            }
        }

        // show the warning information
        if( strRemovedLicenses.Length != 0 )
        {
            // The volume tab is selected and kept as the current tab, so the tab restore after
            // InitStatus leaves it showing with the warning. Example of the trim: "A, B, " becomes
            // "A, B".
            tabProperties.SelectedTab = tabVolumeLicensing;
            SaveCurrentTab();
            strRemovedLicenses = strRemovedLicenses.Substring(0, strRemovedLicenses.Length - 2);
            MessageBox.Show(this, string.Format(m_oRes.GetString("LicensesNoLongerExist"), strRemovedLicenses),
                DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                   MessageBoxButtons.OK,
                   MessageBoxIcon.Stop);            
        }

        if( strInvalidLicenses.Length != 0 )
        {
            // Reset rows are reported the same way, under the InvalidLicenseLimits message.
            tabProperties.SelectedTab = tabVolumeLicensing;
            SaveCurrentTab();
            strInvalidLicenses = strInvalidLicenses.Substring(0, strInvalidLicenses.Length - 2);
            MessageBox.Show(this, string.Format(m_oRes.GetString("InvalidLicenseLimits"), strInvalidLicenses),
                DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                   MessageBoxButtons.OK,
                   MessageBoxIcon.Stop);            
        }
    }

    private void ResetAppliedVolumeLicenseLimit(ListViewItem oAppliedItem, AcisVolumeLicense oVolumeLicense, ref string strInvalidLicenses)
    {
        // Adds the license name to the invalid list in the same "Name, " form.
        strInvalidLicenses += oVolumeLicense.LicenseType + ", ";

        // The row is unchecked and both limits set back to NoLimit. The Tag becomes the server's
        // license, so the next comparison matches the current terms.
        oAppliedItem.Checked = false;
        oAppliedItem.SubItems[2].Text = m_oRes.GetString("NoLimit");
        oAppliedItem.SubItems[3].Text = oAppliedItem.SubItems[2].Text;
        oAppliedItem.Tag = oVolumeLicense;
    }

    private ICollection GetAppliedListviewLimits()
    {
        // Only checked rows are returned. These are the limits a refresh must carry over.
        ArrayList oChangedList = new ArrayList(lvwAppliedLimits.Items.Count);

        foreach(ListViewItem oChangedItem in lvwAppliedLimits.Items)
        {   
            if( oChangedItem.Checked )
            {
                oChangedList.Add(oChangedItem);
            }
        }

        return oChangedList;
    }


    private bool UpdateLicense(AcisSiteProfile oProfile)
    {
        bool isLicenseChanged = false;

        // Positive net counts are added to the profile, and negative ones turned positive and
        // removed. Zero entries are skipped and do not count as a change.
        foreach( AcisProfileFeatureLicense oData in m_oLicChangeHash.Values )
        {
            if( oData.Count > 0)
            {
                isLicenseChanged = true;
                oProfile.AddFeatureLicense(oData);
            }
            else if( oData.Count < 0 )
            {
                isLicenseChanged = true;
                oData.Count = -oData.Count;
                oProfile.RemoveFeatureLicense(oData);
            }
        }

        // Cleared so the same deltas cannot be applied twice.
        m_oLicChangeHash.Clear();

        return isLicenseChanged;
    }

    private bool UpdateAppliedVolumeLimits(AcisSiteProfile oProfile)
    {
        // clear all the out of date information first.
        oProfile.ClearVolumeLicenseLimits();

        //update the license limits
        foreach(ListViewItem oItem in lvwAppliedLimits.Items)
        {   
            if( oItem.Checked )
            {
                AcisVolumeLicense oVolumeLicense = oItem.Tag as AcisVolumeLicense;
                // The limits are parsed from the cell text of each checked row.
                int nPeriodicLimit = int.Parse( oItem.SubItems[2].Text );
                int nAbsoluteLimit = int.Parse( oItem.SubItems[3].Text );
                oProfile.AddVolumeLicenseLimit(new AcisProfileVolLicenseLimit(oVolumeLicense.LicenseID, oVolumeLicense.Period,
                                                                                nPeriodicLimit, nAbsoluteLimit));
            }
        }

        // Returns the pending volume flag and clears it. A save passes the result on as part of
        // the license-changed argument.
        bool LicenseChanged = m_bLicVolumeChanged;
        m_bLicVolumeChanged = false;

        return LicenseChanged;
    }

    /////////////////////////
    private void FillPollingTab()
    {
        decimal xnRSAPolling = updPollEvery.Value;
        decimal xnRSARetry = updRetryEvery.Value;
        decimal xnRSARetryUpto = updUpto.Value;
        decimal xnRSAStatus = updCheckEvery.Value;

        AcisPolling oPolling = m_oCurrentProfile.PollingSetting;

        // ConvertTime turns a stored interval into a display value and writes the matching unit
        // index into nType, which then selects the unit combo entry.
        int nType = -1;
        updPollEvery.Value = (decimal)PollingUtility.ConvertTime( oPolling.RSAPollingInterval, ref nType );
        cboTimeType1.SelectedIndex = nType;
        // A stored never-poll interval checks the Never option and disables the interval, start
        // date and start time controls.
        if (PollingUtility.IsNeverPoll(oPolling.RSAPollingInterval) ) 
        {
            optNeverPoll.Checked = true;
            DisablePollingFrame();
        }
        else
        {
            optPollEvery.Checked = true;
            EnablePollingFrame();
        }
        // The same DateTime feeds both pickers. UpdatePollingSetting joins the date part and time
        // of day back together.
        ctlStartDate.Value = oPolling.RSAPollingStart;
        ctlStartTime.Value = oPolling.RSAPollingStart;

        
        nType = -1;
        updRetryEvery.Value = (decimal)PollingUtility.ConvertTime( oPolling.RSARetryInterval, ref nType );
        cboTimeType2.SelectedIndex = nType;
        nType = -1;
        updUpto.Value = (decimal)PollingUtility.ConvertTime( oPolling.RSARetryUpto, ref nType );
        cboTimeType3.SelectedIndex = nType;

        // A stored never-retry interval checks the Never option and disables the retry controls.
        if (PollingUtility.IsNeverRetry(oPolling.RSARetryInterval) ) 
        {
            optNeverRetry.Checked = true;
            DisableRetryFrame();
        }
        else
        {
            optTryEvery.Checked = true;
            EnableRetryFrame();
        }

        nType = -1;
        updCheckEvery.Value = (decimal)PollingUtility.ConvertTime( oPolling.RSAStatusPollingInterval, ref nType );
        cboTimeType4.SelectedIndex = nType;

        // Remote control disables all three polling groups.
        if (oPolling.CentralControl)
        {
            optCentral.Checked = true;
            EnablePollingTab();
        }
        else
        {
            optRemote.Checked = true;
            DisablePollingTab();
        }
    }


    /////////////////////////
    private void DisablePollingTab()
    {
        // Greys out every polling group when polling is controlled remotely.
        grpPollingSetting.Enabled = false;
        grbConnectionFails.Enabled = false;
        grbBatchSetting.Enabled = false;
    }

    /////////////////////////
    private void EnablePollingTab()
    {
        grpPollingSetting.Enabled = true;
        grbConnectionFails.Enabled = true;
        grbBatchSetting.Enabled = true;
    }

    /////////////////////////
    private void DisablePollingFrame()
    {
        // The interval and start controls are disabled when polling is set to Never.
        updPollEvery.Enabled = false;
        cboTimeType1.Enabled = false;
        lblStartDate.Enabled = false;
        ctlStartDate.Enabled = false;
        lblStartTime.Enabled = false;
        ctlStartTime.Enabled = false;
    }

    /////////////////////////
    private void EnablePollingFrame()
    {
        updPollEvery.Enabled = true;
        cboTimeType1.Enabled = true;
        lblStartDate.Enabled = true;
        ctlStartDate.Enabled = true;
        lblStartTime.Enabled = true;
        ctlStartTime.Enabled = true;
    }

    /////////////////////////
    private void DisableRetryFrame()
    {
        // The retry interval and limit controls are disabled when retry is set to Never.
        updRetryEvery.Enabled = false;
        cboTimeType2.Enabled = false;
        updUpto.Enabled = false;
        lblUpto.Enabled = false;
        cboTimeType3.Enabled = false;
    }

    /////////////////////////
    private void EnableRetryFrame()
    {
        updRetryEvery.Enabled = true;
        cboTimeType2.Enabled = true;
        updUpto.Enabled = true;
        lblUpto.Enabled = true;
        cboTimeType3.Enabled = true;
    }


    /////////////////////////
    private void optRemote_CheckedChanged(object sender, System.EventArgs e)
    {
        // Remote control disables every polling group and marks the profile changed.
        this.DisablePollingTab();
        this.ProfileChanged = true;
    }

    /////////////////////////    
    private void optCentral_CheckedChanged(object sender, System.EventArgs e)
    {
        this.EnablePollingTab();
        this.ProfileChanged = true;
    }

    /////////////////////////
    private void UpdatePollingSetting( AcisPolling oPolling )
    {
        int nType = -1;
        // The control mode is stored first. Every interval below is written only when control is
        // central.
        oPolling.CentralControl = this.optCentral.Checked;
        if( this.optPollEvery.Checked && optCentral.Checked)
        {
            // The interval is stored from the value and unit, then converted back to refresh the
            // display. If ConvertTime stores it under a different unit, the controls show that
            // form.
            oPolling.RSAPollingInterval = PollingUtility.ConvertTime( (int)updPollEvery.Value, 
                                                                cboTimeType1.SelectedIndex );
            updPollEvery.Value = (decimal)PollingUtility.ConvertTime( oPolling.RSAPollingInterval, ref nType );
            cboTimeType1.SelectedIndex = nType;
            // Start date and start time come from two pickers and are joined: the date from one,
            // the time of day from the other.
            oPolling.RSAPollingStart = ctlStartDate.Value.Date.Add(ctlStartTime.Value.TimeOfDay);

        }
        else if ( this.optNeverPoll.Checked )
        {
            // GetNeverPollVal receives the existing interval to derive the stored never-poll
            // value.
            oPolling.RSAPollingInterval = PollingUtility.GetNeverPollVal(oPolling.RSAPollingInterval);
        }

        if( this.optTryEvery.Checked && optCentral.Checked )
        {
            // Retry interval and retry limit are stored and their displays refreshed the same way
            // as the poll interval.
            oPolling.RSARetryInterval = PollingUtility.ConvertTime( (int)updRetryEvery.Value, 
                                                                    cboTimeType2.SelectedIndex ); 
            oPolling.RSARetryUpto     = PollingUtility.ConvertTime( (int)updUpto.Value, 
                                                                    cboTimeType3.SelectedIndex );
            nType = -1;
            updRetryEvery.Value = (decimal)PollingUtility.ConvertTime( oPolling.RSARetryInterval, ref nType );
            cboTimeType2.SelectedIndex = nType;
            nType = -1;
            updUpto.Value = (decimal)PollingUtility.ConvertTime( oPolling.RSARetryUpto, ref nType );
            cboTimeType3.SelectedIndex = nType;
        }
        else if( this.optNeverRetry.Checked )
        {
            // GetNeverRetryVal receives the existing retry interval in the same way.
            oPolling.RSARetryInterval = PollingUtility.GetNeverRetryVal( oPolling.RSARetryInterval );
        }

        // The status check interval is written whenever control is central, independent of the two
        // Never options.
        if (optCentral.Checked)
        {
            oPolling.RSAStatusPollingInterval = PollingUtility.ConvertTime( (int)updCheckEvery.Value, 
                                                                    cboTimeType4.SelectedIndex);     
            nType = -1;
            updCheckEvery.Value = ( decimal )PollingUtility.ConvertTime( oPolling.RSAStatusPollingInterval, ref nType );
            cboTimeType4.SelectedIndex = nType;
        }
    }

    /////////////////////////
    private void optNeverPoll_CheckedChanged(object sender, System.EventArgs e)
    {
        // Never-poll greys out the interval and start controls and marks the profile changed.
        DisablePollingFrame();
        this.ProfileChanged = true;
    }

    /////////////////////////
    private void optPollEvery_CheckedChanged(object sender, System.EventArgs e)
    {
        EnablePollingFrame();
        this.ProfileChanged = true;
    }

    /////////////////////////
    private void optNeverRetry_CheckedChanged(object sender, System.EventArgs e)
    {
        DisableRetryFrame();
        this.ProfileChanged = true;
    }

    /////////////////////////
    private void optTryEvery_CheckedChanged(object sender, System.EventArgs e)
    {
        EnableRetryFrame();
        this.ProfileChanged = true;
    }

    /////////////////////////
    private void updPollEvery_ValueChanged(object sender, System.EventArgs e)
    {
        // Every polling value and unit handler only marks the profile changed; the values are read
        // at save time.
        this.ProfileChanged = true;
    }

    private void cboTimeType1_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    private void ctlStartDate_ValueChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    private void ctlStartTime_ValueChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    private void updRetryEvery_ValueChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    private void cboTimeType2_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    private void updUpto_ValueChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    private void cboTimeType3_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    private void updCheckEvery_ValueChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    private void cboTimeType4_SelectedIndexChanged(object sender, System.EventArgs e)
    {
        this.ProfileChanged = true;
    }

    /// <summary>
    /// Selecting the text on entry, click or double-click lets typing replace the whole value.
    /// </summary>
    private void updPollEvery_Enter(object sender, System.EventArgs e)
        {
            ACISGuiUtility.SelectText(updPollEvery);
        }
        
        private void updRetryEvery_Enter(object sender, System.EventArgs e)
        {
            ACISGuiUtility.SelectText(updRetryEvery);
        }

        private void updUpto_Enter(object sender, System.EventArgs e)
        {
            ACISGuiUtility.SelectText(updUpto);
        }

        private void updCheckEvery_Enter(object sender, System.EventArgs e)
        {
            ACISGuiUtility.SelectText(updCheckEvery);
        }
    
        private void ctlUpDown_KeyPress(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            // Decimal points, minus signs and commas are swallowed, so only whole positive numbers
            // can be typed. DoValidation depends on this.
            if (e.KeyChar == '.' || e.KeyChar == '-' || e.KeyChar == ',')
            {
                e.Handled = true;
            }
            else if (e.KeyChar >= '0' && e.KeyChar <= '9')
            {
                // A typed digit marks the profile changed at once, before the control commits its
                // Value and raises ValueChanged.
                ProfileChanged = true;
            }
        }
    
        /////////////////////////
        private void cmdHelp_Click(object sender, System.EventArgs e)
        {
            // Opens the help topic for the tab currently shown.
            ACISGuiUtility.ShowHelp(m_lHelpID);
        }

        /////////////////////////
        private void ACISProfileForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            ACISGuiUtility.ShowHelp(m_lHelpID);
            // Marking the event handled stops default help processing for F1.
            hlpevent.Handled = true;
        }

    ///////////////////////// 
    private void UpdateSaveButton()
    {
        // the system site profile can not be updated. So need to do save as
        //
        bool bIsSysSiteProfile = false;
        // Names are compared without regard to case. The current local system profile never gets
        // Save enabled, because it is stored only through Save As.
        bIsSysSiteProfile = (String.Compare(m_oCurrentProfile.Name, m_oProfileManager.GetSystemProfile(ProfileEnum.SITE_PROFILE_CURRENT_LOCAL).Name, StringComparison.OrdinalIgnoreCase) == 0);

        bool bEnableSave = ((!bIsSysSiteProfile) && 
                            (this.ProfileChanged || this.IsLicenseChanged()));

        this.cmdSave.Enabled = bEnableSave;
    }

    private bool IsLicenseChanged()
    {
        // The volume flag alone is enough. Otherwise any non-zero net feature delta counts. The
        // null check covers calls after Dispose cleared the table.
        bool bIsLicChanged = this.m_bLicVolumeChanged;

        if( !bIsLicChanged  &&  m_oLicChangeHash != null )
        {
            foreach( AcisProfileFeatureLicense oData in m_oLicChangeHash.Values )
            {
                if( oData.Count != 0 )
                {
                    bIsLicChanged = true;
                    break;
                }
            }
        }
        return bIsLicChanged;
    }

    /////////////////////////
    ///
    private bool ProfileChanged
    {
        // Backing field for the unsaved-edit flag.
        get { return m_bProfileChanged; }

        set 
        { 
        // Every assignment, true or false, also refreshes the Save button.
        m_bProfileChanged = value;

        UpdateSaveButton();
        }
    }

    private bool NeedToNotifyServices
    {
        get
        {
            // Always false, and ChangeNotified returns this value.
            return false;
        }
    }

    /////////////////////////
    private bool DoValidation()
    {
        // Only spin boxes that take part in the save are checked. The list is null when polling is
        // controlled remotely.
        ArrayList oVec = GetEnabledUpDownControls();
        bool bAllOK = true;
        Control oControl;
        
        // With nothing to check the method returns true here, before the retry, site-priority and
        // license checks below. This also happens under remote polling control.
        if (oVec == null || (oVec != null && oVec.Count == 0))
        {
            return bAllOK;
        }

        // Walks up from the first spin box to its TabPage, so a failure can select the tab that
        // holds it.
        oControl = ((Control)oVec[0]).Parent;
        while(!(oControl is TabPage) && oControl != null)
        {
            oControl = oControl.Parent;
        }

        // The typed Text is parsed rather than Value, since the text may not be committed yet.
        // Example: "150" exceeds the maximum 99 and fails. Empty or unparsable text fails too.
        foreach (NumericUpDown oNumber in oVec)
        {
            try
            {
                decimal xnVal = decimal.Parse(oNumber.Text); // the minus case has been handled
                if (xnVal > oNumber.Maximum || xnVal < oNumber.Minimum)
                {
                    bAllOK = false;
                    break;
                }
            }
            catch( FormatException )
            {
                bAllOK = false;
                break;
            }
            catch( OverflowException )
            {
                bAllOK = false;
                break;
            }
            finally
            {
                // The finally block shows IDS_5001 only for the control that failed, then focuses
                // it and selects its text.
                if( !bAllOK)
                {
                    tabProperties.SelectedTab = (TabPage)oControl;
                    ResourceManager oRes = new ACISRemoteRes();
                    MessageBox.Show(this, oRes.GetString("IDS_5001"), DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Stop);
                    oNumber.Focus();
                    ACISGuiUtility.SelectText(oNumber);
                }
            }
        }

        if (!bAllOK)
        {
            return bAllOK;
        }

        {
            // Both values are converted to stored units and compared. A retry interval longer than
            // its upper limit is rejected with IDS_5002.
            int nFrom = PollingUtility.ConvertTime( (int)updRetryEvery.Value, cboTimeType2.SelectedIndex );
            int nTo = PollingUtility.ConvertTime( (int)updUpto.Value, cboTimeType3.SelectedIndex );
            if( nFrom > nTo )
            {
                tabProperties.SelectedTab = (TabPage)oControl;
                ResourceManager oRes = new ACISRemoteRes();
                MessageBox.Show(this, oRes.GetString("IDS_5002"), DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                           MessageBoxButtons.OK,
                                           MessageBoxIcon.Stop);
                this.updRetryEvery.Focus();
                bAllOK = false;
            }
        }

        if (!bAllOK)
        {
            return bAllOK;
        }

        {
            // Finds the business continuity tab in the same way, from the parent chain of the Auto
            // radio.
            oControl = rdButtonAuto.Parent;
            while(!(oControl is TabPage) && oControl != null)
            {
                oControl = oControl.Parent;
            }

            // Priority mode needs at least one assigned central site. A failure is recorded, but
            // the license check below still runs.
            if (rdButtonPriority.Checked && lvwAssignedCentralSites.Items.Count == 0)
            {
                tabProperties.SelectedTab = (TabPage)oControl;
                ResourceManager oRes = new ACISRemoteRes();
                MessageBox.Show(this, oRes.GetString("IDS_5004"), DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                           MessageBoxButtons.OK,
                                           MessageBoxIcon.Stop);
                lvwAssignedCentralSites.Focus();
                bAllOK = false;
            }
        }

        {
            // Any assigned license other than capture-site and scan station counts as a
            // remote-site license.
            bool bIsRSAAssigned = false;

            // Verify whether profile has a valid ACIS License, need not check for VRS licenses.
            foreach (ListViewItem item in lvwAssignedFeatureLicense.Items)
            {
                // Issue: 4702. Removing call to CheckForSufficientACISCaptureSiteLicensing since License 
                // manager does not use CaptureSite licenses. ACLicTypeEnumTag.ACLIC_ACIS_CAPTURE_SITE = 37.
                // Alerts for insufficient licenses are displayed from validation activity when save is clicked.

                if ( (int)ACLicTypeEnumTag.ACLIC_ACIS_CAPTURE_SITE != (int)item.Tag &&
                     (int)ACLicTypeEnumTag.ACLIC_SCANSTATION != (int)item.Tag)
                {
                    bIsRSAAssigned = true;
                    break;
                }
            }

            // If no license assigned to profile and profile is new or does not have a valid a ACIS license, gen error.
            if (!m_bInvokeFromMenu)
            {
                if (m_oCurrentProfile.FeatureLicenseList.Count == 0)
                {
                    // Are there any unassigned RSA licenses left?
                    if (bIsRSAAssigned == true)
                    {
                        // Collect any ACIS licenses from the server before doing validations
                        m_oProfileManager.Refresh();
                        // A null profile and a count of one ask whether any remote-site license is
                        // still free. -1 means yes.
                        int nRemoteSiteLicTypeID = m_oProfileManager.CheckForSufficientACISRemoteSiteLicensing(null, 1);
                        if (nRemoteSiteLicTypeID != -1)
                        {
                            string strMsg = String.Format(m_oRes.GetString("InsufficientACISRemoteSiteLicense"), m_oProfileManager.GetSystemLicenseName(nRemoteSiteLicTypeID));
                            MessageBox.Show(this, strMsg, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Stop);

                            bAllOK = false;
                        }
                    }
                }
            }
        }

        return bAllOK;
    }

    /////////////////////////
    private ArrayList GetEnabledUpDownControls()
    {
        // Null under remote control. Otherwise the list is: poll interval if polling is enabled,
        // retry interval and limit if retry is enabled, then the status interval. The first entry
        // decides which tab a failure selects.
        ArrayList oVec = null;
        if (optCentral.Checked)
        {
            oVec = new ArrayList();
            if (optPollEvery.Checked)
            {
                oVec.Add(updPollEvery);
            }
            if (optTryEvery.Checked)
            {
                oVec.Add(updRetryEvery);
                oVec.Add(updUpto);
            }
            oVec.Add(updCheckEvery);
        }

        return oVec;
    }

    /////////////////////////
    private void ACISProfileForm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
    {
        // Closing without pending changes needs no prompt.
        if (ProfileChanged || this.IsLicenseChanged())
        {
            // the system profile can not be updated, have to do save as
            // if the form isn't closed, need to cancel all properties to keep the panel consistence
            if( m_oCurrentProfile.SystemProfile == ProfileEnum.SITE_PROFILE_CURRENT_LOCAL )
            {
                string strFormat = m_oRes.GetString("IDS_4009");
                string strMsg = string.Format( strFormat, m_oCurrentProfile.Name,System.Environment.NewLine );
                DialogResult result = MessageBox.Show(this, strMsg, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                                           MessageBoxButtons.YesNoCancel,
                                                           MessageBoxIcon.Question);
                if (result == DialogResult.Cancel)
                {
                    e.Cancel = true;
                    return;
                }
                else if(result == DialogResult.Yes )
                {
                    if (DialogResult.Cancel == ChooseSave())
                    {
                        e.Cancel = true;
                        return;
                    }
                }
            }
            else
            {
                // For other profiles, Yes validates and saves in place. Failed validation keeps
                // the form open. A save error is reported and the form still closes.
                string strFormat = m_oRes.GetString("IDS_4002");
                object[] arrArgs={ m_oCurrentProfile.Name };
                string strMsg = String.Format(strFormat, arrArgs);
                DialogResult result = MessageBox.Show(this, strMsg, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                                           MessageBoxButtons.YesNoCancel,
                                                           MessageBoxIcon.Question);
                if (result == DialogResult.Cancel)
                {
                    e.Cancel = true;
                    return;
                }
                else if (result == DialogResult.Yes)
                {
                    // validation first
                    if (!DoValidation())
                    {
                        e.Cancel = true;
                        return;
                    }

                    try
                    {
                        // Same save order as the Save button: polling, volume limits, feature
                        // license deltas.
                        this.Enabled = false;
                        // save and close
                        this.UpdatePollingSetting(m_oCurrentProfile.PollingSetting);
                        bool LicenseChanged = this.UpdateAppliedVolumeLimits(m_oCurrentProfile);
                        LicenseChanged |= UpdateLicense(m_oCurrentProfile);
                        this.UpdateCurrentProfile(m_oCurrentProfile, LicenseChanged);

                        // notify the service has been changed
                        m_oProfileManager.BroadcastChangeNotification();
                    }
                    catch (Exception exc)
                    {
                        ACISGuiUtility.HandleException(this, this.Name + ".Close", 5100, exc, false, m_oRes);
                    }
                    finally
                    {
                        this.Enabled = true;
                    }
                }
            } 	
        }
    }

    ////////////////////////
    public bool ChangeNotified
    {
        // Reports the value of NeedToNotifyServices.
        get { return NeedToNotifyServices; }
    }

    //max limit
    private const decimal cm_nMaxLimit = 2000000000;

    private int AdjustedAssignedSiteCount
    {
        // At least 1. Example: 0 licensed sites gives 1, and 4 gives 4. This is the minimum
        // available count needed to add a license.
        get { return (m_nAssignedSiteCount != 0) ? m_nAssignedSiteCount : 1; }
    }

    private void DecrementAvailableLicense( ListViewItem oLicenseType, int nDecAmount )
    {
        // Subtracts from the shown count. The result can drop below zero because the value is not
        // clamped.
        oLicenseType.SubItems[1].Text = Convert.ToString(Convert.ToInt32(oLicenseType.SubItems[1].Text) - nDecAmount);
    }

    private void IncrementAssignedLicense(ListViewItem oAvaibleLicenseType)
    {
        // Increments the matching assigned row, or adds a new row with count 1 when the license is
        // not assigned yet.
        int nTag = Convert.ToInt32(oAvaibleLicenseType.Tag);
        bool bInAssignedLicense = false;
        foreach (ListViewItem lviAssigedLicense in lvwAssignedFeatureLicense.Items)
        {
            if( Convert.ToInt32(lviAssigedLicense.Tag) == nTag)
            {
                lviAssigedLicense.SubItems[1].Text = Convert.ToString(Convert.ToInt32(lviAssigedLicense.SubItems[1].Text) + 1);
                bInAssignedLicense = true;
                break;
            }
        }
        if(!bInAssignedLicense)
        {
            ListViewItem lviNew = new ListViewItem(oAvaibleLicenseType.Text);
            lviNew.SubItems.Add("1");
            lviNew.Tag = nTag;
            lvwAssignedFeatureLicense.Items.Add(lviNew);
        }
    }

    private ListViewItem GetAssignedLicenseItem(int nLicenseID)
    {
        // Finds the assigned row whose Tag matches the license ID; null when none does.
        ListViewItem lvi1 = null;

        if (lvwAssignedFeatureLicense.Items.Count > 0)
        {
            foreach (ListViewItem lvi2 in lvwAssignedFeatureLicense.Items)
            {
                if (Convert.ToInt32(lvi2.Tag) == nLicenseID)
                {
                    lvi1 = lvi2;
                    break;
                }
            }
        }

        return lvi1;
    }

    private ListViewItem GetAvailableLicenseItem(int nLicenseID)
    {
        // Finds the available row whose Tag matches the license ID; null when none does.
        ListViewItem lvi1 = null;

        if (lvwAvailFeatureLicense.Items.Count > 0)
        {
            foreach (ListViewItem lvi2 in lvwAvailFeatureLicense.Items)
            {
                if (Convert.ToInt32(lvi2.Tag) == nLicenseID)
                {
                    lvi1 = lvi2;
                    break;
                }
            }
        }

        return lvi1;
    }

    private void lvwBatch_Click(object sender, System.EventArgs e)
    {
        // Shared by both batch lists; the sender decides which list's focused item is described.
        this.txtBatchDes.Text = GetFocusedItemDescription( (ListView)sender );
        UpdateButtons();
    }

    private string GetFocusedItemDescription( ListView lvwBatch )
    {
        // Reads the focused item, not the selected one. Returns an empty string when no item is
        // focused.
        string result = string.Empty;
        foreach( ListViewItem lvi in lvwBatch.Items ) 
        {
            if( lvi.Focused )
            {
                result = ( (AcisProfileBatchClass) lvi.Tag).Description;
                break;
            }
        }
        return result;
    }

    private void lvwAvailBatch_Enter(object sender, System.EventArgs e)
    {
        // Each list hands its own control to ACISGuiUtility.ListViewEnter when it gets focus.
        ACISGuiUtility.ListViewEnter(this.lvwAvailBatch);
    }

    private void lvwAssignedBatch_Enter(object sender, System.EventArgs e)
    {
        ACISGuiUtility.ListViewEnter(this.lvwAssignedBatch);
    }

    private void lvwAvailLicense_Enter(object sender, System.EventArgs e)
    {
        // The button state is refreshed as soon as the list gets focus.
        ACISGuiUtility.ListViewEnter(this.lvwAvailFeatureLicense);
        this.UpdateAddFeatureLicenseButton();
    }

    private void lvwAssignedLicense_Enter(object sender, System.EventArgs e)
    {
        ACISGuiUtility.ListViewEnter(this.lvwAssignedFeatureLicense);
        this.UpdateRemoveFeatureLicenseButton();
    }
    
    private void UpdateButtons()
    {
        // In all-classes mode every batch button is disabled. Otherwise each button needs a
        // selection or rows in its source list, and Override needs exactly one assigned row
        // selected.
        bool bSelected = optSelectedBatch.Checked; // When All selected, disabled all buttons
        this.cmdAddBatch.Enabled = bSelected && ( this.lvwAvailBatch.SelectedItems.Count > 0 );
        this.cmdRemoveBatch.Enabled = bSelected && ( this.lvwAssignedBatch.SelectedItems.Count > 0 );
        this.cmdAddAll.Enabled = bSelected && ( this.lvwAvailBatch.Items.Count > 0 );
        this.cmdRemoveAll.Enabled = bSelected && ( this.lvwAssignedBatch.Items.Count > 0 );
        this.cmdOverride.Enabled = bSelected && ( this.lvwAssignedBatch.SelectedItems.Count == 1 );

        // In Auto mode all central-site buttons are disabled. Up needs the first selected row not
        // at the top, and Down needs it not at the bottom. Example: with 3 rows and row 2
        // selected, Down is disabled.
        bool bPriority = this.rdButtonPriority.Checked; //when Auto selected, disable all buttons
        this.cmdAddAssignedCentralSite.Enabled = bPriority && (this.lvwAvailableCentralSites.SelectedItems.Count > 0);
        this.cmdRemoveAssignedCentralSite.Enabled = bPriority && (this.lvwAssignedCentralSites.SelectedItems.Count > 0);
        this.cmdAssignedCentralSiteUp.Enabled = bPriority && (this.lvwAssignedCentralSites.SelectedItems.Count > 0 && this.lvwAssignedCentralSites.SelectedItems[0].Index != 0);
        this.cmdAssignedCentralSiteDown.Enabled = bPriority && (this.lvwAssignedCentralSites.SelectedItems.Count > 0 && this.lvwAssignedCentralSites.SelectedItems[0].Index != (this.lvwAssignedCentralSites.Items.Count - 1));
    }

    private void UpdateAddFeatureLicenseButton()
    {
        // Add needs exactly one available license selected.
        cmdAddLicense.Enabled = ( this.lvwAvailFeatureLicense.Items.Count > 0 ) && ( this.lvwAvailFeatureLicense.SelectedItems.Count == 1 );
    }

    private void UpdateRemoveFeatureLicenseButton()
    {
        this.cmdRemoveLicense.Enabled = ( this.lvwAssignedFeatureLicense.Items.Count > 0 ) && ( this.lvwAssignedFeatureLicense.SelectedItems.Count == 1 );    
    }

    private void UpdateLicensingText()
    {
        // update the assigned. This way the refresh button can drive a synchrnonization with server.
        this.m_oProfileManager.Refresh();

        // update the assigned remote site number       
        ArrayList alSites = (ArrayList)m_oProfileManager.GetAssignedSites( m_oCurrentProfile );
        // Recounts licensed sites the same way as InitStatus, so the count stays current after
        // refreshes.
        m_nAssignedSiteCount = 0;
        foreach ( IAcisRemoteSiteInfo aRemoteSite in alSites )
        {
            if( aRemoteSite.HasLicensesAssigned )
            {
                 m_nAssignedSiteCount++;
            }
        }

        // IDS_4006 gets the licensed site count for both of its placeholders.
        lblAdvisory.Text = String.Format(m_oRes.GetString("IDS_4006"),
             m_nAssignedSiteCount, m_nAssignedSiteCount );
    }

    private void UpdateCurrentProfile( AcisSiteProfile oProfile, bool bLicenseChanged )
    {
        // Refreshes first, so the existence check below sees the current server list.
        m_oProfileManager.Refresh();

        // if the file exist, update it, or else, save it as new
        if (null != m_oProfileManager.GetProfileByName(oProfile.Name))
        {
            m_oProfileManager.UpdateProfile(oProfile, bLicenseChanged);
        }
        else
        {
            m_oProfileManager.AddProfile(oProfile);
        }

        // Reloads every tab from the manager, which also clears the change flags and license
        // deltas.
        this.RefreshForm();
    }

    private bool ValidateProfileLicensing()
    {

        try
        {
            // Here need a sychrnoization checking
            m_oProfileManager.LoadLicenseFromServer();

            // The check covers the profile together with this session's pending deltas and the
            // licensed site count. -1 means the licensing is sufficient.
            int nProfileLicenseID = m_oProfileManager.CheckProfileForSufficientLicensing(
                                                                    this.m_oCurrentProfile,
                                                                    this.m_oLicChangeHash,      // This is the configurable license hash
                                                                    this.m_nAssignedSiteCount
                                                                    );

            // When nProfileLicenseID == -1, license is sufficient
            if ( nProfileLicenseID != -1)
            {

                // Get the assigned sites
                string strSiteName = "",
                       strDelim = "";
                // Collects the sites whose ProfileID matches this profile. Their names are joined
                // with commas for the warning.
                ArrayList alAssignedSites = new ArrayList();
                ArrayList alSites = (ArrayList)m_oProfileManager.GetAssignedSites( m_oCurrentProfile );
                foreach ( AcisRemoteSiteInfo aSite in alSites )
                {
                    if( aSite.ProfileID == m_oCurrentProfile.ProfileID)
                    {
                        alAssignedSites.Add(aSite);
                        strSiteName += strDelim + aSite.SiteName;
                        strDelim=",";
                    }
                }
                
                // Warn user of the potential error
                string strErrorMsg = String.Format(m_oRes.GetString("IDS_3003"),
                        m_oCurrentProfile.Name,
                        strSiteName,
                        m_oCurrentProfile.GetLicenseNameByID( nProfileLicenseID )
                        );
                
                MessageBox.Show(this, strErrorMsg, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
                
                // Assign the current profile to a system profile
                IAcisSiteProfile oLocalProfile = m_oProfileManager.GetSystemProfile( ProfileEnum.SITE_PROFILE_CURRENT_LOCAL );
                m_oProfileManager.AssignProfileToSites(oLocalProfile, alAssignedSites);

                return false;
            }
        }
        catch (Exception exc)
        {
            // An exception is reported and the method still returns true, so cmdSave_Click goes on
            // to save.
            ACISGuiUtility.HandleException(this, this.Name + ".ValidateProfileLicensing", 5100, exc, false, m_oRes);
        }

        return true;
    }


        
    private void DisableTabBatchClassAccelerator()
    {
        // An empty caption removes the button's mnemonic while the batch class tab is hidden.
        cmdAddBatch.Text    = "";
        cmdAddAll.Text      = "";
        cmdRemoveBatch.Text = "";
        cmdRemoveAll.Text   = "";
        cmdOverride.Text    = "";
    }

    private void EnableTabBatchClassAccelerator()
    {
        // Restores the captions, with their mnemonics, from the form resources.
        cmdAddBatch.Text    = m_oResources.GetString("cmdAddBatch.Text");
        cmdAddAll.Text      = m_oResources.GetString("cmdAddAll.Text");
        cmdRemoveBatch.Text = m_oResources.GetString("cmdRemoveBatch.Text");
        cmdRemoveAll.Text   = m_oResources.GetString("cmdRemoveAll.Text");
        cmdOverride.Text    = m_oResources.GetString("cmdOverride.Text");
    }
    
    private void DisableTabStationLicensingAccelerator()
    {
        // Same blanking for the station licensing tab.
        cmdAddLicense.Text    = "";
        cmdRemoveLicense.Text = "";
        cmdRefresh.Text       = "";
    }

    private void EnableTabStationLicensingAccelerator()
    {
        // Same restoring for the station licensing tab.
        cmdAddLicense.Text    = m_oResources.GetString("cmdAddLicense.Text");
        cmdRemoveLicense.Text = m_oResources.GetString("cmdRemoveLicense.Text");
        cmdRefresh.Text       = m_oResources.GetString("cmdRefresh.Text");

    }

    private void DisableTabVolumeLicensingAccelerator()
    {
        // Same blanking for the volume licensing tab's refresh button.
        cmdRefreshAvailableLicense.Text = String.Empty;
    }

    private void EnableTabVolumeLicensingAccelerator()
    {
        // Same restoring for the volume licensing tab's refresh button.
        cmdRefreshAvailableLicense.Text = m_oResources.GetString("cmdRefreshAvailableLicense.Text");
    }

    private void lvwAppliedLimits_ItemChecked(object sender, System.Windows.Forms.ItemCheckedEventArgs e)
    {
        // Only changes made by the user count: the list must be enabled and its tab must hold
        // focus. Checks set while the list is rebuilt (list disabled) and resets made elsewhere
        // are ignored.
        if( !(e.Item.ListView.Enabled && e.Item.ListView.Parent.ContainsFocus ))
        {
            return;
        }

        // Checking starts both limits at 0. Unchecking puts NoLimit back in both limit columns.
        if(e.Item.Checked)
        {            
            e.Item.SubItems[2].Text = "0";
            e.Item.SubItems[3].Text = "0";
        }
        else
        {
            e.Item.SubItems[2].Text = m_oRes.GetString( "NoLimit" );
            e.Item.SubItems[3].Text = m_oRes.GetString( "NoLimit" );
        }
        // Selecting and focusing the row lets a following click open its cells for editing.
        e.Item.Selected = true;
        e.Item.Focused = true;
        this.ProfileChanged = true;
        m_bLicVolumeChanged = true;
    }    

    private void lvwAppliedLimits_Click(object sender, System.EventArgs e)
    {
        // A click that arrives while a cell is open only ends the editing state, so one click is
        // not taken as both finishing one edit and starting another.
        if( m_bEditing )
        {
            m_bEditing = false;
            return;
        }

        // if lvwAppliedLimits contains not items or selected item is not checked
        // never show the edit box.
        if( lvwAppliedLimits.SelectedItems.Count == 0
            || !lvwAppliedLimits.SelectedItems[0].Checked )
        {
            return;
        }

        m_nCurrentRow = lvwAppliedLimits.SelectedIndices[0];
        
        Rectangle r;
        // Only the cell under the mouse is edited, and only if GetSelectedCellRect allows that
        // column.
        if(GetSelectedCellRect((AcisVolumeLicense)lvwAppliedLimits.SelectedItems[0].Tag, out r, out m_nCurrentColumn))
        {
            txtCell.Text = lvwAppliedLimits.SelectedItems[0].SubItems[m_nCurrentColumn].Text;
            txtCell.Font = lvwAppliedLimits.Font;
            txtCell.Bounds = r;
            txtCell.Visible = true;
            txtCell.Parent = lvwAppliedLimits; //must be made a child of lvwAppliedLimits or focus cannot be set on it
            txtCell.Refresh();
            txtCell.SelectAll();
            txtCell.Focus();

            //text box control will consider using a mouse as a modification, 
            //so clear the modification flag. If have typed something in text box, 
            //the flag will be TRUE.

            txtCell.Modified = false;

            m_bEditing = true;
            m_bEditCanceled = false;
            // Removing the CancelButton lets Esc reach txtCell_KeyPress instead of closing the
            // form. txtCell_Leave puts it back.
            m_oCancelButtonSave = CancelButton;
            CancelButton = null;
        }
    }

    private bool GetSelectedCellRect( AcisVolumeLicense oLic, out Rectangle oRect, out int nCol )
    {
        bool bRes = false;
        oRect = new Rectangle();

        // Returns the cursor position.
        Point ptCursor = lvwAppliedLimits.PointToClient(Cursor.Position);

        // Get the bounds of the item.
        Rectangle rcItemBounds = lvwAppliedLimits.SelectedItems[0].Bounds; 
        
        // Column widths are added up from the left to find the cell under the cursor. Example with
        // widths 120, 80, 80, 80: x = 250 falls in column 2 (200 to 280).
        int nTestX = 0;
        nCol = 0;
        foreach (ColumnHeader ch in lvwAppliedLimits.Columns)
        { 
            Rectangle rect = new Rectangle(nTestX, rcItemBounds.Y, ch.Width, rcItemBounds.Height); 
            nTestX += ch.Width; 
            // The absolute limit (column 3) is always editable. The periodic limit (column 2) is
            // editable only when the license period is not unlimited. Other columns return false.
            if (rect.Contains(ptCursor) && nCol == 3)
            {
                oRect = rect;
                bRes = true;
                break;
            }
            else if (rect.Contains(ptCursor) && nCol == 2
                        && oLic.Period != ACLicPeriodEnumTag.ACLIC_PERIOD_UNLIMITED)
            {
                oRect = rect;
                bRes = true;
                break;                
            }
            ++nCol; 
        } 

        return bRes;
    }

    private void txtCell_Leave(object sender, System.EventArgs e)
    {
        // Enter, Tab or a focus change lead here with the flag clear. An invalid value returns
        // early; ValidateVolumeLicenseLimit has already put the focus back in the editor.
        if( !m_bEditCanceled )                  //Leave was triggered by hitting enter or tab
        {
            if( !ValidateVolumeLicenseLimit(txtCell, (m_nCurrentColumn == 2),  //but the value was invalid
                 (AcisVolumeLicense)lvwAppliedLimits.Items[m_nCurrentRow].Tag))
            {
                return;
            }

            // The validated, normalised text is written into the cell being edited.
            lvwAppliedLimits.Items[m_nCurrentRow].SubItems[m_nCurrentColumn].Text = txtCell.Text;

            // Only real typing marks a change; the Modified flag was cleared when the editor
            // opened.
            if( txtCell.Modified )
            {
                this.ProfileChanged = true;
                m_bLicVolumeChanged = true;
            }
        }

        // The editor is hidden and the saved CancelButton restored on both the save and the cancel
        // paths.
        txtCell.Visible = false;
        CancelButton = m_oCancelButtonSave;
    }

    private void txtCell_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
    {
        // press Esc, don't save and close the edit box
        if( e.KeyChar == 27 )
        {
            m_bEditCanceled = true;
            m_bEditing = false;
            e.Handled = true;
            txtCell.Visible = false;
        }
        // press Enter or Tab, save and close the edit box
        else if( e.KeyChar == '\r' || e.KeyChar == '\t')
        {
            m_bEditCanceled = false;
            m_bEditing = false;
            e.Handled = true;
            txtCell.Parent.Focus();
        }
        // press BackSapce, keep the edit box and continue editing
        else if ( e.KeyChar == 8)
        {
            // do nothing here
        }
        // otherwise, limit the input string only integer
        else
        {
            // Any other non-digit key is swallowed.
            if (e.KeyChar < '0' || e.KeyChar > '9')
            {
                e.Handled = true;
            }
        }
    }

    private bool ValidateVolumeLicenseLimit(TextBox oTextBox, bool bIsPeriodic, AcisVolumeLicense oLicense)
    {
        // Empty, unparsable or overflowing text all become 0.
        decimal nNum = new Decimal(0);

        try
        {
            if( oTextBox.Text.Length != 0 )
            {
                nNum = decimal.Parse( oTextBox.Text );
            }
        }
        catch( OverflowException )
        {
            nNum = new Decimal(0);
        }
        catch( FormatException )
        {
            nNum = new Decimal(0);
        }

        // The text is rewritten in normalised form. Example: "007" becomes "7".
        oTextBox.Text = nNum.ToString();

        // Values above cm_nMaxLimit (2,000,000,000) are refused and the editor keeps focus.
        if( nNum > cm_nMaxLimit )
        {
            MessageBox.Show(
                this,
                m_oRes.GetString("LicenseLimitMax"),
                DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Stop
            );

            oTextBox.Focus();
            oTextBox.SelectAll();
            return false;
        }
        else if( bIsPeriodic && nNum > oLicense.PeriodicMaximum )
        {
            string strPeriod;
            // Any period other than monthly is named yearly here. Unlimited licenses never reach
            // this point, because their periodic column cannot be edited.
            if( oLicense.Period == ACLicPeriodEnumTag.ACLIC_PERIOD_MONTHLY )
            {
                strPeriod = m_oRes.GetString("Monthly");
            }
            else
            {
                strPeriod = m_oRes.GetString("Yearly");
            }

            string strWarning = string.Format( 
                m_oRes.GetString("LicenseLimitWarning"),
                oLicense.LicenseType,
                strPeriod
                );

            DialogResult result = MessageBox.Show(
                this,
                strWarning,
                DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"),
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Asterisk
                );

            if(result == DialogResult.No)
            {
                oTextBox.Focus();
                oTextBox.SelectAll();
                return false;
            }
        }

        return true;
    }

    private void cmdRefreshAvailableLicense_Click(object sender, System.EventArgs e)
    {
        // The order matters: reload the server licenses, capture the checked rows, rebuild the
        // rows without profile data, apply the captured rows, then check them against the server.
        cmdRefreshAvailableLicense.Enabled = false;

        InitAvailableVolumeLicense();
        ICollection oChangedList = GetAppliedListviewLimits();
        InitAppliedLicenseLimits(false);
        SetAppliedLimitsProperies(oChangedList);
        ValidateAppliedLicenseLimits(false);
        
        cmdRefreshAvailableLicense.Enabled = true;
    }

    private void InitRescanLocationAndRetainImages()
    {
        // Setting Checked raises the option handlers, which write back to the profile and set
        // ProfileChanged. InitStatus clears that flag afterwards. A location matching no case
        // leaves the options as they were.
        switch( m_oCurrentProfile.RescanLocation )
        {
            case ACIProcessLocationEnum.ACI_PROCESS_LOCATION_BATCH_CREATION_SITE:
                this.optBatchCreationSite.Checked = true;
                break;
            case ACIProcessLocationEnum.ACI_PROCESS_LOCATION_CENTRAL_SITE:
                this.optCentralSite.Checked = true;
                break;
            case ACIProcessLocationEnum.ACI_PROCESS_LOCATION_ERROR_SITE:
                this.optErrorSite.Checked = true;
                break;
        }
        // Sets the Retain Images box from the profile; its CheckedChanged handler then writes the
        // same value back.
        this.chkRetainImages.Checked = m_oCurrentProfile.RetainImages;
    }

    private void ctrlBatchRouting_ContentChanged(object oObject)
    {
        // The event carries the edited module. Its location and site GUID are copied onto the
        // profile's module with the same UniqueID.
        AcisProfileModule oSourceModule = (AcisProfileModule)oObject;
        
        // for sync, get the location from the profile
        AcisProfileModule oDestModule = (AcisProfileModule)m_oCurrentProfile.GetModuleByID(oSourceModule.UniqueID);

        oDestModule.Location = oSourceModule.Location;
        oDestModule.SiteGUID = oSourceModule.SiteGUID;

        this.ProfileChanged = true;
    }

    private void optCentralSite_CheckedChanged(object sender, System.EventArgs e)
    {
        // Each rescan option writes the checked choice into the profile and marks a change. Both
        // the option being checked and the one being unchecked raise this.
        UpdateRescanLocation();
        this.ProfileChanged = true;
    }

    private void optErrorSite_CheckedChanged(object sender, System.EventArgs e)
    {
        UpdateRescanLocation();
        this.ProfileChanged = true;
    }

    private void optBatchCreationSite_CheckedChanged(object sender, System.EventArgs e)
    {
        UpdateRescanLocation();
        this.ProfileChanged = true;
    }

    private void UpdateRescanLocation()
    {
        // The first checked option wins, tested in the order batch creation site, central site,
        // error site.
        if( optBatchCreationSite.Checked )
        {
            m_oCurrentProfile.RescanLocation = ACIProcessLocationEnum.ACI_PROCESS_LOCATION_BATCH_CREATION_SITE;
        }
        else if( optCentralSite.Checked )
        {
            m_oCurrentProfile.RescanLocation = ACIProcessLocationEnum.ACI_PROCESS_LOCATION_CENTRAL_SITE;
        }
        else if( optErrorSite.Checked )
        {
            m_oCurrentProfile.RescanLocation = ACIProcessLocationEnum.ACI_PROCESS_LOCATION_ERROR_SITE;
        }
    }
    
    private void chkRetainImages_CheckedChanged(object sender, System.EventArgs e)
    {
        // Written straight into the profile, like the rescan location.
        m_oCurrentProfile.RetainImages = chkRetainImages.Checked;
        this.ProfileChanged = true;
    }

    private string GetPeriodString( ACLicPeriodEnumTag ePeriod )
    {
        // Maps a period to its display text; an unknown period gives an empty string.
        switch( ePeriod )
        {
            case ACLicPeriodEnumTag.ACLIC_PERIOD_UNLIMITED:
                return m_oRes.GetString("None");
            case ACLicPeriodEnumTag.ACLIC_PERIOD_MONTHLY:
                return m_oRes.GetString("Monthly");
            case ACLicPeriodEnumTag.ACLIC_PERIOD_YEARLY:
                return m_oRes.GetString("Yearly");
        }
        return "";
    }
    
        
    private void cbBoxPreferredSite_SelectedIndexChanged(object sender, EventArgs e)
    {
        OnChangeToBusinessContinuityTab();
    }

    private void rdButtonAuto_CheckedChanged(object sender, EventArgs e)
    {
        // Both mode radios raise CheckedChanged on a switch, so the priorities are rewritten
        // twice.
        OnChangeToBusinessContinuityTab();
    }

    private void rdButtonPriority_CheckedChanged(object sender, EventArgs e)
    {
        OnChangeToBusinessContinuityTab();
    }

    private void FillBusinessContinuityTab()
    {
        // Loads the lists from the profile, then writes the priorities back in their normalised
        // form.
        this.LoadCentralSitePriority();
        this.SetCentralSitePriority();
    }

    private void LoadCentralSitePriority()
    {
        // A negative stored priority marks Auto mode. The absolute value is kept as the order.
        // Example: -2 is stored as 2 and switches the radio to Auto.
        bool bNegative = false;
        this.lvwAvailableCentralSites.Items.Clear();
        this.lvwAssignedCentralSites.Items.Clear();

        Hashtable oSitePriorityHash = new Hashtable();
        foreach (ISitePriority oItem in m_oCurrentProfile.SitePriorityList)
        {
            if(oItem.Priority < 0)
            {
                bNegative = true;
                oSitePriorityHash.Add(oItem.SiteGuid, oItem.Priority * -1);
            }
            else
            {
                oSitePriorityHash.Add(oItem.SiteGuid, oItem.Priority);
            }
        }                                           

        // Assigned sites are sorted by priority and added in that order, so their row positions
        // reproduce the stored order.
        SortedList oSortedList = new SortedList();
        foreach (ICentralSiteInfo oSiteInfo in m_oProfileManager.GetAlternateSites())
        {
            if (oSitePriorityHash.ContainsKey(oSiteInfo.SiteGuid))
            {
                int nIndex = (int)oSitePriorityHash[oSiteInfo.SiteGuid];
                oSortedList.Add(nIndex, oSiteInfo);
            }
            else
            {
                // Sites without a stored priority go to the available list.
                this.AddCentralSiteToAvailable(oSiteInfo, false);
            }
        }

        for (int i = 0; i < oSortedList.Count; ++i)
        {
            this.AddCentralSiteToAssigned((ICentralSiteInfo)oSortedList.GetByIndex(i), false);
        }

        // Auto is chosen when any priority is negative or when the profile has none stored.
        if (bNegative || m_oCurrentProfile.SitePriorityList.Count == 0)
        {
            this.rdButtonAuto.Checked = true;
            this.rdButtonPriority.Checked = false;
        }
        else
        {
            this.rdButtonAuto.Checked = false;
            this.rdButtonPriority.Checked = true;
        }
    }

    private bool SiteGuidIsInCurrentProfileSitePriorityList(Guid oSiteGuid)
    {
        foreach (ISitePriority oItem in m_oCurrentProfile.SitePriorityList)
        {
            if (oItem.SiteGuid.Equals(oSiteGuid))
            {
                return true;
            }
        }
        return false;
    }

    private void SetCentralSitePriority()
    {
        // Available sites lose any stored priority.
        foreach(ListViewItem oAvailItem in this.lvwAvailableCentralSites.Items)
        {
            ICentralSiteInfo oSiteInfo = (ICentralSiteInfo)oAvailItem.Tag;
            this.m_oCurrentProfile.DeleteSitePriority(oSiteInfo.SiteGuid);
        }

        // Each assigned row gets its position plus one, negated in Auto mode. Example: three rows
        // in Auto mode store -1, -2 and -3.
        int nPriority = 1;
        if (this.rdButtonPriority.Checked == false)
        {
            nPriority = -1;
        }

        foreach(ListViewItem oAssignedItem in this.lvwAssignedCentralSites.Items)
        {
            ICentralSiteInfo oSiteInfo = (ICentralSiteInfo)oAssignedItem.Tag;
            this.m_oCurrentProfile.AddSitePriority((oAssignedItem.Index + 1) * nPriority, oSiteInfo.SiteGuid);
        }
    }

    private void UpdatePriorityListUIElements()
    {
        // Leaving priority mode clears both selections, and both lists are disabled.
        if (this.rdButtonPriority.Checked == false)
        {
            this.lvwAvailableCentralSites.SelectedItems.Clear();
            this.lvwAssignedCentralSites.SelectedItems.Clear();
        }

        this.lvwAssignedCentralSites.Enabled = this.rdButtonPriority.Checked;
        this.lvwAvailableCentralSites.Enabled = this.rdButtonPriority.Checked;

        // The order column is renumbered from the row positions.
        foreach (ListViewItem oItem in this.lvwAssignedCentralSites.Items)
        {
            oItem.SubItems[1].Text = (oItem.Index + 1).ToString();
        }
    }

    private void OnChangeToBusinessContinuityTab()
    {
        // Any change on this tab rewrites the priorities, marks the profile changed, and refreshes
        // the buttons and the numbering.
        SetCentralSitePriority();
        this.ProfileChanged = true;
        this.UpdateButtons();
        this.UpdatePriorityListUIElements();
    }

    private void cmdRemoveAssignedCentralSite_Click(object sender, EventArgs e)
    {
        // Each selected assigned site is moved back to the available list, then the priorities are
        // rewritten.
        foreach (ListViewItem oItem in this.lvwAssignedCentralSites.SelectedItems)
        {
            this.AddCentralSiteToAvailable((ICentralSiteInfo)oItem.Tag, true);
            this.lvwAssignedCentralSites.Items.Remove(oItem);
        }
        this.OnChangeToBusinessContinuityTab();
        this.UpdateButtons();
    }

    private void cmdAddAssignedCentralSite_Click(object sender, EventArgs e)
    {
        // Each selected available site is appended to the end of the assigned list, so it gets the
        // lowest priority.
        foreach (ListViewItem oItem in this.lvwAvailableCentralSites.SelectedItems)
        {
            this.AddCentralSiteToAssigned((ICentralSiteInfo)oItem.Tag, true);
            this.lvwAvailableCentralSites.Items.Remove(oItem);
        }
        this.OnChangeToBusinessContinuityTab();
        this.UpdateButtons();
    }

    private void AddCentralSiteToAssigned(ICentralSiteInfo oSiteInfo, bool bSelectNewItem)
    {
        // Clearing both selections leaves only the new row selected, and only when bSelectNewItem
        // is true.
        this.lvwAvailableCentralSites.SelectedItems.Clear();
        this.lvwAssignedCentralSites.Focus();
        this.lvwAssignedCentralSites.SelectedItems.Clear();
        ListViewItem oNewListItem = new ListViewItem(oSiteInfo.SiteName, this.lvwAssignedCentralSites.Items.Count-1);
        oNewListItem.Tag = oSiteInfo;
        oNewListItem.SubItems.Add("");
        this.lvwAssignedCentralSites.Items.Add(oNewListItem);
        oNewListItem.Selected = bSelectNewItem;
        oNewListItem.Focused = true;
        // The order column shows the new row's position plus one.
        oNewListItem.SubItems[1].Text = (oNewListItem.Index + 1).ToString();
    }

    private void AddCentralSiteToAvailable(ICentralSiteInfo oSiteInfo, bool bSelectNewItem)
    {
        this.lvwAssignedCentralSites.SelectedItems.Clear();
        this.lvwAvailableCentralSites.Focus();
        this.lvwAvailableCentralSites.SelectedItems.Clear();
        ListViewItem oNewListItem = new ListViewItem(oSiteInfo.SiteName);
        oNewListItem.Tag = oSiteInfo;
        // The available list is sorted, so the returned site lands in name order.
        this.lvwAvailableCentralSites.Items.Add(oNewListItem).Selected = bSelectNewItem;
        oNewListItem.Focused = true;
    }

    private void lvwAvailableCentralSites_SelectedIndexChanged(object sender, EventArgs e)
    {
        this.UpdateButtons();
    }

    private void lvwAssignedCentralSites_SelectedIndexChanged(object sender, EventArgs e)
    {
        this.UpdateButtons();
    }

    /// <summary>
    /// Double-clicking an available site adds it, same as the Add button.
    /// </summary>
    private void lvwAvailableCentralSites_DoubleClick(object sender, EventArgs e)
    {
        this.cmdAddAssignedCentralSite_Click(sender, e);
    }

    /// <summary>
    /// Double-clicking an assigned site removes it, same as the Remove button.
    /// </summary>
    private void lvwAssignedCentralSites_DoubleClick(object sender, EventArgs e)
    {
        this.cmdRemoveAssignedCentralSite_Click(sender, e);
    }

    private void cmdAssignedCentralSiteDown_Click(object sender, EventArgs e)
    {
        this.MoveSelectedListViewItem(this.lvwAssignedCentralSites, false);
    }

    private void cmdAssignedCentralSiteUp_Click(object sender, EventArgs e)
    {
        this.MoveSelectedListViewItem(this.lvwAssignedCentralSites, true);
    }

    private void MoveSelectedListViewItem(ListView lv, bool bMoveUp)
    {
        // Moves the first selected row one place up or down. Example: the row at index 2 moved up
        // is reinserted at index 1. Rows already at the edge do not move.
        if (lv.SelectedItems.Count < 1)
        {
            return;
        }
        int nSelectedIndex = lv.SelectedItems[0].Index;
        if (bMoveUp)
        {
            if (nSelectedIndex != 0)
            {
                ListViewItem lvi = lv.SelectedItems[0];
                lv.Items.Remove(lvi);
                lv.Items.Insert(nSelectedIndex-1, lvi);
                lv.Refresh();
                lv.Focus();
                // Priorities are rewritten from the new order.
                this.OnChangeToBusinessContinuityTab();
            }
        }
        else
        {
            if (nSelectedIndex != lv.Items.Count - 1)
            {
                ListViewItem lvi = lv.SelectedItems[0];
                lv.Items.Remove(lvi);
                lv.Items.Insert(nSelectedIndex+1, lvi);
                lv.Refresh();
                lv.Focus();
                this.OnChangeToBusinessContinuityTab();
            }
        }
    }

    private void lvwAssignedCentralSites_ItemDrag(object sender, ItemDragEventArgs e)
    {
        // The drag payload is the list's selected-items collection.
        this.lvwAssignedCentralSites.DoDragDrop(this.lvwAssignedCentralSites.SelectedItems, DragDropEffects.Move);
    }

    private void lvwAssignedCentralSites_DragEnter(object sender, DragEventArgs e)
    {
        // Move is allowed only when the payload is a ListView selected-items collection, matched
        // by its type name.
        for (int i = e.Data.GetFormats().Length - 1; i >= 0; i--)
        {
            if(e.Data.GetFormats()[i].Equals("System.Windows.Forms.ListView+SelectedListViewItemCollection"))
            {
                e.Effect = DragDropEffects.Move;
            }
        }
    }

    private void lvwAssignedCentralSites_DragDrop(object sender, DragEventArgs e)
    {
        // The drop needs a selection and an item under the drop point.
        if (this.lvwAssignedCentralSites.SelectedItems.Count == 0)
        {
            return;
        }
        Point p1 = this.lvwAssignedCentralSites.PointToClient(new Point(e.X, e.Y));
        ListViewItem oViewItem = this.lvwAssignedCentralSites.GetItemAt(p1.X, p1.Y);
        if (oViewItem == null)
        {
            return;
        }
        int nIndex = oViewItem.Index;
        // The selection is copied, because inserting and removing rows changes it.
        ListViewItem[] oSelectedItems = new ListViewItem[this.lvwAssignedCentralSites.SelectedItems.Count];
        for (int i = 0; i <= this.lvwAssignedCentralSites.SelectedItems.Count - 1; i++)
        {
            oSelectedItems[i] = this.lvwAssignedCentralSites.SelectedItems[i];
        }
        for (int i = 0; i < oSelectedItems.GetLength(0); i++)
        {
            ListViewItem movingItem = oSelectedItems[i];
            int newIndex = nIndex;
            // Dropping a row onto itself ends the drop without changes.
            if (newIndex == movingItem.Index)
            {
                return;
            }
            // A clone is inserted before the original is removed. Moving down inserts after the
            // target. Example: A,B,C,D with A dropped on C gives B,C,A,D. Moving up inserts at the
            // target: D dropped on B gives A,D,B,C.
            if (movingItem.Index < newIndex)
            {
                newIndex++;
            }
            else
            {
                newIndex = nIndex + i;
            }
            ListViewItem lvi = (ListViewItem)movingItem.Clone();
            this.lvwAssignedCentralSites.Items.Insert(newIndex, lvi);
            this.lvwAssignedCentralSites.Items.Remove(movingItem);
        }
        this.UpdateButtons();
        // Priorities and numbering are rewritten from the new order.
        OnChangeToBusinessContinuityTab();
    }

    void RefreshForm()
    {
        // Used after a save to reload every tab from the manager.
        InitStatus();
    }

}
#endregion
}
