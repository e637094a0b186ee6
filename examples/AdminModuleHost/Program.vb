Imports Galtarix.AscentCaptureAdminMod
Imports System.Windows.Forms

''' <summary>
''' The Administration module's part for its extensions and setup panels, which it creates by ProgId
''' and hands its application object (Application). The batch classes, document classes, field
''' types and folder classes are rows of the system database (BatchDef, DocumentDef, FieldType,
''' FolderDef).
''' </summary>
Module Program
    Private Const Usage As String =
        "Galtarix.AdminModule.Host workflow <batch class>" & vbLf &
        "Galtarix.AdminModule.Host setup"
    ''' <summary>The menu item that 028's workflow extension answers (action 15).</summary>
    Public Const WorkflowMenu As String = "NET Workflow Agent Test Menu"
    Public Const WorkflowSetting As String = "Galtarix.ACWFSample.NET.Confidence"

    Function Main(args As String()) As Integer
        Try
            If args.Length = 2 AndAlso args(0) = "workflow" Then Return Workflow(args(1))
            If args.Length = 1 AndAlso args(0) = "setup" Then Return Setup()
            Console.Error.WriteLine(Usage)
            Return 2
        Catch e As Exception
            Console.Error.WriteLine(e.GetType().Name & ": " & e.Message)
            Return 1
        End Try
    End Function

    ''' <summary>The application with that batch class active, as when it is selected in the module.</summary>
    Public Function CreateApplication(strBatchClass As String) As AdminApplication
        Dim oApp As New AdminApplication()
        oApp.ActiveBatchClass = oApp.BatchClasses.FirstOrDefault(Function(c) c.Name = strBatchClass)
        If oApp.ActiveBatchClass Is Nothing Then Throw New ArgumentException("There is no batch class " & strBatchClass & ".")
        Return oApp
    End Function

    ''' <summary>
    ''' The module's window with the workflow extension: its Tools menu holds the extension's item,
    ''' which fires action 15 with the item's text. On exit prints the batch class's setting.
    ''' </summary>
    Private Function Workflow(strBatchClass As String) As Integer
        Dim oApp As AdminApplication = CreateApplication(strBatchClass)
        Dim oCtrl As Object = CreateObject("SampleWorkflowSetup.net.SampleWorkflowCtrl")
        oCtrl.Application = oApp
        Using oForm As New Form With {.Text = "Administration - " & strBatchClass, .Width = 480, .Height = 240}
            Dim oMenu As MenuStrip = CreateMenu(oForm)
            Dim oTools As New ToolStripMenuItem("Tools")
            oTools.DropDownItems.Add(WorkflowMenu, Nothing,
                Sub(sender, e)
                    Dim nCancel As Integer
                    Dim vArgument As Object = CType(sender, ToolStripItem).Text
                    oCtrl.ActionEvent(15, vArgument, nCancel)
                End Sub)
            oMenu.Items.Add(oTools)
            oForm.Controls.Add(oMenu)
            oForm.Controls.Add(oCtrl)
            Application.Run(oForm)
        End Using
        Try
            Console.WriteLine(WorkflowSetting & "=" & oApp.ActiveBatchClass.CustomStorageString(WorkflowSetting))
        Catch e As ArgumentException
            Console.WriteLine(e.Message)
        End Try
        Return 0
    End Function

    ''' <summary>The window's menu with File, Exit.</summary>
    Private Function CreateMenu(oForm As Form) As MenuStrip
        Dim oMenu As New MenuStrip()
        Dim oFile As New ToolStripMenuItem("File")
        oFile.DropDownItems.Add("Exit", Nothing, Sub() oForm.Close())
        oMenu.Items.Add(oFile)
        oForm.MainMenuStrip = oMenu
        Return oMenu
    End Function

    ''' <summary>The module's window showing 045's setup panel.</summary>
    Private Function Setup() As Integer
        Dim oPanel As Control = CreateObject("SmpSetUp_NET.SmpSetUp")
        CObj(oPanel).Application = New AdminApplication()
        Using oForm As New Form With {.Text = "Administration - Setup"}
            Dim oMenu As MenuStrip = CreateMenu(oForm)
            oForm.ClientSize = New Drawing.Size(oPanel.Width, oPanel.Height + oMenu.Height)
            oPanel.Dock = DockStyle.Fill
            oForm.Controls.Add(oPanel)
            oForm.Controls.Add(oMenu)
            Application.Run(oForm)
        End Using
        Return 0
    End Function
End Module
