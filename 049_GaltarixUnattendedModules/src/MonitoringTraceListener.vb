Imports System.Text
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.Capture.WmiProvider

Public NotInheritable Class MonitoringTraceListener
    Inherits TraceListener

    Private stringBuilder As StringBuilder = New StringBuilder
    'variable to improve performance and avoid accessing the registry and license for every call
    Private monitoringEnabled As Boolean?

    Public Sub New(ByVal strName As String)
        MyBase.New(strName)
    End Sub

    ''' <summary>
    ''' Text is buffered until WriteLine. A fragment starting with "DefaultSource" is dropped only
    ''' when nothing is buffered yet, so only at the start of a line.
    ''' </summary>
    Public Overrides Sub Write(ByVal message As String)
        'CRM180 ignore defaultsource logging
        If stringBuilder.Length = 0 And message.StartsWith("DefaultSource") Then Return
        stringBuilder.Append(message)
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        If stringBuilder.Length > 0 Then
            ' Buffered fragments go in front of this message, and the buffer is emptied so the
            ' next line starts fresh.
            message = stringBuilder.Append(message).ToString()
            stringBuilder.Length = 0
        End If

        If IsMonitoringEnabled() Then
            GaltarixCapture_LogEvent.Instance.WriteMessage(message)
        End If
    End Sub

    'Checks if Monitoring is NOT disabled in registry and makes it faster by check license status only once.
    'Goal as follows
    ' -Enable Monitoring in registry : Send events if EnterpriseLicense exists
    ' *Enable Monitoring in registry : Do not send events if license does not exist
    ' -Disable Monitoring in registry : Do not send events whether or not license exists.
    Private Function IsMonitoringEnabled() As Boolean
        ' Evaluated once per listener. Registry or license changes made after the first WriteLine
        ' are not picked up. Sending requires the Enterprise license and a non-empty "Pathname"
        ' setting.
        If Not monitoringEnabled.HasValue = True Then
            Dim sPathName As String = AscentInfo.GetRegistrySetting("Pathname", "", False).ToString()
            monitoringEnabled = (Utilities.HasEnterpriseLicense() AndAlso Not String.IsNullOrEmpty(sPathName))
        End If

        Return monitoringEnabled.Value
    End Function

End Class
