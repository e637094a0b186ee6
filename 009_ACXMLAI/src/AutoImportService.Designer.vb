<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoImportService
    Inherits ServiceProcess.ServiceBase

    'Disposes the form that this service controls.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not m_oAscView Is Nothing Then
            m_oAscView.Dispose()
        End If
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'AutoImportService
        '
        Me.CanPauseAndContinue = True
        Me.ServiceName = My.Resources.ApplicationName

    End Sub

End Class
