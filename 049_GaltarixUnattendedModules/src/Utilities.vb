Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports Galtarix.KHelpFinder
Imports Galtarix.RENLETEC.ACLicClnt
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Log

''' <summary>
''' What the unattended modules share: installing, removing and stopping the program's services,
''' the licence a service run needs, logging, help and the window's helpers.
''' </summary>
''' <remarks>
''' A module installs as instances: the first under its service name, the next ones as "name:2",
''' "name:3", ... Each service's entry is the service control manager's key
''' HKLM\SYSTEM\CurrentControlSet\Services\&lt;name&gt;.
''' </remarks>
Public Module Utilities

    ''' <summary>Shows a message for the user, or drops it when nobody is there to see it.</summary>
    Public DisplayMessage As DisplayMessageDelegate

    Private Const ServicesKey As String = "SYSTEM\CurrentControlSet\Services\"
    Private Const MaxServiceInstances As Integer = 10
    Private Const EnterpriseLicense As Integer = 15

    Private Const SERVICE_CONTROL_STOP As Integer = 1
    Private Const SERVICE_STOP As Integer = &H20

    Private Structure SERVICE_STATUS
        Dim dwServiceType, dwCurrentState, dwControlsAccepted, dwWin32ExitCode, dwServiceSpecificExitCode, dwCheckPoint, dwWaitHint As Integer
    End Structure

    <DllImport("advapi32")>
    Private Function OpenSCManager(ByVal lpMachineName As String, ByVal lpDatabaseName As String, ByVal dwDesiredAccess As Integer) As IntPtr
    End Function
    <DllImport("advapi32")>
    Private Function OpenService(ByVal hSCManager As IntPtr, ByVal lpServiceName As String, ByVal dwDesiredAccess As Integer) As IntPtr
    End Function
    <DllImport("advapi32")>
    Private Function ControlService(ByVal hService As IntPtr, ByVal dwControl As Integer, ByRef lpServiceStatus As SERVICE_STATUS) As Boolean
    End Function
    <DllImport("advapi32")>
    Private Function CloseServiceHandle(ByVal hSCObject As IntPtr) As Boolean
    End Function

#Region "Services"
    ''' <summary>The service name of an instance: the plain name for the first, "name:N" after.</summary>
    Private Function InstanceName(ByVal strName As String, ByVal nInstance As Integer) As String
        Return If(nInstance = 1, strName, strName & ":" & nInstance)
    End Function

    Private Function IsInstalled(ByVal strServiceName As String) As Boolean
        Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey(ServicesKey & strServiceName)
            Return oKey IsNot Nothing
        End Using
    End Function

    Private Function BaseServiceName() As String
        Return ApplicationState.Instance.ProjectInstaller.ServiceInstaller.ServiceName
    End Function

    Private Function ProgramInstaller() As Installer
        Dim oInstaller As Installer = DirectCast(ApplicationState.Instance.ProjectInstaller, Installer)
        oInstaller.Context = New InstallContext()
        oInstaller.Context.Parameters("assemblypath") = Assembly.GetEntryAssembly().Location
        Return oInstaller
    End Function

    ''' <summary>
    ''' Installs the program as the next free instance of its service, whose command line the
    ''' program's installer writes; more than MaxServiceInstances throw MaxServicesInstalledException.
    ''' </summary>
    Public Sub InstallService()
        Dim oServiceInstaller As ServiceProcess.ServiceInstaller = ApplicationState.Instance.ProjectInstaller.ServiceInstaller
        Dim strName As String = oServiceInstaller.ServiceName
        Dim nInstance As Integer = Enumerable.Range(1, MaxServiceInstances).FirstOrDefault(Function(n) Not IsInstalled(InstanceName(strName, n)))
        If nInstance = 0 Then
            Throw New MaxServicesInstalledException()
        End If

        AscentInfo.InstanceID = nInstance
        oServiceInstaller.ServiceName = InstanceName(strName, nInstance)
        oServiceInstaller.DisplayName = InstanceName(oServiceInstaller.DisplayName, nInstance)

        ' The service's entry, as the service control manager makes it for the service installer
        ' (Mono's installers enter nothing); the program's installer then writes its command line.
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey(ServicesKey & oServiceInstaller.ServiceName)
            oKey.SetValue("DisplayName", oServiceInstaller.DisplayName)
            oKey.SetValue("Description", oServiceInstaller.Description)
            oKey.SetValue("ImagePath", """" & Assembly.GetEntryAssembly().Location & """")
        End Using
        Try
            Dim oState As New Hashtable()
            Dim oInstaller As Installer = ProgramInstaller()
            oInstaller.Install(oState)
            oInstaller.Commit(oState)
        Catch
            Registry.LocalMachine.DeleteSubKeyTree(ServicesKey & oServiceInstaller.ServiceName, False)
            Throw
        End Try

        DisplayMessage.Invoke(My.Resources.Resources.InstallSuccessful, MessageBoxIcon.Information)
    End Sub

    ''' <summary>Removes this instance's service (AscentInfo.InstanceID), stopping it first.</summary>
    Public Sub UninstallService()
        If Not Uninstall(InstanceName(BaseServiceName(), AscentInfo.InstanceID)) Then
            DisplayMessage.Invoke(My.Resources.Resources.NoServiceToUninstall, MessageBoxIcon.Information)
            Return
        End If
        DisplayMessage.Invoke(My.Resources.Resources.UninstallSuccessful, MessageBoxIcon.Information)
    End Sub

    ''' <summary>Removes every instance of the program's service.</summary>
    Public Sub UninstallAllServices()
        Dim strName As String = BaseServiceName()
        Dim nRemoved As Integer = Enumerable.Range(1, MaxServiceInstances).Count(Function(n) Uninstall(InstanceName(strName, n)))
        If nRemoved = 0 Then
            DisplayMessage.Invoke(My.Resources.Resources.NoServiceToUninstall, MessageBoxIcon.Information)
            Return
        End If
        DisplayMessage.Invoke(My.Resources.Resources.UninstallSuccessful, MessageBoxIcon.Information)
    End Sub

    Private Function Uninstall(ByVal strServiceName As String) As Boolean
        If Not IsInstalled(strServiceName) Then Return False
        [Stop](strServiceName)
        ApplicationState.Instance.ProjectInstaller.ServiceInstaller.ServiceName = strServiceName
        ProgramInstaller().Uninstall(Nothing)
        Registry.LocalMachine.DeleteSubKeyTree(ServicesKey & strServiceName, False)
        Return True
    End Function

    ''' <summary>Stops this instance's service (AscentInfo.InstanceID) when it runs.</summary>
    Public Sub StopService()
        [Stop](InstanceName(BaseServiceName(), AscentInfo.InstanceID))
    End Sub

    ''' <summary>Stops every running instance of the program's service.</summary>
    Public Sub StopAllServices()
        Dim strName As String = BaseServiceName()
        For n As Integer = 1 To MaxServiceInstances
            [Stop](InstanceName(strName, n))
        Next
    End Sub

    ''' <summary>Asks the service control manager to stop the service; one that is unknown or not running is left.</summary>
    Private Sub [Stop](ByVal strServiceName As String)
        Dim hManager As IntPtr = OpenSCManager(Nothing, Nothing, 0)
        Dim hService As IntPtr = OpenService(hManager, strServiceName, SERVICE_STOP)
        If hService <> IntPtr.Zero Then
            Dim oStatus As SERVICE_STATUS
            ControlService(hService, SERVICE_CONTROL_STOP, oStatus)
            CloseServiceHandle(hService)
        End If
        CloseServiceHandle(hManager)
    End Sub
#End Region

#Region "Security and licences"
    ''' <summary>
    ''' Raises the code-access security of the program's folder, which a module on the server's
    ''' share needed to run fully trusted. Since .NET Framework 4 (and under Mono) code from any
    ''' folder runs fully trusted with no policy to change, so there is nothing to raise.
    ''' </summary>
    Public Sub BoostSecurity()
    End Sub

    ''' <summary>Takes back what BoostSecurity raised; it raises nothing here (see there).</summary>
    Public Sub CleanupSecurityBoost()
    End Sub

    ''' <summary>
    ''' A module runs as a service only with the Enterprise licence: the licence server's refusal
    ''' (LicClientException) ends the start.
    ''' </summary>
    Public Sub CheckLicenseRequiredForService()
        Using oConnection As New LicClientConnection()
            oConnection.InstanceID = AscentInfo.InstanceID
            oConnection.InitWithName(ApplicationState.Instance.ApplicationName)
            oConnection.CheckFeatureLicense(EnterpriseLicense, 0)
        End Using
    End Sub

    ''' <summary>False also when the licence server cannot be reached.</summary>
    Public Function HasEnterpriseLicense() As Boolean
        Try
            CheckLicenseRequiredForService()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Logging"
    ''' <summary>Writes an error to the Windows event log under the application's name.</summary>
    Public Sub LogToEvent(ByVal strMessage As String)
        EventLog.WriteEntry(ApplicationState.Instance.ApplicationName, strMessage, EventLogEntryType.Error)
    End Sub

    ''' <summary>Writes an error to the product's error log.</summary>
    Public Sub LogToCapture(ByVal strSource As String, ByVal nError As Integer, ByVal strMessage As String)
        Dim oLog As New CaptureLog()
        oLog.SetAppInfo(ApplicationState.Instance.ApplicationName, My.Application.Info.Version.ToString())
        oLog.LogError(strSource, nError, 0, 0, 0, 0, strMessage, "", "")
    End Sub

    Public Sub LogToCapture(ByVal strSource As String, ByVal eLevel As LogLevel, ByVal strMessage As String)
        LogToCapture(strSource, CInt(eLevel), strMessage)
    End Sub
#End Region

#Region "Window"
    ''' <summary>Whether the point lies on one of the screens.</summary>
    Public Function IsVisible(ByVal oPoint As Point) As Boolean
        Return Screen.AllScreens.Any(Function(s) s.Bounds.Contains(oPoint))
    End Function

    ''' <summary>
    ''' Converts a page or document total to the visibility of its "of" label: shown while there
    ''' is a total.
    ''' </summary>
    Public Sub OfLabelParseEventHandler(ByVal sender As Object, ByVal e As ConvertEventArgs)
        If e.DesiredType Is GetType(Boolean) Then
            e.Value = CInt(e.Value) > 0
        End If
    End Sub

    ''' <summary>
    ''' Colours a menu and, when bRecursive, the items under it; the dark theme writes in white.
    ''' </summary>
    Public Sub SetMenuColor(ByVal oItem As ToolStripMenuItem, ByVal oColor As Color, ByVal bRecursive As Boolean, ByVal nThemeID As Integer)
        oItem.BackColor = oColor
        oItem.ForeColor = If(nThemeID = ThemeInfo.BLACK_THEME, Color.White, SystemColors.MenuText)
        If bRecursive Then
            For Each oChild As ToolStripItem In oItem.DropDownItems
                If TypeOf oChild Is ToolStripMenuItem Then
                    SetMenuColor(DirectCast(oChild, ToolStripMenuItem), oColor, True, nThemeID)
                Else
                    oChild.BackColor = oColor
                End If
            Next
        End If
    End Sub

    ''' <summary>Opens a topic of the program's help, the .chm file beside it that carries its name.</summary>
    Public Sub ShowHelp(ByVal nHelpID As Integer)
        Dim oEntry As Assembly = Assembly.GetEntryAssembly()
        Dim oHelp As KChmHlp = New KChmHlpClass()
        oHelp.ShowHelp(IO.Path.Combine(IO.Path.GetDirectoryName(oEntry.Location), oEntry.GetName().Name & ".chm"), nHelpID)
    End Sub

    ''' <summary>The seconds of the command line's -poll:N (as a service's command line has it), else 0.</summary>
    Public Function ExtractWaitInterval() As Integer
        Dim oMatch As Match = Regex.Match(Command(), "[-/]poll:(?<seconds>\d+)\b", RegexOptions.IgnoreCase)
        Return If(oMatch.Success, Integer.Parse(oMatch.Groups("seconds").Value), 0)
    End Function
#End Region
End Module
