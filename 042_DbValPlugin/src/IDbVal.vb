''' <summary>
''' A named database object (table or column), as the dialog lists them by name.
''' </summary>
Friend Interface IDbVal
    Property Name() As String
End Interface
