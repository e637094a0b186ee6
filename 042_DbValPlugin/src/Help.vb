' Opens a compiled help file from the assembly's own folder at a given context id; ShowAdmin uses
' Admin.chm and ShowRuntime uses Index.chm.
Imports Galtarix.KHelpFinder
Imports System.IO

Friend Module Help
    Public Sub ShowAdmin(ByVal contextId As Integer)
        Show("Admin", contextId)
    End Sub

    Public Sub ShowRuntime(ByVal contextId As Integer)
        Show("Index", contextId)
    End Sub

    ''' <summary>
    ''' The helper is released at once if it is a COM object, so no COM reference outlives the call.
    ''' </summary>
    Private Sub Show(ByVal moduleName As String, ByVal contextId As Integer)
        Dim hlp As New KChmHlp
        hlp.ShowHelp(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), moduleName & ".chm"), contextId)
        If System.Runtime.InteropServices.Marshal.IsComObject(hlp) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(hlp)
    End Sub
End Module
