' Runs a forms-processing pass over batches and mirrors its progress into shared display state.
' Create keeps the session and builds a FormsProcessor whose events reach the Handles methods
' below through WithEvents. StartBatch and StartNextBatch call the processor, and while that call
' is in progress each event handler updates ApplicationState (names, counts, status) and
' ConfidenceState (percent scores), writes a log entry, and passes any cancel request back through
' CheckEvents. After a run, StopRun clears the batch and confidence state. Dispose releases the
' COM references.
Imports System.Runtime.InteropServices
Imports Galtarix.Ascent
Imports Galtarix.AscForm
Imports Galtarix.UnattendedModules


Class CImp

	Implements IDisposable
	''' <summary>
	''' Both HRESULTs are compared with COMException.ErrorCode to tell an ending run from a real
	''' failure: StartNextBatch accepts either code, StartBatch accepts only E_ABORT.
	''' </summary>
	Private E_ABORT As Integer = -2147467260  'From WinError.h
	Private E_FAIL As Integer = -2147467259  'From WinError.h
	

	Private aSession As Session
	''' <summary>
	''' Set by Cancel and read by CheckEvents and StartNextBatch; nothing in this class sets it back
	''' to False.
	''' </summary>
	Private bCancel As Boolean = False
	''' <summary>
	''' Page count of the most recently created document, held back until the next document or the
	''' batch close adds it to PageCount, so PageCount counts only finished documents.
	''' </summary>
	Private lLastDocPageCount As Integer

    ''' <summary>
    ''' WithEvents lets the Handles clauses bind the handlers below, and the assignment in Create
    ''' connects them to that instance.
    ''' </summary>
    Private WithEvents formsProcessor As FormsProcessor

	Private disposedValue As Boolean = False        ' To detect redundant calls

	

	
	
    Public ReadOnly Property Pid() As Short
        Get
            Return 3
        End Get
    End Property
	
    ''' <summary>
    ''' Must run before either Start method, since both use aSession and formsProcessor.
    ''' </summary>
    Public Sub Create(ByVal oSession As AscentSession)
		aSession = oSession.Session
		
		formsProcessor = New FormsProcessor
	End Sub
	
    Public Sub Cancel()
		' Only raises a flag; the request takes effect when the next event handler sets suspend
		' through CheckEvents.
		bCancel = True
	End Sub
	
    Public Function StartNextBatch() As Boolean
		Dim bRet As Boolean = False
		Try
			' Events raised during this call reach the handlers below.
			formsProcessor.ProcessNextBatch(aSession)
			' A normal return yields True unless a cancel was requested; the accepted COM error
			' paths leave bRet False.
			bRet = Not bCancel
		Catch e As System.Runtime.InteropServices.COMException
			If e.ErrorCode = E_FAIL OrElse e.ErrorCode = E_ABORT Then
				'occurs when processing is successfully finished
			Else
				Throw
			End If
		End Try
		
		' Runs after a normal return or an accepted COM error; a rethrown exception skips it.
		StopRun()
		
		Return bRet
	End Function
	
    Public Function StartBatch(ByRef lBatch As Integer) As Boolean
		Try
			' Assigning to the function name sets the return value; lBatch is passed ByRef
			' straight to the processor.
			StartBatch = formsProcessor.ProcessBatch(aSession, lBatch)
		Catch e As System.Runtime.InteropServices.COMException
			If e.ErrorCode = E_ABORT Then
				' An abort is reported as success here, while any other COM error propagates.
				StartBatch = True
			Else
				Throw
			End If
		Finally
			' Finally resets the state on every path, including a rethrown exception.
			StopRun()
		End Try
		
	End Function

	Private Sub StopRun()
		ResetBatch()
	End Sub
	
	
	Private Sub ResetBatch()
		' Clears every batch-level display value to empty or zero; also called when each batch
		' opens, so values from the previous batch do not carry over.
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
		' Zero here makes the first AfterDocumentCreated of a batch add nothing to PageCount.
		lLastDocPageCount = 0
		ResetDocument()
	End Sub
	
	
	''' <summary>
	''' Reached only through ResetBatch, so the confidence values keep their last scores from
	''' document to document within a batch and are zeroed per batch and at the end of a run.
	''' </summary>
	Private Sub ResetDocument()
		With ConfidenceState.Instance
			.DocumentSeparation = 0
			.DocumentSeparationMax = 0
			.FormIdentification = 0
			.FormIdentificationMax = 0
			.PageRegistration = 0
			.PageRegistrationMax = 0
			.Indexing = 0
			.IndexingMax = 0
		End With
	End Sub
	
    ''' <summary>
    ''' Never sets suspend to False, so a True value already in the argument survives. DoEvents
    ''' pumps pending window messages during the blocking processor call, letting queued UI input
    ''' run, including anything that calls Cancel.
    ''' </summary>
    Private Sub CheckEvents(ByRef suspend As Boolean)
		If bCancel Then
			' cancel request
			suspend = True
		End If
		If AppStateHolder.AllowDoEvents Then
			System.Windows.Forms.Application.DoEvents()
		End If
	End Sub
	
	Private Sub formsProcessor_AfterBatchOpened(ByVal batch As Batch, ByRef suspend As Boolean) Handles formsProcessor.AfterBatchOpened
		Dim looseCnt As Integer
		
		' Resetting first keeps counts and names from a previous batch out of this one.
		ResetBatch()
        With ApplicationState.Instance
            .BatchName = batch.Name
            .BatchClass = batch.BatchClass.Name
        End With
		looseCnt = batch.LoosePageCount
        ' Loose pages plus pages already in documents: for example, 5 loose and 20 in documents
        ' gives a PageTotal of 25.
        ApplicationState.Instance.PageTotal = batch.LoosePageCount + batch.TotalDocumentPageCount
		' DocumentTotal is set only when the batch has no loose pages; otherwise it stays at the 0
		' written by ResetBatch.
		If batch.LoosePageCount = 0 Then
			ApplicationState.Instance.DocumentTotal = batch.DocumentCount
		End If
		
		CheckEvents(suspend)
		' Attaches the batch to the log listeners before the opened-batch entry is written, so
		' that entry goes to listeners already holding this batch.
		SetBatch(batch)
		
		My.Application.Log.WriteEntry(String.Format("{0}, {1} ""{2}"", {3} ""{4}""", My.Resources.strBatchOpened, My.Resources.strBatchName, ApplicationState.Instance.BatchName, My.Resources.strClass, ApplicationState.Instance.BatchClass))
		ApplicationState.Instance.Status = My.Resources.strStatSearching
	End Sub
	
	Private Sub SetBatch(ByVal batch As Batch)
		' Every ListLogTraceListener on the application log gets the batch, and other listener
		' types are skipped. Passing Nothing detaches it.
		For Each tlist As System.Diagnostics.TraceListener In My.Application.Log.TraceSource.Listeners
			If TypeOf tlist Is ListLogTraceListener Then
				CType(tlist, ListLogTraceListener).Batch = batch
			End If
		Next
	End Sub
	
	Private Sub formsProcessor_AfterDocumentCreated(ByVal document As KCDocument, ByVal confidence As Integer, ByVal difference As Integer, ByVal completed As Boolean, ByRef suspend As Boolean) Handles formsprocessor.AfterDocumentCreated
		' PageCount lags one document behind. For documents of 3, 2 and 4 pages, the three
		' creations add 0, 3 and 2, and BeforeBatchClosed adds the last 4, giving 9.
		ApplicationState.Instance.DocumentCount += 1
		ApplicationState.Instance.PageCount += lLastDocPageCount 'total number of completed pages
		lLastDocPageCount = document.PageCount
		
		If completed Then
			
			ApplicationState.Instance.Status = My.Resources.strStatSearching
		Else
			
			' A negative confidence skips the separation score and reports the document by its
			' identification state. A score of 0 or more is stored against a maximum of 100.
			If confidence < 0 Then
				Dim documentType As FormType
				Dim sClass As String
				Dim sFormType As String
				
				documentType = document.FormType
				' An already identified document records its class and form and goes straight to a
				' registration status chosen by RegisterAllPages; otherwise Status shows
				' identification.
				If document.Identified Then
					sFormType = document.FormType.Name
					sClass = document.FormType.DocumentClass.Name
					ApplicationState.Instance.FormType = document.FormType.Name
					ApplicationState.Instance.DocumentClass = document.DocumentClass.Name
					
					My.Application.Log.WriteEntry(String.Format("{0} #{1}, {2} ""{3}"", {4} ""{5}""", My.Resources.strDocumentOpened, document.Index, My.Resources.strClass, sClass, My.Resources.strForm, sFormType))
					If documentType.RegisterAllPages Then
                        ApplicationState.Instance.Status = My.Resources.strStatRegistrationAll
					Else
                        ApplicationState.Instance.Status = My.Resources.strStatRegistration
					End If
				Else
					My.Application.Log.WriteEntry(My.Resources.strDocumentOpened & " #" & CType(document.Index, String))
                    ApplicationState.Instance.Status = My.Resources.strStatIdentification
				End If
			Else
				ConfidenceState.Instance.DocumentSeparationMax = 100
                ConfidenceState.Instance.DocumentSeparation = confidence
                My.Application.Log.WriteEntry(String.Format("{0} #{1}, ( {2}% {3}, {4}% {5} )", My.Resources.strDocumentSeparated, document.Index, confidence, My.Resources.strConfidence, difference, My.Resources.strDifference))
                ApplicationState.Instance.Status = My.Resources.strStatIdentification
			End If
		End If
		
		CheckEvents(suspend)
	End Sub
	
	Private Sub formsProcessor_AfterDocumentEnhanced(ByVal document As KCDocument, ByRef suspend As Boolean) Handles formsprocessor.AfterDocumentEnhanced
        My.Application.Log.WriteEntry(My.Resources.strDocumentEnhanced)
        ApplicationState.Instance.Status = My.Resources.strStatSeparation
		CheckEvents(suspend)
	End Sub
	
	Private Sub formsProcessor_AfterDocumentIdentified(ByVal document As KCDocument, ByVal confidence As Integer, ByVal difference As Integer, ByRef suspend As Boolean) Handles formsprocessor.AfterDocumentIdentified
		' Each identified document overwrites the class, the form and the form-identification
		' score shown.
		ApplicationState.Instance.DocumentClass = document.DocumentClass.Name
		ApplicationState.Instance.FormType = document.FormType.Name
        ConfidenceState.Instance.FormIdentificationMax = 100
        ConfidenceState.Instance.FormIdentification = confidence
		
		My.Application.Log.WriteEntry(String.Format("{0}, {1} ""{2}"", {3} ""{4}"" ( {5}% {6}, {7}% {8} )", My.Resources.strDocumentIdentified, My.Resources.strClass, ApplicationState.Instance.DocumentClass, My.Resources.strForm, ApplicationState.Instance.FormType, confidence, My.Resources.strConfidence, difference, My.Resources.strDifference))
		
		If document.FormType.RegisterAllPages Then
			ApplicationState.Instance.Status = My.Resources.strStatRegistrationAll
		Else
			ApplicationState.Instance.Status = My.Resources.strStatRegistration
		End If
        CheckEvents(suspend)
	End Sub
	
	
	Private Sub formsProcessor_AfterDocumentIndexed(ByVal document As KCDocument, ByVal confidence As Integer, ByRef suspend As Boolean) Handles formsprocessor.AfterDocumentIndexed
		' A negative confidence leaves the indexing score and the log untouched but still advances
		' Status.
		If confidence >= 0 Then
            ConfidenceState.Instance.IndexingMax = 100
            ConfidenceState.Instance.Indexing = confidence
			My.Application.Log.WriteEntry(String.Format("{0} ( {1}% {2} {3} )", My.Resources.strDocumentIndexed, confidence, My.Resources.strAverage, My.Resources.strConfidence))
		End If
        ApplicationState.Instance.Status = My.Resources.strStatImgProc
		CheckEvents(suspend)
	End Sub
	
	Private Sub formsProcessor_AfterDocumentRegistered(ByVal document As KCDocument, ByVal confidence As Integer, ByRef suspend As Boolean) Handles formsprocessor.AfterDocumentRegistered
		' As with indexing, a negative confidence skips the score and log entry, and only Status
		' changes.
		If confidence >= 0 Then
            ConfidenceState.Instance.PageRegistrationMax = 100
            ConfidenceState.Instance.PageRegistration = confidence
			
			Dim registered As String = My.Resources.strDocumentRegistered
			' RegisterAllPages picks the log wording, matching the status text chosen when the
			' document was identified.
			If document.FormType.RegisterAllPages Then registered = My.Resources.strDocumentRegisteredAll
			
			My.Application.Log.WriteEntry(String.Format("{0} ( {1}% {2} {3} )", registered, confidence, My.Resources.strAverage, My.Resources.strConfidence))
		End If
        ApplicationState.Instance.Status = My.Resources.strStatIndexing
		CheckEvents(suspend)
	End Sub
	
	Private Sub formsProcessor_Error(ByVal message As String, ByRef suspend As Boolean) Handles formsprocessor.FormsProcessorError
		' Processor errors are logged and not thrown; Status returns to the searching text and the
		' run continues unless suspend is set.
		My.Application.Log.WriteEntry(My.Resources.strGeneralError & message)
        ApplicationState.Instance.Status = My.Resources.strStatSearching
		CheckEvents(suspend)
	End Sub
	
	
	Private Sub formsProcessor_BeforeBatchClosed(ByVal batch As Batch, ByRef suspend As Boolean) Handles formsprocessor.BeforeBatchClosed
        ' Adds the held-back page count of the batch's last document, completing the PageCount
        ' tally.
        ApplicationState.Instance.PageCount += lLastDocPageCount
		
		ApplicationState.Instance.Status = String.Empty
		
		My.Application.Log.WriteEntry(My.Resources.strBatchClosed)
		
		' Detaches the batch only after the closing entry is written, so that entry still reaches
		' listeners holding it.
		SetBatch(Nothing)
		CheckEvents(suspend)
	End Sub

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' The flag makes repeated Dispose calls do nothing.
		If Not Me.disposedValue Then
			If disposing Then
				' FinalReleaseComObject drops the runtime callable wrapper's count to zero, so any
				' other .NET reference to the same COM object is unusable afterwards; objects that
				' are not COM objects are left to the garbage collector.
				If Not formsProcessor Is Nothing Then
					' release event sink
					If Marshal.IsComObject(formsProcessor) Then Marshal.FinalReleaseComObject(formsProcessor)
				End If
				
				If Not aSession Is Nothing Then
					If Marshal.IsComObject(aSession) Then Marshal.FinalReleaseComObject(aSession)
				End If
			End If
		End If
		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "
	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region
	
End Class
