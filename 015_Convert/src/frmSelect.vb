''' <summary>
''' Dialog that reports whether its skip checkbox was ticked. Each time it becomes visible the flag
''' and checkbox are cleared, and only OK copies the checkbox into Stats, so Stats stays False
''' unless OK is pressed.
''' </summary>
Friend Class frmSelect

    Private Const MSG_SELECTMSG As Short = 31105
    Private Const MSG_SELECTCKBOX As Short = 31106
    Private Const MSG_OKBUTTON As Short = 1000
    Private Const MSG_APP As Short = 1024

    Private m_bStats As Boolean

    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        ' Callers read this through Stats once the dialog is hidden.
        m_bStats = chkSkipOption.Checked
        Me.Hide()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        ' Reset once each time the dialog is shown, not each time it regains focus.
        If Me.Visible Then
            m_bStats = False
            chkSkipOption.Checked = False
        End If
    End Sub

    Public ReadOnly Property Stats() As Boolean
        Get
            Stats = m_bStats
        End Get
    End Property
End Class
