/*
 * Edits the interactive polling interval, stored in seconds, through a number box (1 to 99) and a
 * unit combo. On Load, Init fills the combo from two resource strings and sets the default of 10,
 * then PopulatePollingSettings reads the settings through a Client and shows them in minutes when
 * they divide evenly. On OK, DoValidation checks the typed text, and ApplyPollingSettings converts
 * it back to seconds into the same m_oPollingSettings object that Load fetched. A new Client then
 * writes that object. The form closes after OK whether or not saving succeeded; Cancel closes with
 * no write.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Resources;
using System.Windows.Forms;

using Galtarix.RENLETEC.Error;
using Galtarix.ACIClient;
using Galtarix.ACIS.ACISConfiguration;

namespace Galtarix.Acis.Admin
{
	public class ACISBatchProcessingPollingSettingsForm : System.Windows.Forms.Form
	{

		#region Constant Data Members
		/// <summary>
		/// Shown at start-up and whenever the stored interval is zero or negative.
		/// </summary>
		private const int cm_nDefultPolling = 10;
		private const int m_lHelpID		= 61701;
		#endregion 
	

		#region Data Members
		private System.Windows.Forms.Button cmdHelp;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.Button cmdOK;
		private System.Windows.Forms.ComboBox cboTimeUnit;
		private System.Windows.Forms.GroupBox grpBatchStatusSettings;
		private System.Windows.Forms.NumericUpDown ctlBatchStatusSetting;
		ACISRemoteRes			m_oRes						= new ACISRemoteRes();
		/// <summary>
		/// Order matters: both Populate and Apply treat index 0 as seconds and index 1 as minutes.
		/// </summary>
		private object[]		m_strArrayofTimeUnit		= { new ACISRemoteRes().GetString("TimeUnit0"), new ACISRemoteRes().GetString("TimeUnit1") };
		/// <summary>
		/// Loaded in PopulatePollingSettings, then modified and saved in cmdOK_Click, so OK relies
		/// on Load having run first.
		/// </summary>
		private clsPollingSettings m_oPollingSettings		= null;
		private System.Windows.Forms.Label lblCheckStatusEvery;
		#endregion

		#region Constructors
		public ACISBatchProcessingPollingSettingsForm()
		{		
			//
			// Required for Windows Form Designer support
			//	
			InitializeComponent();
		}
		#endregion

		#region Methods

		#region UI Event Handlers

		/// <summary>
		///	Form Load event 
		/// </summary>
		private void ACISBatchProcessingPollingSettingsForm_Load(object sender, System.EventArgs e)
		{
			Init();
			// Populate Polling Settings from config DB
			PopulatePollingSettings();
		}

		private void cmdOK_Click(object sender, System.EventArgs e)
		{
			if (DoValidation())
			{
				try							
				{
					// Copy data from text data members to the config DB
					ApplyPollingSettings();
					Client oClient = new Client();

					using (oClient)
					{                        
						oClient.SetPollingSettings(ref m_oPollingSettings);
					}
				}
				catch(Exception eAny)
				{
					// Failures from converting or saving are reported here, and the Close below
					// still runs.
					ACISGuiUtility.HandleException(this, this.Name + ".Load", 5100, eAny, false, m_oRes);
				}

				this.Close();
			}
			// No 'else...' since DoValidation prompted the user for any changes needed
		}

		private void cmdCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		
		#endregion

		#region Initialization Members
		private void Init()
		{
			cboTimeUnit.Items.AddRange( m_strArrayofTimeUnit );
			cboTimeUnit.SelectedIndex = 0;
			ctlBatchStatusSetting.Value = cm_nDefultPolling;
		}
		#endregion



		#region Populate and Apply Polling Settings
		private void PopulatePollingSettings()
		{
			// Populate data from the config DB to the form

			Client oClient = new Client();
			try
			{
				m_oPollingSettings = oClient.GetPollingSettings();
				int nInteractivePollingInterval = m_oPollingSettings.InteractivePollingInterval;
				int nRemainder = 0;
				// Example: 120 seconds gives 2 minutes remainder 0, so 2 minutes is shown. 90
				// gives 1 remainder 30, so 90 seconds is shown. 150 seconds exceeds the box and
				// shows as 99 seconds. 6000 seconds is 100 minutes and shows as 99 minutes.
				int nMinutes = Math.DivRem( nInteractivePollingInterval, 60, out nRemainder );

				if ((0 < nMinutes) && (0 == nRemainder)) {
					// Exact number of minutes, just use minutes for more significant units
					ctlBatchStatusSetting.Value = Math.Min(nMinutes, ctlBatchStatusSetting.Maximum);
					cboTimeUnit.SelectedIndex = 1;
				} else {
					// Not an exact number of minutes, set using seconds units
					//  and 10 as the default value
					ctlBatchStatusSetting.Value = (nInteractivePollingInterval <= 0) ? cm_nDefultPolling : Math.Min(nInteractivePollingInterval, ctlBatchStatusSetting.Maximum);
					cboTimeUnit.SelectedIndex = 0;
				}
			}
			finally
			{
				oClient.Dispose();
			}
		}
		#endregion

		#region General Methods
		private bool DoValidation()
		{
			bool f_bReturnVal = true;

			try
			{
				// Verify that the text in the number up-down is valid
				decimal nTempVal = decimal.Parse(ctlBatchStatusSetting.Text);
				if ((nTempVal > ctlBatchStatusSetting.Maximum) || (nTempVal < ctlBatchStatusSetting.Minimum) )
				{
					f_bReturnVal = false;
				}
			}
			catch	// Parsing error, the text must have a bad value
			{
				f_bReturnVal = false;
			}
			finally
			{
				if (! f_bReturnVal )
				{
					MessageBox.Show(this, LoadString("IDS_5003"), DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"), 
						MessageBoxButtons.OK, MessageBoxIcon.Error );
					ctlBatchStatusSetting.Focus();
					// Calling the Enter handler selects the whole value so the user can retype it.
					ctlBatchStatusSetting_Enter(null,null);	// Select the text for the user
				}
			}
			return f_bReturnVal;
		}


		private void ApplyPollingSettings()
		{
			// Copy data from text data members to m_oPollingSettings

			int nInteractivePollingInterval;
			// Example: 5 with index 1 stores 300 seconds; 5 with index 0 stores 5.
			int nUnitIndex = cboTimeUnit.SelectedIndex;
			// Calc Interactive Polling Interval here
			if (nUnitIndex == 1)
			{
				// Minutes selected
				nInteractivePollingInterval = (int)(decimal.Round(Convert.ToDecimal(ctlBatchStatusSetting.Text),0) * 60) ;
			}
			else
			{
				// Seconds selected
				nInteractivePollingInterval = (int)(decimal.Round(Convert.ToDecimal(ctlBatchStatusSetting.Text),0));
			}
			// Only this field of the fetched settings changes; the rest is written back as it was
			// read.
			m_oPollingSettings.InteractivePollingInterval = nInteractivePollingInterval;
		}

		private string LoadString(string strText)
		{
			//Resource manager to load the strings
			return m_oRes.GetString(strText);
		}

		private void ctlBatchStatusSetting_Enter(object sender, System.EventArgs e)
		{
			ACISGuiUtility.SelectText(ctlBatchStatusSetting);
		}

		#endregion

		#region  Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(global::Galtarix.Acis.Admin.ACISBatchProcessingPollingSettingsForm));
			this.cmdHelp = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdOK = new System.Windows.Forms.Button();
			this.grpBatchStatusSettings = new System.Windows.Forms.GroupBox();
			this.ctlBatchStatusSetting = new System.Windows.Forms.NumericUpDown();
			this.cboTimeUnit = new System.Windows.Forms.ComboBox();
			this.lblCheckStatusEvery = new System.Windows.Forms.Label();
			this.grpBatchStatusSettings.SuspendLayout();
			((System.ComponentModel.ISupportInitialize) (this.ctlBatchStatusSetting)).BeginInit();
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
			this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
			// 
			// cmdOK
			// 
			resources.ApplyResources(this.cmdOK, "cmdOK");
			this.cmdOK.Name = "cmdOK";
			this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
			// 
			// grpBatchStatusSettings
			// 
			this.grpBatchStatusSettings.Controls.Add(this.ctlBatchStatusSetting);
			this.grpBatchStatusSettings.Controls.Add(this.cboTimeUnit);
			this.grpBatchStatusSettings.Controls.Add(this.lblCheckStatusEvery);
			resources.ApplyResources(this.grpBatchStatusSettings, "grpBatchStatusSettings");
			this.grpBatchStatusSettings.Name = "grpBatchStatusSettings";
			this.grpBatchStatusSettings.TabStop = false;
			// 
			// ctlBatchStatusSetting
			// 
			resources.ApplyResources(this.ctlBatchStatusSetting, "ctlBatchStatusSetting");
			this.ctlBatchStatusSetting.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
			this.ctlBatchStatusSetting.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.ctlBatchStatusSetting.Name = "ctlBatchStatusSetting";
			this.ctlBatchStatusSetting.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
			this.ctlBatchStatusSetting.Enter += new System.EventHandler(this.ctlBatchStatusSetting_Enter);
			this.ctlBatchStatusSetting.Click += new System.EventHandler(this.ctlBatchStatusSetting_Enter);
			this.ctlBatchStatusSetting.DoubleClick += new System.EventHandler(this.ctlBatchStatusSetting_Enter);
			this.ctlBatchStatusSetting.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlBatchStatusSetting_KeyPress);
			// 
			// cboTimeUnit
			// 
			this.cboTimeUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			resources.ApplyResources(this.cboTimeUnit, "cboTimeUnit");
			this.cboTimeUnit.Name = "cboTimeUnit";
			// 
			// lblCheckStatusEvery
			// 
			resources.ApplyResources(this.lblCheckStatusEvery, "lblCheckStatusEvery");
			this.lblCheckStatusEvery.Name = "lblCheckStatusEvery";
			// 
			// ACISBatchProcessingPollingSettingsForm
			// 
			this.AcceptButton = this.cmdOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cmdCancel;
			this.Controls.Add(this.grpBatchStatusSettings);
			this.Controls.Add(this.cmdHelp);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.cmdOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ACISBatchProcessingPollingSettingsForm";
			this.ShowInTaskbar = false;
			this.Load += new System.EventHandler(this.ACISBatchProcessingPollingSettingsForm_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ACISBatchProcessingPollingSettingsForm_HelpRequested);
			this.grpBatchStatusSettings.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize) (this.ctlBatchStatusSetting)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void cmdHelp_Click(object sender, System.EventArgs e)
		{
			ACISGuiUtility.ShowHelp(m_lHelpID);
		}

		protected override void Dispose ( bool disposing )
		{
			if (disposing)
			{
				if (m_oPollingSettings != null)
				{
					m_oPollingSettings = null;
				}
			}
			base.Dispose(disposing);
		}

        private void ACISBatchProcessingPollingSettingsForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            // Handled stops the help request from going further once help is shown.
            ACISGuiUtility.ShowHelp(m_lHelpID);
            hlpevent.Handled = true;
        }

		#region private method to Consume events and does not allow special symbols like .,-
		private void ctlBatchStatusSetting_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Blocking these characters keeps typed values whole and non-negative; digits and
			// editing keys pass through.
			if(e.KeyChar == '.' || e.KeyChar == '-' || e.KeyChar == ',')
				e.Handled = true;
		}

		#endregion
		#endregion
	}
}
