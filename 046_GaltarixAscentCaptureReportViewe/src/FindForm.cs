using System;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Simple modal form used to ask the user for text to find in the report.
	/// </summary>
	internal class FindForm : HelpForm
	{
		private Label label1;
		private TextBox txtFind;
		private Button cmdCancel;
		private Button cmdHelp;
		private Button cmdFindNext;
		private TableLayoutPanel tableLayoutPanel1;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Initializes a new instance of the <see cref="FindForm"/> class.
		/// </summary>
		public FindForm() : base( ( int )HelpIds.ReportFind )
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FindForm));
            this.label1 = new System.Windows.Forms.Label();
            this.txtFind = new System.Windows.Forms.TextBox();
            this.cmdFindNext = new System.Windows.Forms.Button();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.cmdHelp = new System.Windows.Forms.Button();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            //
            // label1
            //
            resources.ApplyResources(this.label1, "label1");
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label1.Name = "label1";
            //
            // txtFind
            //
            resources.ApplyResources(this.txtFind, "txtFind");
            this.txtFind.Name = "txtFind";
            this.txtFind.TextChanged += new System.EventHandler(this.txtFind_TextChanged);
            //
            // cmdFindNext
            //
            resources.ApplyResources(this.cmdFindNext, "cmdFindNext");
            this.cmdFindNext.Name = "cmdFindNext";
            this.cmdFindNext.Click += new System.EventHandler(this.cmdFindNext_Click);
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
            // tableLayoutPanel1
            //
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.label1, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.txtFind, 1, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            //
            // FindForm
            //
            this.AcceptButton = this.cmdFindNext;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.cmdCancel;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.cmdHelp);
            this.Controls.Add(this.cmdCancel);
            this.Controls.Add(this.cmdFindNext);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FindForm";
            this.ShowInTaskbar = false;
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
		#endregion

		/// <summary>
		/// Gets or sets the find text.
		/// </summary>
		/// <value>The find text.</value>
		public string FindWhat
		{
			get
			{
				return txtFind.Text;
			}
			set
			{
				txtFind.Text = value;
			}
		}

		/// <summary>
		/// Handles the <see cref="System.Windows.Forms.Control.Click">Click</see> event for 
		/// the <see cref="cmdFindNext"/> button.
		/// </summary>
		private void cmdFindNext_Click( object sender, EventArgs e )
		{
			if( FindEvent != null )
			{
                FindEventArgs oFindEventArgs = new FindEventArgs( txtFind.Text );
				FindEvent( sender, oFindEventArgs );
                if( !oFindEventArgs.Found )
				{
					txtFind.Focus();
					txtFind.SelectAll();
				}
			}
		}

		/// <summary>
		/// Gets help for the find form.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
		private void cmdHelp_Click( object sender, EventArgs e )
		{
			ShowHelp();
		}

		/// <summary>
		/// Handles the <see cref="System.Windows.Forms.TextBoxBase.TextChanged">TextChanged</see>
		/// event for the <see cref="txtFind"/> text box
		/// </summary>
		private void txtFind_TextChanged( object sender, EventArgs e )
		{
			cmdFindNext.Enabled = txtFind.Text.Length != 0;
		}

        /// <summary>
        /// Provides storage for Find events
        /// </summary>
        internal class FindEventArgs : EventArgs
        {
            private readonly string m_strFindText;
            private bool m_bFound;

            /// <summary>
            /// Call by source form when parent (ReportViewerForm) is to do a find
            /// </summary>
            /// <param name="strFindText">Text to look for</param>
            internal FindEventArgs( string strFindText )
            {
                m_strFindText = strFindText;
            }

            public string FindText
            {
                get
                {
                    return m_strFindText;
                }
            }

            public bool Found
            {
                get
                {
                    return m_bFound;
                }
                set
                {
                    m_bFound = value;
                }
            }
        }

        /// <summary>
        /// Provides signature for Find events
        /// </summary>
        public delegate void FindEventHandler( object sender, FindEventArgs e );
        /// <summary>
		/// Raised when the user wants to look for a specific text string
		/// </summary>
        public event FindEventHandler FindEvent;
    }
}
