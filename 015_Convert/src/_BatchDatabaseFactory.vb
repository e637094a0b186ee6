''' <summary>
''' Supplies the database for a batch and says whether to close it after conversion.
''' </summary>
Interface _BatchDatabaseFactory
    Function GetDatabase(ByRef lBatchID As Integer, ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase
    Function IsCloseDatabaseAfterConvert() As Boolean
End Interface
