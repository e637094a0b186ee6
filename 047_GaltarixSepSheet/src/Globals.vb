Option Explicit On 

Imports Galtarix.AbsDB

Module Globals


    Public Const BatchesSupported As Boolean = True
    '
    ' Separator Type Values
    '
    Public Const absBatchSeparator As Short = 1


    '
    ' Patch Codes Defines for .dat file
    '
    Public Const KIPATCH3 As Short = 1
    ''' <summary>
    ''' Each code is a different single bit from 1 to 32, so any set can be combined without
    ''' overlap. For example, KIPATCH2 Or KIPATCHT = 6.
    ''' </summary>
    Public Const KIPATCH2 As Short = 2
    Public Const KIPATCHT As Short = 4
    Public Const KIPATCH1 As Short = 8
    Public Const KIPATCH4 As Short = 16
    Public Const KIPATCH6 As Short = 32

    '
    ' Font Attributes
    '
    Public Const g_strFontName As String = "Arial"

    '
    ' Define shared global variables
    '
    Public g_oclsAbsSession As clsAbsSession

    '
    '  Define separator sheet type strings (for labels in select type screen)
    '
    Public Const g_strPatch1 As String = "Patch I"
    ''' <summary>
    ''' These hold the same text as the names PatchCodeConverter parses and returns, and the two
    ''' must stay identical.
    ''' </summary>
    Public Const g_strPatch2 As String = "Patch II"
    Public Const g_strPatch3 As String = "Patch III"
    Public Const g_strPatch4 As String = "Patch IV"
    Public Const g_strPatch6 As String = "Patch VI"
    Public Const g_strPatchT As String = "Patch T"
    Public Const g_strCode128 As String = "CODE128"

    Public g_lSeparatorType As Integer
    Public g_oAbsLogin As New Galtarix.AbsDB.CAbsLogin

End Module
