using System.Drawing;
using System.Windows.Forms;

namespace Galtarix.Installation
{
   /// <summary>
   /// Message window shaped like ErrorDialog without its details: the message and one OK button
   /// that closes it.
   /// </summary>
   public class MessageDialog : Form
   {
      private readonly TextBox txtMessage = new TextBox { Location = new Point(12, 12), Size = new Size(400, 80), Multiline = true,
                                                          ReadOnly = true, BorderStyle = BorderStyle.None, TabStop = false };
      private readonly Button cmdOK = new Button { Location = new Point(337, 104), Size = new Size(75, 23), Text = "OK",
                                                   DialogResult = DialogResult.OK };

      public MessageDialog()
      {
         ClientSize = new Size(424, 139);
         FormBorderStyle = FormBorderStyle.FixedDialog;
         MaximizeBox = MinimizeBox = ShowIcon = ShowInTaskbar = false;
         StartPosition = FormStartPosition.CenterScreen;
         // Kept on top, as ErrorDialog is, so the message is not hidden behind other setup windows.
         TopMost = true;
         txtMessage.BackColor = BackColor;
         Controls.Add(txtMessage);
         Controls.Add(cmdOK);
         AcceptButton = CancelButton = cmdOK;
      }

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
   }
}
