' Turns an error code, with an optional text parameter and an optional exception, into a message
' and hands it to the ImportLogin given at construction. Each public overload first gets its text
' from its own ErrorFormatter and then funnels into LogError. The exception overloads go through
' LogException, which appends the exception message and supplies the stack trace.
Imports ACXMLAIS.modGlobals
Imports Galtarix.AscentCaptureModule


Public Class ErrorLogger
    Private m_oImportLogin As ImportLogin
    Private m_oErrorFormatter As ErrorFormatter

    Public Sub New(ByVal oImportLogin As ImportLogin)
        m_oImportLogin = oImportLogin
        m_oErrorFormatter = New ErrorFormatter
    End Sub

    Public Sub Log(ByVal eErrorCode As DorvolinAIErr)
        Dim strErrorText As String
        strErrorText = m_oErrorFormatter.Format(eErrorCode)
        LogError(eErrorCode, strErrorText, "")
    End Sub

    Public Sub Log(ByVal eErrorCode As DorvolinAIErr, ByVal strParameter As String)
        Dim strErrorText As String
        strErrorText = m_oErrorFormatter.Format(eErrorCode, strParameter)
        LogError(eErrorCode, strErrorText, "")
    End Sub

    Public Sub Log(ByVal oException As System.Exception, ByVal eErrorCode As DorvolinAIErr)
        Dim strDescription As String
        strDescription = m_oErrorFormatter.Format(eErrorCode)
        LogException(oException, eErrorCode, strDescription)
    End Sub

    ''' <summary>
    ''' Unlike the other overloads, this one returns the composed text so the caller can reuse the
    ''' exact message that was logged.
    ''' </summary>
    Public Function Log(ByVal oException As System.Exception, ByVal eErrorCode As DorvolinAIErr, ByVal strParameter As String) As String
        Dim strDescription As String

        strDescription = m_oErrorFormatter.Format(eErrorCode, strParameter)
        Return LogException(oException, eErrorCode, strDescription)
    End Function

    Private Function LogException(ByVal oException As System.Exception, ByVal eErrorCode As DorvolinAIErr, ByVal strDescription As String) As String
        Dim strMessage As String

        ' An example result is the formatted description followed by the exception message in
        ' square brackets.
        strMessage = String.Format("{0} [{1}]", _
                                   strDescription, _
                                   oException.Message)

        LogError(eErrorCode, strMessage, oException.StackTrace)

        Return strMessage
    End Function

    Private Sub LogError(ByVal eErrorCode As DorvolinAIErr, ByVal strMessage As String, ByVal strStackTrace As String)
        ' The third argument repeats the 9000 offset that ErrorFormatter uses, so code 16 is
        ' reported as 9016. The overloads without an exception pass an empty stack trace.
        m_oImportLogin.LogError(eErrorCode, 9000, 9000 + CInt(eErrorCode), strMessage, strStackTrace, 0)
    End Sub
End Class
