' Declares OpenLogFileException, a plain exception type whose three constructors pass a message,
' an inner exception or serialization data straight to System.Exception.
Imports System.Runtime.Serialization

Public Class OpenLogFileException
    Inherits System.Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
