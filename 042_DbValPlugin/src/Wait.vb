''' <summary>
''' The "please wait" window shown while the tables of a database are read.
''' </summary>
Friend Class Wait
    Inherits Form

    Public Sub New()
        Text = My.Resources.strDatabaseValidation
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(260, 60)
        Controls.Add(New Label With {.Text = My.Resources.strPleaseWait, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub

    ''' <summary>Shows the window modeless over the owner and paints it before the work starts.</summary>
    Public Shadows Sub Show(ByVal owner As IWin32Window)
        MyBase.Show(owner)
        Refresh()
    End Sub
End Class
