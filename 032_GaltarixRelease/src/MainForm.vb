Imports Galtarix.UnattendedModules

''' <summary>
''' The Export module's window: it holds the export control (frmAscent), starts it once shown,
''' closes when the control asks, and while a batch runs lets the control hold the close until
''' the batch has stopped.
''' </summary>
Public Class MainForm
    Inherits Form

    Private WithEvents m_oControl As New frmAscent With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = ApplicationState.Instance.ApplicationName
        ClientSize = m_oControl.MinimumSize
        Controls.Add(m_oControl)
    End Sub

    Public Function GetKcControl() As frmAscent
        Return m_oControl
    End Function

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        m_oControl.Start()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        e.Cancel = Not m_oControl.OnClosing()
    End Sub

    ''' <summary>The control may ask from another thread, so the close is queued on the window's (a window never shown has none).</summary>
    Private Sub m_oControl_Close() Handles m_oControl.Close
        If IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf Close))
        End If
    End Sub
End Class
