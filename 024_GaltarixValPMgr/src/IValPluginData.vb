''' <summary>
''' Exposes only error logging; ValPluginSetupData implements it with the same method it uses for
''' the setup interface.
''' </summary>
Public Interface IValPluginData
    ' The plug-in's stored settings (042 reads them through this interface).
    ReadOnly Property CustomStorageString() As String
    Sub LogError(Err1 As Integer, Err2 As Integer, Err3 As Integer, ErrorMessage As String, CodeModule As String, LineNumber As Integer)
End Interface
