/*
 * Shows a dialog for choosing a report's date range, either from a list of predefined
 * DateRangeItem values or by editing separate date and time pickers for the start and the end. The
 * constructor fills the list and shows the range passed in. Choosing a predefined entry copies its
 * start and end into the pickers. Editing a picker so it no longer matches the chosen entry
 * switches the list to the custom entry. StartDateTime and EndDateTime join each date picker's
 * date with its time picker's time of day, and OK closes the dialog only when the start is
 * strictly earlier than the end.
 */
using System;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;
using System.Globalization;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Modal form used to specify report date parameters.
	/// </summary>
	internal class ReportParametersForm : HelpForm
	{
		private Button cmdOK;
		private Button cmdCancel;
		private Button cmdHelp;
		private GroupBox ctlDateTitle;
        private Label lblStartDate;
        private Label lblEndDate;
        private Label lblEndTime;
        private Label lblStartTime;
		private DateTimePicker ctlStartDate;
		private DateTimePicker ctlEndDate;
        private Label label1;
        private ComboBox cboDateRange;
        private DateTimePicker ctlEndTime;
        private DateTimePicker ctlStartTime;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Initializes a new instance of the <see cref="ReportParametersForm"/> class.
		/// </summary>
		public ReportParametersForm( string strReportTitle, string strDateRangeTitle, DateRangeItem oSelected ) : base( (int)HelpIds.ReportParameters )
		{
			InitializeComponent();

			// Appends the report title to the caption that the resources gave the form, rather
			// than replacing it.
			Text += strReportTitle;
			ctlDateTitle.Text = strDateRangeTitle;
			ctlDateTitle.AccessibleName = strDateRangeTitle;

            // Both time pickers use the current culture's short time pattern, and the end picker
            // copies the start picker's settings so the two always match.
            ctlStartTime.Format = DateTimePickerFormat.Custom;
            ctlStartTime.CustomFormat = DateTimeFormatInfo.CurrentInfo.ShortTimePattern;
            ctlEndTime.Format = ctlStartTime.Format;
            ctlEndTime.CustomFormat = ctlStartTime.CustomFormat;

			// Set date constraints.
            ctlStartDate.MaxDate = DateRangeItem.MaxDate;
            ctlStartDate.MinDate = DateRangeItem.MinDate;
            ctlEndDate.MaxDate = DateRangeItem.MaxDate;
            ctlEndDate.MinDate = DateRangeItem.MinDate;
            // The time pickers get the same limits as the date pickers because a DateTimePicker
            // checks its whole Value, including the date part, against MinDate and MaxDate.
            ctlStartTime.MaxDate = DateRangeItem.MaxDate;
            ctlStartTime.MinDate = DateRangeItem.MinDate;
            ctlEndTime.MaxDate = DateRangeItem.MaxDate;
            ctlEndTime.MinDate = DateRangeItem.MinDate;

            // The list is rebuilt from DateRangeItem.PossibleValues in order, so an entry's index
            // equals the item count at the moment it is added.
            cboDateRange.Items.Clear();
            foreach( object oItem in DateRangeItem.PossibleValues )
            {
                cboDateRange.Items.Add( oItem );
                
                // Entries are matched to oSelected by their display text rather than by reference,
                // so oSelected need not be one of the objects in PossibleValues.
                if( oSelected.ToString().CompareTo( oItem.ToString() ) == 0 )
                {
                    // Setting SelectedIndex raises SelectedIndexChanged, which copies a predefined
                    // range into the pickers. The assignments below then set the pickers from
                    // oSelected directly, which also covers the custom entry that the handler
                    // leaves alone.
                    cboDateRange.SelectedIndex = cboDateRange.Items.Count - 1;

                    ctlStartDate.Value = oSelected.Start.Date;
                    // StartDateTime and EndDateTime read only the time of day from a time picker,
                    // so the picker keeps its current date part and takes only the new time.
                    ctlStartTime.Value = ctlStartTime.Value.Date + oSelected.Start.TimeOfDay;
                    ctlEndDate.Value = oSelected.End.Date;
                    ctlEndTime.Value = ctlEndTime.Value.Date + oSelected.End.TimeOfDay;
                }
            }
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
                // The pickers are disposed and their fields set to null, so a second call finds
                // null and skips them.
                if( ctlStartDate != null )
                {
				    ctlStartDate.Dispose();
                    ctlStartDate = null;
                }
                if( ctlEndDate != null )
                {
				    ctlEndDate.Dispose();
                    ctlEndDate = null;
                }
                if( ctlEndTime != null )
                {
                    ctlEndTime.Dispose();
                    ctlEndTime = null;
                }
                if( ctlStartTime != null )
                {
                    ctlStartTime.Dispose();
                    ctlStartTime = null;
                }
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportParametersForm));
            this.ctlStartDate = new System.Windows.Forms.DateTimePicker();
            this.ctlEndDate = new System.Windows.Forms.DateTimePicker();
            this.lblStartDate = new System.Windows.Forms.Label();
            this.lblEndDate = new System.Windows.Forms.Label();
            this.cmdOK = new System.Windows.Forms.Button();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.cmdHelp = new System.Windows.Forms.Button();
            this.ctlDateTitle = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.cboDateRange = new System.Windows.Forms.ComboBox();
            this.lblEndTime = new System.Windows.Forms.Label();
            this.lblStartTime = new System.Windows.Forms.Label();
            this.ctlEndTime = new System.Windows.Forms.DateTimePicker();
            this.ctlStartTime = new System.Windows.Forms.DateTimePicker();
            this.ctlDateTitle.SuspendLayout();
            this.SuspendLayout();
            //
            // ctlStartDate
            //
            resources.ApplyResources(this.ctlStartDate, "ctlStartDate");
            this.ctlStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.ctlStartDate.Name = "ctlStartDate";
            this.ctlStartDate.Value = new System.DateTime(2005, 1, 1, 0, 0, 0, 0);
            this.ctlStartDate.ValueChanged += new System.EventHandler(this.ctlDateTime_ValueChanged);
            //
            // ctlEndDate
            //
            resources.ApplyResources(this.ctlEndDate, "ctlEndDate");
            this.ctlEndDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.ctlEndDate.Name = "ctlEndDate";
            this.ctlEndDate.ValueChanged += new System.EventHandler(this.ctlDateTime_ValueChanged);
            //
            // lblStartDate
            //
            this.lblStartDate.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblStartDate, "lblStartDate");
            this.lblStartDate.Name = "lblStartDate";
            //
            // lblEndDate
            //
            this.lblEndDate.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblEndDate, "lblEndDate");
            this.lblEndDate.Name = "lblEndDate";
            //
            // cmdOK
            //
            resources.ApplyResources(this.cmdOK, "cmdOK");
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
            //
            // cmdCancel
            //
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.cmdCancel, "cmdCancel");
            this.cmdCancel.Name = "cmdCancel";
            //
            // cmdHelp
            //
            resources.ApplyResources(this.cmdHelp, "cmdHelp");
            this.cmdHelp.Name = "cmdHelp";
            this.cmdHelp.Click += new System.EventHandler(this.cmdHelp_Click);
            //
            // ctlDateTitle
            //
            this.ctlDateTitle.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this.ctlDateTitle.Controls.Add(this.label1);
            this.ctlDateTitle.Controls.Add(this.cboDateRange);
            this.ctlDateTitle.Controls.Add(this.lblEndTime);
            this.ctlDateTitle.Controls.Add(this.lblStartTime);
            this.ctlDateTitle.Controls.Add(this.ctlEndTime);
            this.ctlDateTitle.Controls.Add(this.ctlStartTime);
            this.ctlDateTitle.Controls.Add(this.lblStartDate);
            this.ctlDateTitle.Controls.Add(this.ctlStartDate);
            this.ctlDateTitle.Controls.Add(this.lblEndDate);
            this.ctlDateTitle.Controls.Add(this.ctlEndDate);
            this.ctlDateTitle.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.ctlDateTitle, "ctlDateTitle");
            this.ctlDateTitle.Name = "ctlDateTitle";
            this.ctlDateTitle.TabStop = false;
            //
            // label1
            //
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            //
            // cboDateRange
            //
            resources.ApplyResources(this.cboDateRange, "cboDateRange");
            this.cboDateRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDateRange.Name = "cboDateRange";
            this.cboDateRange.SelectedIndexChanged += new System.EventHandler(this.cboDateRange_SelectedIndexChanged);
            //
            // lblEndTime
            //
            this.lblEndTime.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblEndTime, "lblEndTime");
            this.lblEndTime.Name = "lblEndTime";
            //
            // lblStartTime
            //
            this.lblStartTime.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.lblStartTime, "lblStartTime");
            this.lblStartTime.Name = "lblStartTime";
            //
            // ctlEndTime
            //
            resources.ApplyResources(this.ctlEndTime, "ctlEndTime");
            this.ctlEndTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.ctlEndTime.Name = "ctlEndTime";
            this.ctlEndTime.ShowUpDown = true;
            this.ctlEndTime.ValueChanged += new System.EventHandler(this.ctlDateTime_ValueChanged);
            //
            // ctlStartTime
            //
            resources.ApplyResources(this.ctlStartTime, "ctlStartTime");
            this.ctlStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.ctlStartTime.Name = "ctlStartTime";
            this.ctlStartTime.ShowUpDown = true;
            this.ctlStartTime.Value = new System.DateTime(2005, 1, 1, 0, 0, 0, 0);
            this.ctlStartTime.ValueChanged += new System.EventHandler(this.ctlDateTime_ValueChanged);
            //
            // ReportParametersForm
            //
            this.AcceptButton = this.cmdOK;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.cmdCancel;
            this.Controls.Add(this.ctlDateTitle);
            this.Controls.Add(this.cmdHelp);
            this.Controls.Add(this.cmdCancel);
            this.Controls.Add(this.cmdOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ReportParametersForm";
            this.ShowInTaskbar = false;
            this.ctlDateTitle.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

        /// <summary>
        /// Gets the Start Date and Time
        /// </summary>
		public DateTime StartDateTime
		{
			get
			{
                // For example, a date picker at 10 March 2005 and a time picker showing 14:30 on
                // any day give 10 March 2005 14:30. The time of day on the date picker is ignored.
                return ctlStartDate.Value.Date + ctlStartTime.Value.TimeOfDay;
			}
		}

        /// <summary>
        /// Gets the End Date and Time
        /// </summary>
		public DateTime EndDateTime
		{
			get
			{
                return ctlEndDate.Value.Date + ctlEndTime.Value.TimeOfDay;
			}
		}

        /// <summary>
        /// Gets the Date Range Type
        /// </summary>
        public DateRangeItem.DateRangeEnum DateRangeType
        {
            get
            {
                // If nothing is selected, or the selection is not a DateRangeItem, the range type
                // falls back to DateRangeItem.Default.
                DateRangeItem oRange = cboDateRange.SelectedItem as DateRangeItem;
                if( oRange != null )
                {
                    return oRange.Type;
                }
                else
                {
                    return DateRangeItem.Default;
                }
            }
        }

		/// <summary>
		/// Handles the <see cref="System.Windows.Forms.Control.Click">Click</see> event for the <see cref="cmdOK"/> button.
		/// </summary>
		private void cmdOK_Click( object sender, EventArgs e )
		{
			// An equal start and end is rejected too. After the error the method returns without
			// setting DialogResult, so the dialog stays open for correction.
			if( StartDateTime >= EndDateTime )
			{
				ReportViewerRes.ShowDateRangeInvalidError();
				return;
			}

			DialogResult = DialogResult.OK;
			Close();
		}

		/// <summary>
		/// Gets help for the report viewer form.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
		private void cmdHelp_Click( object sender, EventArgs e )
		{
			ShowHelp();
		}

        /// <summary>
        /// Updates date/time controls when the selected drop-down date range changes
        /// </summary>
        private void cboDateRange_SelectedIndexChanged( object sender, EventArgs e )
        {
            DateRangeItem oSelected = cboDateRange.SelectedItem as DateRangeItem;

            if( oSelected != null )
            {
                cboDateRange.BeginUpdate();
                try
                {
                    // Choosing the custom entry leaves the pickers as they are, so whatever the
                    // user last entered is kept.
                    if( oSelected.Type != DateRangeItem.DateRangeEnum.CustomDate )
                    {
                        // The date controls are set to empty (instead of min time). Assign empty & then time:
                        ctlStartTime.Value = ctlStartTime.MinDate.Date + oSelected.Start.TimeOfDay;
                        ctlEndTime.Value = ctlEndTime.MinDate.Date + oSelected.End.TimeOfDay;
                        ctlStartDate.Value = oSelected.Start.Date;
                        ctlEndDate.Value = oSelected.End.Date;
                    }
                    // This reselects oSelected in case ctlDateTime_ValueChanged switched the list
                    // to the custom entry while the four pickers above passed through intermediate
                    // values that did not match the range.
                    cboDateRange.SelectedItem = oSelected;
                }
                finally
                {
                    cboDateRange.EndUpdate();
                }
            }
        }

        /// <summary>
        /// If user specifies custom date/time range, change the drop-down to be reflecting Custom
        /// </summary>
        private void ctlDateTime_ValueChanged( object sender, EventArgs e )
        {
            DateRangeItem oSelected = cboDateRange.SelectedItem as DateRangeItem;

            if( oSelected != null && oSelected.Type != DateRangeItem.DateRangeEnum.CustomDate )
            {
                // The check only applies while a predefined entry is selected. If the combined
                // values still equal that entry's start and end, the selection is kept.
                if( StartDateTime != oSelected.Start || EndDateTime != oSelected.End )
                {
                    // Every item is scanned, and any CustomDate item is selected. If the list has
                    // no such item, the selection does not change.
                    foreach( object oItem in cboDateRange.Items )
                    {
                        DateRangeItem oDateRangeItem = oItem as DateRangeItem;

                        if( oDateRangeItem != null && oDateRangeItem.Type == DateRangeItem.DateRangeEnum.CustomDate )
                        {
                            cboDateRange.SelectedItem = oDateRangeItem;
                        }
                    }
                }
            }
        }
    }
}
