Imports System.Threading
Imports Galtarix.RENLETEC
Imports Galtarix.RENLETEC.Forms
Imports Galtarix.AscentCapture.BatchNotification
Imports Galtarix.UnattendedModules
Imports Galtarix.LimitedResources
Imports System.Text.RegularExpressions
Imports Galtarix.RENLETEC.Error
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports Galtarix.RENLETEC.Configuration
Imports Microsoft.VisualBasic.Compatibility

Public Class frmAscent

#Region "Members"
    Event Close()
    Dim m_oImp As CImp
    ' Made public as it is required in form1 to close the session.
    Public m_oUserLogin As UserLogin
    Dim m_lPollInterval As Integer
    Dim m_oSession As AscentSession
    Private bStarted As Boolean
    Private m_bCloseRequested As Boolean

    ' Windows 7 change
    Private WM_THEME_CHANGED As Integer

    <DllImport("user32", EntryPoint:="PostMessage")> _
     Private Shared Sub PostMessage(ByVal hWnd As Integer, ByVal msg As Integer, ByVal wp As Integer, ByVal lp As Integer)
    End Sub

    Private Declare Ansi Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer

    Private WithEvents m_oBatchNotifier As BatchNotifier
#End Region

#Region "Properties"
#Region "Batch ID"
    ' If available, parse the batch ID from the command line
    ' The syntax should be /b:1234 or -b:1234
    Public ReadOnly Property BatchId() As Integer
        Get
            ' The colon is optional, case is ignored and the first match anywhere wins, so
            ' "/B1234" and "-b:1234" both give 1234. A number too large for Integer, such as
            ' 99999999999, fails TryParse and gives 0, the same as no batch.
            Dim m As Match = Regex.Match(AppStateHolder.CmdLine, "[/-]b:?(?<batch>\d+)", RegexOptions.IgnoreCase)

            If m.Success Then
                Dim batch As Integer
                Integer.TryParse(m.Groups("batch").Value, batch)
                Return batch
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property WindowHandle() As Integer
        Get
            ' Same rules as BatchId; 0 means no window, and Dispose posts the close message
            ' only when this is nonzero.
            Dim m As Match = Regex.Match(AppStateHolder.CmdLine, "[/-]w:?(?<window>\d+)", RegexOptions.IgnoreCase)

            If m.Success Then
                Dim window As Integer
                Integer.TryParse(m.Groups("window").Value, window)
                Return window
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property MessageNum() As Integer
        Get
            ' There is no Success check here; when the switch is absent the group does not
            ' parse and 0 comes back, as in the properties above.
            Dim m As Match = Regex.Match(AppStateHolder.CmdLine, "[/-]m:?(?<message>\d+)", RegexOptions.IgnoreCase)
            Dim msgnum As Integer
            Integer.TryParse(m.Groups("message").Value, msgnum)
            Return msgnum
        End Get
    End Property


#End Region
    Private ReadOnly Property AscentLocalPath() As String
        Get
            Return AscentInfo.LocalPath
        End Get
    End Property
#End Region

#Region "Display Events"
    Private Sub listLog_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles listLog.DoubleClick
        DisplayMsg(VB6.GetItemString(listLog, listLog.SelectedIndex))
    End Sub
#End Region
    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        RaiseEvent Close()
    End Sub
    Public Sub mnuOpenNextBatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOpenNextBatch.Click
        If Not m_oBatchNotifier Is Nothing Then
            m_oBatchNotifier_BatchAvailableEventHandler()
        End If
    End Sub

#Region "Menu"
    Public Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        Using oAbout As New Galtarix.AscentCapture.UserInterface.AboutBoxForm(156416)
            oAbout.ShowDialog(Me)
        End Using
    End Sub
#End Region

#Region "Run"
    ' Processes available batches
    Public Function StartNextBatch() As Boolean
        ' Returns False when a close was requested, memory is low or the import starts
        ' nothing, and that False ends the loop in ProcessBatches. Finally restores the menu
        ' and status even if the import throws.
        Dim bStartedBatch As Boolean = False
        If (m_bCloseRequested = False) Then
            Dim oLowMem As New LowMemoryChecker()
            ' On low memory a replacement process is spawned and this one cancels itself
            ' instead of taking another batch.
            If oLowMem.LowMemoryCheck(m_oSession) Then
                oLowMem.SpawnRestartProcess()
                RequestCancel()
                StopRun()
            Else
                StartRun()
                Try
                    bStartedBatch = m_oImp.StartNextBatch()
                Finally
                    StopRun()
                End Try
            End If
        End If
        Return bStartedBatch
    End Function
    Public Sub StartBatch()
        'Start a batch based on the Batch ID, aka a one batch run
        StartRun()
        Dim bClose As Boolean = Me.m_oImp.StartBatch(Me.BatchId)
        StopRun()
        If bClose Then
            RaiseEvent Close()
        End If
    End Sub

    Public Sub StartRun()
        bStarted = True
        ' Disabling Open Next Batch keeps a manual trigger from starting a run on top of this
        ' one.
        mnuOpenNextBatch.Enabled = False
        ApplicationState.Instance.Status = My.Resources.strProcessingBatch
    End Sub

    Public Sub StopRun()
        bStarted = False
        mnuOpenNextBatch.Enabled = True
        ApplicationState.Instance.Status = My.Resources.strStopped
    End Sub
#End Region

#Region "Messages"
    ' Displays a message or an error
    Public Sub DisplayMsg(ByVal sMsg As String, Optional ByVal vbStyle As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal sTitle As String = "", Optional ByVal sHelpFile As String = "", Optional ByVal nContext As Short = 0)
        If String.IsNullOrEmpty(sTitle) Then
            sTitle = Me.Text
        End If
        ' In service mode messages go only to the session log and are dropped if there is no
        ' session yet; a silent run shows nothing.
        If ApplicationState.Instance.Service Then
            ' Service runs can log errors directly to the session object.
            If Not Me.m_oSession Is Nothing Then
                Me.m_oSession.LogError(LogLevel.LogLevelBasic, sMsg)
            End If
        ElseIf Not ApplicationState.Instance.Silent Then
            MsgBox(sMsg, vbStyle, sTitle)
        End If
        Return
    End Sub

#End Region

#Region "Batch Handling"
    Public Sub m_oBatchNotifier_BatchAvailableEventHandler() Handles m_oBatchNotifier.BatchAvailableEventHandler
        ' bStarted keeps a second pass from starting while one runs, which matters because
        ' OnStatusChanged can pump messages mid-batch. In a window, Invoke runs the pass on
        ' the handle's thread and blocks the caller until it ends; with no handle yet the
        ' notification is dropped.
        If Not bStarted AndAlso Not m_bCloseRequested Then
            If ApplicationState.Instance.Service Then
                ProcessBatches()
            ElseIf Me.IsHandleCreated Then
                Me.Invoke(New System.Action(AddressOf ProcessBatches))
            End If
        End If
    End Sub

    Public Sub ProcessBatches()
        While StartNextBatch()

        End While
        ' Covers a close requested mid-run: OnClosing refused it, RequestCancel set the flag,
        ' and the loop has now drained.
        If m_bCloseRequested Then
            RaiseEvent Close()
        End If
    End Sub

    Private Sub Shutdown(ByVal state As Object)
        Dim oBatchNotifier As BatchNotifier = DirectCast(state, BatchNotifier)
        If oBatchNotifier IsNot Nothing Then
            oBatchNotifier.DisableBatchNotificationEvents()
        End If
        RaiseEvent Close()

    End Sub

#End Region

#Region "Events and Handlers"
    ''' <summary>
    ''' Connect to Capture system and event handlers
    ''' </summary>
    ''' <remarks>
    ''' This function is called once.
    ''' </remarks>
    Friend Sub Connect()
        Me.m_oImp = New CImp
        Me.m_oUserLogin = New UserLogin
        m_oSession = New AscentSession
        Me.m_oSession.ApplicationName = DorvolinResourceManager.ReplaceProductTokens("{ProductName} Export")
        m_oSession.CreateLogin()
        Me.m_oSession.ProcessID = Me.m_oImp.Pid

        ' Move Login ID handling to after creating the session and before initializing
        ' the import process so imports can be run as a service AND as a user.
        ' Also, allow the import itself to query the user for Login ID info
        Dim bImportCanPromptToLogin As Boolean
        Dim bLoadedLoginID As Boolean = False
        ' Prompting is possible only when no login ID is stored and the process runs
        ' interactively.
        Dim bPromptForLogin As Boolean = Not Me.m_oUserLogin.HasLoginID And Environment.UserInteractive
        If ApplicationState.Instance.Service And Not Me.m_oUserLogin.HasLoginID Then
            bImportCanPromptToLogin = True
        Else
            bImportCanPromptToLogin = False
        End If

        ' Closed before Login, which may show a prompt.
        AppStateHolder.CloseSplashScreen()
        Me.m_oUserLogin.Login(Me.m_oImp.Pid, Me.m_oSession, Not ApplicationState.Instance.Service, bImportCanPromptToLogin, bPromptForLogin)
        bLoadedLoginID = True

        'If we don't have login yet and the application is run from command line (if the application is run from server - it is running right now) than initiate login procedure through ID Prompt
        Me.m_oImp.Create(m_oSession)

        Try
            Me.m_oSession.Connect()
        Catch exc As COMException
            Utilities.LogToCapture(exc.Source, exc.ErrorCode, exc.Message)
            DisplayMsg(exc.Message, vbExclamation, Me.Text)
            Throw New CouldNotStartException()
        End Try


        m_lPollInterval = Utilities.ExtractWaitInterval()

        ' A notifier exists only without a batch ID, so a one-batch run never polls and Open
        ' Next Batch does nothing.
        If Me.BatchId = 0 Then
            ' If the process was originally spawned from the new batch event (no batch ID), then notify it that a batch is available.
            ' If it was spawned directly from the Scheduler (no batch ID), then we don't need to re-trigger it, and will look for more batches.
            m_oBatchNotifier = New BatchNotifier()
            m_oBatchNotifier.EnableBatchNotificationEvents(Me.m_oImp.Pid, m_lPollInterval)
        End If

    End Sub

    ''' <summary>
    ''' Only the first call acts, so the import is cancelled and Shutdown queued at most once.
    ''' </summary>
    Public Sub RequestCancel()
        If (m_bCloseRequested = False) Then
            m_bCloseRequested = True
            If m_oImp IsNot Nothing Then
                m_oImp.Cancel()
            End If
            ' The notifier needs to be closed on a different thread because it will block until the last message is delivered.
            ThreadPool.QueueUserWorkItem(AddressOf Shutdown, m_oBatchNotifier)
            m_oBatchNotifier = Nothing ' Ensure that we don't get called-back before we can shutdown.
        End If
    End Sub

    Public Function OnClosing() As Boolean
        ' Cancel closing of form until import is stopped
        If Me.bStarted Then
            RequestCancel()
            Return False 'Cancel
        End If
        Return True
    End Function

#Region "Connectors"

    Private Sub OnStatusChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If AppStateHolder.AllowDoEvents Then
            ' Pumping messages keeps the window painting during a run on the UI thread, but it
            ' also lets menu clicks and notifications re-enter; StartRun and the bStarted
            ' guard stop them from starting a second run.
            Application.DoEvents()
        End If
    End Sub

#End Region
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        'Force current thread to use ACC language (built-in language of Galtarix LT-K)
        AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        DorvolinFormResourceManager.ReplaceProductTokens(mainMenu)
        statusStrip.SizingGrip = Not AppStateHolder.IsInsideBrowser
        mnuExit.Enabled = Not AppStateHolder.IsInsideBrowser

        statusLabel.DataBindings.Add("Text", ApplicationState.Instance, "Status")

        ApplicationStateBindingSource.DataSource = ApplicationState.Instance

        ApplicationState.Instance.LogListBox = listLog

        AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStatusChanged

        mnuAutoScroll.Checked = ApplicationState.Instance.AutoScrollLog
        mnuLogging.Checked = ApplicationState.Instance.LogToFile

        Dim oPageBinding As New Binding("Visible", ApplicationState.Instance, "PageTotal")
        AddHandler oPageBinding.Parse, AddressOf Galtarix.UnattendedModules.Utilities.OfLabelParseEventHandler
        pageOfLabel.DataBindings.Add(oPageBinding)

        Dim oBindingDoc As New Binding("Visible", ApplicationState.Instance, "DocumentTotal")
        AddHandler oBindingDoc.Parse, AddressOf Galtarix.UnattendedModules.Utilities.OfLabelParseEventHandler
        documentOfLabel.DataBindings.Add(oBindingDoc)

        ' 'Windows 7 change
        Me.WM_THEME_CHANGED = RegisterWindowMessage("GaltarixCapture.ThemeChanged") ' Registers a message to catch theme change events
        Dim nThemeID As Integer = ThemeInfo.GetThemeID()

        ' Set menu renderer
        mainMenu.Renderer = New CustomToolStripRender()

        ChangeTheme(nThemeID)
    End Sub

#End Region

#Region "User Interface Theme Change"

    'Windows 7 change
    Private Sub ChangeTheme(ByVal nThemeID As Integer)
        Dim clrMenu, clrFormBack, clrStatusBar As Color
        ' FromOle reads the value as 0x00BBGGRR, so &H0000FF gives red, not blue.
        clrMenu = ColorTranslator.FromOle(ThemeInfo.GetMenuBackground(nThemeID))
        clrFormBack = ColorTranslator.FromOle(ThemeInfo.GetFormBackground(nThemeID))
        clrStatusBar = ColorTranslator.FromOle(ThemeInfo.GetStatusBarBackground(nThemeID))

        Me.BackColor = clrFormBack
        statusStrip.BackColor = clrFormBack
        statusStrip.Renderer = New CustomStatusStripRenderer()
        txtBatchClass.BackColor = clrFormBack
        txtBatchName.BackColor = clrFormBack
        txtDocumentClass.BackColor = clrFormBack
        txtFormType.BackColor = clrFormBack

        mainMenu.BackColor = clrMenu

        For Each menuCategory As ToolStripMenuItem In mainMenu.Items()
            Utilities.SetMenuColor(menuCategory, clrMenu, True, nThemeID)
        Next
    End Sub

#End Region

    Protected Overrides Sub OnHelpRequested(hevent As System.Windows.Forms.HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        ' F1 opens help contents only when no handler took it; marking it handled stops it
        ' bubbling to the parent.
        If Not hevent.Handled Then
            mnuContents.PerformClick()
            hevent.Handled = True
        End If
    End Sub

    Public Sub mnuContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuContents.Click
        Utilities.ShowHelp(0)
    End Sub

    Public Sub Start()
        If BatchId > 0 Then
            StartBatch()
        Else
            ' With no batch ID, one pass runs at once so batches already waiting are taken
            ' without waiting for a notification.
            m_oBatchNotifier_BatchAvailableEventHandler()
        End If
    End Sub

    Private Sub mnuAutoScroll_CheckedChanged(sender As Object, e As EventArgs) Handles mnuAutoScroll.CheckedChanged
        ApplicationState.Instance.AutoScrollLog = mnuAutoScroll.Checked
    End Sub

    Private Sub mnuLogging_CheckedChanged(sender As Object, e As EventArgs) Handles mnuLogging.CheckedChanged
        ApplicationState.Instance.LogToFile = mnuLogging.Checked
    End Sub

#Region "WndProc Event handling"

    ' Windows 7 change
    ' Windows procedure of the form - for overriding event handling
    Protected Overrides Sub WndProc(ByRef recWinMessage As System.Windows.Forms.Message)
        If (recWinMessage.Msg.Equals(Me.WM_THEME_CHANGED)) Then
            ' LParam carries the new theme ID.
            Me.ChangeTheme(CInt(recWinMessage.LParam))
        End If

        ' Process any message by base class
        MyBase.WndProc(recWinMessage)
    End Sub

#End Region

End Class
