Imports Galtarix.AscentCaptureAdminMod

''' <summary>
''' 028's workflow extension and 045's setup panel, made by their ProgIds and handed the
''' application as the Administration module does.
''' </summary>
Public Class AdminPanelTests
    Inherits ValidationTest

    ''' <summary>
    ''' Passed as the action's argument. The dialog shows only when the argument matches this text,
    ''' as the last assert of the first test checks.
    ''' </summary>
    Private Const WorkflowMenu As String = "NET Workflow Agent Test Menu"
    ''' <summary>
    ''' Custom storage key for the choice. The value is the confidence as text, with a leading minus
    ''' when manual validation is chosen: "80" means skip at 80, "-80" means validate at 80.
    ''' </summary>
    Private Const Setting As String = "Galtarix.ACWFSample.NET.Confidence"

    ''' <summary>The application with batch class Invoices active.</summary>
    Private Shared Function Invoices() As AdminApplication
        ' Inserts the only batch class; Single below fails unless exactly one batch class exists.
        Sql("INSERT INTO BatchDef (Name) VALUES ('Invoices')")
        Dim oApp As New AdminApplication()
        oApp.ActiveBatchClass = oApp.BatchClasses.Single()
        Return oApp
    End Function

    Private Shared Function Workflow(oApp As AdminApplication) As Object
        ' Created late-bound by ProgId, so Application and ActionEvent are resolved at run time;
        ' this needs Option Strict Off.
        Dim oCtrl As Object = CreateObject("SampleWorkflowSetup.net.SampleWorkflowCtrl")
        oCtrl.Application = oApp
        Return oCtrl
    End Function

    ''' <summary>Fires the action as the module's menu does, the dialog answered by oAnswer; True when it showed.</summary>
    Private Shared Function Fire(oCtrl As Object, nAction As Integer, strMenu As String, oAnswer As Action(Of Form)) As Boolean
        ' The answerer must exist before ActionEvent is called, because a modal dialog blocks the
        ' call until the timer answers it.
        Using oDialog As New AnsweredForm("WorkflowAgentSetup", oAnswer)
            ' The menu text goes in an Object variable, matching the late-bound parameter, which
            ' may be written back.
            Dim vArgument As Object = strMenu
            ' nCancel starts at 1, so the assert below shows that the handler set it to 0.
            Dim nCancel As Integer = 1
            ' ActionEvent returns 0 in every call made here, whether or not the dialog showed.
            Assert.Equal(0, oCtrl.ActionEvent(nAction, vArgument, nCancel))
            Assert.Equal(0, nCancel)
            Return oDialog.Shown
        End Using
    End Function

    <Fact>
    Public Sub TheWorkflowMenuStoresTheChoiceWithTheActiveBatchClass()
        Dim oApp As AdminApplication = Invoices()
        Dim oCtrl As Object = Workflow(oApp)
        Assert.True(Fire(oCtrl, 15, WorkflowMenu,
            Sub(f)
                ' On the first opening nothing is stored, and the defaults are manual validation
                ' at 95.
                Assert.True(Dialogs.Find(Of RadioButton)(f, "OptManuallyValidate").Checked)
                Assert.Equal(95, Dialogs.Find(Of TrackBar)(f, "SliderConfidence").Value)
                Dialogs.Find(Of RadioButton)(f, "OptSkipManual").Checked = True
                Dialogs.Find(Of TrackBar)(f, "SliderConfidence").Value = 80
                Dialogs.Find(Of Button)(f, "cmdOK").PerformClick()
            End Sub))
        ' Skip manual at 80 is stored as the plain "80".
        Assert.Equal("80", oApp.ActiveBatchClass.CustomStorageString(Setting))

        Assert.True(Fire(oCtrl, 15, WorkflowMenu,
            Sub(f)
                Dialogs.Find(Of RadioButton)(f, "OptManuallyValidate").Checked = True
                Dialogs.Find(Of Button)(f, "cmdOK").PerformClick()
            End Sub))
        ' A new AdminApplication reads the batch class again, so this shows that "-80" was saved
        ' and not only held in oApp. The slider kept 80 while the option changed.
        Assert.Equal("-80", New AdminApplication().BatchClasses.Single().CustomStorageString(Setting))

        ' Action 14, or action 15 with another menu text, shows no dialog. The answer only hides a
        ' form if one does appear.
        Assert.False(Fire(oCtrl, 14, WorkflowMenu, Sub(f) f.Hide()))
        Assert.False(Fire(oCtrl, 15, "Another Menu", Sub(f) f.Hide()))
    End Sub

    <Fact>
    Public Sub TheDialogShowsTheStoredChoiceAndCancelKeepsIt()
        Dim oApp As AdminApplication = Invoices()
        ' "-70" stands for manual validation at 70.
        oApp.ActiveBatchClass.CustomStorageString(Setting) = "-70"
        Dim oCtrl As Object = Workflow(oApp)
        Fire(oCtrl, 15, WorkflowMenu,
            Sub(f)
                Assert.True(Dialogs.Find(Of RadioButton)(f, "OptManuallyValidate").Checked)
                Assert.Equal(70, Dialogs.Find(Of TrackBar)(f, "SliderConfidence").Value)
                ' While manual validation is chosen, the slider is disabled.
                Assert.False(Dialogs.Find(Of TrackBar)(f, "SliderConfidence").Enabled)
                Dialogs.Find(Of RadioButton)(f, "OptSkipManual").Checked = True
                ' Cancelling after changing the option must leave the stored string as it was.
                Dialogs.Find(Of Button)(f, "cmdCancel").PerformClick()
            End Sub)
        Assert.Equal("-70", oApp.ActiveBatchClass.CustomStorageString(Setting))

        oApp.ActiveBatchClass.CustomStorageString(Setting) = "60"
        ' A new control reads the "60" when its dialog opens.
        Fire(Workflow(oApp), 15, WorkflowMenu,
            Sub(f)
                Assert.True(Dialogs.Find(Of RadioButton)(f, "OptSkipManual").Checked)
                ' The label shows the slider value followed by a percent sign.
                Assert.Equal("60%", Dialogs.Find(Of Label)(f, "lblConfidence").Text)
                Assert.True(Dialogs.Find(Of TrackBar)(f, "SliderConfidence").Enabled)
                Dialogs.Find(Of Button)(f, "cmdCancel").PerformClick()
            End Sub)

        ' Always validate at 0 %, shown again by the control whose dialog was cancelled above.
        oApp.ActiveBatchClass.CustomStorageString(Setting) = "-0"
        Fire(oCtrl, 15, WorkflowMenu,
            Sub(f)
                Assert.True(Dialogs.Find(Of RadioButton)(f, "OptManuallyValidate").Checked)
                ' Even at 0, the minus sign still selects manual validation.
                Assert.Equal(0, Dialogs.Find(Of TrackBar)(f, "SliderConfidence").Value)
                Dialogs.Find(Of Button)(f, "cmdCancel").PerformClick()
            End Sub)
    End Sub

    ''' <summary>045's panel on a shown window, as the module shows it.</summary>
    Private Shared Function SetupPanel(oForm As Form) As Control
        ' Created by ProgId and taken as a Control, so the object must be a WinForms control
        ' before it can be added to the form.
        Dim oPanel As Control = CreateObject("SmpSetUp_NET.SmpSetUp")
        oForm.Controls.Add(oPanel)
        ' Showing the form creates the panel's window before its buttons are clicked.
        oForm.Show()
        Return oPanel
    End Function

    <Fact>
    Public Sub TheSetupPanelListsTheSetupObjects()
        ' The rows go in out of order; the sorted text expected below shows that the panel sorts
        ' each list by name.
        Sql("INSERT INTO BatchDef (Name) VALUES ('Orders'), ('Invoices')")
        Sql("INSERT INTO DocumentDef (Name) VALUES ('Invoice')")
        Sql("INSERT INTO FieldType (Name) VALUES ('Date'), ('Amount')")
        Sql("INSERT INTO FolderDef (Name) VALUES ('Customer')")
        Using oDialogs As New Dialogs(), oForm As New Form()
            Dim oPanel As Object = SetupPanel(oForm)
            ' The Application is set on the panel, late-bound, before any refresh button is
            ' clicked.
            oPanel.Application = New AdminApplication()
            For Each strList As String In {"BatchClasses", "DocumentClasses", "FieldTypes", "FolderClasses"}
                ' Each list has its own button, cmdRefresh plus the list name, which fills the
                ' text box named txt plus that name.
                Dialogs.Find(Of Button)(oPanel, "cmdRefresh" & strList).PerformClick()
            Next
            ' No refresh raised a message.
            Assert.Empty(oDialogs.Messages)
            ' Every name ends with vbCrLf, including the last one.
            Assert.Equal("Invoices" & vbCrLf & "Orders" & vbCrLf, Dialogs.Find(Of TextBox)(oPanel, "txtBatchClasses").Text)
            Assert.Equal("Invoice" & vbCrLf, Dialogs.Find(Of TextBox)(oPanel, "txtDocumentClasses").Text)
            Assert.Equal("Amount" & vbCrLf & "Date" & vbCrLf, Dialogs.Find(Of TextBox)(oPanel, "txtFieldTypes").Text)
            Assert.Equal("Customer" & vbCrLf, Dialogs.Find(Of TextBox)(oPanel, "txtFolderClasses").Text)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshBeforeTheApplicationIsSetShowsTheError()
        Using oDialogs As New Dialogs(), oForm As New Form()
            Dim oPanel As Control = SetupPanel(oForm)
            ' Old text is put in first, to show that the failed refresh clears the box.
            Dialogs.Find(Of TextBox)(oPanel, "txtFieldTypes").Text = "old"
            Dialogs.Find(Of Button)(oPanel, "cmdRefreshFieldTypes").PerformClick()
            ' Lets pending window messages run before the messages are counted.
            Application.DoEvents()
            ' With no Application set, a refresh shows exactly one message and leaves the box
            ' empty.
            Assert.Single(oDialogs.Messages)
            Assert.Equal("", Dialogs.Find(Of TextBox)(oPanel, "txtFieldTypes").Text)
        End Using
    End Sub
End Class
