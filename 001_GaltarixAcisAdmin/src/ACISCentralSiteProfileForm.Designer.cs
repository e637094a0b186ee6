namespace Galtarix.Acis.Admin
{
	partial class ACISCentralSiteProfileForm
	{
		private System.ComponentModel.Container components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ACISCentralSiteProfileForm));
			this.cmdHelp = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdOK = new System.Windows.Forms.Button();
			this.ctrlTab = new System.Windows.Forms.TabControl();
			this.tabBatchRouting = new System.Windows.Forms.TabPage();
			this.chkRetainImages = new System.Windows.Forms.CheckBox();
			this.grpRescanLocation = new System.Windows.Forms.GroupBox();
			this.optErrorSite = new System.Windows.Forms.RadioButton();
			this.optCentralSite = new System.Windows.Forms.RadioButton();
			this.ctrlBatchRouting = new Galtarix.Acis.Admin.ACISBatchRoutingCtrl();
			this.tabBatchClassOverride = new System.Windows.Forms.TabPage();
			this.lblAvailableBatchClasses = new System.Windows.Forms.Label();
			this.lblBatchDescription = new System.Windows.Forms.Label();
			this.txtBatchDescription = new System.Windows.Forms.TextBox();
			this.lvwAvailableBatch = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.cmdOverride = new System.Windows.Forms.Button();
			this.clmBatchClassName = new System.Windows.Forms.ColumnHeader();
			this.clmOverridenModule = new System.Windows.Forms.ColumnHeader();
			this.ctrlTab.SuspendLayout();
			this.tabBatchRouting.SuspendLayout();
			this.grpRescanLocation.SuspendLayout();
			this.tabBatchClassOverride.SuspendLayout();
			this.SuspendLayout();
			// 
			// cmdHelp
			// 
			resources.ApplyResources(this.cmdHelp, "cmdHelp");
			this.cmdHelp.Name = "cmdHelp";
			this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
			// 
			// cmdCancel
			// 
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.cmdCancel, "cmdCancel");
			this.cmdCancel.Name = "cmdCancel";
			// 
			// cmdOK
			// 
			resources.ApplyResources(this.cmdOK, "cmdOK");
			this.cmdOK.Name = "cmdOK";
			this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
			// 
			// ctrlTab
			// 
			this.ctrlTab.Controls.Add(this.tabBatchRouting);
			this.ctrlTab.Controls.Add(this.tabBatchClassOverride);
			resources.ApplyResources(this.ctrlTab, "ctrlTab");
			this.ctrlTab.Name = "ctrlTab";
			this.ctrlTab.SelectedIndex = 0;
			this.ctrlTab.SelectedIndexChanged += new System.EventHandler(this.ctrlTab_SelectedIndexChanged);
			// 
			// tabBatchRouting
			// 
			this.tabBatchRouting.Controls.Add(this.chkRetainImages);
			this.tabBatchRouting.Controls.Add(this.grpRescanLocation);
			this.tabBatchRouting.Controls.Add(this.ctrlBatchRouting);
			resources.ApplyResources(this.tabBatchRouting, "tabBatchRouting");
			this.tabBatchRouting.Name = "tabBatchRouting";
			this.tabBatchRouting.UseVisualStyleBackColor = true;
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
			this.grpRescanLocation.Controls.Add(this.optErrorSite);
			this.grpRescanLocation.Controls.Add(this.optCentralSite);
			resources.ApplyResources(this.grpRescanLocation, "grpRescanLocation");
			this.grpRescanLocation.Name = "grpRescanLocation";
			this.grpRescanLocation.TabStop = false;
			// 
			// optErrorSite
			// 
			resources.ApplyResources(this.optErrorSite, "optErrorSite");
			this.optErrorSite.Name = "optErrorSite";
			this.optErrorSite.CheckedChanged += new System.EventHandler(this.optErrorSite_CheckedChanged);
			// 
			// optCentralSite
			// 
			resources.ApplyResources(this.optCentralSite, "optCentralSite");
			this.optCentralSite.Checked = true;
			this.optCentralSite.Name = "optCentralSite";
			this.optCentralSite.TabStop = true;
			this.optCentralSite.CheckedChanged += new System.EventHandler(this.optCentralSite_CheckedChanged);
			// 
			// ctrlBatchRouting
			// 
			resources.ApplyResources(this.ctrlBatchRouting, "ctrlBatchRouting");
			this.ctrlBatchRouting.Name = "ctrlBatchRouting";
			this.ctrlBatchRouting.ContentChanged += new Galtarix.Acis.Admin.BatchRoutingCtrlEventHandler(this.ctrlBatchRouting_ContentChanged);
			// 
			// tabBatchClassOverride
			// 
			this.tabBatchClassOverride.Controls.Add(this.lblAvailableBatchClasses);
			this.tabBatchClassOverride.Controls.Add(this.lblBatchDescription);
			this.tabBatchClassOverride.Controls.Add(this.txtBatchDescription);
			this.tabBatchClassOverride.Controls.Add(this.lvwAvailableBatch);
			this.tabBatchClassOverride.Controls.Add(this.cmdOverride);
			resources.ApplyResources(this.tabBatchClassOverride, "tabBatchClassOverride");
			this.tabBatchClassOverride.Name = "tabBatchClassOverride";
			this.tabBatchClassOverride.UseVisualStyleBackColor = true;
			// 
			// lblAvailableBatchClasses
			// 
			resources.ApplyResources(this.lblAvailableBatchClasses, "lblAvailableBatchClasses");
			this.lblAvailableBatchClasses.Name = "lblAvailableBatchClasses";
			// 
			// lblBatchDescription
			// 
			resources.ApplyResources(this.lblBatchDescription, "lblBatchDescription");
			this.lblBatchDescription.Name = "lblBatchDescription";
			// 
			// txtBatchDescription
			// 
			resources.ApplyResources(this.txtBatchDescription, "txtBatchDescription");
			this.txtBatchDescription.Name = "txtBatchDescription";
			this.txtBatchDescription.ReadOnly = true;
			// 
			// lvwAvailableBatch
			// 
			this.lvwAvailableBatch.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
			this.lvwAvailableBatch.FullRowSelect = true;
			this.lvwAvailableBatch.HideSelection = false;
			resources.ApplyResources(this.lvwAvailableBatch, "lvwAvailableBatch");
			this.lvwAvailableBatch.MultiSelect = false;
			this.lvwAvailableBatch.Name = "lvwAvailableBatch";
			this.lvwAvailableBatch.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.lvwAvailableBatch.UseCompatibleStateImageBehavior = false;
			this.lvwAvailableBatch.View = System.Windows.Forms.View.Details;
			this.lvwAvailableBatch.SelectedIndexChanged += new System.EventHandler(this.lvwAvailableBatch_SelectedIndexChanged);
			// 
			// columnHeader1
			// 
			resources.ApplyResources(this.columnHeader1, "columnHeader1");
			// 
			// columnHeader2
			// 
			resources.ApplyResources(this.columnHeader2, "columnHeader2");
			// 
			// cmdOverride
			// 
			resources.ApplyResources(this.cmdOverride, "cmdOverride");
			this.cmdOverride.Name = "cmdOverride";
			this.cmdOverride.Click += new System.EventHandler(this.cmdOverride_Click);
			// 
			// clmBatchClassName
			// 
			resources.ApplyResources(this.clmBatchClassName, "clmBatchClassName");
			// 
			// clmOverridenModule
			// 
			resources.ApplyResources(this.clmOverridenModule, "clmOverridenModule");
			// 
			// ACISCentralSiteProfileForm
			// 
			resources.ApplyResources(this, "$this");
			this.AcceptButton = this.cmdOK;
			this.CancelButton = this.cmdCancel;
			this.Controls.Add(this.ctrlTab);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.cmdHelp);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ACISCentralSiteProfileForm";
			this.ShowInTaskbar = false;
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ACISCentralSiteProfileForm_HelpRequested);
			this.ctrlTab.ResumeLayout(false);
			this.tabBatchRouting.ResumeLayout(false);
			this.tabBatchRouting.PerformLayout();
			this.grpRescanLocation.ResumeLayout(false);
			this.grpRescanLocation.PerformLayout();
			this.tabBatchClassOverride.ResumeLayout(false);
			this.tabBatchClassOverride.PerformLayout();
			this.ResumeLayout(false);
		}

		#endregion
	}
}
