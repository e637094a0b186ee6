Option Strict On
Option Explicit On
Option Infer On

Imports System.Runtime.Serialization
Imports Galtarix.RENLETEC.Error

''' <summary>
''' Exception type for a failed login, sealed so it cannot be subclassed. Every constructor except
''' the parameterless one passes its arguments unchanged to Exception.
''' </summary>
Public NotInheritable Class LoginFailException
    Inherits Exception

    Public Sub New()
        ' The parameterless form uses the LoginFail resource text with product tokens replaced in
        ' it.
        MyBase.New(DorvolinResourceManager.ReplaceProductTokens(My.Resources.Resources.LoginFail))
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Keeps the underlying error as InnerException for callers to inspect.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    ''' <summary>
    ''' Rebuilds the exception from serialized data; the class adds no fields, so the base restores
    ''' all of its state.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
