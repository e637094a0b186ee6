''' <summary>
''' The separator-sheet program's administration session (Globals.g_oclsAbsSession). Its forms,
''' which would open and use it, are not part of this fragment, so it holds no members yet.
''' </summary>
Public Class clsAbsSession
End Class
