/*
 * Shows the running program's product name and version in a borderless, topmost window, and closes
 * that window by a timer. The timer starts at load when auto-close is on. Changing EnableAutoClose
 * later starts or stops the timer only while the form is visible. The first tick stops the timer
 * and closes the form.
 */
using System;
using System.Reflection;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// The start-up screen with the running program's product name and version. Unless
	/// <see cref="EnableAutoClose"/> is turned off, it closes itself a few seconds after it shows.
	/// </summary>
	public class SplashForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblProduct;
		private System.Windows.Forms.Label lblVersion;
		private System.Windows.Forms.Timer tmrAutoClose;
		private System.ComponentModel.IContainer components;
		private bool m_bEnableAutoClose = true;

		public SplashForm()
		{
			InitializeComponent();

			// Under a host that is no managed program there is no entry assembly; the caller's
			// assembly stands for the program then.
			Assembly oEntry = Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly();
			lblProduct.Text = ( ( AssemblyProductAttribute )oEntry.GetCustomAttributes( typeof( AssemblyProductAttribute ), false )[0] ).Product;
			// The version label's text, applied from resources, serves as the format string, so
			// its placeholder takes the assembly version.
			lblVersion.Text = string.Format( lblVersion.Text, oEntry.GetName().Version );
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		public bool EnableAutoClose
		{
			get
			{
				return m_bEnableAutoClose;
			}
			set
			{
				m_bEnableAutoClose = value;
				// Before the form is shown, this leaves the timer off; OnLoad then starts it from
				// the stored flag.
				tmrAutoClose.Enabled = value && Visible;
			}
		}

		protected override void OnLoad( EventArgs e )
		{
			base.OnLoad( e );
			tmrAutoClose.Enabled = m_bEnableAutoClose;
		}

		private void tmrAutoClose_Tick( object sender, EventArgs e )
		{
			// The timer is stopped before closing so the tick acts only once.
			tmrAutoClose.Enabled = false;
			Close();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SplashForm));
			this.lblProduct = new System.Windows.Forms.Label();
			this.lblVersion = new System.Windows.Forms.Label();
			this.tmrAutoClose = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// lblProduct
			// 
			this.lblProduct.Font = new System.Drawing.Font("Microsoft Sans Serif", 20F, System.Drawing.FontStyle.Bold);
			this.lblProduct.ForeColor = System.Drawing.Color.White;
			this.lblProduct.Location = new System.Drawing.Point(20, 60);
			this.lblProduct.Name = "lblProduct";
			this.lblProduct.Size = new System.Drawing.Size(400, 40);
			this.lblProduct.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblVersion
			// 
			resources.ApplyResources(this.lblVersion, "lblVersion");
			this.lblVersion.ForeColor = System.Drawing.Color.White;
			this.lblVersion.Location = new System.Drawing.Point(20, 110);
			this.lblVersion.Name = "lblVersion";
			this.lblVersion.Size = new System.Drawing.Size(400, 20);
			this.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// tmrAutoClose
			// 
			this.tmrAutoClose.Interval = 3000;
			this.tmrAutoClose.Tick += new System.EventHandler(this.tmrAutoClose_Tick);
			// 
			// SplashForm
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.Color.SteelBlue;
			this.ClientSize = new System.Drawing.Size(440, 200);
			this.Controls.Add(this.lblProduct);
			this.Controls.Add(this.lblVersion);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "SplashForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.TopMost = true;
			this.ResumeLayout(false);
		}
		#endregion
	}
}
