using System;
using System.Windows.Forms;
using Galtarix.RENLETEC.Configuration;
using System.Threading;

namespace Galtarix.BatchFilter
{
	/// <summary>
	/// This form displays a set of batch field values and allows user selection.
	/// </summary>
	public partial class BatchFieldValuesForm : Form
	{
		#region Public Properties ***************************************************************

		/// <summary>
		/// Gets the batch field value selected by the user
		/// </summary>
		public string SelectedValue
		{
			get
			{
				// Returns an empty string when nothing is selected.
				if(-1 != this.listBoxBatchFieldValues.SelectedIndex)
				{
					return this.listBoxBatchFieldValues.SelectedItem.ToString();
				}
				return "";
			}
		}
        #endregion ******************************************************************************

        #region Public Behavior *****************************************************************

		/// <summary>
		/// Constructor for Form
		/// </summary>
		public BatchFieldValuesForm(string batchFieldName, string[] batchFieldValues)
		{
			// Has to run before InitializeComponent, which loads the localized text and layout
			// from resources for the thread's UI culture.
			AscentInfo.SetThreadUILanguage(Thread.CurrentThread);
			
			InitializeComponent();
			
			this.Text = Galtarix.BatchFilter.Properties.Resources.BatchFieldValuesFormTitle + " - " + batchFieldName;
			
			this.listBoxBatchFieldValues.Items.AddRange(batchFieldValues);
		}
        #endregion ******************************************************************************	

        #region Private Behavior ****************************************************************

		/// <summary>
		/// Handles the Double-Click event for the list box
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void listBoxBatchFieldValues_DoubleClick(object sender, EventArgs e)
		{
			// Double-clicking blank space below the items leaves the dialog open. Only a
			// double-click on an actual item accepts it.
			System.Drawing.Point pt = Cursor.Position;
			pt = this.listBoxBatchFieldValues.PointToClient(pt);
			int index = this.listBoxBatchFieldValues.IndexFromPoint(pt);
			if(index != -1)
			{
				this.DialogResult = DialogResult.OK;
				this.Close();
			}
		}
		
		/// <summary>
		/// Closes form when "Select" button is clicked
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void buttonSelect_Click(object sender, EventArgs e)
		{
			// buttonSelect carries DialogResult OK, so the closing check below still applies to
			// this path.
			this.Close();
		}
		
		/// <summary>
		/// Closes form when "Cancel" button is clicked
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void buttonCancel_Click(object sender, EventArgs e)
		{
			this.Close();
		}
		
		/// <summary>
		/// Handles the event fired when the list box selection changes
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void listBoxBatchFieldValues_SelectedValueChanged(object sender, EventArgs e)
		{
			// Select stays disabled while nothing is chosen. The closing check covers the other
			// ways of closing with OK.
			this.buttonSelect.Enabled = (-1 != this.listBoxBatchFieldValues.SelectedIndex);
		}
		
		/// <summary>
		/// Handles the event fired when the form is closing
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void BatchFieldValuesForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			// Cancel and other results always close. Only an OK result with no selection is held
			// back.
			if(this.DialogResult.Equals(DialogResult.OK)
			   && -1 == this.listBoxBatchFieldValues.SelectedIndex)
			{
				e.Cancel = true;   // do not close if user tries to close when nothing selected
			}
		}
        #endregion ******************************************************************************
	}
}
