Imports KApplicationHelp
Friend Class DbvError
	
	Public Sub New(ByVal strValidationName As String, ByVal strDetails As String, ByVal bEnableRetry As Boolean)
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		' Set the text and detail for the error
		txtValidationName.Text = strValidationName
		txtDetails.Text = strDetails

        ' When disabled, the dialog can only close with OK, because the Retry button is what
        ' returns DialogResult.Retry.
        cmdRetry.Enabled = bEnableRetry

    End Sub

    ' handles clicking the Help button
    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        Help.ShowRuntime(156689)
    End Sub

    ' handles pressing F1
    Protected Overrides Sub OnHelpRequested(ByVal hevent As System.Windows.Forms.HelpEventArgs)
        MyBase.OnHelpRequested(hevent)

        ' F1 goes through the Help button so both paths show the same topic. Handled stops the
        ' request from bubbling up to the parent.
        If Not hevent.Handled Then
            cmdHelp.PerformClick()
            hevent.Handled = True
        End If
    End Sub

End Class
