/*
 * Shows an error as a fixed, top-most dialog with a read-only summary, a read-only details box and
 * a single button. The caller fills Caption, Message and ErrorMessage before showing it. The one
 * button serves as both AcceptButton and CancelButton, so Enter, Esc or a click closes the dialog
 * with DialogResult.Cancel.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Galtarix.Installation
{
   public class ErrorDialog : Form
   {
      /// <summary>
      /// Required designer class.
      /// </summary>
      private System.ComponentModel.IContainer components;
      private TextBox txtMessage;
      private GroupBox grpErrorDetails;
      private TextBox txtErrorDetails;
      private Button cmdOK;
      private PictureBox pictWizard;
      private GroupBox grpLine;

#region ---------- Constructor -----------------------------------------
      public ErrorDialog()
      {
         InitializeComponent();
         // Keeps the dialog above other windows.
         TopMost = true;
      }
#endregion ------- Constructor -----------------------------------------

#region ---------- Properties ------------------------------------------

      /// <summary>
      /// Maps to the window title.
      /// </summary>
      public string Caption
      {
          get { return Text; }
          set { Text = value; }
      }

      public string Message
      {
          get { return txtMessage.Text; }
          set { txtMessage.Text = value; }
      }

      /// <summary>
      /// Maps to the details box inside the group box.
      /// </summary>
      public string ErrorMessage
      {
          get { return txtErrorDetails.Text; }
          set { txtErrorDetails.Text = value; }
      }
#endregion ------- Properties ------------------------------------------

#region ---------- Events ----------------------------------------------

      /// <summary>
      /// Focus is set on Shown, once the form is visible, so the OK button receives keyboard focus.
      /// </summary>
      private void ErrorDialog_Shown(object sender, EventArgs e)
      {
          cmdOK.Focus();
      }
#endregion ------- Events ----------------------------------------------

#region ---------- Windows Form Designer generated code ----------------
      /// <summary>
      /// Clean up any resources being used.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
          // components is only non-null when the designer added container-owned components.
          if (disposing && components != null)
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ErrorDialog));
            this.txtMessage = new System.Windows.Forms.TextBox();
            this.grpErrorDetails = new System.Windows.Forms.GroupBox();
            this.txtErrorDetails = new System.Windows.Forms.TextBox();
            this.cmdOK = new System.Windows.Forms.Button();
            this.pictWizard = new System.Windows.Forms.PictureBox();
            this.grpLine = new System.Windows.Forms.GroupBox();
            this.grpErrorDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictWizard)).BeginInit();
            this.SuspendLayout();
            // 
            // txtMessage
            // 
            this.txtMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtMessage.CausesValidation = false;
            this.txtMessage.Cursor = System.Windows.Forms.Cursors.Default;
            resources.ApplyResources(this.txtMessage, "txtMessage");
            this.txtMessage.Name = "txtMessage";
            this.txtMessage.ReadOnly = true;
            this.txtMessage.ShortcutsEnabled = false;
            this.txtMessage.TabStop = false;
            // 
            // grpErrorDetails
            // 
            this.grpErrorDetails.Controls.Add(this.txtErrorDetails);
            resources.ApplyResources(this.grpErrorDetails, "grpErrorDetails");
            this.grpErrorDetails.Name = "grpErrorDetails";
            this.grpErrorDetails.TabStop = false;
            // 
            // txtErrorDetails
            // 
            resources.ApplyResources(this.txtErrorDetails, "txtErrorDetails");
            this.txtErrorDetails.Name = "txtErrorDetails";
            this.txtErrorDetails.ReadOnly = true;
            // 
            // cmdOK
            // 
            this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.cmdOK, "cmdOK");
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.UseVisualStyleBackColor = true;
            // 
            // pictWizard
            // 
            resources.ApplyResources(this.pictWizard, "pictWizard");
            this.pictWizard.Name = "pictWizard";
            this.pictWizard.TabStop = false;
            // 
            // grpLine
            // 
            resources.ApplyResources(this.grpLine, "grpLine");
            this.grpLine.Name = "grpLine";
            this.grpLine.TabStop = false;
            // 
            // ErrorDialog
            // 
            this.AcceptButton = this.cmdOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.cmdOK;
            this.Controls.Add(this.grpLine);
            this.Controls.Add(this.pictWizard);
            this.Controls.Add(this.cmdOK);
            this.Controls.Add(this.grpErrorDetails);
            this.Controls.Add(this.txtMessage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ErrorDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Shown += new System.EventHandler(this.ErrorDialog_Shown);
            this.grpErrorDetails.ResumeLayout(false);
            this.grpErrorDetails.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictWizard)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

      }
        #endregion
      #endregion
    }
}
