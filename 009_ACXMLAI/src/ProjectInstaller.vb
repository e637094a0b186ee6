' Registers the XML import connector as a Windows service and writes the command line the service
' will run with. The constructor sets the service's name and product-branded texts and reads an
' optional -poll:N or /poll:N switch from the installer's own command line. Install then lets the
' base installer create the service and overwrites its ImagePath registry value. That value holds
' the assembly path, a Poll switch, any leftover user arguments, fixed service switches and, when
' needed, an instance switch.
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports Galtarix.RENLETEC.Configuration
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports Galtarix.RENLETEC.Error
Imports Galtarix.RENLETEC.Error.Utility
Imports Galtarix.UnattendedModules
<RunInstaller(True)> Public Class ProjectInstaller
    Implements IProjectInstaller
    ''' <summary>
    ''' Seconds parsed from the poll switch; zero means none was given, so Install writes a bare
    ''' -Poll.
    ''' </summary>
    Private m_nCmdlnPollingInterval As Integer = 0
    Private Const m_cStrServiceName As String = "Galtarix Capture Import Connector - XML"

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
        _serviceInstaller.ServiceName = m_cStrServiceName
        _serviceInstaller.Description = DorvolinResourceManager.ReplaceProductTokens("{ProductName} XML Import Connector Service")
        _serviceInstaller.DisplayName = DorvolinResourceManager.ReplaceProductTokens("{ProductName} Import Connector - XML")

        Dim matchExp As Match
        ' Look for the command line switches for the polling interval
        matchExp = Regex.Match(Command, "[-/]poll:(?<seconds>\d+)\b", RegexOptions.IgnoreCase)

        If (matchExp.Success = True) Then
            m_nCmdlnPollingInterval = Integer.Parse(matchExp.Groups("seconds").Value)
        End If

    End Sub

    ' Properties to access the components
    Public ReadOnly Property ServiceInstaller() As ServiceInstaller Implements IProjectInstaller.ServiceInstaller
        Get
            Return _serviceInstaller
        End Get
    End Property

    Public Overrides Sub Install(ByVal stateSaver As IDictionary)
        MyBase.Install(stateSaver)
        ' Get the regkey of the installed service
        Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & _serviceInstaller.ServiceName, True)
        ' Holds the poll switch, not a path; for example, an interval of 30 makes it "-Poll:30".
        Dim cStrImagePath As String = "-Poll"
        Dim vsCmdArgs As String

        ' If a polling interval was specified, set this value here...
        If (m_nCmdlnPollingInterval > 0) Then
            cStrImagePath &= ":" & m_nCmdlnPollingInterval.ToString()
        End If

        ' With Command "/poll:30 -install", CommandLine trims to empty and ImagePath becomes
        ' "<assemblypath>" -Poll:30, two spaces, then -NoLogo -Service.
        Try
            vsCmdArgs = String.Format("""{0}"" {1} {2} -NoLogo -Service", _
                                      Context.Parameters("assemblypath"), _
                                      cStrImagePath, CommandLine)
            ' The instance switch is added only above instance 1, so the first instance keeps the
            ' plain command line.
            If AscentInfo.InstanceID > 1 Then
                vsCmdArgs += " -instance:" & AscentInfo.InstanceID
            End If
            regKey.SetValue("ImagePath", vsCmdArgs)
        Finally
            ' Runs even if SetValue throws, so the registry handle is released.
            regKey.Close()
        End Try
    End Sub


    ' This gets the remaining command line arguments after removing the ones we care about

    Private ReadOnly Property CommandLine() As String
        Get
            ' Remove the Polling Interval switch
            Dim stripped As String = Regex.Replace(Command, "[-/]poll:(?<seconds>\d+)\b", "", RegexOptions.IgnoreCase)
            ' Must come after the -poll:N removal, or "-poll:30" would lose "-poll" and leave
            ' ":30" behind; \b keeps "-polling" intact.
            stripped = Regex.Replace(stripped, "[-/]poll\b", "", RegexOptions.IgnoreCase)
            stripped = Regex.Replace(stripped, "[-/]nologo\b", "", RegexOptions.IgnoreCase)
            stripped = Regex.Replace(stripped, "[-/]service\b", "", RegexOptions.IgnoreCase)
            stripped = Regex.Replace(stripped, "[-/]install\b", "", RegexOptions.IgnoreCase)
            stripped = Regex.Replace(stripped, "[-/]uninstall\b", "", RegexOptions.IgnoreCase)
            ' Every switch removed here is either rebuilt by Install or only matters to the
            ' installer.
            stripped = Regex.Replace(stripped, "[/-]stop\b", "", RegexOptions.IgnoreCase)
            stripped = Regex.Replace(stripped, "[/-]all\b", "", RegexOptions.IgnoreCase)
            Return stripped.Trim()
        End Get
    End Property


End Class
