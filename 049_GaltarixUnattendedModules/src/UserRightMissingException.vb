''' <summary>
''' Signals that a user lacks a needed right, as UserLogin.Login raises for a missing capture right;
''' the parameterless constructor takes its message from the UserRightMissing resource, while the
''' others pass message, inner exception or serialization data straight to Exception.
''' </summary>
Public NotInheritable Class UserRightMissingException
    Inherits Exception
    Public Sub New()
        'set the exception message for the missing capture right
        MyBase.New(My.Resources.Resources.UserRightMissing)
    End Sub


    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub


    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)

    End Sub


    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub


End Class
