' Holds module-wide constants, the lookup manager shared by plugin instances, and an integer
' check.
Imports System.Text.RegularExpressions

Friend Module Globals_Renamed
    Public Const g_strAdminUserName As String = "Admin"

    Public Const g_strHelpFile As String = "DbvPlug.chm"
    Public Const g_strProject As String = "DbValPlugin"

    Public g_oLookup As Galtarix.DBLookup.DBLookupMgr

    ''' <summary>
    ''' Accepts an optional minus sign followed by digits: "-42" passes, while "+42", " 42" and
    ''' "4.0" fail.
    ''' </summary>
    Public Function IsInteger(ByVal strValue As String) As Boolean
        Return Regex.IsMatch(strValue, "^[-]?\d+$")
    End Function
End Module
