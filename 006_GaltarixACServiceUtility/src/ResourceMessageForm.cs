/*
 * Shows a fixed-size modal message dialog whose window caption, heading label and read-only
 * message box are set through write-only properties before it is shown. The single OK button is
 * both the accept and the cancel button, so Enter, Escape and clicking OK all close the dialog
 * with DialogResult.OK. Layout and default texts come from the form's resources.
 */
using Galtarix.RENLETEC.Interop;

using System.Drawing;

using System.ComponentModel;
using System.Windows.Forms;

namespace Galtarix.ACService.Utility
{
	/// <summary>
	/// Summary description for ResourceMessageForm.
	/// </summary>
	public class ResourceMessageForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label	lblHeading;
		private System.Windows.Forms.Button cmdOK;
		private System.Windows.Forms.TextBox txtMessage;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ResourceMessageForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// A read-only TextBox otherwise draws with the grayed control background, so forcing
			// the window color makes the message look like ordinary text.
			txtMessage.BackColor = SystemColors.Window;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ResourceMessageForm));
			this.cmdOK = new System.Windows.Forms.Button();
			this.lblHeading = new System.Windows.Forms.Label();
			this.txtMessage = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// cmdOK
			// 
			this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.cmdOK, "cmdOK");
			this.cmdOK.Name = "cmdOK";
			// 
			// lblHeading
			// 
			this.lblHeading.FlatStyle = System.Windows.Forms.FlatStyle.System;
			resources.ApplyResources(this.lblHeading, "lblHeading");
			this.lblHeading.Name = "lblHeading";
			// 
			// txtMessage
			// 
			resources.ApplyResources(this.txtMessage, "txtMessage");
			this.txtMessage.Name = "txtMessage";
			this.txtMessage.ReadOnly = true;
			this.txtMessage.TabStop = false;
			// 
			// ResourceMessageForm
			// 
			this.AcceptButton = this.cmdOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cmdOK;
			this.Controls.Add(this.txtMessage);
			this.Controls.Add(this.lblHeading);
			this.Controls.Add(this.cmdOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ResourceMessageForm";
			this.ShowInTaskbar = false;
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region Properties
		public string Caption
		{
			set
			{
				this.Text = value;
			}
		}

		public string Message
		{
			set
			{
				txtMessage.Text = value;
			}
		}

		public string Heading
		{
			set
			{
				lblHeading.Text = value;
			}
		}
		#endregion

		/// <summary>
		/// Each later name is an alias of one of the first two members, so Warning, msgTypeWarning
		/// and WARNING_MSG hold the same value and compare equal.
		/// </summary>
		public enum MsgTypeEnum
		{
			WARNING_MSG,
			ERR_MSG,
			// The names that 050 uses.
			Warning = WARNING_MSG,
			Error = ERR_MSG,
			// The names that 068 uses.
			msgTypeWarning = WARNING_MSG,
			msgTypeError = ERR_MSG
		};

	}
}
