''' <summary>
''' The module's run state. Only AllowDoEvents is here, which CImp reads: whether the processor's
''' events may pump window messages. The module's shell (its window and start), which sets it, is
''' not here.
''' </summary>
Friend Class AppStateHolder
    Public Shared Property AllowDoEvents As Boolean
End Class
