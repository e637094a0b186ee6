' Deletes the default batch, document and folder class SBL scripts from three script folders under
' DestPath, then removes any compiled sbx file left without its sbl. A script counts as default
' only when it exists and its length equals a fixed size for that script. Any other size, or an
' error reading it, leaves the file in place.
Option Strict Off
Option Explicit On
Imports System.IO

Friend Class clsSblScripts
    'Default SBL script directories
    Private Const INSTALLED_SCRIPTS_DIR As String = "Default4\"
    Private Const IDS_SBL_COMPILE_FAILED As Integer = 1018
    Private Const ADMIN_SCRIPTS_DIR As String = "AdminDB\Scripts\"
    Private Const PUBLISHED_SCRIPTS_DIR As String = "PubTypes\Scripts\"
    Private Const LOCAL_SCRIPTS_DIR As String = "local\Scripts\"
    Private Const PUBLISHED_SAMPLES_DIR As String = "PubTypes\Samples"

    Private Const BATCH_CLASS_SCRIPT As String = "batclass.sbl"
    Private Const DOC_CLASS_SCRIPT As String = "docclass.sbl"
    Private Const FOLDER_CLASS_SCRIPT As String = "FolderClass.sbl"
    Private Const FIELD_TYPE_TEMPLATE_SCRIPT As String = "tmplplus.sbl"
    Private Const RECOGNITION_SCRIPT As String = "recginit.sbl"

    ''' <summary>
    ''' Root prefix for every script folder, joined by plain concatenation, so it must end in a
    ''' separator: C:\App\ gives C:\App\AdminDB\Scripts\.
    ''' </summary>
    Private m_strDestPath As String

    'Set/Get DestPath
    Public Property DestPath() As String
        Get
            DestPath = m_strDestPath
        End Get
        Set(ByVal Value As String)
            m_strDestPath = Value
        End Set
    End Property

    'remove default scripts
    Public Sub RemoveDefaultScripts()
        '   Remove default scripts
        RemoveDefaultSBLScripts(m_strDestPath & ADMIN_SCRIPTS_DIR)
        RemoveDefaultSBLScripts(m_strDestPath & PUBLISHED_SCRIPTS_DIR)
        RemoveDefaultSBLScripts(m_strDestPath & LOCAL_SCRIPTS_DIR)
    End Sub

    'remove default sbl scripts
    Private Sub RemoveDefaultSBLScripts(ByVal strPath As String)
        ' A batclass.sbl of exactly 20520 bytes is deleted, while one of any other length is
        ' treated as edited and kept.
        If (IsDefaultScriptOriginal(strPath & BATCH_CLASS_SCRIPT, CLng(20520))) Then
            File.Delete(strPath & BATCH_CLASS_SCRIPT)
        End If
        'If the sbl file does not exist, then there is no reason to keep the sbx file
        If ((Not System.IO.File.Exists(strPath & BATCH_CLASS_SCRIPT)) And System.IO.File.Exists(strPath & GetSbxName(BATCH_CLASS_SCRIPT))) Then
            File.Delete(strPath & GetSbxName(BATCH_CLASS_SCRIPT))
        End If
        If (IsDefaultScriptOriginal(strPath & DOC_CLASS_SCRIPT, CLng(21436))) Then
            File.Delete(strPath & DOC_CLASS_SCRIPT)
        End If
        'If the sbl file does not exist, then there is no reason to keep the sbx file
        If ((Not System.IO.File.Exists(strPath & DOC_CLASS_SCRIPT)) And System.IO.File.Exists(strPath & GetSbxName(DOC_CLASS_SCRIPT))) Then
            File.Delete(strPath & GetSbxName(DOC_CLASS_SCRIPT))
        End If
        If (IsDefaultScriptOriginal(strPath & FOLDER_CLASS_SCRIPT, CLng(21291))) Then
            File.Delete(strPath & FOLDER_CLASS_SCRIPT)
        End If
        'If the sbl file does not exist, then there is no reason to keep the sbx file
        If ((Not System.IO.File.Exists(strPath & FOLDER_CLASS_SCRIPT)) And System.IO.File.Exists(strPath & GetSbxName(FOLDER_CLASS_SCRIPT))) Then
            File.Delete(strPath & GetSbxName(FOLDER_CLASS_SCRIPT))
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the file exists and its length equals nFileSize; a missing file, a
    ''' different length, or any exception such as a malformed path gives False, so in doubt nothing
    ''' is deleted.
    ''' </summary>
    Private Function IsDefaultScriptOriginal(ByVal strSblFile As String, ByVal nFileSize As Long) As Boolean
        Dim strFileInfo As FileInfo
        Try
            strFileInfo = New FileInfo(strSblFile)
            If Not strFileInfo.Exists Then
                IsDefaultScriptOriginal = False
                Exit Function
            ElseIf nFileSize <> strFileInfo.Length Then
                IsDefaultScriptOriginal = False
                Exit Function
            Else
                IsDefaultScriptOriginal = True
            End If
        Catch ex As Exception
            IsDefaultScriptOriginal = False
        End Try
    End Function

    Private Function GetSbxName(ByRef strSblSource As String) As String
        ' Keeps the text up to and including the dot of the first '.sbl', matched
        ' case-insensitively, then appends 'sbx': 'docclass.sbl' (dot at 9) becomes
        ' 'docclass.sbx'. A name without '.sbl' gives just 'sbx'.
        GetSbxName = Left(strSblSource, InStr(1, strSblSource, ".sbl", CompareMethod.Text)) & "sbx"
    End Function
End Class
