using System;
using System.Threading;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// A modal "please wait" dialog that runs a piece of work on a background thread and closes
	/// itself when the work ends. The work reports progress through <see cref="OnUpdateProgress"/>
	/// and may be asked to stop through <see cref="CancelEvent"/>.
	/// </summary>
	public class WaitForm : System.Windows.Forms.Form
	{
		public delegate void UpdateProgressEventHandler( int nValue );

		/// <summary>
		/// Raised on the dialog's thread when the user presses Cancel. The Cancel button shows only
		/// when someone listens; the work itself must stop, and the dialog closes when it has.
		/// </summary>
		public event EventHandler CancelEvent;

		private System.Windows.Forms.Label lblMessage;
		private System.Windows.Forms.ProgressBar prgProgress;
		private System.Windows.Forms.Label lblElapsed;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.Timer tmrElapsed;
		private System.ComponentModel.IContainer components;

		private ThreadStart m_fnWork;
		private bool m_bShowTiming;
		private bool m_bCanceled;
		private DateTime m_dtmStart;
		private TimeSpan m_tsElapsed;
		private string m_strElapsedFormat;

		public WaitForm()
		{
			InitializeComponent();
			m_strElapsedFormat = lblElapsed.Text;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// The progress value at which the work is done. Until it is set, the bar only shows that
		/// something is going on.
		/// </summary>
		public int MaxValue
		{
			get
			{
				return prgProgress.Maximum;
			}
			set
			{
				prgProgress.Maximum = value;
				prgProgress.Style = ProgressBarStyle.Blocks;
			}
		}

		/// <summary>
		/// Shows the time the work has taken so far.
		/// </summary>
		public bool ShowTiming
		{
			get
			{
				return m_bShowTiming;
			}
			set
			{
				m_bShowTiming = value;
			}
		}

		/// <summary>
		/// The time the last work took.
		/// </summary>
		public TimeSpan ElapsedTime
		{
			get
			{
				return m_tsElapsed;
			}
		}

		/// <summary>
		/// Shows the dialog and runs the work on a background thread while it is open.
		/// </summary>
		/// <returns>OK when the work ended by itself, Cancel when the user cancelled it.</returns>
		public DialogResult ShowDialog( IWin32Window owner, ThreadStart fnWork )
		{
			m_fnWork = fnWork;
			m_bCanceled = false;
			prgProgress.Value = 0;
			lblElapsed.Visible = m_bShowTiming;
			cmdCancel.Visible = CancelEvent != null;
			cmdCancel.Enabled = true;
			return ShowDialog( owner );
		}

		/// <summary>
		/// Moves the bar; the work calls this from its own thread.
		/// </summary>
		public void OnUpdateProgress( int nValue )
		{
			BeginInvoke( new UpdateProgressEventHandler( SetProgress ), nValue );
		}

		protected override void OnShown( EventArgs e )
		{
			base.OnShown( e );
			m_dtmStart = DateTime.Now;
			UpdateElapsed();
			tmrElapsed.Start();
			new Thread( RunWork ).Start();
		}

		private void RunWork()
		{
			try
			{
				m_fnWork();
			}
			finally
			{
				BeginInvoke( new MethodInvoker( WorkDone ) );
			}
		}

		private void WorkDone()
		{
			tmrElapsed.Stop();
			m_tsElapsed = DateTime.Now - m_dtmStart;
			DialogResult = m_bCanceled ? DialogResult.Cancel : DialogResult.OK;
		}

		private void SetProgress( int nValue )
		{
			prgProgress.Value = Math.Min( nValue, prgProgress.Maximum );
		}

		private void UpdateElapsed()
		{
			TimeSpan tsElapsed = DateTime.Now - m_dtmStart;
			lblElapsed.Text = string.Format( m_strElapsedFormat, new TimeSpan( tsElapsed.Hours, tsElapsed.Minutes, tsElapsed.Seconds ) );
		}

		private void tmrElapsed_Tick( object sender, EventArgs e )
		{
			UpdateElapsed();
		}

		private void cmdCancel_Click( object sender, EventArgs e )
		{
			cmdCancel.Enabled = false;
			m_bCanceled = true;
			CancelEvent( this, EventArgs.Empty );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WaitForm));
			this.lblMessage = new System.Windows.Forms.Label();
			this.prgProgress = new System.Windows.Forms.ProgressBar();
			this.lblElapsed = new System.Windows.Forms.Label();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.tmrElapsed = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// lblMessage
			// 
			resources.ApplyResources(this.lblMessage, "lblMessage");
			this.lblMessage.Location = new System.Drawing.Point(12, 12);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(316, 18);
			// 
			// prgProgress
			// 
			this.prgProgress.Location = new System.Drawing.Point(12, 36);
			this.prgProgress.Name = "prgProgress";
			this.prgProgress.Size = new System.Drawing.Size(316, 20);
			this.prgProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
			// 
			// lblElapsed
			// 
			resources.ApplyResources(this.lblElapsed, "lblElapsed");
			this.lblElapsed.Location = new System.Drawing.Point(12, 67);
			this.lblElapsed.Name = "lblElapsed";
			this.lblElapsed.Size = new System.Drawing.Size(220, 18);
			// 
			// cmdCancel
			// 
			resources.ApplyResources(this.cmdCancel, "cmdCancel");
			this.cmdCancel.Location = new System.Drawing.Point(253, 64);
			this.cmdCancel.Name = "cmdCancel";
			this.cmdCancel.Size = new System.Drawing.Size(75, 23);
			this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
			// 
			// tmrElapsed
			// 
			this.tmrElapsed.Interval = 1000;
			this.tmrElapsed.Tick += new System.EventHandler(this.tmrElapsed_Tick);
			// 
			// WaitForm
			// 
			resources.ApplyResources(this, "$this");
			this.ClientSize = new System.Drawing.Size(340, 98);
			this.ControlBox = false;
			this.Controls.Add(this.lblMessage);
			this.Controls.Add(this.prgProgress);
			this.Controls.Add(this.lblElapsed);
			this.Controls.Add(this.cmdCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "WaitForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion
	}
}
