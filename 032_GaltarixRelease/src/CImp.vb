Imports Galtarix.Ascent
Imports Galtarix.UnattendedModules

''' <summary>
''' Drives the export over one session: each batch that waits for the module is opened, each of its
''' documents is handed to the release scripts of its class, and the batch is closed. The display
''' state and the log follow the batch; a document whose release fails is logged and the export goes
''' on. Each document checks for a cancel, which leaves the batch waiting.
''' </summary>
Friend Class CImp
    Implements IDisposable

    Private m_oSession As Session
    Private m_bCancel As Boolean

    ''' <summary>The Export module's process ID, by which the capture system hands it batches.</summary>
    Public ReadOnly Property Pid() As Short
        Get
            Return 7
        End Get
    End Property

    Public Sub Create(ByVal oSession As AscentSession)
        m_oSession = oSession.Session
    End Sub

    Public Sub Cancel()
        m_bCancel = True
    End Sub

    ''' <summary>True when a batch was exported without a cancel, so that the caller looks for the next.</summary>
    Public Function StartNextBatch() As Boolean
        Dim oBatch As Batch = m_oSession.OpenNextBatch()
        If oBatch Is Nothing Then
            Return False
        End If
        Return ReleaseBatch(oBatch)
    End Function

    ''' <summary>Exports the batch of a one-batch run; True: the run is done.</summary>
    Public Function StartBatch(ByRef lBatch As Integer) As Boolean
        ReleaseBatch(m_oSession.OpenBatch(lBatch))
        Return True
    End Function

    Private Function ReleaseBatch(ByVal oBatch As Batch) As Boolean
        Try
            With ApplicationState.Instance
                .BatchName = oBatch.Name
                .BatchClass = oBatch.BatchClass.Name
                .DocumentTotal = oBatch.DocumentCount
                .PageTotal = oBatch.TotalDocumentPageCount
            End With
            SetBatch(oBatch)
            My.Application.Log.WriteEntry(String.Format("{0}, {1} ""{2}"", {3} ""{4}""", My.Resources.strBatchOpened, My.Resources.strBatchName, oBatch.Name, My.Resources.strClass, oBatch.BatchClass.Name))

            Dim nPages As Integer = 0
            For Each oDocument As KCDocument In oBatch.Documents
                If CheckEvents() Then
                    Return False
                End If
                With ApplicationState.Instance
                    .DocumentCount = oDocument.Index
                    .FormType = oDocument.FormType.Name
                    .DocumentClass = If(oDocument.Identified, oDocument.DocumentClass.Name, String.Empty)
                End With
                Try
                    oDocument.Release()
                    My.Application.Log.WriteEntry(String.Format("{0} #{1}", My.Resources.strDocumentReleased, oDocument.Index))
                Catch ex As Exception
                    My.Application.Log.WriteEntry(My.Resources.strGeneralError & ex.Message, TraceEventType.Error)
                End Try
                nPages += oDocument.PageCount
                ApplicationState.Instance.PageCount = nPages
            Next

            oBatch.Close()
            My.Application.Log.WriteEntry(My.Resources.strBatchClosed)
            Return Not CheckEvents()
        Finally
            SetBatch(Nothing)
            ResetBatch()
        End Try
    End Function

    ''' <summary>Ties the log list's listener to the open batch (its log file); Nothing detaches it.</summary>
    Private Sub SetBatch(ByVal oBatch As Batch)
        For Each oListener As ListLogTraceListener In My.Application.Log.TraceSource.Listeners.OfType(Of ListLogTraceListener)()
            oListener.Batch = oBatch
        Next
    End Sub

    Private Sub ResetBatch()
        With ApplicationState.Instance
            .BatchClass = String.Empty
            .BatchName = String.Empty
            .DocumentClass = String.Empty
            .FormType = String.Empty
            .PageCount = 0
            .PageTotal = 0
            .DocumentCount = 0
            .DocumentTotal = 0
        End With
    End Sub

    ''' <summary>Lets the window handle its messages (a cancel among them); True when cancelled.</summary>
    Private Function CheckEvents() As Boolean
        If AppStateHolder.AllowDoEvents Then
            Application.DoEvents()
        End If
        Return m_bCancel
    End Function

    ''' <summary>Holds nothing to give back: the session is the control's, which disposes it.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
