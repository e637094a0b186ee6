/*
 * Dialog for choosing batch classes by moving names between an available list and a selected list.
 * The constructor puts into the available list every name not in the initial selection, and the
 * selection itself goes into the other list. Button clicks and double-clicks move items through
 * MoveSelectedItems or MoveAllItems, and each ends in UpdateButtonStates. When the dialog closes,
 * FormClosing asks the user to confirm if the resulting selection is empty, and either keeps the
 * dialog open or sets RemoveCriteria. After closing, the caller reads GetSelectedClassNames and
 * RemoveCriteria.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Galtarix.BatchFilter.Properties;

namespace Galtarix.BatchFilter
{
    public class BatchClassForm : Form
    {
        #region Fields

        private string[] AllClassNames;
        /// <summary>
        /// The initial selection, kept so that FormClosing can test its length when the dialog
        /// result is Cancel instead of the edited list box.
        /// </summary>
        private string[] SelectedClassNames;
        /// <summary>
        /// Becomes true only when the user confirms closing with an empty selection, and never goes
        /// back to false.
        /// </summary>
        private bool bRemoveCriteria = false;

        #endregion

        public BatchClassForm(string[] allClassNames, string[] selectedClassNames)
        {
            // Runs before InitializeComponent, whose ApplyResources calls load localized text
            // using the current thread's UI culture.
            Galtarix.RENLETEC.Configuration.AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread);
            InitializeComponent();
            AllClassNames = allClassNames;
            SelectedClassNames = selectedClassNames;

            // The array is sized for the case where nothing is selected, filled with the
            // unselected names, then trimmed to the count found. For example, all = {A, B, C} and
            // selected = {B} gives numAvailableClasses 2 and the array {A, C}.
            string[] availableClassNames = new string[allClassNames.Length];
            int numAvailableClasses = 0;

            for (int i = 0; i < allClassNames.Length; i++)
            {
                if (!selectedClassNames.Contains(allClassNames[i]))
                {
                    availableClassNames[numAvailableClasses++] = allClassNames[i];
                }
            }

            Array.Resize(ref availableClassNames, numAvailableClasses);

            // Both list boxes are Sorted, so the order of the arrays passed in does not matter for
            // display.
            listBoxAvailableClasses.Items.AddRange(availableClassNames);
            listBoxSelectedClasses.Items.AddRange(selectedClassNames);

            // Nothing is selected yet, so only the move-all buttons can start enabled, and only
            // for a non-empty list.
            UpdateButtonStates();
        }

        #region Properties

        public bool RemoveCriteria
        {
            get { return bRemoveCriteria; }
        }

        #endregion

        /// <summary>
        /// Returns the selected list's current contents in their sorted display order, whichever
        /// button closed the dialog, so the caller must check the dialog result itself.
        /// </summary>
        public string[] GetSelectedClassNames()
        {
            string[] selectedClassNames = new string[listBoxSelectedClasses.Items.Count];
            listBoxSelectedClasses.Items.CopyTo(selectedClassNames, 0);
            return selectedClassNames;
        }

        #region Event Handlers

        /// <summary>
        /// The button's DialogResult is set in InitializeComponent, so Close raises FormClosing
        /// with the result already known.
        /// </summary>
        private void buttonOK_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private bool OKToCloseDialog()
        {
            bool bOK = false;

            return bOK;
        }

        /// <summary>
        /// All selected items are copied first and then removed one at a time at the first selected
        /// index, because the indices shift after each removal. For example, with indices {1, 3}
        /// selected, removing 1 moves the other item to index 2, and the next pass removes it.
        /// </summary>
        private void MoveSelectedItems(ListBox sourceListBox, ListBox destinationListBox)
        {
            for (int i = 0; i < sourceListBox.SelectedItems.Count; i++)
            {
                // The destination is Sorted, so each added item lands in its sorted position
                // rather than at the end.
                destinationListBox.Items.Add(sourceListBox.SelectedItems[i]);
            }

            while (sourceListBox.SelectedItems.Count > 0)
            {
                sourceListBox.Items.RemoveAt(sourceListBox.SelectedIndices[0]);
            }

            UpdateButtonStates();
        }

        private void MoveAllItems(ListBox sourceListBox, ListBox destinationListBox)
        {
            // AddRange copies the items out of the source collection before Clear empties it.
            destinationListBox.Items.AddRange(sourceListBox.Items);
            sourceListBox.Items.Clear();
            UpdateButtonStates();
        }

        private void buttonAddClasses_Click(object sender, EventArgs e)
        {
            MoveSelectedItems(listBoxAvailableClasses, listBoxSelectedClasses);
        }

        private void buttonRemoveClasses_Click(object sender, EventArgs e)
        {
            MoveSelectedItems(listBoxSelectedClasses, listBoxAvailableClasses);
        }

        private void buttonAddAllClasses_Click(object sender, EventArgs e)
        {
            MoveAllItems(listBoxAvailableClasses, listBoxSelectedClasses);
        }

        private void buttonRemoveAllClasses_Click(object sender, EventArgs e)
        {
            MoveAllItems(listBoxSelectedClasses, listBoxAvailableClasses);
        }

        #endregion

        /// <summary>
        /// Only the single-move button depends on selection; the move-all buttons change only with
        /// item counts, through UpdateButtonStates.
        /// </summary>
        private void listBoxAvailableClasses_SelectedIndexChanged(object sender, EventArgs e)
        {
            buttonAddClasses.Enabled = (listBoxAvailableClasses.SelectedItems.Count > 0);
        }

        private void listBoxSelectedClasses_SelectedIndexChanged(object sender, EventArgs e)
        {
            buttonRemoveClasses.Enabled = (listBoxSelectedClasses.SelectedItems.Count > 0);
        }

        /// <summary>
        /// Each button is enabled only when it has something to act on: the move-all buttons need
        /// items in their source list, and the single-move buttons need a selected item there.
        /// </summary>
        private void UpdateButtonStates()
        {
            buttonAddAllClasses.Enabled = (listBoxAvailableClasses.Items.Count > 0);
            buttonAddClasses.Enabled = (listBoxAvailableClasses.SelectedItems.Count > 0);
            buttonRemoveAllClasses.Enabled = (listBoxSelectedClasses.Items.Count > 0);
            buttonRemoveClasses.Enabled = (listBoxSelectedClasses.SelectedItems.Count > 0);
        }

        /// <summary>
        /// IndexFromPoint gives -1 when the double-click lands on empty space below the items, and
        /// then nothing moves. Otherwise the whole selection moves, not only the item under the
        /// cursor.
        /// </summary>
        private void listBoxAvailableClasses_DoubleClick(object sender, EventArgs e)
        {
            System.Drawing.Point pt = Cursor.Position;
            pt = listBoxAvailableClasses.PointToClient(pt);
            int nItem = listBoxAvailableClasses.IndexFromPoint(pt);

            if (nItem != -1)
            {
                this.MoveSelectedItems(listBoxAvailableClasses, listBoxSelectedClasses);
            }
        }

        private void listBoxSelectedClasses_DoubleClick(object sender, EventArgs e)
        {
            System.Drawing.Point pt = Cursor.Position;
            pt = listBoxSelectedClasses.PointToClient(pt);
            int nItem = listBoxSelectedClasses.IndexFromPoint(pt);

            if (nItem != -1)
            {
                this.MoveSelectedItems(listBoxSelectedClasses, listBoxAvailableClasses);
            }
        }

        private bool FormCanClose()
        {
            bool bRetVal = true;
            bool bEmpty = false;

            if (((object)DialogResult).Equals(DialogResult.Cancel))
            {
                bEmpty = (SelectedClassNames.Length == 0);
            }
            else
            {
                bEmpty = (listBoxSelectedClasses.Items.Count == 0);
            }

            if (bEmpty)
            {
                DialogResult result = System.Windows.Forms.MessageBox.Show(Properties.Resources.BatchClassCloseWarnText,
                                                                            Properties.Resources.BatchClassCloseWarnCaption,
                                                                            System.Windows.Forms.MessageBoxButtons.OKCancel);

                if (result == DialogResult.Cancel)
                {
                    bRetVal = false;
                }
                else
                {
                    this.bRemoveCriteria = true;
                }
            }

            return bRetVal;
        }

        /// <summary>
        /// On Cancel this tests the initial selection, and otherwise it tests the edited list. If
        /// that selection is empty, answering Cancel in the message box keeps the dialog open, and
        /// answering OK sets RemoveCriteria and lets the dialog close.
        /// </summary>
        private void BatchClassForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            bool criteriaEmpty = false;

            if (DialogResult.Equals(DialogResult.Cancel))
            {
                criteriaEmpty = (SelectedClassNames.Length == 0);
            }
            else
            {
                criteriaEmpty = (listBoxSelectedClasses.Items.Count == 0);
            }

            if (criteriaEmpty)
            {
                DialogResult result = System.Windows.Forms.MessageBox.Show(Properties.Resources.BatchClassCloseWarnText,
                                                                            Properties.Resources.BatchClassCloseWarnCaption,
                                                                            System.Windows.Forms.MessageBoxButtons.OKCancel);

                if (result == DialogResult.Cancel)
                {
                    // Setting e.Cancel stops the close, and bRemoveCriteria keeps its earlier
                    // value.
                    e.Cancel = true;
                    return;
                }
                else
                {
                    this.bRemoveCriteria = true;
                }
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
        }

        /// <summary>
        /// Help goes through the control reached from
        /// FilterCriteriaRowControl.BatchFilterControlRef, which must be set before this button is
        /// clicked.
        /// </summary>
        private void buttonHelp_Click(object sender, EventArgs e)
        {
            FilterCriteriaRowControl.BatchFilterControlRef.Help(BatchFilterControl.HelpContext.BatchClasses);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Released in Dispose when disposing is true.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private TableLayoutPanel tableLayoutPanelBatchClasses;
        private Panel panel1;
        private Button buttonCancel;
        private Button buttonOK;
        private Panel panel2;
        private Button buttonRemoveAllClasses;
        private Button buttonRemoveClasses;
        private Button buttonAddAllClasses;
        private Button buttonAddClasses;
        private Label label2;
        private ListBox listBoxAvailableClasses;
        private TableLayoutPanel tableLayoutPanelAvailableClasses;
        private TableLayoutPanel tableLayoutPanel1;
        private Label label1;
        private ListBox listBoxSelectedClasses;
        private Button buttonHelp;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Places the available list, the move buttons, the selected list and the OK, Cancel and
        /// Help buttons in columns 0 to 3 of the outer table. Text and geometry come from
        /// resources. Enter and Escape map to OK and Cancel through AcceptButton and CancelButton.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BatchClassForm));
            this.tableLayoutPanelBatchClasses = new TableLayoutPanel();
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.label1 = new Label();
            this.listBoxSelectedClasses = new ListBox();
            this.panel2 = new Panel();
            this.buttonRemoveAllClasses = new Button();
            this.buttonRemoveClasses = new Button();
            this.buttonAddAllClasses = new Button();
            this.buttonAddClasses = new Button();
            this.panel1 = new Panel();
            this.buttonHelp = new Button();
            this.buttonCancel = new Button();
            this.buttonOK = new Button();
            this.tableLayoutPanelAvailableClasses = new TableLayoutPanel();
            this.label2 = new Label();
            this.listBoxAvailableClasses = new ListBox();
            this.tableLayoutPanelBatchClasses.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.tableLayoutPanelAvailableClasses.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanelBatchClasses
            // 
            resources.ApplyResources(this.tableLayoutPanelBatchClasses, "tableLayoutPanelBatchClasses");
            this.tableLayoutPanelBatchClasses.Controls.Add(this.tableLayoutPanel1, 2, 0);
            this.tableLayoutPanelBatchClasses.Controls.Add(this.panel2, 1, 0);
            this.tableLayoutPanelBatchClasses.Controls.Add(this.panel1, 3, 0);
            this.tableLayoutPanelBatchClasses.Controls.Add(this.tableLayoutPanelAvailableClasses, 0, 0);
            this.tableLayoutPanelBatchClasses.Name = "tableLayoutPanelBatchClasses";
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.label1, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.listBoxSelectedClasses, 0, 1);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // listBoxSelectedClasses
            // 
            resources.ApplyResources(this.listBoxSelectedClasses, "listBoxSelectedClasses");
            this.listBoxSelectedClasses.FormattingEnabled = true;
            this.listBoxSelectedClasses.Name = "listBoxSelectedClasses";
            this.listBoxSelectedClasses.SelectionMode = SelectionMode.MultiExtended;
            this.listBoxSelectedClasses.Sorted = true;
            this.listBoxSelectedClasses.SelectedIndexChanged += new EventHandler(this.listBoxSelectedClasses_SelectedIndexChanged);
            this.listBoxSelectedClasses.DoubleClick += new EventHandler(this.listBoxSelectedClasses_DoubleClick);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.buttonRemoveAllClasses);
            this.panel2.Controls.Add(this.buttonRemoveClasses);
            this.panel2.Controls.Add(this.buttonAddAllClasses);
            this.panel2.Controls.Add(this.buttonAddClasses);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // buttonRemoveAllClasses
            // 
            resources.ApplyResources(this.buttonRemoveAllClasses, "buttonRemoveAllClasses");
            this.buttonRemoveAllClasses.Name = "buttonRemoveAllClasses";
            this.buttonRemoveAllClasses.UseVisualStyleBackColor = true;
            this.buttonRemoveAllClasses.Click += new EventHandler(this.buttonRemoveAllClasses_Click);
            // 
            // buttonRemoveClasses
            // 
            resources.ApplyResources(this.buttonRemoveClasses, "buttonRemoveClasses");
            this.buttonRemoveClasses.Name = "buttonRemoveClasses";
            this.buttonRemoveClasses.UseVisualStyleBackColor = true;
            this.buttonRemoveClasses.Click += new EventHandler(this.buttonRemoveClasses_Click);
            // 
            // buttonAddAllClasses
            // 
            resources.ApplyResources(this.buttonAddAllClasses, "buttonAddAllClasses");
            this.buttonAddAllClasses.Name = "buttonAddAllClasses";
            this.buttonAddAllClasses.UseVisualStyleBackColor = true;
            this.buttonAddAllClasses.Click += new EventHandler(this.buttonAddAllClasses_Click);
            // 
            // buttonAddClasses
            // 
            resources.ApplyResources(this.buttonAddClasses, "buttonAddClasses");
            this.buttonAddClasses.Name = "buttonAddClasses";
            this.buttonAddClasses.UseVisualStyleBackColor = true;
            this.buttonAddClasses.Click += new EventHandler(this.buttonAddClasses_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.buttonHelp);
            this.panel1.Controls.Add(this.buttonCancel);
            this.panel1.Controls.Add(this.buttonOK);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // buttonHelp
            // 
            resources.ApplyResources(this.buttonHelp, "buttonHelp");
            this.buttonHelp.Name = "buttonHelp";
            this.buttonHelp.UseVisualStyleBackColor = true;
            this.buttonHelp.Click += new EventHandler(this.buttonHelp_Click);
            // 
            // buttonCancel
            // 
            resources.ApplyResources(this.buttonCancel, "buttonCancel");
            this.buttonCancel.DialogResult = DialogResult.Cancel;
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new EventHandler(this.buttonCancel_Click);
            // 
            // buttonOK
            // 
            resources.ApplyResources(this.buttonOK, "buttonOK");
            this.buttonOK.DialogResult = DialogResult.OK;
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new EventHandler(this.buttonOK_Click);
            // 
            // tableLayoutPanelAvailableClasses
            // 
            resources.ApplyResources(this.tableLayoutPanelAvailableClasses, "tableLayoutPanelAvailableClasses");
            this.tableLayoutPanelAvailableClasses.Controls.Add(this.label2, 0, 0);
            this.tableLayoutPanelAvailableClasses.Controls.Add(this.listBoxAvailableClasses, 0, 1);
            this.tableLayoutPanelAvailableClasses.Name = "tableLayoutPanelAvailableClasses";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // listBoxAvailableClasses
            // 
            resources.ApplyResources(this.listBoxAvailableClasses, "listBoxAvailableClasses");
            this.listBoxAvailableClasses.FormattingEnabled = true;
            this.listBoxAvailableClasses.Name = "listBoxAvailableClasses";
            this.listBoxAvailableClasses.SelectionMode = SelectionMode.MultiExtended;
            this.listBoxAvailableClasses.Sorted = true;
            this.listBoxAvailableClasses.SelectedIndexChanged += new EventHandler(this.listBoxAvailableClasses_SelectedIndexChanged);
            this.listBoxAvailableClasses.DoubleClick += new EventHandler(this.listBoxAvailableClasses_DoubleClick);
            // 
            // BatchClassForm
            // 
            this.AcceptButton = this.buttonOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.buttonCancel;
            this.Controls.Add(this.tableLayoutPanelBatchClasses);
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "BatchClassForm";
            this.ShowIcon = false;
            this.FormClosing += new FormClosingEventHandler(this.BatchClassForm_FormClosing);
            this.tableLayoutPanelBatchClasses.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.tableLayoutPanelAvailableClasses.ResumeLayout(false);
            this.tableLayoutPanelAvailableClasses.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
