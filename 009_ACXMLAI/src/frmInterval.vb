' Dialog for choosing an interval with a numeric up-down control. F1 is routed to the same help
' topic as the Help button, and the control gets focus on load selection and before closing.
Option Strict On
Option Explicit On
Friend Class frmInterval
	Inherits System.Windows.Forms.Form
	Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        Galtarix.UnattendedModules.Utilities.ShowHelp(156417)
	End Sub
    Protected Overrides Sub OnHelpRequested(ByVal hevent As System.Windows.Forms.HelpEventArgs)
        MyBase.OnHelpRequested(hevent)

        ' Falls back to the Help button only when no child control handled F1, then marks it
        ' handled so it is not processed again.
        If Not hevent.Handled Then
            Me.cmdHelp.PerformClick()
            hevent.Handled = True
        End If
    End Sub
	Private Sub frmInterval_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		intervalUpDown.Select(0, intervalUpDown.ToString.Length)
	End Sub
	Private Sub frmInterval_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		intervalUpDown.Focus()
	End Sub
End Class
