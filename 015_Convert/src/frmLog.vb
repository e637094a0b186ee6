Friend Class frmLog

    Inherits System.Windows.Forms.Form
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        TopMost = True
        Galtarix.RENLETEC.Forms.DorvolinFormResourceManager.ReplaceProductTokens(Me)
    End Sub

    Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
        ' The button doubles as OK. Once its text equals the OK resource it closes the log, and
        ' otherwise it calls Application.Cancel.
        If btnCancel.Text = My.Resources.strOK Then
            Me.Close()
        Else
            Application.Cancel()
        End If
    End Sub
    Private Sub txtMsg_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMsg.Enter
        ' Keeps focus on the button so Enter and Esc reach it. A disabled button is skipped.
        If Me.btnCancel.Enabled Then
            Me.btnCancel.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Workaround to VB bug: Form is always brought to top even when other windows are active.
    ''' </summary>
    Private Sub frmLog_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Dropping TopMost under a debugger keeps the dialog from covering it.
        If System.Diagnostics.Debugger.IsAttached Then
            TopMost = False
        End If
    End Sub
End Class
