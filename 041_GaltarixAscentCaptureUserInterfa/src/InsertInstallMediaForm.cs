/*
 * The form is meant to be shown modally, and its buttons close it with Retry or Cancel. After
 * Retry the caller can read NewVolume for a typed location, and GetCDDrives lists the drive roots
 * to look on.
 */
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// Asks the user to insert the installation disc, or to name another place that holds the
	/// installation files, and to retry.
	/// </summary>
	public class InsertInstallMediaForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblMessage;
		private System.Windows.Forms.Label lblVolume;
		private System.Windows.Forms.TextBox txtVolume;
		private System.Windows.Forms.Button cmdRetry;
		private System.Windows.Forms.Button cmdCancel;

		/// <summary>
		/// The title and message are set after InitializeComponent, so they replace the designer
		/// texts.
		/// </summary>
		public InsertInstallMediaForm( string strTitle, string strMessage )
		{
			InitializeComponent();
			this.Text = strTitle;
			lblMessage.Text = strMessage;
		}

		/// <summary>
		/// The other place the user named; empty when none.
		/// </summary>
		public string NewVolume
		{
			get
			{
				// The text is returned as typed, untrimmed and unchecked.
				return txtVolume.Text;
			}
		}

		/// <summary>
		/// The root folders of this machine's CD drives.
		/// </summary>
		public string[] GetCDDrives()
		{
			List<string> oDrives = new List<string>();
			// Names are root paths such as D:\. A machine with no CD drive gives an empty array.
			foreach( DriveInfo oDrive in DriveInfo.GetDrives() )
			{
				if( oDrive.DriveType == DriveType.CDRom )
				{
					oDrives.Add( oDrive.Name );
				}
			}
			return oDrives.ToArray();
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// AcceptButton and CancelButton make Enter retry and Escape cancel.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InsertInstallMediaForm));
			this.lblMessage = new System.Windows.Forms.Label();
			this.lblVolume = new System.Windows.Forms.Label();
			this.txtVolume = new System.Windows.Forms.TextBox();
			this.cmdRetry = new System.Windows.Forms.Button();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblMessage
			// 
			this.lblMessage.Location = new System.Drawing.Point(12, 12);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(376, 48);
			// 
			// lblVolume
			// 
			resources.ApplyResources(this.lblVolume, "lblVolume");
			this.lblVolume.Location = new System.Drawing.Point(12, 71);
			this.lblVolume.Name = "lblVolume";
			this.lblVolume.Size = new System.Drawing.Size(70, 18);
			// 
			// txtVolume
			// 
			this.txtVolume.Location = new System.Drawing.Point(88, 68);
			this.txtVolume.Name = "txtVolume";
			this.txtVolume.Size = new System.Drawing.Size(300, 20);
			// 
			// cmdRetry
			// 
			this.cmdRetry.DialogResult = System.Windows.Forms.DialogResult.Retry;
			resources.ApplyResources(this.cmdRetry, "cmdRetry");
			this.cmdRetry.Location = new System.Drawing.Point(232, 100);
			this.cmdRetry.Name = "cmdRetry";
			this.cmdRetry.Size = new System.Drawing.Size(75, 23);
			// 
			// cmdCancel
			// 
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.cmdCancel, "cmdCancel");
			this.cmdCancel.Location = new System.Drawing.Point(313, 100);
			this.cmdCancel.Name = "cmdCancel";
			this.cmdCancel.Size = new System.Drawing.Size(75, 23);
			// 
			// InsertInstallMediaForm
			// 
			this.AcceptButton = this.cmdRetry;
			this.CancelButton = this.cmdCancel;
			this.ClientSize = new System.Drawing.Size(400, 135);
			this.Controls.Add(this.lblMessage);
			this.Controls.Add(this.lblVolume);
			this.Controls.Add(this.txtVolume);
			this.Controls.Add(this.cmdRetry);
			this.Controls.Add(this.cmdCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "InsertInstallMediaForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
