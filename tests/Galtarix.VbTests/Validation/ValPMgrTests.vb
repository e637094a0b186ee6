Imports System.IO
Imports System.Runtime.InteropServices
Imports Galtarix.AbsDB
Imports Galtarix.IKdoLib
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.ValPMgr

''' <summary>Each test runs on a server path of its own: a new system database.</summary>
Public MustInherit Class ValidationTest
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets a new folder, so each test has a system database of its own.
    ''' </summary>
    Protected ReadOnly Server As String = Path.Combine(Path.GetTempPath(), "galtarix-val-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The previous ServerPath is kept so that Dispose can put it back.
    ''' </summary>
    Private ReadOnly m_oServerPath As Object = AscentInfo.GetRegistrySetting("ServerPath", Nothing, False)

    Protected Sub New()
        Directory.CreateDirectory(Path.Combine(Server, "Config"))
        ' ServerPath is pointed at the new folder only after its Config subfolder exists.
        AscentInfo.SetRegistrySetting("ServerPath", Server, False)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' The setting is restored before the folder is deleted.
        AscentInfo.SetRegistrySetting("ServerPath", m_oServerPath, False)
        Directory.Delete(Server, True)
    End Sub

    ''' <summary>Runs SQL on the system database and returns the first column of the first row.</summary>
    Protected Shared Function Sql(strSql As String) As String
        ' Each call opens and closes its own connection, so a query sees what earlier calls wrote.
        ' A query that returns no row gives Nothing.
        Dim oDb As New KdoDatabase()
        oDb.Open()
        Try
            Dim oRs As KdoRecordset = oDb.OpenRecordset(strSql)
            Return If(oRs.EOF, Nothing, oRs.FieldValueString(0))
        Finally
            oDb.Close()
        End Try
    End Function

    ''' <summary>Document class 1 with the fields given, in order.</summary>
    Protected Shared Sub DocumentClass(ParamArray astrFields As String())
        Sql("INSERT INTO DocumentDef (DocumentDefID, Name) VALUES (1, 'Invoice')")
        For i As Integer = 0 To astrFields.Length - 1
            ' OrderNumber is the field's position in the argument list, counted from 0.
            Sql(String.Format("INSERT INTO IndexField (DocumentDefID, Name, OrderNumber) VALUES (1, '{0}', {1})", astrFields(i), i))
        Next
    End Sub

    ''' <summary>An association of the plug-in of that name with document class 1; returns its ID.</summary>
    Protected Shared Function Assoc(strPlugIn As String, strName As String, nEvents As Integer, strField As String, strStorage As String) As Integer
        ' The plug-in ID comes from its registered name, so an unknown name inserts no row. Single
        ' quotes in the storage are doubled because the settings are written into an SQL literal.
        ' The ID returned is the highest, which belongs to the row just added.
        Sql(String.Format("INSERT INTO ValidationPlugInAssoc (DocumentDefID, ValidationPlugInID, Name, RuntimeEventsCaught, ProcessOnlyIndexFieldName, CustomStorageString) " &
                          "SELECT 1, ValidationPlugInID, '{0}', {1}, '{2}', '{3}' FROM ValidationPlugIn WHERE Name = '{4}'", strName, nEvents, strField, strStorage.Replace("'", "''"), strPlugIn))
        Return CInt(Sql("SELECT max(ValidationPlugInAssocID) FROM ValidationPlugInAssoc"))
    End Function
End Class

''' <summary>
''' A validation plug-in as an installation registers one: its runtime class logs each call and
''' follows its association's stored settings: "fail" refuses the event with a message,
''' "field=value" fills that field.
''' </summary>
<ProgId("ValPMgrTests.Runtime")>
Public Class TestRuntimePlugin
    Implements IValPluginRuntime

    ''' <summary>
    ''' The list is shared because the manager creates its own instances through the ProgID.
    ''' ValPMgrTests clears it for each test.
    ''' </summary>
    Public Shared ReadOnly Calls As New List(Of String)

    Public Function RuntimeEvent(nEventType As DorvolinValPluginRuntimeEvent, oRuntimeData As ValPluginRuntimeData) As DorvolinValPluginRuntimeResult Implements IValPluginRuntime.RuntimeEvent
        ' Each entry reads, for example, "Filler 8 Number": the association name, the event number
        ' and the current field.
        Calls.Add(oRuntimeData.Name & " " & CInt(nEventType) & " " & oRuntimeData.IndexFieldName)
        ' "fail" splits to one part, and "Name=Smith" to two, which fill Name. Empty storage gives
        ' one empty part and changes nothing. A value holding a second "=" gives three parts and
        ' is ignored.
        Dim astr As String() = oRuntimeData.CustomStorageString.Split("="c)
        If astr(0) = "fail" Then
            oRuntimeData.ErrorMessage = oRuntimeData.Name & " refused"
            Return DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeCallerValidationError
        ElseIf astr.Length = 2 Then
            oRuntimeData.IndexFields(astr(0)).Value = astr(1)
            oRuntimeData.IndexFields(astr(0)).Confidence = 100
        End If
        Return DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess
    End Function

    Public Function RuntimeScriptEvent(oRuntimeData As ValPluginRuntimeData, strParam As String) As String Implements IValPluginRuntime.RuntimeScriptEvent
        ' The result is the script's parameter and Number's value, for example "p:42".
        Return strParam & ":" & oRuntimeData.IndexFields("Number").Value
    End Function
End Class

''' <summary>Its setup class: Properties edits and applies the settings, Publish reports the fields.</summary>
<ProgId("ValPMgrTests.Setup")>
Public Class TestSetupPlugin
    Implements IValPluginSetup

    Public Sub SetupEvent(nEventType As DorvolinValPluginSetupEvent, oSetupData As ValPluginSetupData) Implements IValPluginSetup.SetupEvent
        ' Properties changes all four settings and Apply stores them, which the test reads back as
        ' "Edited Lookup|8|Number|Number=7". Every other event returns one message per index
        ' field, in field order.
        If nEventType = DorvolinValPluginSetupEvent.DorvolinValPlugSetupEventProperties Then
            oSetupData.Name = "Edited " & oSetupData.Name
            oSetupData.RuntimeEventsCaught = 8
            oSetupData.ProcessOnlyIndexFieldName = oSetupData.IndexFieldDefinitions("Number").Name
            oSetupData.CustomStorageString = "Number=7"
            oSetupData.Apply()
        Else
            For Each oDef As IIndexFieldDefinition In oSetupData.IndexFieldDefinitions
                oSetupData.ReturnMessage(oDef.Name)
            Next
        End If
    End Sub
End Class

Public Class ValPMgrTests
    Inherits ValidationTest

    Public Sub New()
        ' The Test plug-in is registered under the ProgIDs of the two classes above, in this
        ' test's own system database.
        Sql("INSERT INTO ValidationPlugIn (Name, SetupProgID, RuntimeProgID) VALUES ('Test', 'ValPMgrTests.Setup', 'ValPMgrTests.Runtime')")
        TestRuntimePlugin.Calls.Clear()
    End Sub

    ''' <summary>
    ''' This sets no caller and runs no LoadValidation, so the tests here drive the controller
    ''' straight after the document class is prepared.
    ''' </summary>
    Private Function Prepare() As ValPluginRuntimeController
        Dim oController As ValPluginRuntimeController = CreateObject("ValPMgr.ValPluginRuntimeController")
        oController.Session = New AbsOpsSession()
        oController.PrepareDocumentClass(New AbsDocumentDef(oController.Session, 1))
        Return oController
    End Function

    <Fact>
    Public Sub RuntimeEventsRunThePluginsInOrderAndTheFirstFailureWins()
        DocumentClass("Number", "Name")
        ' All three associations catch mask 8. Only Filler is restricted to Number, and it runs
        ' first.
        Assoc("Test", "Filler", 8, "Number", "Name=Smith")
        Assoc("Test", "Refuser", 8, "", "fail")
        Assoc("Test", "Never", 8, "", "")
        Using oController As ValPluginRuntimeController = Prepare()
            Assert.True(oController.HasPlugins)
            oController.IndexFieldValue("Number") = "42"
            oController.IndexField = "Number"
            ' Filler fills Name and Refuser fails. The failure ends the run, so Never is not
            ' called.
            Dim eResult As DorvolinValPluginRuntimeResult = oController.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField)

            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeCallerValidationError, eResult)
            Assert.Equal("Refuser refused", oController.ErrorMessage)
            Assert.Equal({"Filler 8 Number", "Refuser 8 Number"}, TestRuntimePlugin.Calls)
            Assert.Equal("Smith", oController.IndexFieldValue("Name"))
            Assert.Equal(100, oController.IndexFieldConfidence("Name"))
            ' Number keeps its typed value. IndexesChanged is set because Filler wrote Name.
            Assert.Equal("42", oController.IndexFieldValue("Number"))
            Assert.True(oController.IndexesChanged)
        End Using
    End Sub

    <Fact>
    Public Sub AnEventIsCaughtByThePluginsMasksAndFields()
        DocumentClass("Number", "Name")
        ' Numbers catches mask 8 on Number only. Names catches mask 16 on Name only.
        Assoc("Test", "Numbers", 8, "Number", "")
        Assoc("Test", "Names", 16, "Name", "")
        Using oController As ValPluginRuntimeController = Prepare()
            oController.IndexField = "Number"
            ' CatchesRuntimeEvent is true only when an association's mask includes the event and
            ' its field matches the current one.
            Assert.False(oController.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPreField))
            Assert.True(oController.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField))
            oController.IndexField = "Other"
            Assert.False(oController.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField))
            ' Names catches another event on this field, Numbers this event on another field.
            oController.IndexField = "Name"
            Assert.False(oController.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField))
            ' Asking only checks the associations and calls no plug-in.
            Assert.Empty(TestRuntimePlugin.Calls)
        End Using
    End Sub

    <Fact>
    Public Sub AScriptCallsThePluginOfThatNameAndAnUnknownNameThrows()
        DocumentClass("Number")
        Assoc("Test", "Lookup", 0, "", "")
        Using oController As ValPluginRuntimeController = Prepare()
            oController.IndexFieldValue("Number") = "42"
            ' The name is found regardless of case, so "LOOKUP" reaches Lookup. The plug-in
            ' returns "p:42".
            Assert.Equal("p:42", oController.RuntimeScriptEvent("LOOKUP", "p"))
            Dim e As ApplicationException = Assert.Throws(Of ApplicationException)(Function() oController.RuntimeScriptEvent("Other", "p"))
            Assert.Equal("Error, script named 'Other' not found.", e.Message)
        End Using
    End Sub

    <Fact>
    Public Sub SetupPropertiesApplyTheSettingsAndPublishReturnsTheMessages()
        DocumentClass("Number", "Name")
        Dim nAssoc As Integer = Assoc("Test", "Lookup", 0, "", "")
        Using oController As ValPluginSetupController = CreateObject("ValPMgr.ValPluginSetupController")
            oController.Session = New AbsAdminSession()
            oController.Association = New AbsValidationPlugInAssoc(oController.Session, nAssoc)
            ' Properties returns no messages. The values read next are the ones the plug-in's
            ' Apply stored.
            Assert.Empty(oController.SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPlugSetupEventProperties))
            Assert.Equal("Edited Lookup|8|Number|Number=7",
                         Sql("SELECT Name || '|' || RuntimeEventsCaught || '|' || ProcessOnlyIndexFieldName || '|' || CustomStorageString FROM ValidationPlugInAssoc"))
            ' PublishWarnings returns one message per index field, in field order.
            Assert.Equal({"Number", "Name"}, oController.SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPlugSetupEventPublishWarnings))
        End Using
    End Sub

    <Fact>
    Public Sub PluginErrorsAreLoggedAsPluginErrors()
        ' The checked columns come from the message, module and line number arguments, and the row
        ' is logged as type 24.
        Dim oData As New ValPluginRuntimeData()
        oData.LogError(1, 2, 3, "lookup failed", "DbValPlugin", 99)
        Assert.Equal("24|DbValPlugin|99|lookup failed", Sql("SELECT LogType || '|' || Module || '|' || LineNumber || '|' || Message FROM ErrorLog"))
    End Sub
End Class
