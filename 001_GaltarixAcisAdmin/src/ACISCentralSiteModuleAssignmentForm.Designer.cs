namespace Galtarix.Acis.Admin
{
	partial class ACISCentralSiteModuleAssignmentForm
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ACISCentralSiteModuleAssignmentForm));
			this.optOverrideRouting = new System.Windows.Forms.RadioButton();
			this.optDefaultRouting = new System.Windows.Forms.RadioButton();
			this.ctrlBatchRouting = new Galtarix.Acis.Admin.ACISBatchRoutingCtrl();
			this.cmdHelp = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdOK = new System.Windows.Forms.Button();
			this.chkRetainImages = new System.Windows.Forms.CheckBox();
			this.grpRescanLocation = new System.Windows.Forms.GroupBox();
			this.optErrorSite = new System.Windows.Forms.RadioButton();
			this.optCentralSite = new System.Windows.Forms.RadioButton();
			this.grpRescanLocation.SuspendLayout();
			this.SuspendLayout();
			// 
			// optOverrideRouting
			// 
			resources.ApplyResources(this.optOverrideRouting, "optOverrideRouting");
			this.optOverrideRouting.Name = "optOverrideRouting";
			// 
			// optDefaultRouting
			// 
			resources.ApplyResources(this.optDefaultRouting, "optDefaultRouting");
			this.optDefaultRouting.Checked = true;
			this.optDefaultRouting.Name = "optDefaultRouting";
			this.optDefaultRouting.TabStop = true;
			this.optDefaultRouting.CheckedChanged += new System.EventHandler(this.optRoutingOption_CheckedChanged);
			// 
			// ctrlBatchRouting
			// 
			resources.ApplyResources(this.ctrlBatchRouting, "ctrlBatchRouting");
			this.ctrlBatchRouting.Name = "ctrlBatchRouting";
			this.ctrlBatchRouting.ContentChanged += new Galtarix.Acis.Admin.BatchRoutingCtrlEventHandler(this.ctrlBatchRouting_ContentChanged);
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
			// chkRetainImages
			// 
			resources.ApplyResources(this.chkRetainImages, "chkRetainImages");
			this.chkRetainImages.Checked = true;
			this.chkRetainImages.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkRetainImages.Name = "chkRetainImages";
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
			// 
			// optCentralSite
			// 
			resources.ApplyResources(this.optCentralSite, "optCentralSite");
			this.optCentralSite.Checked = true;
			this.optCentralSite.Name = "optCentralSite";
			this.optCentralSite.TabStop = true;
			// 
			// ACISCentralSiteModuleAssignmentForm
			// 
			resources.ApplyResources(this, "$this");
			this.AcceptButton = this.cmdOK;
			this.CancelButton = this.cmdCancel;
			this.Controls.Add(this.chkRetainImages);
			this.Controls.Add(this.grpRescanLocation);
			this.Controls.Add(this.cmdHelp);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.optOverrideRouting);
			this.Controls.Add(this.optDefaultRouting);
			this.Controls.Add(this.ctrlBatchRouting);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ACISCentralSiteModuleAssignmentForm";
			this.ShowInTaskbar = false;
			this.Load += new System.EventHandler(this.ACISCentralSiteModuleAssignmentForm_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ACISCentralSiteModuleAssignmentForm_HelpRequested);
			this.grpRescanLocation.ResumeLayout(false);
			this.grpRescanLocation.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion
	}
}
