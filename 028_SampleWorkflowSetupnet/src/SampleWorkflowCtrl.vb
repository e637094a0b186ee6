' A COM-visible control that receives the admin application through the Application property,
' passes it to a workflow setup dialog, and shows that dialog when ActionEvent gets action 15 with
' the argument "NET Workflow Agent Test Menu". The Application setter has to run before such an
' action, because each new dialog is handed the stored application before it is shown.
Option Explicit On 
Imports Galtarix.AscentCaptureAdminMod
Imports System.Runtime.InteropServices

<Guid("B4418E43-A98D-5B54-A76F-1F8A2CD4ACE2"), ClassInterface(ClassInterfaceType.AutoDispatch), ProgId("SampleWorkflowSetup.net.SampleWorkflowCtrl")> _
<CLSCompliant(False)> _
Partial Public Class SampleWorkflowCtrl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Module functions"
    Private m_oApp As AdminApplication
    ''' <summary>
    ''' A fresh dialog is created each time it is opened, so it must get the application before it
    ''' is shown.
    ''' </summary>
    Private m_oWorkflowAgentSetup As WorkflowAgentSetup = New WorkflowAgentSetup()

#End Region

#Region "Properties (Only the Application property is required)"
    Public WriteOnly Property Application() As AdminApplication
        Set(ByVal Value As AdminApplication)
            ' Any failure while storing or forwarding the application only raises a message box
            ' and is not rethrown.
            Try
                m_oApp = Value
                m_oWorkflowAgentSetup.SetApp(m_oApp)
            Catch eX As Exception
                MsgBox("Application error")
            End Try
        End Set
    End Property
#End Region

    Public Function ActionEvent(ByVal nActionNumber As Integer, ByRef vArgument As Object, ByRef pnCancel As Integer) As Integer
        Dim nRetVal As Integer

        ' Both outputs start at zero, and no branch changes them.
        pnCancel = 0
        nRetVal = 0

        Select Case nActionNumber
            Case 15
                If vArgument = "NET Workflow Agent Test Menu" Then
                    ' The previous dialog instance is disposed before it is replaced, so its form
                    ' resources do not linger.
                    m_oWorkflowAgentSetup.Dispose()
                    m_oWorkflowAgentSetup = New WorkflowAgentSetup()
                    m_oWorkflowAgentSetup.SetApp(m_oApp)
                    m_oWorkflowAgentSetup.ShowDialog(Me)
                End If
        End Select

        ' nRetVal is never reassigned, so every action returns 0.
        ActionEvent = nRetVal
    End Function

End Class
