Imports System.Threading
Imports Galtarix.AscentCapture.BatchNotification
Imports Galtarix.LimitedResources
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Error
Imports Galtarix.RENLETEC.Forms
Imports Galtarix.UnattendedModules

''' <summary>
''' The PDF Generator module's control, in the shape of the unattended modules' (032's frmAscent):
''' Connect logs in and connects the session as the module; then a batch notifier (signals, or the
''' command line's -poll:N seconds) and Open Next Batch make PDF files of the waiting batches until
''' none is left. The batch, its progress and the log show; on low memory the module restarts.
''' </summary>
Public Class frmAscent
    Inherits UserControl

    ''' <summary>
    ''' Raised when the window holding the control should close; it can come from a thread-pool
    ''' thread (Shutdown) as well as the window's own.
    ''' </summary>
    Public Event Close()

    Private m_oImp As CImp
    Private m_oUserLogin As UserLogin
    Private m_oSession As AscentSession
    ''' <summary>
    ''' True only while CImp.StartNextBatch runs: it keeps a second pass from starting and makes
    ''' OnClosing hold the window's close.
    ''' </summary>
    Private bStarted As Boolean
    ''' <summary>
    ''' Set once by RequestCancel and never cleared; after it no pass starts and the running pass
    ''' stops at its next check.
    ''' </summary>
    Private m_bCloseRequested As Boolean
    ''' <summary>
    ''' WithEvents, so the notifier's BatchAvailableEventHandler event starts a pass; set to Nothing
    ''' on cancel, which also makes Open Next Batch do nothing.
    ''' </summary>
    Private WithEvents m_oBatchNotifier As BatchNotifier

    Private ReadOnly mainMenu As New MenuStrip
    Private WithEvents mnuOpenNextBatch As New ToolStripMenuItem("&Open Next Batch")
    Private WithEvents mnuExit As New ToolStripMenuItem("E&xit")
    Private WithEvents mnuAutoScroll As New ToolStripMenuItem("&Auto Scroll") With {.CheckOnClick = True}
    Private WithEvents mnuLogging As New ToolStripMenuItem("Log to &File") With {.CheckOnClick = True}
    Private WithEvents mnuContents As New ToolStripMenuItem("&Contents")
    Private WithEvents mnuAbout As New ToolStripMenuItem("&About {ProductName} PDF Generator...")
    Private ReadOnly txtBatchName As New TextBox With {.ReadOnly = True, .BorderStyle = BorderStyle.None, .Anchor = AnchorStyles.Left Or AnchorStyles.Right}
    Private ReadOnly txtBatchClass As New TextBox With {.ReadOnly = True, .BorderStyle = BorderStyle.None, .Anchor = AnchorStyles.Left Or AnchorStyles.Right}
    Private ReadOnly lblProgress As New Label With {.AutoSize = True}
    Private ReadOnly pageProgressBar As New ProgressBar
    Private ReadOnly listLog As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True}
    Private ReadOnly statusLabel As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}

    Public Sub New()
        AscentInfo.SetThreadUILanguage(Thread.CurrentThread)
        MinimumSize = New Size(480, 400)
        mainMenu.Items.AddRange(New ToolStripItem() {
            New ToolStripMenuItem("&File", Nothing, mnuOpenNextBatch, New ToolStripSeparator(), mnuExit),
            New ToolStripMenuItem("&Options", Nothing, New ToolStripMenuItem("&Log", Nothing, mnuAutoScroll, mnuLogging)),
            New ToolStripMenuItem("&Help", Nothing, mnuContents, New ToolStripSeparator(), mnuAbout)})
        ' Product tokens in the menu captions, such as {ProductName} in the About item, are
        ' replaced here.
        DorvolinFormResourceManager.ReplaceProductTokens(mainMenu)

        Dim tlpBatch As New TableLayoutPanel With {.ColumnCount = 2, .RowCount = 2, .Dock = DockStyle.Fill}
        tlpBatch.Controls.Add(New Label With {.Text = "Batch name:", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        tlpBatch.Controls.Add(txtBatchName, 1, 0)
        tlpBatch.Controls.Add(New Label With {.Text = "Batch class:", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 1)
        tlpBatch.Controls.Add(txtBatchClass, 1, 1)
        Dim fmeBatchInfo As New GroupBox With {.Text = "Batch", .Location = New Point(8, 30), .Size = New Size(464, 72), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        fmeBatchInfo.Controls.Add(tlpBatch)
        Dim fmeBatchProgress As New GroupBox With {.Text = "Progress", .Location = New Point(8, 108), .Size = New Size(464, 72), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        lblProgress.Location = New Point(8, 20)
        pageProgressBar.SetBounds(8, 44, 448, 18)
        pageProgressBar.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        fmeBatchProgress.Controls.AddRange(New Control() {lblProgress, pageProgressBar})
        Dim fmeEventLog As New GroupBox With {.Text = "Log", .Location = New Point(8, 186), .Size = New Size(464, 184), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        fmeEventLog.Controls.Add(listLog)
        Dim statusStrip As New StatusStrip
        statusStrip.Items.Add(statusLabel)
        Size = MinimumSize
        Controls.AddRange(New Control() {statusStrip, fmeEventLog, fmeBatchProgress, fmeBatchInfo, mainMenu})

        ' The log list is handed to the shared state, from which the log's entries reach it.
        ApplicationState.Instance.LogListBox = listLog
        mnuAutoScroll.Checked = ApplicationState.Instance.AutoScrollLog
        mnuLogging.Checked = ApplicationState.Instance.LogToFile
        ' Removed again in Dispose, so that the shared state does not call into a disposed
        ' control.
        AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStatusChanged
    End Sub

    ''' <summary>
    ''' Shows the display state as it changes (simple bindings do not refresh under Mono) and lets
    ''' the window handle its messages while a batch runs on its thread.
    ''' </summary>
    Private Sub OnStatusChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Changes raised off the UI thread are skipped so that no control is touched from another
        ' thread; each call rewrites every control from the state, so the next change on the UI
        ' thread shows them all.
        If InvokeRequired Then
            Return
        End If
        With ApplicationState.Instance
            txtBatchName.Text = .BatchName
            txtBatchClass.Text = .BatchClass
            statusLabel.Text = .Status
            ' E.g. DocumentCount 3 and DocumentTotal 10 show "Document 3 of 10"; after ResetBatch
            ' the total is 0 and the text is empty.
            lblProgress.Text = If(.DocumentTotal > 0, String.Format("Document {0} of {1}", .DocumentCount, .DocumentTotal), String.Empty)
            ' Maximum stays at least 1 when PageTotal is 0, and Value is clamped to it, e.g.
            ' PageCount 12 with PageTotal 10 shows 10, since a ProgressBar throws for a Value
            ' above its Maximum.
            pageProgressBar.Maximum = Math.Max(.PageTotal, 1)
            pageProgressBar.Value = Math.Min(.PageCount, pageProgressBar.Maximum)
        End With
        If AppStateHolder.AllowDoEvents Then
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>Logs in and connects the session as the module, then starts the batch notifier.</summary>
    Friend Sub Connect()
        ' Order matters: the session is created and logged in, CImp gets it and it is connected;
        ' only then does the notifier start, so no notification finds CImp without its session.
        m_oImp = New CImp
        m_oUserLogin = New UserLogin
        m_oSession = New AscentSession With {.ApplicationName = ApplicationState.Instance.ApplicationName}
        m_oSession.CreateLogin()
        m_oSession.ProcessID = m_oImp.Pid

        AppStateHolder.CloseSplashScreen()
        ' The third argument is True when not running as a service; the last is True only when
        ' there is no login ID and the process is interactive.
        m_oUserLogin.Login(m_oImp.Pid, m_oSession, Not ApplicationState.Instance.Service, False, Not m_oUserLogin.HasLoginID And Environment.UserInteractive)
        m_oImp.Create(m_oSession)
        m_oSession.Connect()

        m_oBatchNotifier = New BatchNotifier()
        m_oBatchNotifier.EnableBatchNotificationEvents(m_oImp.Pid, Utilities.ExtractWaitInterval())
    End Sub

    ''' <summary>One pass at once, so that the batches already waiting are taken.</summary>
    Public Sub Start()
        ' Called once the window is shown; it takes the same path as a notification, so its guard
        ' applies.
        m_oBatchNotifier_BatchAvailableEventHandler()
    End Sub

    Private Sub m_oBatchNotifier_BatchAvailableEventHandler() Handles m_oBatchNotifier.BatchAvailableEventHandler
        ' No pass while one runs or after a cancel. As a service the pass runs on the notifier's
        ' thread; otherwise Invoke runs it on the UI thread and blocks the caller until it ends,
        ' and before the window has a handle the notification is dropped.
        If Not bStarted AndAlso Not m_bCloseRequested Then
            If ApplicationState.Instance.Service Then
                ProcessBatches()
            ElseIf IsHandleCreated Then
                Invoke(New Action(AddressOf ProcessBatches))
            End If
        End If
    End Sub

    Public Sub ProcessBatches()
        ' Loops until StartNextBatch returns False; if a close was asked for meanwhile, Close is
        ' raised now that the pass has stopped.
        While StartNextBatch()
        End While
        If m_bCloseRequested Then
            RaiseEvent Close()
        End If
    End Sub

    ''' <summary>False ends the pass: a close was asked for, memory is low (the module restarts), or no batch waits.</summary>
    Private Function StartNextBatch() As Boolean
        If m_bCloseRequested Then
            Return False
        End If
        Dim oLowMem As New LowMemoryChecker()
        ' A restarted process is spawned and this run cancelled, which also queues Shutdown and so
        ' closes the window.
        If oLowMem.LowMemoryCheck(m_oSession) Then
            oLowMem.SpawnRestartProcess()
            RequestCancel()
            Return False
        End If
        ' The Finally restores the flag, the menu item and the status even when CImp throws, so a
        ' failed batch does not block later passes.
        bStarted = True
        mnuOpenNextBatch.Enabled = False
        ApplicationState.Instance.Status = My.Resources.strProcessingBatch
        Try
            Return m_oImp.StartNextBatch()
        Finally
            bStarted = False
            mnuOpenNextBatch.Enabled = True
            ApplicationState.Instance.Status = My.Resources.strStopped
        End Try
    End Function

    ''' <summary>Cancels the run once; the notifier is stopped on another thread, as it waits for its last notification.</summary>
    Public Sub RequestCancel()
        ' Service stop, window close and low memory can each call this; only the first call acts.
        If Not m_bCloseRequested Then
            m_bCloseRequested = True
            If m_oImp IsNot Nothing Then
                m_oImp.Cancel()
            End If
            ' The notifier is passed to the pool thread and the field cleared at once, so Open
            ' Next Batch and further notifications find no notifier.
            ThreadPool.QueueUserWorkItem(AddressOf Shutdown, m_oBatchNotifier)
            m_oBatchNotifier = Nothing
        End If
    End Sub

    Private Sub Shutdown(ByVal state As Object)
        Dim oBatchNotifier As BatchNotifier = DirectCast(state, BatchNotifier)
        ' Nothing when Connect never made a notifier.
        If oBatchNotifier IsNot Nothing Then
            oBatchNotifier.DisableBatchNotificationEvents()
        End If
        RaiseEvent Close()
    End Sub

    ''' <summary>While a batch runs the close waits: the run is cancelled and closes the window when it has stopped.</summary>
    Public Function OnClosing() As Boolean
        ' During a pass the close is refused and the run cancelled; ProcessBatches raises Close
        ' once the loop ends. Otherwise the window may close at once.
        If bStarted Then
            RequestCancel()
            Return False
        End If
        Return True
    End Function

    Private Sub mnuOpenNextBatch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOpenNextBatch.Click
        ' Before Connect or after a cancel there is no notifier and the item does nothing.
        If m_oBatchNotifier IsNot Nothing Then
            m_oBatchNotifier_BatchAvailableEventHandler()
        End If
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExit.Click
        ' The window still calls OnClosing before it closes, so a running pass holds the close.
        RaiseEvent Close()
    End Sub

    Private Sub mnuAutoScroll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAutoScroll.CheckedChanged
        ApplicationState.Instance.AutoScrollLog = mnuAutoScroll.Checked
    End Sub

    Private Sub mnuLogging_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuLogging.CheckedChanged
        ApplicationState.Instance.LogToFile = mnuLogging.Checked
    End Sub

    Private Sub mnuContents_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuContents.Click
        Utilities.ShowHelp(0)
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAbout.Click
        Using oAbout As New Galtarix.AscentCapture.UserInterface.AboutBoxForm(0)
            oAbout.ShowDialog(Me)
        End Using
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The IsDisposed check keeps a second Dispose from repeating the cleanup.
        If disposing AndAlso Not IsDisposed Then
            RemoveHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStatusChanged
            Dim oDisposer As LimitedResourceDisposer = New LimitedResourceDisposer()
            oDisposer.Dispose()
            Utilities.CleanupSecurityBoost()
            If m_oSession IsNot Nothing Then
                m_oSession.Dispose()
            End If
            If m_oUserLogin IsNot Nothing Then
                m_oUserLogin.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
