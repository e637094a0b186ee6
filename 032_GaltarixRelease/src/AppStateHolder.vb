Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Galtarix.UnattendedModules
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Error

''' <summary>
''' The Export module's start, as the unattended modules start (062's AppStateHolder is the same
''' shape): the command line's switches (/install, /uninstall [/all], /stop [/all], /service,
''' /instance:N, /noboost, /nologo, /s or /silent), the logs, the display state, the splash screen,
''' and then the export control's Connect. Unhandled errors go to the logs and, for someone at the
''' screen, to a message.
''' </summary>
Public Class AppStateHolder
    Private Shared m_bRunInBrowser As Boolean
    Private Shared m_strCmdLine As String = String.Empty
    Private Shared m_oService As ReleaseService
    Private Shared m_oSplashForm As Galtarix.AscentCapture.UserInterface.SplashForm

    Public Shared Property AllowDoEvents As Boolean

    ''' <summary>False ends the run: a command-line action is done, or the start failed.</summary>
    Public Shared Function Init(ByVal cmdline As String, ByVal runInBrowser As Boolean) As Boolean
        m_strCmdLine = If(cmdline, String.Empty)
        m_bRunInBrowser = runInBrowser
        AllowDoEvents = Not runInBrowser
        If Environment.UserInteractive AndAlso Not ApplicationState.Instance.Service AndAlso Not Regex.IsMatch(CmdLine, "[-/](nologo|install|uninstall|stop)\b", RegexOptions.IgnoreCase) Then
            m_oSplashForm = New Galtarix.AscentCapture.UserInterface.SplashForm()
            m_oSplashForm.Show()
        End If
        Return OnStartup()
    End Function

    Friend Shared ReadOnly Property CmdLine() As String
        Get
            Return m_strCmdLine
        End Get
    End Property

    Friend Shared ReadOnly Property IsInsideBrowser() As Boolean
        Get
            Return m_bRunInBrowser
        End Get
    End Property

    Public Shared Sub CloseSplashScreen()
        If m_oSplashForm IsNot Nothing Then
            m_oSplashForm.Close()
        End If
    End Sub

    Private Shared Function OnStartup() As Boolean
        Try
            VerifyApplicationListeners()
            InitializeApplicationState()

            Dim oMatch As Match = Regex.Match(CmdLine, "[/-]instance:(?<id>\d+)\b", RegexOptions.IgnoreCase)
            If oMatch.Success Then
                AscentInfo.InstanceID = Integer.Parse(oMatch.Groups("id").Value)
            End If

            ' Install, uninstall and stop need administrator rights; only one of them is done,
            ' install before uninstall before stop.
            If Regex.IsMatch(CmdLine, "[-/](install|uninstall|stop)\b", RegexOptions.IgnoreCase) Then
                If Not My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                    MessageBox.Show(My.Resources.strMustBeAdministrator, AppDomain.CurrentDomain.FriendlyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ElseIf Regex.IsMatch(CmdLine, "[-/]install\b", RegexOptions.IgnoreCase) Then
                    Try
                        Utilities.InstallService()
                    Catch ex As MaxServicesInstalledException
                        Utilities.DisplayMessage(ex.Message, MessageBoxIcon.Error)
                    End Try
                ElseIf Regex.IsMatch(CmdLine, "[-/]uninstall\s+[-/]all\b", RegexOptions.IgnoreCase) Then
                    Utilities.UninstallAllServices()
                ElseIf Regex.IsMatch(CmdLine, "[-/]uninstall\b", RegexOptions.IgnoreCase) Then
                    Utilities.UninstallService()
                ElseIf Regex.IsMatch(CmdLine, "[-/]stop\s+[-/]all\b", RegexOptions.IgnoreCase) Then
                    Utilities.StopAllServices()
                Else
                    Utilities.StopService()
                End If
                Return False
            End If

            ' The service exists before the licence check and Connect, so that their failure stops it.
            If ApplicationState.Instance.Service Then
                m_oService = New ReleaseService(My.Forms.MainForm)
            End If
            If Not Regex.IsMatch(CmdLine, "[/-]noboost\b", RegexOptions.IgnoreCase) Then
                Utilities.BoostSecurity()
            End If
            If ApplicationState.Instance.Service Then
                Utilities.CheckLicenseRequiredForService()
            End If

            My.Forms.MainForm.GetKcControl().Connect()
        Catch ex As CouldNotStartException
            StopThisService()
            Return False
        Catch ex As Exception
            CloseSplashScreen()
            ProcessUnhandledException(ex)
            StopThisService()
            Return False
        End Try
        Return True
    End Function

    Private Shared Sub StopThisService()
        If m_oService IsNot Nothing Then
            m_oService.Stop()
        End If
    End Sub

    ''' <summary>A cancelled login ends the run quietly; any other error is logged and shown.</summary>
    Private Shared Sub ProcessUnhandledException(ByVal ex As Exception)
        If TypeOf ex Is LoginCancelledException Then
            Return
        End If
        If Regex.IsMatch(CmdLine, "[/-](install|uninstall|stop|service)\b", RegexOptions.IgnoreCase) Then
            Utilities.LogToEvent(ex.Message)
        Else
            My.Application.Log.WriteException(ex, TraceEventType.Critical, String.Format("{0} was thrown {1}", ex.GetType(), ex.StackTrace))
        End If
        Utilities.LogToCapture(System.Reflection.MethodBase.GetCurrentMethod().Name, LogLevel.SEVERE, ex.Message)
        Utilities.DisplayMessage(If(ex.InnerException, ex).Message, MessageBoxIcon.Error)
    End Sub

    ''' <summary>A service's errors go to the event log, any other run's to the log and a message.</summary>
    Public Shared Sub OnUnhandledException(ByVal ex As Exception)
        Dim strMessage As String = String.Format("{0} was thrown {1}", ex.GetType(), ex.StackTrace)
        If ApplicationState.Instance.Service Then
            Utilities.LogToEvent(strMessage)
        Else
            My.Application.Log.WriteException(ex, TraceEventType.Critical, strMessage)
            CloseSplashScreen()
            Utilities.DisplayMessage(ex.ToString(), MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' The module's log goes to the window's list (and the batch's log file), errors to the monthly
    ''' log file in place of the default file log, and everything to monitoring.
    ''' </summary>
    Private Shared Sub VerifyApplicationListeners()
        Dim oListeners As TraceListenerCollection = My.Application.Log.TraceSource.Listeners
        If Not oListeners.OfType(Of ListLogTraceListener).Any() Then
            oListeners.Add(New ListLogTraceListener("ListLogTraceListener") With {.Filter = New EventTypeFilter(SourceLevels.Information)})
        End If
        If Not oListeners.OfType(Of LogTraceListener).Any() Then
            Dim oFileLog As TraceListener = oListeners.OfType(Of Microsoft.VisualBasic.Logging.FileLogTraceListener).FirstOrDefault()
            oListeners.Add(New LogTraceListener("LogTraceListener") With {.Filter = New EventTypeFilter(SourceLevels.Error)})
            If oFileLog IsNot Nothing Then
                oListeners.Remove(oFileLog)
            End If
        End If
        If Not oListeners.OfType(Of MonitoringTraceListener).Any() Then
            oListeners.Add(New MonitoringTraceListener("MonitoringTraceListener") With {.Filter = New EventTypeFilter(SourceLevels.Information)})
        End If
    End Sub

    Private Shared Sub InitializeApplicationState()
        ApplicationState.Instance.ApplicationName = DorvolinResourceManager.ReplaceProductTokens(ResConst.c_strApplicationName)
        ApplicationState.Instance.AutoScrollLog = My.Settings.AutoScroll
        ApplicationState.Instance.LogToFile = My.Settings.Logging
        ApplicationState.Instance.ProjectInstaller = New ProjectInstaller()
        ' Messages show only to someone at the screen; other runs drop them.
        If Environment.UserInteractive AndAlso Not ApplicationState.Instance.Silent AndAlso Not ApplicationState.Instance.Service Then
            Utilities.DisplayMessage = Sub(strMessage As String, eIcon As MessageBoxIcon) MessageBox.Show(strMessage, ApplicationState.Instance.ApplicationName, MessageBoxButtons.OK, eIcon)
        Else
            Utilities.DisplayMessage = Sub(strMessage As String, eIcon As MessageBoxIcon)
                                       End Sub
        End If
        AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnApplicationStateChanged
    End Sub

    ''' <summary>The two log options are kept in My.Settings, which are saved on exit.</summary>
    Private Shared Sub OnApplicationStateChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case ApplicationState.AutoScrollLogProperty
                My.Settings.AutoScroll = ApplicationState.Instance.AutoScrollLog
            Case ApplicationState.LogToFileProperty
                My.Settings.Logging = ApplicationState.Instance.LogToFile
        End Select
    End Sub

End Class

Friend Module ResConst
    Public Const c_strApplicationName As String = "{ProductName} Export"
End Module
