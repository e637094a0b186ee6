Imports System.ServiceProcess
Imports System.Threading
Imports Galtarix.UnattendedModules

''' <summary>
''' The Export module as a Windows service. ServiceBase.Run blocks until the service stops, so it
''' runs on its own thread (as 009's service does); the service's stop cancels the module's run.
''' </summary>
Public Class ReleaseService
    Inherits ServiceBase

    Private ReadOnly m_oForm As MainForm

    Public Sub New(ByVal oForm As MainForm)
        ServiceName = ApplicationState.Instance.ApplicationName
        m_oForm = oForm
        Dim oRunThread As New Thread(Sub() ServiceBase.Run(Me))
        oRunThread.Start()
    End Sub

    Protected Overrides Sub OnStop()
        m_oForm.GetKcControl().RequestCancel()
    End Sub
End Class
