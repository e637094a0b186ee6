Friend Class frmSelect

    Private Const MSG_SELECTMSG As Short = 31105
    Private Const MSG_SELECTCKBOX As Short = 31106
    Private Const MSG_OKBUTTON As Short = 1000
    Private Const MSG_APP As Short = 1024

    Private m_bStats As Boolean

    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        ' Hide rather than close, so the caller can still read Stats after the dialog returns.
        m_bStats = chkSkipOption.Checked
        Me.Hide()
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        MyBase.OnActivated(e)
        ' Activated also fires each time the dialog regains focus, so any tick already set is
        ' cleared then too.
        m_bStats = False
        chkSkipOption.Checked = False
    End Sub

    Public ReadOnly Property Stats() As Boolean
        Get
            Stats = m_bStats
        End Get
    End Property
End Class
