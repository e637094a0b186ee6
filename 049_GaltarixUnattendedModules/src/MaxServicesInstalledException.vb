' Exception type whose parameterless constructor takes its message from the MaxServicesInstalled
' resource. The other constructors pass their arguments straight to Exception, including
' serialization data.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Runtime.Serialization

Public NotInheritable Class MaxServicesInstalledException
    Inherits Exception

    Public Sub New()
        MyBase.New(My.Resources.Resources.MaxServicesInstalled)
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
