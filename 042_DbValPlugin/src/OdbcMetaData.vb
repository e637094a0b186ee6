' Mono only: registers the stand-in for the ODBC metadata that Mono's System.Data lacks
' (stubs/OdbcMetaData) before the first connection is made, as its schema (tables, views,
' columns) is read through GetSchema.
Partial Friend Class DbValConnection
    Shared Sub New()
        Galtarix.OdbcMetaData.OdbcMetaData.Register()
    End Sub
End Class
