''' <summary>
''' A semaphore that holds across processes: a lock on the first byte of its file, which the
''' system drops when the holder ends. Within a process the names held are kept too, since a
''' process does not conflict with its own file locks.
''' </summary>
Public Class KdoSemaphoreClass
    Implements IKdoSemaphore

    Private Shared ReadOnly sm_oHeld As New HashSet(Of String)
    Private ReadOnly m_strFile As String
    Private m_oStream As FileStream

    Friend Sub New(strFile As String)
        m_strFile = Path.GetFullPath(strFile)
    End Sub

    Public Sub Seize(bWait As Boolean, nRetries As Integer, nInterval As Integer) Implements IKdoSemaphore.Seize
        Dim nTry As Integer = 0
        While m_oStream Is Nothing AndAlso Not TryLock()
            nTry += 1
            If Not bWait OrElse nTry > nRetries Then Throw KdoError(ErrSemaphoreHeld, "The semaphore " & m_strFile & " is held by another user")
            Threading.Thread.Sleep(nInterval)
        End While
    End Sub

    Private Function TryLock() As Boolean
        SyncLock sm_oHeld
            If sm_oHeld.Contains(m_strFile) Then Return False
            Directory.CreateDirectory(Path.GetDirectoryName(m_strFile))
            Dim oStream As New FileStream(m_strFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite Or FileShare.Delete)
            Try
                oStream.Lock(0, 1)
            Catch ex As IOException
                oStream.Dispose()
                Return False
            End Try
            m_oStream = oStream
            sm_oHeld.Add(m_strFile)
            Return True
        End SyncLock
    End Function

    Public ReadOnly Property IsSeized As Boolean Implements IKdoSemaphore.IsSeized
        Get
            Return m_oStream IsNot Nothing
        End Get
    End Property

    Public Sub Relinquish() Implements IKdoSemaphore.Relinquish
        If m_oStream Is Nothing Then Return
        SyncLock sm_oHeld
            m_oStream.Unlock(0, 1)
            m_oStream.Dispose()
            m_oStream = Nothing
            sm_oHeld.Remove(m_strFile)
        End SyncLock
    End Sub
End Class
