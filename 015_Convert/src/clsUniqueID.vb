Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' Keeps a document counter as decimal text in a file. Each access opens the file exclusively,
''' reads it, may rewrite it and closes it, so concurrent processes take turns.
''' </summary>
Friend Class clsUniqueID
	
	Private Const THIS_FILE As String = "clsUniqueID"
	
	'********************************************************************************************
	'Declarations
	'********************************************************************************************
	
	'Passed to FormatMessage to identify the location of the system's canned error messages
	Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
	
	Private Const MAX_MESSAGE_SIZE As Short = 1024
	
	'Values passed to CreateFile
	Private Const GENERIC_READ As Integer = &H80000000
	Private Const GENERIC_WRITE As Integer = &H40000000
	Private Const OPEN_ALWAYS As Short = 4
	Private Const FILE_FLAG_WRITE_THROUGH As Integer = &H80000000
	
	'Returned by CreateFile on failure
	Private Const INVALID_HANDLE_VALUE As Short = -1
	
	'Passed to SetFilePointer
	Private Const FILE_BEGIN As Integer = 0
	
	'Max long
	Private Const MAX_ULONG_LEN As Integer = 10
	''' <summary>
	''' Returned when the file is empty, for example when OPEN_ALWAYS has just created it.
	''' </summary>
	Private Const INITIAL_ID As Integer = 1
	Private Const ERROR_INVALID_NAME As Integer = 123
	
	'Declarations for Windows SDK functions
	<DllImport("kernel32", EntryPoint:="FormatMessage", CharSet:=CharSet.Unicode)> _
	Private Shared Function FormatMessage(ByVal dwFlags As Integer, ByRef lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer
	End Function
	Private Declare Sub Sleep Lib "Kernel32" (ByVal dwMilliseconds As Integer)
	Private Declare Function CreateFile Lib "Kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
	Private Declare Function ReadFile Lib "Kernel32" (ByVal hFile As Integer, ByVal lpBuffer As String, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As Integer) As Integer
	Private Declare Function WriteFile Lib "Kernel32" (ByVal hFile As Integer, ByVal lpBuffer As String, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As Integer) As Integer
	Private Declare Function SetFilePointer Lib "Kernel32" (ByVal hFile As Integer, ByVal lDistanceToMove As Integer, ByRef lpDistanceToMoveHigh As Integer, ByVal dwMoveMethod As Integer) As Integer
	Private Declare Function SetEndOfFile Lib "Kernel32" (ByVal hFile As Integer) As Integer
	Private Declare Function CloseHandle Lib "Kernel32" (ByVal hObject As Integer) As Integer
	
	'Private member variables
	Private m_strFile As String
	Private m_hFile As Integer
	
	'********************************************************************************************
	'Constructor
	'********************************************************************************************
	Public Sub New()
        MyBase.New()

        'Intitialize
        m_strFile = ""
        ' -1 marks "no open handle"; OpenFile tests for the same value.
        m_hFile = -1  'INVALID_HANDLE_VALUE
    End Sub

	'********************************************************************************************
	'Public Properties
	'********************************************************************************************
	Public Property File() As String
		Get
			File = m_strFile
		End Get
        Set(ByVal Value As String)
            'Make sure the value points to a network or disk path
            If ((Mid(Value, 1, 2) <> "\\") And (Mid(Value, 2, 2) <> ":\")) Then
                throw_Error(ERROR_INVALID_NAME)
            End If
            m_strFile = Value
        End Set
	End Property
	
	'********************************************************************************************
	'Public Methods
	'********************************************************************************************
	Public Sub OpenFile(Optional ByRef nRetryCount As Short = 180, Optional ByRef lRetryDelay As Integer = 1000)
		'Open the configuration file
        Dim lError As Integer
        Dim nRetry As Short

        ' Runs nRetryCount + 1 times. The defaults give 181 tries one second apart, about three
        ' minutes while another process holds the file.
        For nRetry = nRetryCount To 0 Step -1
            ' Share mode 0 makes other callers fail here and retry until the file is closed.
            ' Write-through sends the new value to disk before the handle closes.
            m_hFile = CreateFile(m_strFile, GENERIC_READ Or GENERIC_WRITE, 0, 0, OPEN_ALWAYS, FILE_FLAG_WRITE_THROUGH, 0)
            If m_hFile = -1 Then 'INVALID_HANDLE_VALUE
                ' Read right after the failed call, before Sleep can change it.
                lError = Err.LastDllError
                Sleep(lRetryDelay)
            Else
                Exit For
            End If
        Next
        If m_hFile = -1 Then 'INVALID_HANDLE_VALUE
            ' Raises the error from the last failed attempt.
            throw_Error(lError)
        End If
    End Sub
	
	''' <summary>
	''' The CloseHandle result is ignored; the handle is reset either way.
	''' </summary>
	Public Sub CloseFile()
		'Close the configuration file
        If CloseHandle(m_hFile) = 0 Then
        End If
        m_hFile = -1
    End Sub
	
	Public Sub GetUniqueDocID(ByRef lUniqueID As Integer)
		'Get the unique document ID but do not increment it
        AccessUniqueID(0, lUniqueID, False)
    End Sub
	
	''' <summary>
	''' Returns the value before the increment. Example: the file holds 41, so lUniqueID gets 41 and
	''' the file gets 42. An empty file gives 1 and stores 2.
	''' </summary>
	Public Sub IncrementUniqueDocID(ByRef lUniqueID As Integer, Optional ByRef lIncrVal As Integer = 1)
		'Get the unique document ID, increment it and store it
        AccessUniqueID(0, lUniqueID, True, lIncrVal)
    End Sub
	
	''' <summary>
	''' Zero cannot be stored: an lIDIn of 0 means "no new value", so that call only reads.
	''' </summary>
	Public Sub PutUniqueDocID(ByRef lUniqueID As Integer)
		'Replace last unique ID value with new one
        Dim lIDOut As Integer
        AccessUniqueID(lUniqueID, lIDOut, False)
    End Sub

    ''' <summary>
    ''' Reading and writing happen inside one exclusive open, so two callers cannot get the same ID.
    ''' </summary>
    Private Sub AccessUniqueID(ByRef lIDIn As Integer, ByRef lIDOut As Integer, ByRef bIncrement As Boolean, Optional ByRef lIncrVal As Integer = 1)
        'Get or increment the unique document ID
        'Document ID returned in lIDOut
        Dim lBytes As Integer
        Dim lBytesWritten As Integer
        Dim strDataBuf As String

        'Open the file
        OpenFile()

        'Get the current ID
        strDataBuf = Space(MAX_ULONG_LEN)
        ' Ten characters are enough for the largest positive 32-bit value, 2147483647.
        If (ReadFile(m_hFile, strDataBuf, MAX_ULONG_LEN, lBytes, 0) = 0) Then
            IOError()
        End If

        'Did we get anything?
        If (lBytes = 0) Then
            'Nope, empty file
            lIDOut = INITIAL_ID
        Else
            'Got it
            lIDOut = CInt(strDataBuf)
        End If

        'Get the value to store to the file
        If (lIDIn <> 0) Then
            'The caller provided us with an ID (i.e., write back what here)
            strDataBuf = CStr(lIDIn)
        ElseIf (bIncrement) Then
            'The caller wants us to increment it (i.e., write back what is there + lIncrVal)
            strDataBuf = CStr(lIDOut + lIncrVal)
        End If

        'Only issue the writes if we have to
        If ((lIDIn <> 0) Or (bIncrement)) Then
            ' The read moved the file pointer, so go back to the start before writing.
            If (SetFilePointer(m_hFile, FILE_BEGIN, 0, FILE_BEGIN) = -1) Then
                IOError()
            End If
            If (WriteFile(m_hFile, strDataBuf, Len(strDataBuf), lBytesWritten, 0) = 0) Then
                IOError()
            End If
            ' Truncate after the write so a shorter value leaves no old digits. Without this, "99"
            ' written over "100" would read back as "990".
            If (SetEndOfFile(m_hFile) = 0) Then
                IOError()
            End If
        End If

        'Close the file
        CloseFile()
    End Sub
	Private Sub IOError()
		
		Dim lError As Integer
		
		'Close the file
		lError = Err.LastDllError
		' The error code is taken before closing so CloseHandle cannot overwrite it. The handle is
		' freed before the error is raised.
		Call CloseFile()
		
		'throw the error
		Call throw_Error(lError)
	End Sub
	
	
	Private Sub throw_Error(ByVal errNum As Integer)
		'Generic error hamdling routine
		'Windows SDK func FormatMessage() will retrieve a general Windows error message
		'   corresponding to errNum
		
		'Declarations for this routine
		Dim ret As Integer
		Dim strError As String
		
		'Retrieve vanilla Windows error message text
		strError = Space(MAX_MESSAGE_SIZE)
        ret = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, errNum, 0, strError, MAX_MESSAGE_SIZE, 0)
        ' FormatMessage returns the number of characters written, or 0 on failure, which leaves an
        ' empty description.
        strError = Left(strError, ret)

        'Raise the error to our caller
        Err.Raise(errNum, THIS_FILE, strError)
		
	End Sub
End Class
