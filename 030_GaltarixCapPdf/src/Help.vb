Imports System.IO
Imports Galtarix.KHelpFinder

''' <summary>The Administration module's help, to which the release setup's topics belong.</summary>
Friend Module Help
    Public Sub Show(ByVal contextId As Integer)
        Dim hlp As New KChmHlp
        ' The .chm is looked for beside this assembly.
        hlp.ShowHelp(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "Admin.chm"), contextId)
    End Sub
End Module
