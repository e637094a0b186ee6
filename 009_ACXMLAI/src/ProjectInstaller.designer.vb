Partial Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents serviceProcessInstaller As System.ServiceProcess.ServiceProcessInstaller

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Private Sub InitializeComponent()
        Me.serviceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller()
        Me._serviceInstaller = New System.ServiceProcess.ServiceInstaller()
        '
        'serviceProcessInstaller
        '
        Me.serviceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.serviceProcessInstaller.Password = Nothing
        Me.serviceProcessInstaller.Username = Nothing
        '
        'serviceInstaller
        '
        Me._serviceInstaller.Description = My.Resources.Resources.ApplicationServiceDescription
        Me._serviceInstaller.ServiceName = My.Resources.Resources.ApplicationName
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.serviceProcessInstaller, Me._serviceInstaller})

    End Sub

    Private WithEvents _serviceInstaller As System.ServiceProcess.ServiceInstaller
End Class
