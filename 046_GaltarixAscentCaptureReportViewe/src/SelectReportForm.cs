/*
 * Lets the user pick one report from a list that the caller fills through AddReport, and shows the
 * highlighted item's description below the list. The caller can preselect a report by file path
 * through SelectedReport. The start-up check box is set and read through ShowSelectFormAtAppStart.
 * After OK, SelectedReport holds the chosen file's path.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Lists the reports with the description of the one selected; OK (or a double click) picks
	/// it. The check box keeps whether the dialog opens when the program starts.
	/// </summary>
	internal class SelectReportForm : HelpForm
	{
		private readonly ListBox lstReports = new ListBox { Name = "lstReports", Location = new Point( 12, 12 ), Size = new Size( 360, 160 ), IntegralHeight = false };
		private readonly Label lblDescription = new Label { Name = "lblDescription", Location = new Point( 12, 180 ), Size = new Size( 360, 48 ) };
		private readonly CheckBox chkShowAtStart = new CheckBox { Name = "chkShowAtStart", Text = "&Show this dialog when the Report Viewer starts", Location = new Point( 12, 232 ), Size = new Size( 360, 20 ) };
		/// <summary>
		/// OK starts disabled; the selection handler enables it only while an item is selected.
		/// </summary>
		private readonly Button cmdOK = new Button { Name = "cmdOK", Text = "OK", Location = new Point( 135, 262 ), DialogResult = DialogResult.OK, Enabled = false };
		private readonly Button cmdCancel = new Button { Name = "cmdCancel", Text = "Cancel", Location = new Point( 216, 262 ), DialogResult = DialogResult.Cancel };
		private readonly Button cmdHelp = new Button { Name = "cmdHelp", Text = "&Help", Location = new Point( 297, 262 ) };

		/// <summary>
		/// Each list entry keeps the file path and description beside the title; the list box
		/// displays ToString, which is the title.
		/// </summary>
		private class ReportItem
		{
			public string Path, Title, Description;
			public override string ToString() { return Title; }
		}

		public SelectReportForm() : base( ( int )ReportViewerRes.HelpIDs.SelectReportForm )
		{
			Name = "SelectReportForm";
			Text = "Select Report";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size( 384, 297 );
			Controls.AddRange( new Control[] { lstReports, lblDescription, chkShowAtStart, cmdOK, cmdCancel, cmdHelp } );
			AcceptButton = cmdOK;
			CancelButton = cmdCancel;
			lstReports.SelectedIndexChanged += delegate
			{
				ReportItem oItem = lstReports.SelectedItem as ReportItem;
				lblDescription.Text = oItem == null ? "" : oItem.Description;
				cmdOK.Enabled = oItem != null;
			};
			// A double click confirms just like OK, but only when an item is selected.
			lstReports.DoubleClick += delegate { if( lstReports.SelectedItem != null ) DialogResult = DialogResult.OK; };
			cmdHelp.Click += delegate { ShowHelp(); };
		}

		public void AddReport( string strFilePath, string strTitle, string strDescription )
		{
			lstReports.Items.Add( new ReportItem { Path = strFilePath, Title = strTitle, Description = strDescription } );
		}

		/// <summary>The file of the selected report; null when none is selected.</summary>
		public string SelectedReport
		{
			get
			{
				ReportItem oItem = lstReports.SelectedItem as ReportItem;
				return oItem == null ? null : oItem.Path;
			}
			set
			{
				foreach( ReportItem oItem in lstReports.Items )
				{
					// Paths match without regard to case, e.g. C:\Reports\A.rpt selects an item
					// added as c:\reports\a.rpt. With no match the selection stays as it was; if
					// several items match, the loop goes on and the last one ends up selected.
					if( string.Equals( oItem.Path, value, StringComparison.OrdinalIgnoreCase ) )
					{
						lstReports.SelectedItem = oItem;
					}
				}
			}
		}

		public bool ShowSelectFormAtAppStart
		{
			get { return chkShowAtStart.Checked; }
			set { chkShowAtStart.Checked = value; }
		}
	}
}
