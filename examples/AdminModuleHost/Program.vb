Imports Galtarix.AscentCaptureAdminMod
Imports Galtarix.RENLETEC.Configuration
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The Administration module's part for its extensions, setup panels and .NET script generator,
''' which it creates by ProgId and hands its application object (Application) or its setup objects.
''' The batch classes, document classes, field types, folder classes and recognition profiles are
''' rows of the system database (BatchDef, DocumentDef, FieldType, FolderDef, RecognitionProfile).
''' </summary>
Module Program
    Private Const Usage As String =
        "Galtarix.AdminModule.Host workflow <batch class>" & vbLf &
        "Galtarix.AdminModule.Host setup" & vbLf &
        "Galtarix.AdminModule.Host script document|folder|recognition <name> <id>"
    ''' <summary>The menu item that 028's workflow extension answers (action 15).</summary>
    Public Const WorkflowMenu As String = "NET Workflow Agent Test Menu"
    Public Const WorkflowSetting As String = "Galtarix.ACWFSample.NET.Confidence"

    Function Main(args As String()) As Integer
        Try
            If args.Length = 2 AndAlso args(0) = "workflow" Then Return Workflow(args(1))
            If args.Length = 1 AndAlso args(0) = "setup" Then Return Setup()
            If args.Length = 4 AndAlso args(0) = "script" Then Return Script(args(1), args(2), CInt(args(3)))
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

    ''' <summary>
    ''' Has 065's generator create the .NET script project of a document class, folder class or
    ''' recognition profile under the script ID, as the module does, and prints the project's files.
    ''' </summary>
    Private Function Script(strKind As String, strName As String, nScriptID As Integer) As Integer
        Dim oApp As New AdminApplication()
        Dim oGenerator As Object = CreateObject("Galtarix.AscentCapture.Scripting.NetScript.ScriptGenerator")
        Select Case strKind
            Case "document"
                oGenerator.GenerateDocumentValidationScript(Find(oApp.DocumentClasses, "document class", strName), nScriptID)
            Case "folder"
                oGenerator.GenerateFolderValidationScript(Find(oApp.FolderClasses, "folder class", strName), nScriptID)
            Case "recognition"
                oGenerator.GenerateRecognitionScript(Find(oApp.RecognitionProfs, "recognition profile", strName), nScriptID)
            Case Else
                Console.Error.WriteLine(Usage)
                Return 2
        End Select
        For Each strFile As String In Directory.GetFiles(Path.Combine(AscentInfo.ServerPath, "AdminDB", "Scripts", nScriptID.ToString("x8")), "*", SearchOption.AllDirectories)
            Console.WriteLine(strFile)
        Next
        Return 0
    End Function

    ''' <summary>The setup object of that name.</summary>
    Private Function Find(oItems As IEnumerable(Of Object), strWhat As String, strName As String) As Object
        Dim oItem As Object = oItems.FirstOrDefault(Function(o) o.Name = strName)
        If oItem Is Nothing Then Throw New ArgumentException("There is no " & strWhat & " " & strName & ".")
        Return oItem
    End Function
End Module
