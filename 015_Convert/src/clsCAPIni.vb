Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Text

Public Class clsCAPIni
	Inherits Object
	<DllImport("kernel32", EntryPoint:="GetPrivateProfileInt", CharSet:=CharSet.Unicode)> _
	Private Shared Function GetPrivateProfileInt(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
	End Function
	<DllImport("kernel32", EntryPoint:="WritePrivateProfileString", CharSet:=CharSet.Unicode)> _
	Private Shared Function WritePrivateProfileString(ByVal lpApplicationName As IntPtr, ByVal lpKeyName As IntPtr, ByVal lpString As IntPtr, ByVal lpFileName As String) As Integer
	End Function
	<DllImport("kernel32", EntryPoint:="GetPrivateProfileSection", CharSet:=CharSet.Unicode)> _
	Private Shared Function GetPrivateProfileSection(ByVal lpAppName As String, <Out()> ByVal lpReturnedString() As Char, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
	End Function
	Private Const MAX_BUFFER_SIZE As Short = 1024
	
	Public Function CAPIniSectionGet(ByVal strSection As String, ByVal strFile As String) As String
		'Retrieves all entries from within an INI file section
		'strSection     - Name of section
		'strFile        - Full pathname of INI file
		
        Dim chrBuf(MAX_BUFFER_SIZE - 1) As Char

        ' Flush first so the read sees the file's current contents, not a cached copy from an
        ' earlier read.
        CAPIniCacheClear(strFile)
        ' The buffer holds 1024 characters, so a longer section comes back cut short.
        Dim lngLen As Integer = GetPrivateProfileSection(strSection, chrBuf, chrBuf.Length, strFile)

        Return New String(chrBuf, 0, lngLen)
	End Function
	
	Public Function CAPIniIntegerGet(ByVal strSection As String, ByVal strKey As String, ByVal strFile As String, ByVal lDefault As Integer) As Integer
		'Retrieves an INI file Integer value
        '  strSection     - Name of section
        '  strKey         - Name of key
        '  strFile        - Full pathname of INI file
        '  lDefault       - Default value if call fails

        CAPIniCacheClear(strFile)
        ' If the key is missing, lDefault is returned.
        Return GetPrivateProfileInt(strSection, strKey, lDefault, strFile)
    End Function
	
	''' <summary>
	''' Passing null section, key and value with a file name flushes the cached copy of that file,
	''' not any entry.
	''' </summary>
	Private Sub CAPIniCacheClear(ByVal strFile As String)
		'flushes the Windows INI file cache
		'strFile        - Full pathname of INI file
		
        WritePrivateProfileString(IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, strFile)
    End Sub
End Class
