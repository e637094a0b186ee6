using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Galtarix.BatchFilter
{
	/// <summary>
	/// Dialog box that provides user with a list of available batch field values and
	/// allows user selection.
	/// </summary>
	public partial class BatchFieldValuesForm
	{
		#region Private Behavior ****************************************************************

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">
		/// True if managed resources should be disposed, false otherwise.
		/// </param>
		protected override void Dispose(bool disposing)
		{
			if(disposing && null != this.components)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// This method is called by the constructor to initialize the UI elements.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BatchFieldValuesForm));
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.panel1 = new System.Windows.Forms.Panel();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonSelect = new System.Windows.Forms.Button();
			this.listBoxBatchFieldValues = new System.Windows.Forms.ListBox();
			this.tableLayoutPanel1.SuspendLayout();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tableLayoutPanel1
			// 
			resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
			this.tableLayoutPanel1.Controls.Add(this.panel1, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.listBoxBatchFieldValues, 0, 0);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.buttonCancel);
			this.panel1.Controls.Add(this.buttonSelect);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			// 
			// buttonCancel
			// 
			resources.ApplyResources(this.buttonCancel, "buttonCancel");
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.UseVisualStyleBackColor = true;
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// buttonSelect
			// 
			resources.ApplyResources(this.buttonSelect, "buttonSelect");
			this.buttonSelect.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.buttonSelect.Name = "buttonSelect";
			this.buttonSelect.UseVisualStyleBackColor = true;
			this.buttonSelect.Click += new System.EventHandler(this.buttonSelect_Click);
			// 
			// listBoxBatchFieldValues
			// 
			resources.ApplyResources(this.listBoxBatchFieldValues, "listBoxBatchFieldValues");
			this.listBoxBatchFieldValues.FormattingEnabled = true;
			this.listBoxBatchFieldValues.Name = "listBoxBatchFieldValues";
			this.listBoxBatchFieldValues.SelectedValueChanged += new System.EventHandler(this.listBoxBatchFieldValues_SelectedValueChanged);
			this.listBoxBatchFieldValues.DoubleClick += new System.EventHandler(this.listBoxBatchFieldValues_DoubleClick);
			// 
			// BatchFieldValuesForm
			// 
			this.AcceptButton = this.buttonSelect;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.buttonCancel;
			this.Controls.Add(this.tableLayoutPanel1);
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "BatchFieldValuesForm";
			this.ShowIcon = false;
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.BatchFieldValuesForm_FormClosing);
			this.tableLayoutPanel1.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
        #endregion ******************************************************************************

        #region Private Data ********************************************************************

		// stock members
		private IContainer components;

		// our UI elements
		private TableLayoutPanel tableLayoutPanel1;
		private Panel panel1;
		private Button buttonCancel;
		private Button buttonSelect;
		private ListBox listBoxBatchFieldValues;
        #endregion ******************************************************************************		
	}
}
