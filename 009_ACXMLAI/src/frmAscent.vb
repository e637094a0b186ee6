' Main window that polls on a one-second timer and hands each due run to a CImp object, which
' processes batches until none remain. The thread-pool timer posts each tick to the UI thread,
' where DoTick counts seconds against the poll interval and then calls ProcessBatches, which loops
' StartNextBatch. The flags bStarted and m_bQuit are shared guards: bStarted blocks reentrant
' ticks and closing during a run, and m_bQuit stops further runs once cancel is requested. Connect
' must run after construction to create the importer and start the timer, and window bounds are
' restored there and saved on closing. A registered window message lets other processes switch the
' color theme.
Imports System.ComponentModel
Imports Galtarix.RENLETEC
Imports Galtarix.RENLETEC.ErrorHandling
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Forms
Imports Galtarix.AscentCapture.UserInterface
Imports Galtarix.DorvolinFileSys
Imports Galtarix.LimitedResources
Imports Galtarix.UnattendedModules

Friend Class frmAscent

    ''' <summary>
    ''' Starts at -1 so the first tick processes at once, because DoTick treats any negative count
    ''' as due; StartRun then resets it to 0.
    ''' </summary>
    Private m_lTimerCount As Integer = -1 '1 second counter
    ''' <summary>
    ''' True only while StartNextBatch is inside a run, between StartRun and StopRun.
    ''' </summary>
    Private bStarted As Boolean
    Private m_bQuit As Boolean   'True = User has quit
    Private m_strExePath As String
    Private m_bRespawning As Boolean = False
    ''' <summary>
    ''' Overrides the saved setting only when greater than zero, as PollInterval shows; the interval
    ''' menu resets it to 0.
    ''' </summary>
    Private m_nCmdlnPollingInterval As Integer
    Private m_oImp As New CImp
    ''' <summary>
    ''' The single-argument constructor leaves the timer idle until StartTimer calls Change; the
    ''' callback runs on a thread-pool thread, so it must not touch controls directly.
    ''' </summary>
    Private m_oTimer As New System.Threading.Timer(AddressOf m_oTimer_Tick)
    Private m_oFilesystem As DorvolinRobustFilesystem
    ''' <summary>
    ''' Filled in by the constructor; every process that registers the same string receives the same
    ''' message ID, which WndProc compares against.
    ''' </summary>
    Private WM_THEME_CHANGED As Integer

    Private Declare Ansi Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        'Specify the current thread locale to be that of Ascent
        AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread)
        InitializeComponent()
        Me.Text = "{ProductName} Import Connector - XML"
        DorvolinFormResourceManager.ReplaceProductTokens(Me)
        DorvolinFormResourceManager.ReplaceProductTokens(Me.mainMenu)
        Me.ApplicationStateBindingSource.DataSource = ApplicationState.Instance
        Me.statusLabel.DataBindings.Add("Text", ApplicationState.Instance, "Status")
        ApplicationState.Instance.LogListBox = Me.listLog
        ' Each property change pumps the message queue, which keeps menus and the log usable while
        ' a batch runs synchronously on the UI thread.
        AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStatusChanged
        Me.mnuAutoScroll.Checked = ApplicationState.Instance.AutoScrollLog
        ' Bind the OfLabel property to whether the maximum progress bar value is set.
        Dim ofBinding As Binding = New Binding("Visible", ApplicationState.Instance, "PageTotal")
        AddHandler ofBinding.Parse, AddressOf Utilities.OfLabelParseEventHandler
        Me.fileOfLabel.DataBindings.Add(ofBinding)

        ' Registered before ChangeTheme so that WndProc can already recognize later theme
        ' broadcasts.
        Me.WM_THEME_CHANGED = RegisterWindowMessage("GaltarixCapture.ThemeChanged")
        Dim CurrentTheme As Integer = ThemeInfo.GetThemeID()
        Me.mainMenu.Renderer = New CustomToolStripRender()
        ChangeTheme(CurrentTheme)
    End Sub

    Private Sub ChangeTheme(ByVal nThemeID As Integer)
        ' ThemeInfo supplies OLE color values, which FromOle turns into .NET colors.
        Dim MenuBGColor As Color = System.Drawing.ColorTranslator.FromOle(ThemeInfo.GetMenuBackground(nThemeID))
        Dim FormBGColor As Color = System.Drawing.ColorTranslator.FromOle(ThemeInfo.GetFormBackground(nThemeID))
        Dim StatBarBGColor As Color = System.Drawing.ColorTranslator.FromOle(ThemeInfo.GetStatusBarBackground(nThemeID))

        Me.BackColor = FormBGColor
        Me.statusBar.BackColor = FormBGColor
        Me.statusBar.Renderer = New CustomStatusStripRenderer()
        Me.txtBatchClass.BackColor = FormBGColor
        Me.txtBatchName.BackColor = FormBGColor
        Me.mainMenu.BackColor = MenuBGColor

        ' Every top-level menu entry must be a ToolStripMenuItem, because of the CType cast below.
        Dim curItem As System.Collections.IEnumerator = Me.mainMenu.Items.GetEnumerator()
        While curItem.MoveNext
            Dim currentMenuItem As ToolStripMenuItem = CType(curItem.Current, ToolStripMenuItem)
            Utilities.SetMenuColor(currentMenuItem, MenuBGColor, True, nThemeID)
        End While

        frmInterval.BackColor = FormBGColor
    End Sub

    Public Sub OnStatusChanged( _
        ByVal sender As Object, _
        ByVal e As PropertyChangedEventArgs)
        'Synchronous UI Forms require pumping events to handle button and other control events.
        Application.DoEvents()
    End Sub

    Public Sub ProcessCommandLine()
        m_oImp.PreProcessCommandLine()
    End Sub

    Public Sub Connect()
        m_oFilesystem = New DorvolinRobustFilesystemClass
        m_oImp.Create(Me)

        m_strExePath = AscentInfo.ExePath

        m_bQuit = False

        ' Set Ascent size and location corresponding to the settings
        If My.Settings.Item("WindowState") Is Nothing Or _
          Not Utilities.IsVisible(New Point(My.Settings.Left, My.Settings.Top)) Then
            ' Version of this application is executing first time on the machine; 
            ' because of the big difference in screen resolutions place window in the screen  center
            Me.CenterToScreen()
        Else
            Me.Left = My.Settings.Left
            Me.Top = My.Settings.Top
            Me.Width = My.Settings.Width
            Me.Height = My.Settings.Height
            Me.WindowState = My.Settings.WindowState
        End If
        ' OnShown calls StartTimer again, and Change simply reschedules, so the repeat only
        ' restarts the tick schedule.
        StartTimer()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        Dim bounds As Rectangle = Me.Bounds
        ' When the window is maximized or minimized, RestoreBounds gives the normal-state size, so
        ' that size is what gets saved.
        If Me.WindowState <> FormWindowState.Normal Then
            bounds = Me.RestoreBounds
        End If
        My.Settings.Left = bounds.Left
        My.Settings.Top = bounds.Top
        My.Settings.Width = bounds.Width
        My.Settings.Height = bounds.Height
        My.Settings.WindowState = Me.WindowState

        ' A close during a run is refused. RequestCancel then stops the importer and queues a
        ' second Close, which succeeds once StopRun has cleared bStarted.
        If Me.bStarted Then
            e.Cancel = True
            RequestCancel()
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        FinalCleanup()
    End Sub

    Private Sub listLog_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles listLog.DoubleClick
        If listLog.SelectedIndex >= 0 Then
            'display string value of selected object
            Utilities.DisplayMessage.Invoke(Me.listLog.SelectedItem.ToString(), MessageBoxIcon.None)
        End If
    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Public Sub mnuInterval_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuInterval.Click
        frmInterval.intervalUpDown.Value = My.Settings.PollingInterval
        If DialogResult.OK = frmInterval.ShowDialog() Then
            My.Settings.PollingInterval = Decimal.ToInt32(frmInterval.intervalUpDown.Value)
            ' Resetting to 0 restarts the countdown so the new interval applies from now.
            m_lTimerCount = 0
            m_nCmdlnPollingInterval = 0 'in case user set polling interval via both registry and commandline
        End If
    End Sub

    Public Sub mnuOpenNextBatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOpenNextBatch.Click
        ProcessBatches()
    End Sub

    Public Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click
        Using box As New Galtarix.AscentCapture.UserInterface.AboutBoxForm(156416)
            box.ShowDialog(Me)
        End Using
    End Sub

    Public Sub mnuContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuContents.Click
        Utilities.ShowHelp(0)
    End Sub

    Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        If Not hevent.Handled Then
            Me.mnuContents.PerformClick()
            hevent.Handled = True
        End If
    End Sub

    Friend Sub StartTimer()
        m_oTimer.Change(0, 1000)
    End Sub

    Friend Sub StopTimer()
        ' A due time of 0 with an infinite period fires one last tick immediately and then none.
        m_oTimer.Change(0, System.Threading.Timeout.Infinite)
    End Sub

    Private Sub m_oTimer_Tick(ByVal state As Object)
        ' BeginInvoke needs a window handle, so ticks before the handle exists or after it is
        ' destroyed are dropped.
        If Me.IsHandleCreated Then
            Me.BeginInvoke(New MethodInvoker(AddressOf DoTick))
        End If
    End Sub

    Private Sub DoTick()
        If bStarted = True Then
            Return
        End If
        ' With an interval of 60, a run leaves the count at 0; ticks raise it to 60, and the next
        ' tick processes, about 61 seconds after the previous run.
        If m_lTimerCount < 0 Or m_lTimerCount >= PollInterval Then
            ProcessBatches()
        Else
            m_lTimerCount = m_lTimerCount + 1
        End If
        Dim iMinutes As Integer = m_lTimerCount \ 60
        Dim iSeconds As Integer = m_lTimerCount Mod 60
        ' Pads minutes and seconds to two digits, e.g. a count of 75 gives "01:15" and 5 gives
        ' "00:05"; minutes above 99 show every digit.
        Dim strFormat As String = IIf(iMinutes < 10, "0{0}", "{0}").ToString() + ":" + IIf(iSeconds < 10, "0{1}", "{1}").ToString()
        Dim strTime As String = String.Format(strFormat, iMinutes, iSeconds)

        statusTimerLabel.AutoSize = True
        statusTimerLabel.Text = strTime
    End Sub

    Private ReadOnly Property PollInterval() As Integer
        Get
            If m_nCmdlnPollingInterval > 0 Then
                Return m_nCmdlnPollingInterval
            Else
                Return My.Settings.PollingInterval
            End If
        End Get
    End Property

    Public Sub ProcessBatches()
        ' Does nothing if a run is already active or a quit was requested.
        If Not ((bStarted) Or m_bQuit) Then
            Me.statusTimerLabel.AutoSize = False
            Me.statusTimerLabel.Text = String.Empty
            ' Repeats until the importer reports no further batch or the low-memory path returns
            ' False.
            While StartNextBatch() = True
            End While
        End If
    End Sub

    Private Function StartNextBatch() As Boolean
        Dim checker As New LowMemoryChecker()
        ' On low memory the timer is disposed so no more ticks arrive, a replacement process is
        ' spawned, and RequestCancel closes this window; returning False ends the ProcessBatches
        ' loop.
        If checker.LowMemoryCheck(Nothing) Then
            Me.m_bRespawning = True
            m_oTimer.Dispose()
            checker.SpawnRestartProcess()
            RequestCancel()
            StopRun()
            Return False
        End If
        StartRun()
        ' Finally guarantees StopRun even if the import throws, otherwise bStarted would stay True
        ' and block all later ticks and any close.
        Try
            Return (m_oImp.StartNextBatch())
        Finally
            StopRun()
        End Try
    End Function

    Public Sub RequestCancel()
        m_bQuit = True
        If (Not (m_oImp Is Nothing)) Then
            m_oImp.Cancel()
        End If
        ' Shutdown marshals Close back to the UI thread from a pool thread, so the close happens
        ' after the current handler returns rather than inside it.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Shutdown)
    End Sub

    Private Sub Shutdown(ByVal state As Object)
        Me.Invoke(New Action(AddressOf Me.Close))
    End Sub

    Private Sub StartRun()
        m_lTimerCount = 0
        bStarted = True
        mnuOpenNextBatch.Enabled = False
        ApplicationState.Instance.Status = My.Resources.ProcessingBatch
    End Sub

    Private Sub StopRun()
        bStarted = False
        mnuOpenNextBatch.Enabled = True
        ApplicationState.Instance.Status = My.Resources.Stopped
    End Sub

    Private Sub DisposeLimitedResources()
        Dim disposer As ILimitedResourceDisposer = New LimitedResourceDisposerClass()
        disposer.Dispose()
    End Sub

    Private Sub FinalCleanup()
        ' The low-memory path may already have disposed the timer, and a second Dispose is
        ' allowed.
        m_oTimer.Dispose()
        DisposeLimitedResources()
        Utilities.CleanupSecurityBoost()
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        StartTimer()
    End Sub

    Friend WriteOnly Property CmdlnPollingInterval() As Integer
        Set(ByVal value As Integer)
            m_nCmdlnPollingInterval = value
        End Set
    End Property

    Private Sub mnuAutoScroll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAutoScroll.CheckedChanged
        ApplicationState.Instance.AutoScrollLog = mnuAutoScroll.Checked
    End Sub

    Protected Overrides Sub WndProc(ByRef recWinMessage As System.Windows.Forms.Message)
        If recWinMessage.Msg.Equals(WM_THEME_CHANGED) Then
            ' LParam carries the new theme ID sent with the broadcast.
            ChangeTheme(CInt(recWinMessage.LParam))
        End If
        ' The base call always runs, so the theme message and all others still get default
        ' handling.
        MyBase.WndProc(recWinMessage)
    End Sub
End Class
