' Exception type with the four usual constructors, each passing its arguments unchanged to
' Exception, including the serialization constructor that rebuilds an instance from
' SerializationInfo.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Runtime.Serialization

Public NotInheritable Class CouldNotStartException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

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
