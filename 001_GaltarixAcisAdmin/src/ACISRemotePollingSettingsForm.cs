/*
 * Shows a dialog for viewing and editing remote polling, retry and batch-status polling intervals.
 * On load it fills the four time-unit combo boxes, reads a settings object from a Client and
 * splits each stored interval into a number and a unit index for the controls. OK and Apply
 * validate the enabled up/down controls, write the control values back into that same object and
 * send it with SetPollingSettings. The settings object is held in m_oPollingSettings from load
 * until it is saved, so loading must run before any save. Every edit sets ProfileChanged, which
 * keeps the Apply button enabled only while there are unsaved edits.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using Galtarix.ACIClient;
using Galtarix.RENLETEC.Error;

namespace Galtarix.Acis.Admin
{
	public class ACISRemotePollingSettingsForm : Form
	{
        // control variables
        private System.Windows.Forms.Button cmdHelp;
        private System.Windows.Forms.Button cmdApply;
        private System.Windows.Forms.Button cmdCancel;
        private System.Windows.Forms.Button cmdOK;
        private System.Windows.Forms.ComboBox cboTimeUnit1;
        private System.Windows.Forms.ComboBox cboTimeUnit3;
        private System.Windows.Forms.ComboBox cboTimeUnit2;
        private System.ComponentModel.Container components = null;
		private System.Windows.Forms.ComboBox cboTimeUnit4;
        private System.Windows.Forms.RadioButton optNeverPoll;
        private System.Windows.Forms.RadioButton optPoll;
        private System.Windows.Forms.GroupBox grpPollingSetting;
        private System.Windows.Forms.GroupBox grpRetry;
        private System.Windows.Forms.GroupBox grpBatchStatusSettings;
		// context variables
		private Galtarix.ACIClient.clsPollingSettings m_oPollingSettings = null;
		private ACISRemoteRes       m_oRes               = new ACISRemoteRes();
		/// <summary>
		/// Help topic number passed to ACISGuiUtility.ShowHelp by both the Help button and the
		/// HelpRequested (F1) handler.
		/// </summary>
		private System.Int32        m_lHelpID            = 61711;
        private NumericUpDown       ctlPoll;
        private DateTimePicker      ctlPickerStartDate;
        private DateTimePicker      ctlPickerStartTime;
        private TableLayoutPanel tableLayoutPanel1;
        private RadioButton optNeverRetry;
        private RadioButton optRetry;
        private Panel panel1;
        private NumericUpDown ctlMinRetry;
        private NumericUpDown ctlMaxRetry;
        private NumericUpDown       ctlBatchProcess;
        private Label lblStartDate;
        private Label lblStartTime;
        private Label lblForUpTo;
        private Label lblCheckEvery;
		private TableLayoutPanel tableLayoutPanel2;
        /// <summary>
        /// Backing field for ProfileChanged; change handlers set it and a successful Apply clears
        /// it.
        /// </summary>
        private bool m_bProfileChanged = false;

		public ACISRemotePollingSettingsForm()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
            // Only drops the reference to the settings object; the object itself is not disposed
            // here.
            if (m_oPollingSettings != null)
                m_oPollingSettings = null;
			// Designer components are released only on an explicit Dispose, not when called from a
			// finalizer.
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ACISRemotePollingSettingsForm));
            this.cmdHelp = new System.Windows.Forms.Button();
            this.cmdApply = new System.Windows.Forms.Button();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.cmdOK = new System.Windows.Forms.Button();
            this.grpPollingSetting = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.optPoll = new System.Windows.Forms.RadioButton();
            this.cboTimeUnit1 = new System.Windows.Forms.ComboBox();
            this.ctlPoll = new System.Windows.Forms.NumericUpDown();
            this.optNeverPoll = new System.Windows.Forms.RadioButton();
            this.lblStartTime = new System.Windows.Forms.Label();
            this.ctlPickerStartTime = new System.Windows.Forms.DateTimePicker();
            this.lblStartDate = new System.Windows.Forms.Label();
            this.ctlPickerStartDate = new System.Windows.Forms.DateTimePicker();
            this.grpRetry = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.optNeverRetry = new System.Windows.Forms.RadioButton();
            this.optRetry = new System.Windows.Forms.RadioButton();
            this.panel1 = new System.Windows.Forms.Panel();
            this.cboTimeUnit2 = new System.Windows.Forms.ComboBox();
            this.ctlMinRetry = new System.Windows.Forms.NumericUpDown();
            this.lblForUpTo = new System.Windows.Forms.Label();
            this.ctlMaxRetry = new System.Windows.Forms.NumericUpDown();
            this.cboTimeUnit3 = new System.Windows.Forms.ComboBox();
            this.grpBatchStatusSettings = new System.Windows.Forms.GroupBox();
            this.ctlBatchProcess = new System.Windows.Forms.NumericUpDown();
            this.cboTimeUnit4 = new System.Windows.Forms.ComboBox();
            this.lblCheckEvery = new System.Windows.Forms.Label();
            this.grpPollingSetting.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ctlPoll)).BeginInit();
            this.grpRetry.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ctlMinRetry)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ctlMaxRetry)).BeginInit();
            this.grpBatchStatusSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ctlBatchProcess)).BeginInit();
            this.SuspendLayout();
            // 
            // cmdHelp
            // 
            resources.ApplyResources(this.cmdHelp, "cmdHelp");
            this.cmdHelp.Name = "cmdHelp";
            this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
            // 
            // cmdApply
            // 
            resources.ApplyResources(this.cmdApply, "cmdApply");
            this.cmdApply.Name = "cmdApply";
            this.cmdApply.Click += new System.EventHandler(this.cmdApply_Click);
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
            // grpPollingSetting
            // 
            resources.ApplyResources(this.grpPollingSetting, "grpPollingSetting");
            this.grpPollingSetting.Controls.Add(this.tableLayoutPanel2);
            this.grpPollingSetting.Controls.Add(this.lblStartTime);
            this.grpPollingSetting.Controls.Add(this.ctlPickerStartTime);
            this.grpPollingSetting.Controls.Add(this.lblStartDate);
            this.grpPollingSetting.Controls.Add(this.ctlPickerStartDate);
            this.grpPollingSetting.Name = "grpPollingSetting";
            this.grpPollingSetting.TabStop = false;
            // 
            // tableLayoutPanel2
            // 
            resources.ApplyResources(this.tableLayoutPanel2, "tableLayoutPanel2");
            this.tableLayoutPanel2.Controls.Add(this.optPoll, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.cboTimeUnit1, 2, 1);
            this.tableLayoutPanel2.Controls.Add(this.ctlPoll, 1, 1);
            this.tableLayoutPanel2.Controls.Add(this.optNeverPoll, 0, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            // 
            // optPoll
            // 
            resources.ApplyResources(this.optPoll, "optPoll");
            this.optPoll.Checked = true;
            this.optPoll.Name = "optPoll";
            this.optPoll.TabStop = true;
            this.optPoll.CheckedChanged += new System.EventHandler(this.optPollingSettings_CheckedChange);
            // 
            // cboTimeUnit1
            // 
            resources.ApplyResources(this.cboTimeUnit1, "cboTimeUnit1");
            this.cboTimeUnit1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTimeUnit1.Name = "cboTimeUnit1";
            this.cboTimeUnit1.SelectedIndexChanged += new System.EventHandler(this.ctlCombo_SelectedIndexChanged);
            // 
            // ctlPoll
            // 
            resources.ApplyResources(this.ctlPoll, "ctlPoll");
            this.ctlPoll.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.ctlPoll.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.ctlPoll.Name = "ctlPoll";
            this.ctlPoll.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
            this.ctlPoll.ValueChanged += new System.EventHandler(this.ctlUpDown_ValueChanged);
            this.ctlPoll.Click += new System.EventHandler(this.ctlPoll_Enter);
            this.ctlPoll.DoubleClick += new System.EventHandler(this.ctlPoll_Enter);
            this.ctlPoll.Enter += new System.EventHandler(this.ctlPoll_Enter);
            this.ctlPoll.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlUpDown_KeyPress);
            // 
            // optNeverPoll
            // 
            resources.ApplyResources(this.optNeverPoll, "optNeverPoll");
            this.optNeverPoll.Name = "optNeverPoll";
            this.optNeverPoll.CheckedChanged += new System.EventHandler(this.optPollingSettings_CheckedChange);
            // 
            // lblStartTime
            // 
            resources.ApplyResources(this.lblStartTime, "lblStartTime");
            this.lblStartTime.Name = "lblStartTime";
            // 
            // ctlPickerStartTime
            // 
            this.ctlPickerStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            resources.ApplyResources(this.ctlPickerStartTime, "ctlPickerStartTime");
            this.ctlPickerStartTime.Name = "ctlPickerStartTime";
            this.ctlPickerStartTime.ShowUpDown = true;
            this.ctlPickerStartTime.ValueChanged += new System.EventHandler(this.ctlPickerStartTime_ValueChanged);
            // 
            // lblStartDate
            // 
            resources.ApplyResources(this.lblStartDate, "lblStartDate");
            this.lblStartDate.Name = "lblStartDate";
            // 
            // ctlPickerStartDate
            // 
            resources.ApplyResources(this.ctlPickerStartDate, "ctlPickerStartDate");
            this.ctlPickerStartDate.Name = "ctlPickerStartDate";
            this.ctlPickerStartDate.ValueChanged += new System.EventHandler(this.datePickerStartDate_ValueChanged);
            // 
            // grpRetry
            // 
            this.grpRetry.Controls.Add(this.tableLayoutPanel1);
            resources.ApplyResources(this.grpRetry, "grpRetry");
            this.grpRetry.Name = "grpRetry";
            this.grpRetry.TabStop = false;
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.optNeverRetry, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.optRetry, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.panel1, 1, 1);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // optNeverRetry
            // 
            resources.ApplyResources(this.optNeverRetry, "optNeverRetry");
            this.optNeverRetry.Name = "optNeverRetry";
            this.optNeverRetry.CheckedChanged += new System.EventHandler(this.optRetry_CheckedChange);
            // 
            // optRetry
            // 
            resources.ApplyResources(this.optRetry, "optRetry");
            this.optRetry.Checked = true;
            this.optRetry.Name = "optRetry";
            this.optRetry.TabStop = true;
            this.optRetry.CheckedChanged += new System.EventHandler(this.optRetry_CheckedChange);
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Controls.Add(this.cboTimeUnit2);
            this.panel1.Controls.Add(this.ctlMinRetry);
            this.panel1.Controls.Add(this.lblForUpTo);
            this.panel1.Controls.Add(this.ctlMaxRetry);
            this.panel1.Controls.Add(this.cboTimeUnit3);
            this.panel1.Name = "panel1";
            // 
            // cboTimeUnit2
            // 
            this.cboTimeUnit2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboTimeUnit2, "cboTimeUnit2");
            this.cboTimeUnit2.Name = "cboTimeUnit2";
            this.cboTimeUnit2.SelectedIndexChanged += new System.EventHandler(this.ctlCombo_SelectedIndexChanged);
            // 
            // ctlMinRetry
            // 
            resources.ApplyResources(this.ctlMinRetry, "ctlMinRetry");
            this.ctlMinRetry.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.ctlMinRetry.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.ctlMinRetry.Name = "ctlMinRetry";
            this.ctlMinRetry.Value = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.ctlMinRetry.ValueChanged += new System.EventHandler(this.ctlUpDown_ValueChanged);
            this.ctlMinRetry.Click += new System.EventHandler(this.ctlMinRetry_Enter);
            this.ctlMinRetry.DoubleClick += new System.EventHandler(this.ctlMinRetry_Enter);
            this.ctlMinRetry.Enter += new System.EventHandler(this.ctlMinRetry_Enter);
            this.ctlMinRetry.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlUpDown_KeyPress);
            // 
            // lblForUpTo
            // 
            resources.ApplyResources(this.lblForUpTo, "lblForUpTo");
            this.lblForUpTo.Name = "lblForUpTo";
            // 
            // ctlMaxRetry
            // 
            resources.ApplyResources(this.ctlMaxRetry, "ctlMaxRetry");
            this.ctlMaxRetry.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.ctlMaxRetry.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.ctlMaxRetry.Name = "ctlMaxRetry";
            this.ctlMaxRetry.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
            this.ctlMaxRetry.ValueChanged += new System.EventHandler(this.ctlUpDown_ValueChanged);
            this.ctlMaxRetry.Click += new System.EventHandler(this.ctlMaxRetry_Enter);
            this.ctlMaxRetry.DoubleClick += new System.EventHandler(this.ctlMaxRetry_Enter);
            this.ctlMaxRetry.Enter += new System.EventHandler(this.ctlMaxRetry_Enter);
            this.ctlMaxRetry.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlUpDown_KeyPress);
            // 
            // cboTimeUnit3
            // 
            this.cboTimeUnit3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboTimeUnit3, "cboTimeUnit3");
            this.cboTimeUnit3.Name = "cboTimeUnit3";
            this.cboTimeUnit3.SelectedIndexChanged += new System.EventHandler(this.ctlCombo_SelectedIndexChanged);
            // 
            // grpBatchStatusSettings
            // 
            this.grpBatchStatusSettings.Controls.Add(this.ctlBatchProcess);
            this.grpBatchStatusSettings.Controls.Add(this.cboTimeUnit4);
            this.grpBatchStatusSettings.Controls.Add(this.lblCheckEvery);
            resources.ApplyResources(this.grpBatchStatusSettings, "grpBatchStatusSettings");
            this.grpBatchStatusSettings.Name = "grpBatchStatusSettings";
            this.grpBatchStatusSettings.TabStop = false;
            // 
            // ctlBatchProcess
            // 
            resources.ApplyResources(this.ctlBatchProcess, "ctlBatchProcess");
            this.ctlBatchProcess.Maximum = new decimal(new int[] {
            99,
            0,
            0,
            0});
            this.ctlBatchProcess.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.ctlBatchProcess.Name = "ctlBatchProcess";
            this.ctlBatchProcess.Value = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.ctlBatchProcess.ValueChanged += new System.EventHandler(this.ctlUpDown_ValueChanged);
            this.ctlBatchProcess.Click += new System.EventHandler(this.ctlBatchProcess_Enter);
            this.ctlBatchProcess.DoubleClick += new System.EventHandler(this.ctlBatchProcess_Enter);
            this.ctlBatchProcess.Enter += new System.EventHandler(this.ctlBatchProcess_Enter);
            this.ctlBatchProcess.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlUpDown_KeyPress);
            // 
            // cboTimeUnit4
            // 
            this.cboTimeUnit4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboTimeUnit4, "cboTimeUnit4");
            this.cboTimeUnit4.Name = "cboTimeUnit4";
            this.cboTimeUnit4.SelectedIndexChanged += new System.EventHandler(this.ctlCombo_SelectedIndexChanged);
            // 
            // lblCheckEvery
            // 
            resources.ApplyResources(this.lblCheckEvery, "lblCheckEvery");
            this.lblCheckEvery.Name = "lblCheckEvery";
            // 
            // ACISRemotePollingSettingsForm
            // 
            this.AcceptButton = this.cmdOK;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.cmdCancel;
            this.Controls.Add(this.grpRetry);
            this.Controls.Add(this.grpBatchStatusSettings);
            this.Controls.Add(this.grpPollingSetting);
            this.Controls.Add(this.cmdHelp);
            this.Controls.Add(this.cmdApply);
            this.Controls.Add(this.cmdCancel);
            this.Controls.Add(this.cmdOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ACISRemotePollingSettingsForm";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.ACISRemotePollingSettingsForm_Load);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ACISRemotePollingSettingsForm_HelpRequested);
            this.grpPollingSetting.ResumeLayout(false);
            this.grpPollingSetting.PerformLayout();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ctlPoll)).EndInit();
            this.grpRetry.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ctlMinRetry)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ctlMaxRetry)).EndInit();
            this.grpBatchStatusSettings.ResumeLayout(false);
            this.grpBatchStatusSettings.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ctlBatchProcess)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

        #region properties

        /// <summary>
        /// The setter keeps the Apply button's enabled state equal to the flag, so every change
        /// handler enables Apply just by setting this to true.
        /// </summary>
        private bool ProfileChanged
        {
            get
            {
                return m_bProfileChanged;
            }
            set
            {
                m_bProfileChanged = value;
                cmdApply.Enabled = m_bProfileChanged;
            }
        }

        #endregion properties

		#region methods
        
		/// <summary>
        /// Retrieve current Polling Settings from selected module or server and update the dialog
        /// fields accordingly.
		/// </summary>
        /// <returns>void</returns>
        /// 
		private void PopulatePollingSettings()
		{
            // The Client is disposed by the using block as soon as the settings have been read
            // into the controls.
            Client oClient = new Client();
            using (oClient)
            {
                m_oPollingSettings = oClient.GetPollingSettings();
                // ConvertTime returns the number to show and writes the matching unit through the
                // ref index. The index is reset to -1 before each call so no earlier unit carries
                // over.
                int index = -1;
                ctlPoll.Value = PollingUtility.ConvertTime(m_oPollingSettings.RSAPollingInterval, ref index);
                cboTimeUnit1.SelectedIndex = index;
                // The option button is set after the value and unit, so the enable/disable handler
                // runs once the controls already hold the loaded values.
                if (PollingUtility.IsNeverPoll(m_oPollingSettings.RSAPollingInterval))
                    optNeverPoll.Checked = true;
                else
                    optPoll.Checked = true;
                // One stored DateTime feeds both pickers; the date picker shows its date part and
                // the time picker, formatted as Time, shows its clock part.
                ctlPickerStartDate.Value = m_oPollingSettings.RSAPollingStart;
                ctlPickerStartTime.Value = m_oPollingSettings.RSAPollingStart;
                index = -1;
                ctlMinRetry.Value = PollingUtility.ConvertTime(m_oPollingSettings.RSARetryInterval, ref index);
                cboTimeUnit2.SelectedIndex = index;
                index = -1;
                ctlMaxRetry.Value = PollingUtility.ConvertTime(m_oPollingSettings.RSARetryMax, ref index);
                cboTimeUnit3.SelectedIndex = index;
                // Only the retry interval decides the Never/Retry choice; RSARetryMax is loaded
                // into its control either way.
                if (PollingUtility.IsNeverRetry(m_oPollingSettings.RSARetryInterval))
                    optNeverRetry.Checked = true;
                else
                    optRetry.Checked = true;
                index = -1;
                ctlBatchProcess.Value = PollingUtility.ConvertTime(m_oPollingSettings.RSAStatusPollingInterval, ref index);
                cboTimeUnit4.SelectedIndex = index;
            }
		}

        /// <summary>
        /// Silently save the dialog settings to the selected module or server.
        /// </summary>
        /// <returns>void</returns>
        /// 
        private void ApplyPollingSettings()
        {
            SaveSettings();
        }


        /// <summary>
        /// Do validation for dialog control values.
        /// </summary>
        /// <returns>bool</returns>
        /// 
        private bool DoValidation()
        {
            // Checks the typed text of each enabled up/down against that control's range, then
            // checks that the minimum retry is not longer than the maximum.
            bool bValidated = true;
            ArrayList arrUpDowns = GetEnabledUpDownControls();
            if (arrUpDowns == null || (arrUpDowns != null && arrUpDowns.Count == 0))
                return bValidated;
            foreach (NumericUpDown ctlUpDown in arrUpDowns)
            {
                try
                {
                    // Parses Text rather than reading Value because the typed text may not be
                    // committed to Value yet. Empty or non-numeric text throws and falls into the
                    // catch.
                    Decimal decValue = Decimal.Parse(ctlUpDown.Text);
                    // For example, typing 150 into a control whose Maximum is 99 fails here.
                    if (decValue > ctlUpDown.Maximum || decValue < ctlUpDown.Minimum)
                    {
                        bValidated = false;
                        break;
                    }
                }
                catch
                {
                    bValidated = false;
                    break;
                }
                finally
                {
                    // The finally block also runs on the break paths, so the error is shown and
                    // focus moves to the first bad control only; the loop stops there.
                    if (!bValidated)
                    {
                        MessageBox.Show(this, LoadString("IDS_5001"), DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					    ctlUpDown.Focus();
                        ACISGuiUtility.SelectText(ctlUpDown);
                    }
                }
            }
            if (!bValidated)
                return bValidated;
            // Each retry value is passed through ConvertTime with its own unit index before the
            // two are compared.
            int nMinVal = PollingUtility.ConvertTime((int)ctlMinRetry.Value, cboTimeUnit2.SelectedIndex);
            int nMaxVal = PollingUtility.ConvertTime((int)ctlMaxRetry.Value, cboTimeUnit3.SelectedIndex);
            if (nMinVal > nMaxVal)
            {
                MessageBox.Show(this, LoadString("IDS_5002"), DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                ctlMinRetry.Focus();
                bValidated = false;
            }
            return bValidated;
        }
        
        /// <summary>
        /// Return an arraylist of all the enabled up/down controls.
        /// </summary>
        /// <returns>ArrayList</returns>
        /// 
        private ArrayList GetEnabledUpDownControls()
        {
            // Only controls the user can edit are checked. ctlBatchProcess has no Never option, so
            // it is always added.
            ArrayList arrUpDowns = new ArrayList();
            if (optPoll.Checked)
                arrUpDowns.Add(ctlPoll);
            if (optRetry.Checked)
            {
                arrUpDowns.Add(ctlMinRetry);
                arrUpDowns.Add(ctlMaxRetry);
            }
            arrUpDowns.Add(ctlBatchProcess);
            return arrUpDowns;
        }

		/// <summary>
		/// Localization function.
		/// </summary>
		/// <param name="strText">resource string name</param>
		/// <returns>string</returns>
		/// 
		private string LoadString(string strText)
		{
			return m_oRes.GetString(strText);
		}

        /// <summary>
        /// Save dialog settings.
        /// </summary>
        /// <returns>void</returns>
        /// 
        private void SaveSettings()
        {
            // Never-poll stores the value returned by GetNeverPollVal for the current interval.
            // The start date and time are left unchanged.
            if (optNeverPoll.Checked)
            {
                int nNeverPollVal = PollingUtility.GetNeverPollVal(m_oPollingSettings.RSAPollingInterval);
                m_oPollingSettings.RSAPollingInterval = nNeverPollVal;
            }
            else
            {
                int nPollVal = PollingUtility.ConvertTime((int)ctlPoll.Value, cboTimeUnit1.SelectedIndex);
                DateTime dtStart = ctlPickerStartDate.Value;
                // Takes the date from the date picker and the hour, minute and second from the
                // time picker. For example, 3 March plus 14:30:00 gives 3 March 14:30:00.
                DateTime dtStartVal = new DateTime(dtStart.Year,ctlPickerStartDate.Value.Month,ctlPickerStartDate.Value.Day,ctlPickerStartTime.Value.Hour,ctlPickerStartTime.Value.Minute,ctlPickerStartTime.Value.Second);
                m_oPollingSettings.RSAPollingInterval = nPollVal;
                m_oPollingSettings.RSAPollingStart = dtStartVal;
                
                // update to reflect actual time units set
                int index = -1;
                // Redisplays the stored interval so the number and unit shown match what was
                // actually stored. Setting Value and SelectedIndex fires the change handlers and
                // sets ProfileChanged again.
                ctlPoll.Value = PollingUtility.ConvertTime(m_oPollingSettings.RSAPollingInterval, ref index);
                cboTimeUnit1.SelectedIndex = index;
            }
            // Never-retry replaces only RSARetryInterval; RSARetryMax keeps its previous value.
            if (optNeverRetry.Checked)
            {
                int nNeverRetryVal = PollingUtility.GetNeverPollVal(m_oPollingSettings.RSARetryInterval);
                m_oPollingSettings.RSARetryInterval = nNeverRetryVal;
            }
            else
            {
                int nMinRetryVal = PollingUtility.ConvertTime((int)ctlMinRetry.Value, cboTimeUnit2.SelectedIndex);
                int nMaxRetryVal = PollingUtility.ConvertTime((int)ctlMaxRetry.Value, cboTimeUnit3.SelectedIndex);
                m_oPollingSettings.RSARetryInterval = nMinRetryVal;
                m_oPollingSettings.RSARetryMax = nMaxRetryVal;
                
                // update to reflect actual time units set
                int index = -1;
                ctlMinRetry.Value = PollingUtility.ConvertTime(m_oPollingSettings.RSARetryInterval, ref index);
                cboTimeUnit2.SelectedIndex = index;
                index = -1;
                ctlMaxRetry.Value = PollingUtility.ConvertTime(m_oPollingSettings.RSARetryMax, ref index);
                cboTimeUnit3.SelectedIndex = index;
            }
            // The batch status interval has no Never option and is always written from its
            // controls.
            int nStatPollVal = PollingUtility.ConvertTime((int)ctlBatchProcess.Value, cboTimeUnit4.SelectedIndex);
            m_oPollingSettings.RSAStatusPollingInterval = nStatPollVal;

            // update to reflect actual time units set
            int indexStatPoll = -1;
            ctlBatchProcess.Value = PollingUtility.ConvertTime(m_oPollingSettings.RSAStatusPollingInterval, ref indexStatPoll);
            cboTimeUnit4.SelectedIndex = indexStatPoll;
        }
		#endregion methods
        
		#region event handlers
        private void ACISRemotePollingSettingsForm_Load(object sender, System.EventArgs e)
        {
            // The combo boxes must hold their unit items before PopulatePollingSettings assigns
            // SelectedIndex values to them.
            ComboBox[] aCombos = new ComboBox[4] { cboTimeUnit1, cboTimeUnit2, cboTimeUnit3, cboTimeUnit4 };
            PollingUtility.InitComboBox(aCombos);
            PopulatePollingSettings();
            // Populating the controls fires their change handlers and enables Apply. Disabling it
            // afterwards makes the dialog open with no pending edits.
            cmdApply.Enabled = false;
        }
        
        private void datePickerStartDate_ValueChanged(object sender, System.EventArgs e)
        {
            ProfileChanged = true;
        }
        
        private void cmdApply_Click(object sender, System.EventArgs e)
		{
            // If validation fails, nothing is saved and the dialog stays open with focus on the
            // offending control.
            if (DoValidation())
            {
                try
                {
                    // The control values are written into m_oPollingSettings before the object is
                    // sent.
                    ApplyPollingSettings();
                    Client oClient = new Client();
                    using (oClient)
                        oClient.SetPollingSettings(ref m_oPollingSettings);
                    // Cleared only after a successful send. Clearing it after the send also
                    // overrides the ProfileChanged=true that SaveSettings' redisplay just caused.
                    ProfileChanged = false;
                }
                catch (Exception oE)
                {
                    ACISGuiUtility.HandleException(this, this.Name + ".Apply_Click", 5100, oE, false, m_oRes);
				    // If the send fails, Apply closes the dialog after reporting the exception.
				    Close();
                }
            }
		}

        private void cmdCancel_Click(object sender, System.EventArgs e)
		{
			Close();
		}

        private void cmdOK_Click(object sender, System.EventArgs e)
		{
            // OK stays open only when validation fails. After a save attempt it closes whether the
            // send succeeded or the exception was reported.
            if (DoValidation())
            {
                try
                {
                    ApplyPollingSettings();
                    Client oClient = new Client();
                    using (oClient)
                        oClient.SetPollingSettings(ref m_oPollingSettings);
                }
                catch (Exception oE)
                {
                    ACISGuiUtility.HandleException(this, this.Name + ".OK_Click", 5100, oE, false, m_oRes);
                }
                Close();
            }
		}

        private void ctlPoll_Enter(object sender, System.EventArgs e)
        {
            ACISGuiUtility.SelectText(ctlPoll);
        }

        private void ctlMinRetry_Enter(object sender, System.EventArgs e)
        {
            ACISGuiUtility.SelectText(ctlMinRetry);
        }

        private void ctlMaxRetry_Enter(object sender, System.EventArgs e)
        {
            ACISGuiUtility.SelectText(ctlMaxRetry);
        }

        private void ctlBatchProcess_Enter(object sender, System.EventArgs e)
        {
            ACISGuiUtility.SelectText(ctlBatchProcess);
        }

        private void cmdHelp_Click(object sender, System.EventArgs e)
		{
			ACISGuiUtility.ShowHelp(m_lHelpID);
		}

        private void ACISRemotePollingSettingsForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            ACISGuiUtility.ShowHelp(m_lHelpID);
            // Marks the F1 request handled so it is not passed on for further handling.
            hlpevent.Handled = true;
        }
        
        /// <summary>
        /// Wired to both poll option buttons. A switch fires it for the button being unchecked and
        /// the one being checked, and both calls give the same result because it reads only
        /// optNeverPoll. The start date and time controls are disabled along with the interval.
        /// </summary>
        private void optPollingSettings_CheckedChange(object sender, System.EventArgs e)
        {
            ctlPoll.Enabled = !optNeverPoll.Checked;
            cboTimeUnit1.Enabled = !optNeverPoll.Checked;
            lblStartDate.Enabled = !optNeverPoll.Checked;
            ctlPickerStartDate.Enabled = !optNeverPoll.Checked;
            lblStartTime.Enabled = !optNeverPoll.Checked;
            ctlPickerStartTime.Enabled = !optNeverPoll.Checked;
            ProfileChanged = true;
        }

        /// <summary>
        /// Wired to both retry option buttons and, like the poll handler, reads only optNeverRetry,
        /// so both calls agree.
        /// </summary>
        private void optRetry_CheckedChange(object sender, System.EventArgs e)
        {
            ctlMinRetry.Enabled = !optNeverRetry.Checked;
            cboTimeUnit2.Enabled = !optNeverRetry.Checked;
            lblForUpTo.Enabled = !optNeverRetry.Checked;
            ctlMaxRetry.Enabled = !optNeverRetry.Checked;
            cboTimeUnit3.Enabled = !optNeverRetry.Checked;
            ProfileChanged = true;
        }
        
        private void ctlUpDown_ValueChanged(object sender, System.EventArgs e)
        {
            ProfileChanged = true;
        }

        private void ctlCombo_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ProfileChanged = true;
        }

        private void ctlPickerStartTime_ValueChanged(object sender, System.EventArgs e)
        {
            ProfileChanged = true;
        }
        
        private void ctlUpDown_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            // Blocks decimal points, minus signs and commas so only whole, non-negative numbers
            // can be typed. Digits mark the profile changed right away, because ValueChanged may
            // not fire until the typed text is committed. Other keys, such as Backspace, pass
            // through without setting the flag.
            if (e.KeyChar == '.' || e.KeyChar == '-' || e.KeyChar == ',')
                e.Handled = true;
            else if (e.KeyChar >= '0' && e.KeyChar <= '9')
                ProfileChanged = true;
        }
        #endregion event handlers
	}

    /// <summary>
    /// Resource manager for this dialog's localized strings. The constants hold the resource keys
    /// for the validation messages and time-unit names.
    /// </summary>
    public class ACISRemoteRes : DorvolinResourceManager
    {
        #region member vars
        //localized strings
        internal const string cm_strERR_INVALID_UPDOWN1 = "IDS_5001";
        internal const string cm_strERR_INVALID_UPDOWN2 = "IDS_5003";
        internal const string cm_strERR_INVALID_RETRY = "IDS_5002";
        internal const string cm_strERR_INVALID_EMPTYPRIORITYLIST = "IDS_5004";
        internal const string cm_strTIMEUNIT0 = "TimeUnit0";
        internal const string cm_strTIMEUNIT1 = "TimeUnit1";
        internal const string cm_strTIMEUNIT2 = "TimeUnit2";
        internal const string cm_strTIMEUNIT3 = "TimeUnit3";
        #endregion member vars
        
        /// <summary>
        /// Passes a fixed resource name to the DorvolinResourceManager base constructor.
        /// </summary>
        public ACISRemoteRes() : base("Galtarix.Acis.Admin.ACISRemote") { }
    }
}
