Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Error
Imports Galtarix.UnattendedModules

''' <summary>
''' Installs the Export module as a service (049's Utilities.InstallService runs it): the
''' service's command line is the program with the rest of this command line, -NoLogo -Service,
''' and the instance after the first.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits Installer
    Implements IProjectInstaller

    ''' <summary>
    ''' The constructor names this installer, and both the ServiceInstaller property and Install
    ''' read that name back.
    ''' </summary>
    Private ReadOnly m_oServiceInstaller As New ServiceInstaller

    Public Sub New()
        ' The product token in the application name is replaced, and the result names the service,
        ' its display name and its description, as AppStateHolder names ApplicationState.
        Dim strName As String = DorvolinResourceManager.ReplaceProductTokens(ResConst.c_strApplicationName)
        m_oServiceInstaller.ServiceName = strName
        m_oServiceInstaller.DisplayName = strName
        m_oServiceInstaller.Description = strName
        Installers.AddRange(New Installer() {New ServiceProcessInstaller With {.Account = ServiceAccount.LocalSystem}, m_oServiceInstaller})
    End Sub

    Public ReadOnly Property ServiceInstaller() As ServiceInstaller Implements IProjectInstaller.ServiceInstaller
        Get
            Return m_oServiceInstaller
        End Get
    End Property

    Public Overrides Sub Install(ByVal stateSaver As IDictionary)
        MyBase.Install(stateSaver)
        ' Only the switch words are removed and the rest is kept, so "/install /noboost" leaves
        ' "/noboost".
        Dim strArgs As String = Regex.Replace(Command(), "[-/](install|nologo|service)\b", "", RegexOptions.IgnoreCase).Trim()
        ' The program path is quoted, so a path with spaces stays one argument.
        Dim strImagePath As String = String.Format("""{0}"" {1} -NoLogo -Service", Context.Parameters("assemblypath"), strArgs)
        If AscentInfo.InstanceID > 1 Then
            strImagePath &= " -instance:" & AscentInfo.InstanceID
        End If
        ' MyBase.Install has created the service's key by now, and this overwrites its ImagePath
        ' with the command line built above.
        Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & m_oServiceInstaller.ServiceName, True)
            oKey.SetValue("ImagePath", strImagePath)
        End Using
    End Sub
End Class
