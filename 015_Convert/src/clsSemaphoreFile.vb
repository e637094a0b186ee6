Imports System.IO
''' <summary>
''' Holds a semaphore file open for writing while seized. Relinquish or Dispose closes and deletes
''' it. There is no finalizer, so an undisposed seized instance leaves the file on disk.
''' </summary>
Friend Class clsSemaphoreFile
    Implements IDisposable

    Private Const THIS_FILE As String = "clsSemFile"

    '''/////////////////////////////////////////////////////////////////
    ' MemBers
    '''/////////////////////////////////////////////////////////////////
    Private m_strFile As String
    Private m_oStreamWriter As StreamWriter
    Private m_strOwner As String

#Region "Win32 API"
    Private Declare Unicode Function FormatMessage Lib "kernel32" (ByVal dwFlags As Integer, ByRef lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer
    Private Declare Function GetLastError Lib "kernel32" () As Integer
    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = 4096

    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
#End Region

#Region "Constructor"
    ' ------------------------------------------------------------------------------------------
    '
    ' Name:         clsSemFile
    '
    '
    ' Ueses:        Windows/System.IO.StreamWriter member
    '
    ' ------------------------------------------------------------------------------------------
    Sub New()
        m_strFile = String.Empty
    End Sub
#End Region

    Private Const MAX_MESSAGE_SIZE As Short = 1024

    ' ------------------------------------------------------------------------------------------
    ' Name:         File
    ' Args:         ByVal sNewFile As String) - Identifies the new file to manage
    ' Uses:         m_sSemaphoreFile, IsSiezed, Relinquish
    ' Comments:     SetProperty: Relinquishes current file if siezed and sets
    '                            m_sSemaphoreFile to the new file.
    '               GetProperty: Returns m_sSemaphoreFile
    ' ------------------------------------------------------------------------------------------
    Public Property File() As String
        Get
            File = m_strFile
        End Get
        Set(ByVal sNewFile As String)
            ' New file must be fully qualified
            If Not System.IO.Path.IsPathRooted(sNewFile) Then
                Throw New ArgumentException("Invalid path passed to clsSemFile.File", "Value")
            ElseIf m_strFile = sNewFile Then
                Exit Property
            End If
            If IsSiezed Then Relinquish()
            m_strFile = sNewFile
        End Set
    End Property

    Public Property Owner() As String
        Get
            Owner = m_strOwner
        End Get
        Set(ByVal sNewOwner As String)
            m_strOwner = sNewOwner
        End Set
    End Property


    ' ------------------------------------------------------------------------------------------
    ' Name:         IsSiezed
    ' Uses:         m_oStreamWriter
    ' Comments:     Determines if file has been siezed.
    ' ------------------------------------------------------------------------------------------
    Public Function IsSiezed() As Boolean

        ' Seized state is nothing more than whether the writer exists.
        IsSiezed = (m_oStreamWriter IsNot Nothing)
    End Function


    ' ------------------------------------------------------------------------------------------
    ' Name:         Relinquish
    ' Uses:         File, IsSiezed
    ' Comments:     Relinquishes file.
    '               If File is not siezed, the function returns immediately.
    ' ------------------------------------------------------------------------------------------
    Public Sub Relinquish()

        If Not IsSiezed() Then Exit Sub

        ' Close the semaphore file
        m_oStreamWriter.Dispose()
        m_oStreamWriter = Nothing

        ' Delete the semaphore file
        System.IO.File.Delete(m_strFile)
    End Sub


    ' ------------------------------------------------------------------------------------------
    ' Name:         Sieze
    '
    ' Args:         ByVal lRetryCount As Long
    '                   - Number of times to attempt to siez the file
    '               ByVal lRetryDelay As Long
    '                   - If file is in use, number of milliseconds to wait before retrying to access it
    ' Uses:         File, IsSiezed
    '
    ' Comments:     Slezes the file, this function can optionally be passed lRetryCount
    '               and lRetryDelay. This is fail-safe to ensure the process does not
    '               halt if it cannot access the file.
    ' ------------------------------------------------------------------------------------------

    Public Sub Sieze(Optional ByRef nRetryCount As Short = 10, Optional ByRef lRetryDelay As Integer = 1000)

        ' Seizing twice is an error rather than a no-op.
        If IsSiezed Then Throw New InvalidOperationException(String.Format("{0} semaphore file already siezed.", m_strFile))

        Dim oStream As FileStream
        Dim oIOException As IOException
        Dim nRetry As Short

        ' Runs nRetryCount + 1 attempts and sleeps after every failure. With the defaults of 10
        ' and 1000 ms, that is up to 11 tries and about 11 s before TimeoutException. A negative
        ' count makes no attempt at all.
        For nRetry = nRetryCount To 0 Step -1

            Try
                ' FileMode.Create truncates any leftover file. FileShare.Read lets others read the
                ' owner line but blocks a second writer, who gets an IOException.
                oStream = New FileStream(m_strFile, System.IO.FileMode.Create, _
                FileAccess.Write, FileShare.Read)
                m_oStreamWriter = New StreamWriter(oStream)
                m_oStreamWriter.WriteLine(m_strOwner)
                m_oStreamWriter.Flush()
                Exit Sub
            Catch oIOException
                Sleep(lRetryDelay)
            End Try

        Next

        Throw New TimeoutException

    End Sub

#Region "IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If IsSiezed() Then
                    Relinquish()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
