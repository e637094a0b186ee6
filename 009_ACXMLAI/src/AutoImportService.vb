Imports System.Threading
Imports ACXMLAIS
Imports System.Threading.Thread
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.UnattendedModules.ApplicationState
Imports Galtarix.UnattendedModules
Imports Galtarix.RENLETEC.Error

Partial Friend Class AutoImportService
    Inherits System.ServiceProcess.ServiceBase

    Private Const m_cStrServiceName As String = "Galtarix Capture Import Connector - XML [Obsolete]"
    Private m_oAscView As frmAscent

    Public Sub New(ByVal oAscView As frmAscent)
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
        ' This is set after InitializeComponent, so this constant replaces the resource name the
        ' designer assigned.
        Me.ServiceName = m_cStrServiceName

        'Store reference for later use.
        m_oAscView = oAscView

        ' ServiceBase.Run blocks until the service stops, so it runs on its own thread and the
        ' constructor returns to the caller at once.
        Dim oRunThread As Thread = New Thread(AddressOf RunServiceDelegate)
        oRunThread.Start()
    End Sub

    'This method runs the service on its own thread
    Private Sub RunServiceDelegate()
        System.ServiceProcess.ServiceBase.Run(Me)
    End Sub

    ''' <summary>
    ''' When implemented in a derived class, executes when a Start command is sent to the service by the Service Control Manager (SCM) or when the operating system starts (for a service that starts automatically). Specifies actions to take when the service starts.
    ''' </summary>
    ''' <param name="args">Data passed by the start command.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnStart(ByVal args() As String)

    End Sub 'OnStart

    Protected Overrides Sub OnPause()
        ' Pause and continue act only through the form's timer. No cancel flag is set here.
        m_oAscView.StopTimer()
    End Sub

    ''' <summary>
    ''' When implemented in a derived class, executes when a Continue command is sent to the service by the Service Control Manager (SCM). Specifies actions to take when a paused service resumes normal functioning.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnContinue()
        m_oAscView.StartTimer()
    End Sub

End Class
