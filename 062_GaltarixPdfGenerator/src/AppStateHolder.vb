' Drives the PDF generator's startup and error handling. Init stores the command line and browser
' flag, shows a splash form for interactive runs, then runs OnStartup. OnStartup adds any missing
' trace listeners, fills the shared ApplicationState and reads the instance number. It then either
' performs an install, uninstall or stop action and returns False, or builds the service object in
' service mode, raises security unless told not to, and connects the main form's control. All
' state lives in shared fields, so Init must run before the other members are useful. Startup
' failures go to ProcessUnhandledException, later ones to OnUnhandledException.
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports Galtarix.UnattendedModules
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Error
Imports System.Runtime.InteropServices
Public Class AppStateHolder
    ''' <summary>
    ''' Set only by Init and read back through IsInsideBrowser.
    ''' </summary>
    Private Shared m_bRunInBrowser As Boolean
    ''' <summary>
    ''' Raw command line given to Init; every switch test in this class reads it through CmdLine
    ''' rather than directly.
    ''' </summary>
    Private Shared m_strCmdLine As String
    ''' <summary>
    ''' Created only in service mode; StopThisService and the event-log source in
    ''' OnUnhandledException depend on it.
    ''' </summary>
    Private Shared m_oService As PdfGeneratorService
    ''' <summary>
    ''' Shown by OnCreateSplashScreen and closed on each error path or by CloseSplashScreen.
    ''' </summary>
    Shared m_oSplashForm As Galtarix.AscentCapture.UserInterface.SplashForm
    <DllImport("kernel32", CharSet:=CharSet.Unicode)> _
    Private Shared Function LoadLibraryEx(ByVal lpLibFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
    End Function
    ''' <summary>
    ''' The shared initializer runs when the class is first touched, so the library is loaded before
    ''' Init executes; the field keeps the value LoadLibraryEx returns, which is zero if loading
    ''' failed.
    ''' </summary>
    Private Shared scannerConfig As Integer = LoadLibraryEx("ScannerConfig.dll", 0, 0)
  
    Private Shared m_bAllowDoEvents As Boolean = False
    ''' <summary>
    ''' Must be called first. The command line is stored before OnCreateSplashScreen because the
    ''' splash decision reads CmdLine. A Nothing or empty argument becomes String.Empty. DoEvents is
    ''' switched off inside a browser. The return value is OnStartup's, so False tells the caller to
    ''' end the application.
    ''' </summary>
    Public Shared Function Init(ByVal cmdline As String, ByVal runInBrowser As Boolean) As Boolean
        If cmdline = Nothing Then
            m_strCmdLine = String.Empty
        Else
            m_strCmdLine = cmdline
        End If
        m_bRunInBrowser = runInBrowser
        AllowDoEvents = Not runInBrowser
        OnCreateSplashScreen()
        Return OnStartup()
    End Function
    Public Shared Function GetMainForm() As MainForm
        Return MainForm
    End Function
    ''' <summary>
    ''' Never returns Nothing, so the Regex calls that read it don't fail even before Init has run.
    ''' </summary>
    Friend Shared ReadOnly Property CmdLine() As String
        Get
            If m_strCmdLine = Nothing Then
                Return String.Empty
            Else
                Return m_strCmdLine
            End If
        End Get
    End Property
    Friend Shared ReadOnly Property IsInsideBrowser() As Boolean
        Get
            Return m_bRunInBrowser
        End Get
    End Property
    Public Shared Property AllowDoEvents() As Boolean
        Get
            Return m_bAllowDoEvents
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowDoEvents = Value
        End Set
    End Property
    Private Shared Sub OnCreateSplashScreen()
        ' Skipped for non-interactive sessions, for service mode, and when the command line has
        ' /nologo, /install, /uninstall or /stop (slash or dash, any case); the last three return
        ' from OnStartup before the main form is used.
        If (Environment.UserInteractive AndAlso Not ApplicationState.Instance.Service AndAlso Not Regex.IsMatch(CmdLine, "[-/](nologo|install|uninstall|stop)", RegexOptions.IgnoreCase)) Then
            m_oSplashForm = New Galtarix.AscentCapture.UserInterface.SplashForm()
            m_oSplashForm.Show()
        End If
    End Sub

    Private Shared Function OnStartup() As Boolean
        Try
            ' Verify state of application listeners.
            VerifyApplicationListeners()
            ' Initialize state of our application.
            InitializeApplicationState()

            ' Example: '/instance:3' makes the id 3. With no switch the current
            ' AscentInfo.InstanceID is kept. A digit run too long for Int32 makes TryParse fail
            ' and set the id to 0.
            Dim match As Match = Regex.Match(CmdLine, "[/-]instance:(?<id>\d+)", RegexOptions.IgnoreCase)
            Dim instID As String = match.Groups("id").Value
            Dim id As Integer = AscentInfo.InstanceID
            If match.Success Then Int32.TryParse(instID, id)
            AscentInfo.InstanceID = id

            Dim NoBoost As Boolean = False
            Dim WantsInstall As Boolean = False
            Dim WantsUninstall As Boolean = False
            Dim WantsStop As Boolean = False

            NoBoost = Regex.IsMatch(CmdLine, "[/-]noboost", RegexOptions.IgnoreCase)

            ' Is it time to uninstall?
            match = Regex.Match(CmdLine, "[/-]uninstall", RegexOptions.IgnoreCase)
            If match.Success Then WantsUninstall = True

            ' Is it time to stop?
            match = Regex.Match(CmdLine, "[/-]stop", RegexOptions.IgnoreCase)
            If match.Success Then WantsStop = True

            ' Is it time to install?
            match = Regex.Match(CmdLine, "[/-]install(?: (?<serviceparams>.*))?", RegexOptions.IgnoreCase)
            ' The slash or dash must sit directly before the word, so '/uninstall' does not also
            ' set WantsInstall.
            If match.Success Then WantsInstall = True

            ' Checked before any action, so a non-administrator gets a message instead of a
            ' failing service call, and startup ends with False.
            If Regex.IsMatch(CmdLine, "[-/](install|uninstall|stop)", RegexOptions.IgnoreCase) AndAlso Not My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                MessageBox.Show(My.Resources.strMustBeAdministrator, AppDomain.CurrentDomain.FriendlyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            ' Actions are tried in the order install, uninstall, stop. Only the first one present
            ' runs, and startup returns False so the application exits. A
            ' MaxServicesInstalledException only produces an error message.
            If WantsInstall Then
                Try
                    Utilities.InstallService()
                Catch ex As MaxServicesInstalledException
                    Utilities.DisplayMessage(ex.Message, MessageBoxIcon.Error)
                End Try
                Return False
            End If

            If WantsUninstall Then
                ' The all form needs whitespace between the switches, e.g. '-uninstall -all';
                ' '-uninstall-all' falls to the single-service branch.
                If Regex.IsMatch(CmdLine, "[-/]uninstall\s+[-/]all", RegexOptions.IgnoreCase) Then
                    Utilities.UninstallAllServices()
                Else
                    Utilities.UninstallService()
                End If
                Return False
            End If

            If WantsStop Then
                If Regex.IsMatch(CmdLine, "[-/]stop\s+[-/]all", RegexOptions.IgnoreCase) Then
                    Utilities.StopAllServices()
                Else
                    Utilities.StopService()
                End If
                Return False
            End If

            ' The service object exists before the boost and license check, so a
            ' CouldNotStartException from those steps can still stop it.
            If ApplicationState.Instance.Service Then
                m_oService = New PdfGeneratorService(My.Forms.MainForm)
            End If

            If Not NoBoost Then Utilities.BoostSecurity()

            If ApplicationState.Instance.Service Then
                Utilities.CheckLicenseRequiredForService()
            End If

            ' Reached only when no action switch was given; if this succeeds the function returns
            ' True.
            My.Forms.MainForm.GetKcControl().Connect()
        Catch ex As CouldNotStartException
            StopThisService()
            Return False
        Catch ex As Exception
            ' An exception was thrown.  Call our unhandled exception event handler.
            If Not m_oSplashForm Is Nothing Then
                m_oSplashForm.Close()
            End If
            ProcessUnhandledException(ex)
            StopThisService()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Does nothing outside service mode, since m_oService is then Nothing.
    ''' </summary>
    Private Shared Sub StopThisService()
        If m_oService Is Nothing Then Return
        m_oService.Stop()
    End Sub

    Friend Shared Function GetService() As PdfGeneratorService
        Return m_oService
    End Function

    ''' <summary>
    ''' Does nothing when no splash was shown.
    ''' </summary>
    Public Shared Sub CloseSplashScreen()
        If Not m_oSplashForm Is Nothing Then
            m_oSplashForm.Close()
        End If
    End Sub
    ''' <summary>
    ''' A LoginCancelledException ends quietly, with no logging and no message.
    ''' </summary>
    Private Shared Sub ProcessUnhandledException(ByVal ex As Exception)
        ' If this is a login cancel just exit the app.
        If TypeOf ex Is LoginCancelledException Then
            ' Just exit the app
        Else
            Dim errorMessage As String

            ' The inner exception's message is preferred for the text shown to the user, while the
            ' logs below record the outer message.
            If Not ex.InnerException Is Nothing Then
                errorMessage = ex.InnerException.Message
            Else
                errorMessage = ex.Message
            End If

            ' Log to the event log.
            Dim types As String = "[/-](install|uninstall|stop|service)\b"
            ' Runs started with install, uninstall, stop or service switches go to the event log.
            ' The \b stops e.g. '/services' or '/stopall' from matching, so those use the file
            ' log.
            If Regex.IsMatch(CmdLine, types, RegexOptions.IgnoreCase) Then
                Utilities.LogToEvent(ex.Message)
            Else
                ' Writes only when a default file log writer is configured.
                If Not My.Application.Log.DefaultFileLogWriter Is Nothing Then
                    My.Application.Log.WriteException(ex, TraceEventType.Critical, String.Format("{0} was thrown {1}", ex.GetType, ex.StackTrace))
                End If

                ' Close the splash screen before displaying an error message.
                If Not m_oSplashForm Is Nothing Then
                    m_oSplashForm.Close()
                End If
            End If

            ' Log to Capture
            Utilities.LogToCapture(System.Reflection.MethodBase.GetCurrentMethod.Name, RENLETEC.Log.LogLevel.SEVERE, ex.Message)

            ' Goes through the delegate set in InitializeApplicationState, so silent and service
            ' runs show nothing.
            Utilities.DisplayMessage(errorMessage, MessageBoxIcon.Error)
        End If
    End Sub
    ''' <summary>
    ''' Handles exceptions after startup. In service mode, type and stack trace go to the event log
    ''' under the service's name. Otherwise they go to the application log, the splash is closed and
    ''' the full exception text is shown in a message box.
    ''' </summary>
    Public Shared Function OnUnhandledException(ByVal ex As Exception) As Boolean
        Dim errorMessage As String = String.Format("{0} was thrown {1}", ex.GetType, ex.StackTrace)
        ' Log the error.
        If ApplicationState.Instance.Service Then
            ' If we're running as a service log all errors to the event log.
            Using oEventLog As New EventLog()
                oEventLog.Source = m_oService.ServiceName
                oEventLog.WriteEntry(errorMessage)
            End Using
        Else
            My.Application.Log.WriteException(ex, TraceEventType.Critical, errorMessage)
            If Not m_oSplashForm Is Nothing Then
                m_oSplashForm.Close()
            End If
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End If
    End Function
    ''' <summary>
    ''' Adds each of the three custom listeners only if it is missing, so repeated calls don't
    ''' create duplicates.
    ''' </summary>
    Private Shared Sub VerifyApplicationListeners()
        ' Check for the existence of certain trace listeners
        Dim ListLogTraceListenerPresent As Boolean = False
        Dim LogTraceListenerPresent As Boolean = False
        Dim MonitoringTraceListenerPresent As Boolean = False
        Dim fileTraceListener As TraceListener = Nothing
        For Each listener As TraceListener In My.Application.Log.TraceSource.Listeners
            If TypeOf listener Is ListLogTraceListener Then
                ListLogTraceListenerPresent = True
            ElseIf TypeOf listener Is LogTraceListener Then
                LogTraceListenerPresent = True
            ElseIf TypeOf listener Is MonitoringTraceListener Then
                MonitoringTraceListenerPresent = True
            ElseIf TypeOf listener Is Microsoft.VisualBasic.Logging.FileLogTraceListener Then
                ' Remembered so it can be removed once a LogTraceListener is added.
                fileTraceListener = listener
            End If
        Next
        If Not ListLogTraceListenerPresent Then
            Dim log As New ListLogTraceListener("ListLogTraceListener")
            ' Information filter: information, warning and error events pass, verbose ones don't.
            log.Filter = New System.Diagnostics.EventTypeFilter(System.Diagnostics.SourceLevels.Information)
            My.Application.Log.TraceSource.Listeners.Add(log)
        End If
        If Not LogTraceListenerPresent Then
            Dim logListener As New LogTraceListener("LogTraceListener")
            ' Only error-level events reach this listener. When it is newly added the default file
            ' listener is dropped; if a LogTraceListener was already configured, the file listener
            ' stays.
            logListener.Filter = New System.Diagnostics.EventTypeFilter(System.Diagnostics.SourceLevels.Error)
            My.Application.Log.TraceSource.Listeners.Add(logListener)
            If Not fileTraceListener Is Nothing Then
                My.Application.Log.TraceSource.Listeners.Remove(fileTraceListener)
            End If
        End If
        If Not MonitoringTraceListenerPresent Then
            Dim log As New MonitoringTraceListener("MonitoringTraceListener")
            log.Filter = New System.Diagnostics.EventTypeFilter(System.Diagnostics.SourceLevels.Information)
            My.Application.Log.TraceSource.Listeners.Add(log)
        End If
    End Sub
    ''' <summary>
    ''' Copies persisted settings into the shared state, then subscribes so that later changes flow
    ''' back to My.Settings.
    ''' </summary>
    Private Shared Sub InitializeApplicationState()
        ApplicationState.Instance.ApplicationName = DorvolinResourceManager.ReplaceProductTokens(ResConst.c_strApplicationName)
        ApplicationState.Instance.AutoScrollLog = My.Settings.AutoScroll
        ApplicationState.Instance.LogToFile = My.Settings.Logging
        ApplicationState.Instance.ProjectInstaller = New ProjectInstaller()
        ' Interactive, non-silent, non-service runs get message boxes; all others get a no-op, so
        ' no dialog blocks an unattended process.
        If Environment.UserInteractive AndAlso Not ApplicationState.Instance.Silent AndAlso Not ApplicationState.Instance.Service Then
            Utilities.DisplayMessage = AddressOf DisplayMessageResponse
        Else
            Utilities.DisplayMessage = AddressOf DisplayMessageResponseDoNothing
        End If

        ' Each call adds another subscription, so the handler would run once per call.
        AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnApplicationStateChanged
    End Sub
    ''' <summary>
    ''' Only the two properties loaded from settings are written back; other property names are
    ''' ignored.
    ''' </summary>
    Private Shared Sub OnApplicationStateChanged(ByVal sender As Object, ByVal eventArgs As PropertyChangedEventArgs)
        Select Case eventArgs.PropertyName
            Case "AutoScrollLog"
                My.Settings.AutoScroll = ApplicationState.Instance.AutoScrollLog
            Case "LogToFile"
                My.Settings.Logging = ApplicationState.Instance.LogToFile
        End Select
    End Sub
    Private Shared Sub DisplayMessageResponse(ByVal message As String, ByVal icon As MessageBoxIcon)
        '<--- This is where we handle Display Message Requests in an Interactive way.
        MessageBox.Show(message, DorvolinResourceManager.ReplaceProductTokens(ResConst.c_strApplicationName), MessageBoxButtons.OK, icon)
    End Sub

    Private Shared Sub DisplayMessageResponseDoNothing(ByVal message As String, ByVal icon As MessageBoxIcon)
        '<--- This is where we handle Display Message Requests in a Non- Interactive way.
    End Sub

End Class
''' <summary>
''' The {ProductName} token is replaced through DorvolinResourceManager.ReplaceProductTokens
''' wherever the name is used as a caption.
''' </summary>
Friend Module ResConst
    Public Const c_strApplicationName As String = "{ProductName} PDF Generator"
    Public Const c_strApplicationDescription As String = c_strApplicationName
End Module
