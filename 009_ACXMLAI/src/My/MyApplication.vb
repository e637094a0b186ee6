' Drives application startup by reading switches from the command line and choosing one path:
' install, uninstall or stop the Windows service and exit; process batches once without a window
' and exit; or keep running with a window or as a service. Before any switch is acted on, trace
' listeners are completed and the shared ApplicationState is set up. That setup also picks the
' delegate behind Utilities.DisplayMessage, so errors appear as message boxes only when a user can
' see them. Startup failures go through ProcessUnhandledException, which logs and reports them,
' and then any service already created is stopped.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Galtarix.RENLETEC.Error
Imports Galtarix.UnattendedModules

Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Created only when ApplicationState reports a service run and left Nothing otherwise,
        ''' which is why both stop methods test it first.
        ''' </summary>
        Private m_oService As AutoImportService
        ''' <summary>
        ''' Set only by OnCreateSplashScreen; the error paths close it so the splash does not stay
        ''' on screen after startup fails.
        ''' </summary>
        Private m_oSplashForm As Galtarix.AscentCapture.UserInterface.SplashForm

        ''' <summary>
        ''' Returning False ends the application without entering the message loop; every
        ''' maintenance, one-shot and error path returns False, and only a window or service run
        ''' reaches True.
        ''' </summary>
        Protected Overrides Function OnStartup(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
            ' Listeners are added before the verbose loop below, so listeners added here are also
            ' raised to Verbose by /v.
            VerifyApplicationListeners()
            ' Runs before anything can fail, so DisplayMessage is already assigned when the catch
            ' blocks below call it.
            InitializeApplicationState()

            'Verbose logging requested on the command line
            If Regex.IsMatch(Command(), "[/-]v\b", RegexOptions.IgnoreCase) Then
                ' Replaces every listener's filter, including the Error-only LogTraceListener
                ' added at startup, so /v makes all of them pass Verbose events.
                For Each listener As TraceListener In My.Application.Log.TraceSource.Listeners
                    listener.Filter = New EventTypeFilter(SourceLevels.Verbose)
                Next
            End If

            If Not MyBase.OnStartup(eventArgs) Then
                Return False
            End If

            Try
                ' For example "/instance:3" sets InstanceID to 3; a digit run too large for
                ' Integer makes Parse throw, which lands in the general catch below.
                Dim m As Match = Regex.Match(Command(), "[-/]instance:(?<id>\d+)\b", RegexOptions.IgnoreCase)
                If m.Success Then
                    Galtarix.RENLETEC.Configuration.AscentInfo.InstanceID = Integer.Parse(m.Groups("id").Value)
                End If

                m = Regex.Match(Command(), "[-/]poll:(?<seconds>\d+)\b", RegexOptions.IgnoreCase)
                If m.Success Then
                    ' For example "-poll:30" stores 30 on the form before ProcessCommandLine and
                    ' Connect run.
                    My.Forms.frmAscent.CmdlnPollingInterval = Integer.Parse(m.Groups("seconds").Value)
                End If

                ' The three flags are tested in the order install, uninstall, stop, so a command
                ' line holding both /install and /uninstall only installs.
                Dim install As Boolean = Regex.IsMatch(Command(), "[-/]install\b", RegexOptions.IgnoreCase)
                Dim uninstall As Boolean = Regex.IsMatch(Command(), "[-/]uninstall\b", RegexOptions.IgnoreCase)
                Dim stopService As Boolean = Regex.IsMatch(Command(), "[/-]stop\b", RegexOptions.IgnoreCase)

                'Service maintenance requires administrator rights
                If Regex.IsMatch(Command(), "[-/](install\b|uninstall\b|stop\b)", RegexOptions.IgnoreCase) Then
                    ' Checked before any maintenance action, so a non-administrator gets the
                    ' warning and the process exits without touching services.
                    If Not My.User.IsInRole(Microsoft.VisualBasic.ApplicationServices.BuiltInRole.Administrator) Then
                        MessageBox.Show(My.Resources.MustBeAdministrator, AppDomain.CurrentDomain.FriendlyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                End If

                If install Then
                    Try
                        ' Reaching the service limit is reported to the user instead of reaching
                        ' the general catch; either way the method then returns False.
                        Utilities.InstallService()
                    Catch ex As MaxServicesInstalledException
                        Utilities.DisplayMessage.Invoke(ex.Message, MessageBoxIcon.Hand)
                    End Try
                    Return False
                End If

                If uninstall Then
                    ' "/uninstall /all", with whitespace between the two switches, removes every
                    ' installed service; a bare /uninstall removes only this one.
                    If Regex.IsMatch(Command(), "[-/]uninstall\s+[-/]all", RegexOptions.IgnoreCase) Then
                        Utilities.UninstallAllServices()
                    Else
                        Utilities.UninstallService()
                    End If
                    Return False
                End If

                If stopService Then
                    If Regex.IsMatch(Command(), "[-/]stop\s+[-/]all", RegexOptions.IgnoreCase) Then
                        Utilities.StopAllServices()
                    Else
                        Utilities.StopService()
                    End If
                    ' The form is disposed here because the process ends without showing it.
                    My.Forms.frmAscent.Dispose()
                    Return False
                End If

                ' Created before ProcessCommandLine, the license check and Connect, so a failure
                ' in any of them can still stop the service in the catch blocks.
                If ApplicationState.Instance.Service Then
                    m_oService = New AutoImportService(My.Forms.frmAscent)
                End If

                My.Forms.frmAscent.ProcessCommandLine()

                If Not Regex.IsMatch(Command(), "[-/]noboost\b", RegexOptions.IgnoreCase) Then
                    Utilities.BoostSecurity()
                End If

                If ApplicationState.Instance.Service Then
                    Utilities.CheckLicenseRequiredForService()
                End If

                My.Forms.frmAscent.Connect()

                Dim gui As Boolean = Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase)
                Dim service As Boolean = ApplicationState.Instance.Service

                'Without a window or a service, process the batches once and quit
                If Not (gui OrElse service) Then
                    My.Forms.frmAscent.ProcessBatches()
                    My.Forms.frmAscent.Dispose()
                    Return False
                End If
            Catch ex As CouldNotStartException
                StopThisService()
                Return False
            Catch ex As Exception
                If m_oSplashForm IsNot Nothing Then
                    m_oSplashForm.Close()
                End If
                ProcessUnhandledException(ex)
                StopThisService()
                Return False
            End Try

            Return True
        End Function

        Private Sub StopThisService()
            If m_oService IsNot Nothing Then
                m_oService.Stop()
            End If
        End Sub

        ''' <summary>
        ''' Shows the splash only for an interactive, non-service run that asked for /gui and did
        ''' not also pass /nologo, /install or /uninstall.
        ''' </summary>
        Protected Overrides Sub OnCreateSplashScreen()
            If Environment.UserInteractive AndAlso _
               Not ApplicationState.Instance.Service AndAlso _
               Not Regex.IsMatch(Command(), "[-/](nologo\b|install\b|uninstall\b)", RegexOptions.IgnoreCase) AndAlso _
               Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase) Then
                m_oSplashForm = New Galtarix.AscentCapture.UserInterface.SplashForm()
                m_oSplashForm.Show()
            End If
        End Sub

        ''' <summary>
        ''' Logs and reports the exception first, then leaves the choice to continue or end to the
        ''' base class.
        ''' </summary>
        Protected Overrides Function OnUnhandledException(ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) As Boolean
            ProcessUnhandledException(e.Exception)
            Return MyBase.OnUnhandledException(e)
        End Function

        ''' <summary>
        ''' Shared so code elsewhere can stop the running service through the default My.Application
        ''' instance without holding a reference to it.
        ''' </summary>
        Public Shared Sub StopCurrentService()
            If My.Application.m_oService IsNot Nothing Then
                My.Application.m_oService.Stop()
            End If
        End Sub

        Private Sub ProcessUnhandledException(ByVal ex As Exception)
            ' Runs started with a maintenance or service switch write to the event log; all other
            ' runs write to the application log and close any splash form.
            If Regex.IsMatch(Command(), "[/-](install|uninstall|stop|service)\b", RegexOptions.IgnoreCase) Then
                Utilities.LogToEvent(ex.Message)
            Else
                My.Application.Log.WriteException(ex, TraceEventType.Critical, String.Format("{0} was thrown {1}", ex.GetType(), ex.StackTrace))
                If m_oSplashForm IsNot Nothing Then
                    m_oSplashForm.Close()
                End If
            End If

            ' Both branches also log to Capture and call DisplayMessage, which shows nothing
            ' unless InitializeApplicationState chose the message-box delegate.
            Utilities.LogToCapture(MethodBase.GetCurrentMethod().Name, 0, ex.Message)
            Utilities.DisplayMessage.Invoke(ex.Message, MessageBoxIcon.Hand)
        End Sub

        ''' <summary>
        ''' Scans the existing listeners once and adds each of the three custom listener types that
        ''' is not already present, so repeated setup never adds duplicates.
        ''' </summary>
        Private Sub VerifyApplicationListeners()
            Dim hasListLog As Boolean = False
            Dim hasLog As Boolean = False
            Dim hasMonitoring As Boolean = False
            Dim fileLog As TraceListener = Nothing

            For Each listener As TraceListener In My.Application.Log.TraceSource.Listeners
                If TypeOf listener Is ListLogTraceListener Then
                    hasListLog = True
                ElseIf TypeOf listener Is ACXMLAIS.LogTraceListener Then
                    hasLog = True
                ElseIf TypeOf listener Is MonitoringTraceListener Then
                    hasMonitoring = True
                ElseIf TypeOf listener Is Microsoft.VisualBasic.Logging.FileLogTraceListener Then
                    fileLog = listener
                End If
            Next

            If Not hasListLog Then
                Dim listLog As New ListLogTraceListener("ListLogTraceListener")
                listLog.Filter = New EventTypeFilter(SourceLevels.Information)
                My.Application.Log.TraceSource.Listeners.Add(listLog)
            End If

            If Not hasLog Then
                Dim logListener As New ACXMLAIS.LogTraceListener("LogTraceListener")
                logListener.Filter = New EventTypeFilter(SourceLevels.Error)
                My.Application.Log.TraceSource.Listeners.Add(logListener)
                ' The file log is removed only when LogTraceListener is added here; if a
                ' LogTraceListener was already present, the file log stays.
                If fileLog IsNot Nothing Then
                    My.Application.Log.TraceSource.Listeners.Remove(fileLog)
                End If
            End If

            If Not hasMonitoring Then
                Dim monitoring As New MonitoringTraceListener("MonitoringTraceListener")
                monitoring.Filter = New EventTypeFilter(SourceLevels.Information)
                My.Application.Log.TraceSource.Listeners.Add(monitoring)
            End If
        End Sub

        Private Sub InitializeApplicationState()
            ApplicationState.Instance.ApplicationName = DorvolinResourceManager.ReplaceProductTokens("{ProductName} Import Connector - XML")
            ApplicationState.Instance.AutoScrollLog = My.Settings.AutoScroll
            ApplicationState.Instance.ProjectInstaller = New ProjectInstaller()

            'Only show messages when someone is there to see them
            If (Regex.IsMatch(Command(), "[/-](install|uninstall)\b", RegexOptions.IgnoreCase) OrElse _
                Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase)) AndAlso _
               Environment.UserInteractive AndAlso Not ApplicationState.Instance.Silent Then
                ' For example, an interactive "/gui" run that is not silent shows message boxes,
                ' while a service run gets the empty delegate below and shows nothing.
                Utilities.DisplayMessage = New DisplayMessageDelegate(Sub(message As String, icon As MessageBoxIcon) MessageBox.Show(message, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Import Connector - XML"), MessageBoxButtons.OK, icon))
            Else
                Utilities.DisplayMessage = New DisplayMessageDelegate(Sub(message As String, icon As MessageBoxIcon)
                                                                      End Sub)
            End If

            ' Subscribing keeps user settings in step with later changes to ApplicationState.
            AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnApplicationStateChanged
        End Sub

        Private Sub OnApplicationStateChanged(ByVal sender As Object, ByVal eventArgs As PropertyChangedEventArgs)
            Select Case eventArgs.PropertyName
                Case "AutoScrollLog"
                    ' Only AutoScrollLog is copied back to My.Settings; changes to any other
                    ' property are ignored.
                    My.Settings.AutoScroll = ApplicationState.Instance.AutoScrollLog
            End Select
        End Sub

    End Class

End Namespace
