/*
 * Fills the about box from the running program's assembly attributes. The window title and the
 * version label come from the form's resources as format strings that receive the product name and
 * the assembly version.
 */
using System.Reflection;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// Shows the product name, version and copyright of the running program (the entry assembly).
	/// </summary>
	public class AboutBoxForm : HelpForm
	{
		private System.Windows.Forms.Label lblProduct;
		private System.Windows.Forms.Label lblVersion;
		private System.Windows.Forms.Label lblCopyright;
		private System.Windows.Forms.Button cmdOK;

		public AboutBoxForm( int nHelpId ) : base( nHelpId )
		{
			// InitializeComponent must run first: it creates the labels and loads the resource
			// texts that the formats below use.
			InitializeComponent();

			// Under a host that is no managed program there is no entry assembly; the caller's
			// assembly stands for the program then.
			Assembly oEntry = Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly();
			string strProduct = ( ( AssemblyProductAttribute )oEntry.GetCustomAttributes( typeof( AssemblyProductAttribute ), false )[0] ).Product;
			this.Text = string.Format( this.Text, strProduct );
			lblProduct.Text = strProduct;
			lblVersion.Text = string.Format( lblVersion.Text, oEntry.GetName().Version );
			lblCopyright.Text = ( ( AssemblyCopyrightAttribute )oEntry.GetCustomAttributes( typeof( AssemblyCopyrightAttribute ), false )[0] ).Copyright;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutBoxForm));
			this.lblProduct = new System.Windows.Forms.Label();
			this.lblVersion = new System.Windows.Forms.Label();
			this.lblCopyright = new System.Windows.Forms.Label();
			this.cmdOK = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblProduct
			// 
			this.lblProduct.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold);
			this.lblProduct.Location = new System.Drawing.Point(12, 12);
			this.lblProduct.Name = "lblProduct";
			this.lblProduct.Size = new System.Drawing.Size(336, 24);
			// 
			// lblVersion
			// 
			resources.ApplyResources(this.lblVersion, "lblVersion");
			this.lblVersion.Location = new System.Drawing.Point(12, 44);
			this.lblVersion.Name = "lblVersion";
			this.lblVersion.Size = new System.Drawing.Size(336, 18);
			// 
			// lblCopyright
			// 
			this.lblCopyright.Location = new System.Drawing.Point(12, 66);
			this.lblCopyright.Name = "lblCopyright";
			this.lblCopyright.Size = new System.Drawing.Size(336, 18);
			// 
			// cmdOK
			// 
			this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.cmdOK, "cmdOK");
			this.cmdOK.Location = new System.Drawing.Point(273, 96);
			this.cmdOK.Name = "cmdOK";
			this.cmdOK.Size = new System.Drawing.Size(75, 23);
			// 
			// AboutBoxForm
			// 
			this.AcceptButton = this.cmdOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cmdOK;
			this.ClientSize = new System.Drawing.Size(360, 131);
			this.Controls.Add(this.lblProduct);
			this.Controls.Add(this.lblVersion);
			this.Controls.Add(this.lblCopyright);
			this.Controls.Add(this.cmdOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AboutBoxForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion
	}
}
