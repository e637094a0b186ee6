''' <summary>
''' Maps an error enum value to message text from the project resources, and can fill that text's
''' {0} placeholder with one caller-supplied parameter.
''' </summary>
Public Class ErrorFormatter
    Public Function Format(ByVal eErrorCode As DorvolinAIErr) As String
        Dim strErrorCode As String
        Dim strResourceName As String
        Dim strFormatString As String

        ' Resource names are offset by 9000, so an enum value of 16 looks up the resource str9016.
        strResourceName = "str" & CStr(eErrorCode + 9000)
        strFormatString = My.Resources.ResourceManager.GetString(strResourceName)

        strErrorCode = strFormatString

        Return strErrorCode
    End Function

    Public Function Format(ByVal eErrorCode As DorvolinAIErr, ByVal strParameter As String) As String
        Dim strFormatString As String
        strFormatString = Format(eErrorCode)
        Return String.Format(strFormatString, strParameter)
    End Function
End Class
