Imports System.Runtime.InteropServices
Imports Galtarix.DBLite

''' <summary>
''' The sample's link to the capture runtime (Galtarix.DBLite): logs the module in, opens the next,
''' a selected or a given batch and writes its export files, opens documents by range (in by-document
''' mode), and closes documents and the batch with the changes of the import files. The exchange
''' files are named by the Xml...File properties; a setup file name left empty means no setup file.
''' </summary>
Friend Class clsBatchManager
    ''' <summary>More batches wait for the module than before.</summary>
    Public Event BatchAvailable()

    Private WithEvents m_oSession As RuntimeSession
    Private m_oBatch As RuntimeBatch
    Private m_bByDocument As Boolean
    Private m_bDocumentOpen As Boolean

    Public Property XmlRuntimeExportFile As String = ""
    Public Property XmlRuntimeImportFile As String = ""
    Public Property XmlDocumentExportFile As String = ""
    Public Property XmlDocumentImportFile As String = ""
    Public Property XmlSetupExportFile As String = ""
    Public Property XmlSetupImportFile As String = ""

    Public Sub LoginToRuntimeSession(ByVal strAppName As String)
        m_oSession = New RuntimeSession()
        m_oSession.Login(strAppName)
    End Sub

    Private Sub m_oSession_BatchAvailable() Handles m_oSession.BatchAvailable
        RaiseEvent BatchAvailable()
    End Sub

    ''' <summary>The open batch; Nothing while none is open.</summary>
    Public ReadOnly Property ActiveBatch() As RuntimeBatch
        Get
            Return m_oBatch
        End Get
    End Property

    Public ReadOnly Property AvailableBatchCount() As Integer
        Get
            Return m_oSession.AvailableBatchCount
        End Get
    End Property

    ''' <summary>A custom storage string of any batch, open or not.</summary>
    Default Public ReadOnly Property CustomStorageString(ByVal lBatchId As Integer, ByVal strName As String) As String
        Get
            Return m_oSession.GetBatch(lBatchId).CustomStorageString(strName)
        End Get
    End Property

    ''' <summary>Opens the waiting batch of the lowest ID; False when none waits.</summary>
    Public Function BatchOpenNext(ByVal eProcessState As Integer, Optional ByVal bExportXml As Boolean = True) As Boolean
        Return Activate(m_oSession.OpenNextBatch(), eProcessState, bExportXml)
    End Function

    ''' <summary>Opens the batch picked from the runtime's list; False when the list is cancelled.</summary>
    Public Function BatchSelect(ByVal eProcessState As Integer, Optional ByVal bExportXml As Boolean = True) As Boolean
        Return Activate(m_oSession.SelectBatch(), eProcessState, bExportXml)
    End Function

    ''' <summary>Opens that batch; False when it does not wait for the module.</summary>
    Public Function BatchOpen(ByVal lBatchId As Integer, ByVal eProcessState As Integer, Optional ByVal bExportXml As Boolean = True) As Boolean
        Return Activate(m_oSession.OpenBatch(lBatchId), eProcessState, bExportXml)
    End Function

    ''' <summary>
    ''' Makes the batch the open one (eProcessState nonzero: by document) and writes its export
    ''' files. The import files, which belong to the batch before, are deleted.
    ''' </summary>
    Private Function Activate(ByVal oBatch As RuntimeBatch, ByVal eProcessState As Integer, ByVal bExportXml As Boolean) As Boolean
        If oBatch Is Nothing Then Return False
        DeleteFiles(XmlRuntimeImportFile, XmlDocumentImportFile, XmlSetupImportFile)
        If bExportXml Then oBatch.ExportXml(XmlRuntimeExportFile, XmlSetupExportFile)
        m_oBatch = oBatch
        m_bByDocument = (eProcessState <> 0)
        m_bDocumentOpen = False
        Return True
    End Function

    ''' <summary>
    ''' Closes the open batch in eState (2 Ready, 8 Suspended, 32 Error, with the error's number and
    ''' text); with bImportXml the runtime import file (and the setup import file, when named) is
    ''' applied first, and then deleted, as its changes are in. A failure leaves the batch open.
    ''' </summary>
    Public Sub BatchClose(ByVal eState As Integer, ByVal lErrorNum As Integer, ByVal strErrorText As String, ByVal bImportXml As Boolean)
        If bImportXml Then m_oBatch.ImportXml(XmlRuntimeImportFile, XmlSetupImportFile)
        m_oBatch.Close(eState, lErrorNum, strErrorText)
        If bImportXml Then DeleteFiles(XmlRuntimeImportFile, XmlSetupImportFile)
        m_oBatch = Nothing
        m_bDocumentOpen = False
    End Sub

    Public ReadOnly Property DocumentCount() As Integer
        Get
            Return m_oBatch.DocumentCount
        End Get
    End Property

    Public ReadOnly Property IsDocumentOpen() As Boolean
        Get
            Return m_bDocumentOpen
        End Get
    End Property

    ''' <summary>
    ''' Writes the documents export file with documents nStart to nEnd (from 1) of a batch opened by
    ''' document: a start of -1 means every document, an end of -1 the start document alone.
    ''' </summary>
    Public Sub DocumentOpen(ByVal nStart As Short, ByVal nEnd As Short)
        If Not m_bByDocument Then Throw New InvalidOperationException("Batch " & m_oBatch.BatchID & " is not opened by document.")
        DeleteFiles(XmlDocumentImportFile)
        If nStart = -1 Then
            m_oBatch.ExportDocuments(XmlDocumentExportFile, 1, m_oBatch.DocumentCount)
        Else
            m_oBatch.ExportDocuments(XmlDocumentExportFile, nStart, If(nEnd = -1, nStart, nEnd))
        End If
        m_bDocumentOpen = True
    End Sub

    ''' <summary>Applies the documents import file and deletes it; a failure leaves the documents open.</summary>
    Public Sub DocumentClose()
        m_oBatch.ImportXml(XmlDocumentImportFile, "")
        DeleteFiles(XmlDocumentImportFile)
        m_bDocumentOpen = False
    End Sub

    ''' <summary>Logs out of the runtime and lets go of its objects.</summary>
    Public Sub ReleaseComObjects()
        If m_oSession Is Nothing Then Return
        m_oSession.Logout()
        If Marshal.IsComObject(m_oSession) Then Marshal.ReleaseComObject(m_oSession)
        m_oSession = Nothing
        m_oBatch = Nothing
    End Sub

    Private Shared Sub DeleteFiles(ByVal ParamArray astrFiles As String())
        For Each strFile As String In astrFiles
            If strFile <> "" Then IO.File.Delete(strFile)
        Next
    End Sub
End Class
