/*
 * Asks which statistics to delete: all of them, or those through a picked day. The dialog returns
 * OK only after the user answers Yes to a confirmation that matches the choice. The caller reads
 * DeleteAll and DeleteThrough once the dialog has closed with OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Asks which statistics to delete: all, or those through a date. OK asks for confirmation
	/// and closes with OK only when the user confirms.
	/// </summary>
	internal class DeleteStatsForm : HelpForm
	{
		private readonly RadioButton rdoAll = new RadioButton { Name = "rdoAll", Text = "Delete &all statistics", Location = new Point( 12, 12 ), Size = new Size( 260, 20 ) };
		/// <summary>
		/// This option starts checked, so the date picker starts enabled; the CheckedChanged
		/// handler keeps the picker enabled only while this option is checked.
		/// </summary>
		private readonly RadioButton rdoThrough = new RadioButton { Name = "rdoThrough", Text = "Delete statistics &through:", Location = new Point( 12, 40 ), Size = new Size( 170, 20 ), Checked = true };
		private readonly DateTimePicker dtpThrough = new DateTimePicker { Name = "dtpThrough", Format = DateTimePickerFormat.Short, Location = new Point( 186, 38 ), Size = new Size( 110, 20 ) };
		private readonly Button cmdOK = new Button { Name = "cmdOK", Text = "OK", Location = new Point( 59, 76 ) };
		/// <summary>
		/// Cancel needs no handler because its DialogResult closes the dialog, whereas OK sets the
		/// result in cmdOK_Click only after confirmation.
		/// </summary>
		private readonly Button cmdCancel = new Button { Name = "cmdCancel", Text = "Cancel", Location = new Point( 140, 76 ), DialogResult = DialogResult.Cancel };
		private readonly Button cmdHelp = new Button { Name = "cmdHelp", Text = "&Help", Location = new Point( 221, 76 ) };

		public DeleteStatsForm() : base( ( int )ReportViewerRes.HelpIDs.DeleteStatsForm )
		{
			Name = "DeleteStatsForm";
			Text = "Delete Statistics";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size( 308, 111 );
			Controls.AddRange( new Control[] { rdoAll, rdoThrough, dtpThrough, cmdOK, cmdCancel, cmdHelp } );
			AcceptButton = cmdOK;
			CancelButton = cmdCancel;
			rdoThrough.CheckedChanged += delegate { dtpThrough.Enabled = rdoThrough.Checked; };
			cmdOK.Click += cmdOK_Click;
			cmdHelp.Click += delegate { ShowHelp(); };
		}

		public bool DeleteAll
		{
			get { return rdoAll.Checked; }
		}

		/// <summary>The last day whose statistics are deleted.</summary>
		public DateTime DeleteThrough
		{
			// The time of day is dropped, so a pick of 3:45 PM on a day yields midnight of that
			// day.
			get { return dtpThrough.Value.Date; }
		}

		private void cmdOK_Click( object sender, EventArgs e )
		{
			DialogResult eAnswer = DeleteAll ? ReportViewerRes.ShowConfirmDeleteQuestion()
				: ReportViewerRes.ShowConfirmDeleteThroughQuestion( DeleteThrough );
			// Any answer other than Yes leaves DialogResult unset, so the dialog stays open for
			// another choice.
			if( eAnswer == DialogResult.Yes )
			{
				DialogResult = DialogResult.OK;
			}
		}
	}
}
