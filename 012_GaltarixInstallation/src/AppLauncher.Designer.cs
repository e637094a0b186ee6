namespace Galtarix.Installation
{
   partial class AppLauncher
   {
      /// <summary>
      /// Clean up any resources being used.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      #region Windows Form Designer generated code

      /// <summary>
      /// Required method for Designer support - do not modify
      /// the contents of this method with the code editor.
      /// </summary>
      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AppLauncher));
         this.lblMessage = new System.Windows.Forms.Label();
         this.pictIcon = new System.Windows.Forms.PictureBox();
         ((System.ComponentModel.ISupportInitialize)(this.pictIcon)).BeginInit();
         this.SuspendLayout();
         // 
         // lblMessage
         // 
         resources.ApplyResources(this.lblMessage, "lblMessage");
         this.lblMessage.Name = "lblMessage";
         // 
         // pictIcon
         // 
         resources.ApplyResources(this.pictIcon, "pictIcon");
         this.pictIcon.Name = "pictIcon";
         this.pictIcon.TabStop = false;
         // 
         // AppLauncher
         // 
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.ControlBox = false;
         this.Controls.Add(this.pictIcon);
         this.Controls.Add(this.lblMessage);
         this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
         this.MaximizeBox = false;
         this.MinimizeBox = false;
         this.Name = "AppLauncher";
         this.ShowIcon = false;
         this.ShowInTaskbar = false;
         this.Load += new System.EventHandler(this.ProgressDialog_Load);
         ((System.ComponentModel.ISupportInitialize)(this.pictIcon)).EndInit();
         this.ResumeLayout(false);

      }

      #endregion

   }
}
