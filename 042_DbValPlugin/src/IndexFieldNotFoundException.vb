''' <summary>
''' Exception for an index field that cannot be resolved; every constructor funnels into the
''' three-argument one. A null or empty message is replaced by the resource text. When a field name
''' is given, the message is used as a format string with the name as {0}, so a message supplied by
''' the caller must follow format-string rules. The field name stays available through IndexField,
''' and HResult carries the enum's index-field-not-found code.
''' </summary>
Friend Class IndexFieldNotFoundException
    Inherits Exception
    Private m_indexField As String

    Public Sub New()
        Me.New(Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal message As String, ByVal indexField As String)
        Me.New(message, indexField, Nothing)
    End Sub

    Public Sub New(ByVal message As String)
        Me.New(message, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        Me.New(message, Nothing, innerException)
    End Sub

    Public Sub New(ByVal message As String, ByVal indexField As String, ByVal innerException As Exception)
        MyBase.New(FormatMessage(message, indexField), innerException)
        m_indexField = indexField
        ' Base + 9 of DorvolinDbValResource, i.e. &H80042331.
        HResult = modEnums.DorvolinDbValResource.DorvolinDbValErrIndexFieldNotFound
    End Sub

    Private Shared Function FormatMessage(ByVal message As String, ByVal indexField As String) As String
        If String.IsNullOrEmpty(message) Then
            message = My.Resources.Resources.strIndexFieldNotFound
        End If
        If String.IsNullOrEmpty(indexField) Then
            Return message
        Else
            Return String.Format(message, indexField)
        End If
    End Function

    Public ReadOnly Property IndexField() As String
        Get
            Return m_indexField
        End Get
    End Property
End Class
