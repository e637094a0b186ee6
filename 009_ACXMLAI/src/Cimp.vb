Imports Galtarix.UnattendedModules.ApplicationState
Imports Galtarix.UnattendedModules
Imports ACXMLAIS
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Error
Imports Galtarix.RENLETEC.ACLicClnt

''' <summary>
''' This object is the main driver for the import connector.
''' </summary>
''' <remarks></remarks>
Friend Class CImp
    Implements IDisposable

    Private m_oFm As frmAscent

    Private WithEvents m_oFileProcessor As clsXMLFileProcessor
    Private oLicConn As Galtarix.RENLETEC.ACLicClnt.LicClientConnection

    Private m_bCancel As Boolean

    ''' <summary>
    ''' The empty constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The processor is created here, so Dispose can call it without a null check. The licence
        ' connection exists only after Create.
        m_oFileProcessor = New clsXMLFileProcessor
        m_oFileProcessor.LicInstanceID = AscentInfo.InstanceID
    End Sub

    ''' <summary>
    ''' Preprocess the command line.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PreProcessCommandLine()
        m_oFileProcessor.PreProcessCommandLine()
    End Sub

    ''' <summary>
    ''' Initialize the File Processor.
    ''' </summary>
    ''' <param name="oForm">The Main Form.</param>
    ''' <remarks></remarks>
    Public Sub Create(ByRef oForm As frmAscent)
        m_oFm = oForm

        oLicConn = New Galtarix.RENLETEC.ACLicClnt.LicClientConnection
        ' The licence connection uses the same instance ID that the constructor gave the file
        ' processor. It is set before InitWithName.
        oLicConn.InstanceID = AscentInfo.InstanceID
        oLicConn.InitWithName(ApplicationState.Instance.ApplicationName)
        oLicConn.RequestFeatureLicense(21, 0)
    End Sub

    ''' <summary>
    ''' Called when the program is being terminated and we possibly have something running.
    ''' It just sets the cancel flag for processing.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Cancel()
        m_bCancel = True
    End Sub

    ''' <summary>
    ''' This is the processing loop.
    ''' </summary>
    ''' <returns>True/False - More batches to process.</returns>
    ''' <remarks></remarks>
    Public Function StartNextBatch() As Boolean
        Dim bRet As Boolean
        Try
            bRet = m_oFileProcessor.DoProcessFiles()

            CheckEvents()

            ' m_bCancel is never cleared in this class. After Cancel, every later call returns
            ' False even if batches remain.
            If m_bCancel Then
                bRet = False
            End If

        Finally
            'We must be sure to reset these variables.
            ResetBatch()
        End Try
        Return bRet
    End Function

    Private Sub ResetBatch()
        ApplicationState.Instance.BatchClass = String.Empty
        ApplicationState.Instance.BatchName = String.Empty
        ApplicationState.Instance.Status = String.Empty
        ApplicationState.Instance.PageCount = 0
        ApplicationState.Instance.PageTotal = 0
    End Sub

    ''' <summary>
    ''' Progress information
    ''' </summary>
    ''' <param name="lCurrent"></param>
    ''' <param name="lMax"></param>
    ''' <param name="bCancel"></param>
    ''' <remarks></remarks>
    Private Sub m_oFileProcessor_CachingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean) Handles m_oFileProcessor.CachingFile
        ApplicationState.Instance.Status = My.Resources.CachingFiles
        ' Here the counts are files, not pages. For example, lCurrent 3 and lMax 10 show 3 of 10
        ' cached.
        ApplicationState.Instance.PageTotal = lMax
        ApplicationState.Instance.PageCount = lCurrent

        'Check for an event.
        bCancel = CheckEvents()
    End Sub

    ''' <summary>
    ''' Display final message string.
    ''' </summary>
    ''' <param name="strMsg">Final Message string.</param>
    ''' <remarks></remarks>
    Private Sub m_oFileProcessor_DisplayFinalMessage(ByVal strMsg As String) Handles m_oFileProcessor.DisplayFinalMessage
        Utilities.DisplayMessage.Invoke(strMsg, MessageBoxIcon.None)
        If (ApplicationState.Instance.Service) Then
            ' Running as a service, the final message stops the service. Otherwise it closes the
            ' main form.
            My.MyApplication.StopCurrentService()
        Else
            m_oFm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Handle error/status messages from the file processor.
    ''' </summary>
    ''' <param name="strMsg">The message.</param>
    ''' <param name="bCancel">Cancel?</param>
    ''' <remarks></remarks>
    Private Sub m_oFileProcessor_DisplayMessage(ByVal strMsg As String, ByRef bCancel As Boolean) Handles m_oFileProcessor.DisplayMessage
        ' Messages are only logged, never shown, so an unattended run does not wait for a user.
        My.Application.Log.WriteEntry(strMsg)
        bCancel = CheckEvents()
    End Sub

    ''' <summary>
    ''' This event is fired when the file processor wants to start a new batch.
    ''' </summary>
    ''' <param name="strBatchName">The batch name.</param>
    ''' <param name="strBatchClassName">The batch class name.</param>
    ''' <param name="bCancel">Has the user asked for termination.</param>
    ''' <remarks></remarks>
    Private Sub m_oFileProcessor_ProcessingBatch(ByVal strBatchName As String, ByVal strBatchClassName As String, ByRef bCancel As Boolean) Handles m_oFileProcessor.ProcessingBatch
        ApplicationState.Instance.BatchClass = strBatchClassName
        ApplicationState.Instance.BatchName = strBatchName
        ApplicationState.Instance.Status = My.Resources.ProcessingBatch
        ' The counters are zeroed at each new batch so the last batch's progress does not carry
        ' over.
        ApplicationState.Instance.PageCount = 0
        ApplicationState.Instance.PageTotal = 0

        'Check for any events.
        bCancel = CheckEvents()
    End Sub

    ''' <summary>
    ''' This event is fired when the file processor adds a file to the batch.
    ''' </summary>
    ''' <param name="lCurrent">Number of files added.</param>
    ''' <param name="lMax">Total files to process.</param>
    ''' <param name="bCancel">Cancel?</param>
    ''' <remarks></remarks>
    Private Sub m_oFileProcessor_ProcessingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean) Handles m_oFileProcessor.ProcessingFile
        ' This uses the same status text as ProcessingBatch. The counts are files added so far out
        ' of the total.
        ApplicationState.Instance.Status = My.Resources.ProcessingBatch
        ApplicationState.Instance.PageTotal = lMax
        ApplicationState.Instance.PageCount = lCurrent
        bCancel = CheckEvents()
    End Sub

    Public Shared ReadOnly Property InstanceId() As Integer
        Get
            Return AscentInfo.InstanceID
        End Get
    End Property

    ''' <summary>
    ''' The service name, with the instance ID appended for a non-default instance.
    ''' </summary>
    ''' <returns>A String formatted accordingly.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ServiceName() As String
        Get
            ' For example, instance 0 gives the plain name, while instance 2 gives the name
            ' followed by ":2".
            If (InstanceId = 0) Then
                Return DorvolinResourceManager.ReplaceProductTokens(g_strApplicationName)
            Else
                Return String.Format("{0}:{1}", DorvolinResourceManager.ReplaceProductTokens(g_strApplicationName), InstanceId)
            End If
        End Get
    End Property

    ''' <summary>
    ''' CheckEvents provides a mechanism for VBA to give time to the main VB application.
    ''' The VB application in turn processes as appropriate the necessary mouse, keyboard,
    ''' and OLE messages and their callbacks.
    '''
    ''' It passes back the current stop status (true = stop).
    ''' </summary>
    ''' <returns>Cancel Status</returns>
    ''' <remarks></remarks>
    Private Function CheckEvents() As Boolean
        ' This pumps pending messages on the calling thread, so a Cancel request can run in the
        ' middle of processing. The flag is read after pumping, so that request is seen.
        Application.DoEvents()
        Return m_bCancel
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                m_oFileProcessor.Dispose()

                ' oLicConn is Nothing if Create was never called.
                If oLicConn IsNot Nothing Then
                    oLicConn.Dispose()
                End If
            End If
        End If
        ' This is set on every call, so a second Dispose does nothing.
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
#End Region

End Class
