/*
 * Shows a modal progress dialog while a caller-supplied ThreadStart runs on a new thread, and
 * closes the dialog once that thread ends. ShowDialog starts the worker, then a form timer polls
 * whether the thread is still alive. When it has finished, the timer fills the bar and closes the
 * form. OnUpdateFile shows the current file name and a count, and OnUpdateProgress moves the bar
 * one step. Cancel only raises CancelEvent, so stopping the work is up to its subscribers.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using System.Drawing;
using System.ComponentModel;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACIS.Remote
{
	internal class ACISfrmFileCopy : System.Windows.Forms.Form
	{
		internal event EventHandler CancelEvent;
		private Button cmdCancel;
		private System.Windows.Forms.Label lblFileName;
		private System.Windows.Forms.Label lblFileStatus;
		private System.Windows.Forms.Label lblMainStatus;
		private System.Windows.Forms.ProgressBar prgProgressBar;
		private System.Threading.Thread m_oWorkerThread;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		internal delegate void UpdateProgessEventHandler();

		/// <summary>
		/// The update file upload handler.
		/// </summary>
		internal delegate void UpdateFileUploadHandler(string strFileName);

		private System.Windows.Forms.Timer m_tmrCheckClose;
		internal ACISfrmFileCopy()
		{
			//
			// Required for Windows Form Designer support
			//
			AscentInfo.SetThreadUILanguage(Thread.CurrentThread);
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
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
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ACISfrmFileCopy));
			this.cmdCancel = new System.Windows.Forms.Button();
			this.prgProgressBar = new System.Windows.Forms.ProgressBar();
			this.lblFileName = new System.Windows.Forms.Label();
			this.lblFileStatus = new System.Windows.Forms.Label();
			this.lblMainStatus = new System.Windows.Forms.Label();
			this.m_tmrCheckClose = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// cmdCancel
			// 
			resources.ApplyResources(this.cmdCancel, "cmdCancel");
			this.cmdCancel.Name = "cmdCancel";
			this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
			// 
			// prgProgressBar
			// 
			resources.ApplyResources(this.prgProgressBar, "prgProgressBar");
			this.prgProgressBar.Name = "prgProgressBar";

			// 
			// lblFileName
			// 
			this.lblFileName.BackColor = System.Drawing.SystemColors.Control;
			this.lblFileName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			resources.ApplyResources(this.lblFileName, "lblFileName");
			this.lblFileName.Name = "lblFileName";
			// 
			// lblFileStatus
			// 
			this.lblFileStatus.FlatStyle = System.Windows.Forms.FlatStyle.System;
			resources.ApplyResources(this.lblFileStatus, "lblFileStatus");
			this.lblFileStatus.Name = "lblFileStatus";
			// 
			// lblMainStatus
			// 
			this.lblMainStatus.FlatStyle = System.Windows.Forms.FlatStyle.System;

			resources.ApplyResources(this.lblMainStatus, "lblMainStatus");
			this.lblMainStatus.Name = "lblMainStatus";
			// 
			// ACISfrmFileCopy
			// 
			resources.ApplyResources(this, "$this");
			this.ControlBox = false;
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.prgProgressBar);
			this.Controls.Add(this.lblFileName);
			this.Controls.Add(this.lblFileStatus);
			this.Controls.Add(this.lblMainStatus);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "ACISfrmFileCopy";
			this.ResumeLayout(false);
		}
		#endregion
		#region  Properties 
		internal string MainStatus
		{
			get
			{
				return lblMainStatus.Text;
			}
			
			set
			{
				lblMainStatus.Text = value;
			}
		}

		internal int ProgressBarMaxValue
		{
			get
			{
				return this.prgProgressBar.Maximum;
			}
			
			set
			{
				prgProgressBar.Maximum = value;
			}
		}
		internal int ProgressBarValue
		{
			get
			{
				return this.prgProgressBar.Value;
			}

			set
			{
				this.prgProgressBar.Value = value;
			}
		}
		#endregion

		#region  Methods 
		internal DialogResult ShowDialog(ThreadStart oStart)
		{
			// Resets the bar so a reused dialog starts empty.
			ProgressBarValue = 0;
			m_oWorkerThread = new System.Threading.Thread(oStart);
			m_oWorkerThread.Start();
			// The timer only ticks once base.ShowDialog runs the message loop, so a worker that
			// finishes early still closes the dialog on the first tick.
			m_tmrCheckClose.Tick += new EventHandler(m_tmrCheckClose_Tick);
			m_tmrCheckClose.Enabled = true;
			m_tmrCheckClose.Start();
			return base.ShowDialog();
		}

		private void m_tmrCheckClose_Tick(object sender, EventArgs e)
		{
			// The null check covers a tick before ShowDialog has created the thread.
			if (m_oWorkerThread != null && !m_oWorkerThread.IsAlive)
			{
				ProgressBarValue = ProgressBarMaxValue;
				// Progress the progressbar at the end just to make sure the entire progress bar is really filled
				Close();
			}
		}
		#endregion

		#region Event handlers
		private void cmdCancel_Click(object sender, EventArgs e)
		{
            if (CancelEvent != null)
			{
				CancelEvent(sender, e);
			}
			// Disabling the button stops the cancel request from being raised more than once.
			cmdCancel.Enabled = false;
		}
		#endregion

		internal void OnUpdateFile(string strCurrentFile)
		{
			lblFileName.Text = strCurrentFile;
            // The count is one-based. With Value 2 and Maximum 10 the format gets 3 and 10,
            // counting the file being started before OnUpdateProgress advances the bar.
            this.lblFileStatus.Text = string.Format(((System.Resources.ResourceManager)new AciNetClRes()).GetString("IDS_1002"), this.ProgressBarValue + 1, this.ProgressBarMaxValue);
		}

		internal void OnUpdateProgress()
		{
			// Set ProgressBarMaxValue to the step count first, because ProgressBar throws if Value
			// goes above Maximum.
			ProgressBarValue = ProgressBarValue + 1;
		}
	}
}
