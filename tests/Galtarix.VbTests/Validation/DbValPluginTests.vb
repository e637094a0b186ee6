Imports System.Data.Odbc
Imports System.IO
Imports Galtarix.AbsDB
Imports Galtarix.ValPMgr

''' <summary>
''' The database validation plug-in (042) as the validation plug-in manager (024) runs it, over a
''' lookup database of its own: SQLite through unixODBC's SQLite3 driver, under a data source name
''' that ODBCINI points at. Document class 1 has the index fields Number, Name and City.
''' </summary>
Public Class DbValPluginTests
    Inherits ValidationTest

    ''' <summary>
    ''' The random eight-character suffix gives each test its own odbc.ini section. Tests that need
    ''' an unreachable database replace this name in the stored settings with "Missing", and no
    ''' section defines that name.
    ''' </summary>
    Private ReadOnly Dsn As String = "Lookup" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Tick is raised from the message loop, so a dialog the plug-in shows modally runs the loop
    ''' that lets its answer be given while the call that opened it is still waiting.
    ''' </summary>
    Private ReadOnly m_oTimer As New Timer With {.Interval = 100}
    ''' <summary>
    ''' OnForm sets these and Answer reads them. Only one answer can wait at a time: a second OnForm
    ''' before the first window opens replaces it.
    ''' </summary>
    Private m_strForm As String
    Private m_oAnswer As Action(Of Form)

    Public Sub New()
        Dim strIni As String = Path.Combine(Server, "odbc.ini")
        ' The section points the data source at lookup.db in this test's server folder, which the
        ' base class deletes afterwards.
        File.WriteAllText(strIni, "[" & Dsn & "]" & vbLf & "Driver=SQLite3" & vbLf & "Database=" & Path.Combine(Server, "lookup.db") & vbLf)
        ' This must be set before the first connection opens, because unixODBC resolves the data
        ' source name from the file ODBCINI names.
        Environment.SetEnvironmentVariable("ODBCINI", strIni)
        Using oConnection As New OdbcConnection("DSN=" & Dsn)
            oConnection.Open()
            ' The rows give the cases the tests use: 42 has exactly one match, 7 has two
            ' (Jones/York and Brown/Hull), and 9 has none.
            For Each strSql As String In {"CREATE TABLE Customer (Number INTEGER, Name TEXT, City TEXT)", "INSERT INTO Customer VALUES (42, 'Smith', 'Leeds')",
                                          "INSERT INTO Customer VALUES (7, 'Jones', 'York')", "INSERT INTO Customer VALUES (7, 'Brown', 'Hull')"}
                Call New OdbcCommand(strSql, oConnection).ExecuteNonQuery()
            Next
        End Using
        ' Number, Name and City become the index fields of class 1 in that order, and the stored
        ' settings map the Name and City columns to them by name.
        DocumentClass("Number", "Name", "City")
        ' The handler is attached once. The timer stays stopped until OnForm starts it.
        AddHandler m_oTimer.Tick, AddressOf Answer
    End Sub

    Public Overrides Sub Dispose()
        ' The timer goes first, before the base class deletes the server folder and restores
        ' ServerPath.
        m_oTimer.Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>Does the user's part in the window of that name once it opens.</summary>
    Private Sub OnForm(strForm As String, oAnswer As Action(Of Form))
        ' Call this before the call that opens the window. That call blocks until the window
        ' closes, and the answer then runs from a timer tick inside the window's own message loop.
        m_strForm = strForm
        m_oAnswer = oAnswer
        m_oTimer.Start()
    End Sub

    ''' <summary>
    ''' Each tick checks every open form. A form whose name matches but which is not yet visible is
    ''' skipped until a later tick. The timer stops before the answer runs, so the answer runs once
    ''' even if the window stays open while it works.
    ''' </summary>
    Private Sub Answer(sender As Object, e As EventArgs)
        For Each oForm As Form In Application.OpenForms
            If oForm.Name = m_strForm AndAlso oForm.Visible Then
                m_oTimer.Stop()
                m_oAnswer(oForm)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' The settings the plug-in stores: Number looked up in Customer.Number, Name and City filled,
    ''' after the field (trigger 3); no match and several matches stay on the field unless told.
    ''' </summary>
    Private Function Storage(Optional strAttributes As String = "NoMatch=""1"" MultipleMatch=""1""") As String
        ' The match column is Number, and Name and City map to the index fields of those names.
        ' The tests show what the NoMatch and MultipleMatch values do: with 1 PostField returns
        ' ErrorDefault with a message, with 2 it succeeds and leaves the fields empty, and
        ' MultipleMatch 3 opens the DbvMulti dialog for the user to choose.
        Return "<Validation InputIndexField=""Number"" AutoFill=""1"" Trigger=""3"" " & strAttributes & "><Database Type=""2"" Connection=""" & Dsn & """>" &
               "<Table Name=""Customer"" Owner=""""><Columns><Column Name=""Number"" Match=""1"" /><Column Name=""Name"" IndexField=""Name"" />" &
               "<Column Name=""City"" IndexField=""City"" /></Columns></Table></Database></Validation>"
    End Function

    ''' <summary>The runtime controller with the document class prepared, loaded and the number typed in.</summary>
    Private Function Runtime(strNumber As String, Optional eCaller As DorvolinValPluginRuntimeCaller = DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerValidation) As ValPluginRuntimeController
        ' The order is needed: the session comes before the document definition built on it, and
        ' the caller is set before LoadValidation. Only after loading is Number typed in and made
        ' the current field, so a following PostField acts on it.
        Dim oController As ValPluginRuntimeController = CreateObject("ValPMgr.ValPluginRuntimeController")
        oController.Session = New AbsOpsSession()
        oController.Caller = eCaller
        oController.PrepareDocumentClass(New AbsDocumentDef(oController.Session, 1))
        Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, oController.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventLoadValidation))
        oController.IndexFieldValue("Number") = strNumber
        oController.IndexField = "Number"
        Return oController
    End Function

    Private Shared Function PostField(oController As ValPluginRuntimeController) As DorvolinValPluginRuntimeResult
        Return oController.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField)
    End Function

    ''' <summary>
    ''' The result is value/confidence for Name and then City. For example, "Smith/100 Leeds/100"
    ''' means the lookup filled both, while "/0 /0" means both stayed empty at zero confidence.
    ''' </summary>
    Private Shared Function Fields(oController As ValPluginRuntimeController) As String
        Return oController.IndexFieldValue("Name") & "/" & oController.IndexFieldConfidence("Name") & " " & oController.IndexFieldValue("City") & "/" & oController.IndexFieldConfidence("City")
    End Function

    <Fact>
    Public Sub AFieldLookupFillsTheMappedFieldsAtFullConfidence()
        ' The event mask 41 makes CatchesRuntimeEvent true for PostField, as asserted next. The
        ' empty field name leaves the association open to every field.
        Assoc("Database Validation", "Customers", 41, "", Storage())
        Using oController As ValPluginRuntimeController = Runtime("42")
            Assert.True(oController.CatchesRuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField))
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, PostField(oController))
            Assert.Equal("Smith/100 Leeds/100", Fields(oController))
            ' After moving to Name and emptying City, PostField still succeeds but leaves City
            ' empty. The lookup's input field is Number, so it does not run for Name.
            oController.IndexField = "Name"
            oController.IndexFieldValue("City") = ""
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, PostField(oController))
            Assert.Equal("", oController.IndexFieldValue("City"))
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, oController.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventUnloadValidation))
        End Using
    End Sub

    <Fact>
    Public Sub NoMatchOrSeveralMatchesStayOnTheFieldWithAMessageOrContinue()
        Assoc("Database Validation", "Customers", 41, "", Storage())
        ' No Customer row has Number 9. The message names the match column.
        Using oController As ValPluginRuntimeController = Runtime("9")
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultErrorDefault, PostField(oController))
            Assert.Equal("No row matches in column Number.", oController.ErrorMessage)
            ' Two rows have Number 7, so the same field now fails with the several-matches
            ' message.
            oController.IndexFieldValue("Number") = "7"
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultErrorDefault, PostField(oController))
            Assert.Equal("More than one row matches in column Number.", oController.ErrorMessage)
        End Using
        ' The stored settings are rewritten in place. The next controller loads them afresh and
        ' continues in both cases.
        Sql("UPDATE ValidationPlugInAssoc SET CustomStorageString = '" & Storage("NoMatch=""2"" MultipleMatch=""2""") & "'")
        Using oController As ValPluginRuntimeController = Runtime("7")
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, PostField(oController))
            ' Several matches with "continue" fill neither field.
            Assert.Equal("/0 /0", Fields(oController))
        End Using
    End Sub

    <Fact>
    Public Sub SeveralMatchesLetTheUserChooseTheRow()
        Assoc("Database Validation", "Customers", 41, "", Storage("NoMatch=""1"" MultipleMatch=""3"""))
        Using oController As ValPluginRuntimeController = Runtime("7")
            ' The answer is registered before PostField, which opens DbvMulti and waits. Making
            ' the grid's second row current picks the Brown/Hull match, as the next assertion
            ' shows.
            OnForm("DbvMulti", Sub(f)
                                   Dim oGrid As DataGridView = Dialogs.Find(Of DataGridView)(f, "matchDataGridView")
                                   oGrid.CurrentCell = oGrid.Rows(1).Cells(0)
                                   Dialogs.Find(Of Button)(f, "cmdOK").PerformClick()
                               End Sub)
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, PostField(oController))
            Assert.Equal("Brown/100 Hull/100", Fields(oController))
        End Using
    End Sub

    <Fact>
    Public Sub NeverOverwriteFillsOnlyEmptyFieldsAndVerificationSkipsTheLookup()
        Assoc("Database Validation", "Customers", 41, "", Storage("NoMatch=""1"" MultipleMatch=""1"" NeverOverwrite=""1"""))
        Using oController As ValPluginRuntimeController = Runtime("42")
            ' Name is typed before the lookup, so NeverOverwrite leaves it as "Smyth" at
            ' confidence 0 and fills only the empty City.
            oController.IndexFieldValue("Name") = "Smyth"
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, PostField(oController))
            Assert.Equal("Smyth/0 Leeds/100", Fields(oController))
        End Using
        ' Under the verification caller PostField succeeds but fills nothing.
        Using oController As ValPluginRuntimeController = Runtime("42", DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerVerification)
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, PostField(oController))
            Assert.Equal("/0 /0", Fields(oController))
        End Using
    End Sub

    <Fact>
    Public Sub ALookupErrorIsShownWithRetryAndThenGoesToTheCaller()
        ' "Missing" is not defined in odbc.ini, so the plug-in's connection fails.
        Assoc("Database Validation", "Customers", 41, "", Storage().Replace(Dsn, "Missing"))
        Using oController As ValPluginRuntimeController = Runtime("42")
            Dim strDetails As String = Nothing
            ' DbvError shows the ODBC text in txtDetails. Clicking OK lets the exception reach the
            ' caller instead of retrying.
            OnForm("DbvError", Sub(f)
                                   strDetails = Dialogs.Find(Of TextBox)(f, "txtDetails").Text
                                   Dialogs.Find(Of Button)(f, "cmdOK").PerformClick()
                               End Sub)
            ' The OdbcException comes out of RuntimeEvent once the dialog has closed, and by then
            ' strDetails has been set.
            Assert.Throws(Of OdbcException)(Function() PostField(oController))
            Assert.Contains("Data source name not found", strDetails)
        End Using
    End Sub

    <Fact>
    Public Sub AScriptLooksUpWithItsOwnQueryAndGetsTheRowsAsXml()
        ' With no events caught, the association runs only when a script calls it by its name.
        Assoc("Database Validation", "Customers", 0, "", Storage())
        Using oController As ValPluginRuntimeController = Runtime("7")
            ' The one Int32 parameter takes Number's value 7, so both rows with that number come
            ' back in insert order.
            Dim strXml As String = oController.RuntimeScriptEvent("Customers", "<Query><CommandText ParameterDataType=""System.Int32"">SELECT City FROM Customer WHERE Number = ?</CommandText></Query>")
            ' Assert.Matches reads the expected text as a regular expression. This text has no
            ' special characters, so it matches as written.
            Assert.Matches("<Rows><Row><Columns><Column Name=""City"" DBDataType=""System.String"">York</Column></Columns></Row>" &
                           "<Row><Columns><Column Name=""City"" DBDataType=""System.String"">Hull</Column></Columns></Row></Rows>", strXml)
        End Using
    End Sub

    ''' <summary>
    ''' Each call opens a new controller on an admin session, loads the association by ID, runs one
    ''' setup event and returns that event's messages. Each event therefore sees what earlier events
    ''' stored.
    ''' </summary>
    Private Function Setup(nAssoc As Integer, eEvent As DorvolinValPluginSetupEvent) As List(Of String)
        Using oController As ValPluginSetupController = CreateObject("ValPMgr.ValPluginSetupController")
            oController.Session = New AbsAdminSession()
            oController.Association = New AbsValidationPlugInAssoc(oController.Session, nAssoc)
            Return oController.SetupEvent(eEvent)
        End Using
    End Function

    <Fact>
    Public Sub PropertiesStoreTheChosenSettingsThatTheLookupThenUses()
        ' The association starts with no stored settings and no events. The properties dialog
        ' fills in both.
        Dim nAssoc As Integer = Assoc("Database Validation", "Customers", 0, "", "")
        Dim strShown As String = Nothing
        OnForm("DbValPropertiesDialog",
               Sub(f)
                   Dialogs.Find(Of ComboBox)(f, "cboDatabaseTypes").SelectedIndex = 1
                   Dialogs.Find(Of TextBox)(f, "txtConnection").Text = Dsn
                   Dialogs.Find(Of TabControl)(f, "tabDatabase").SelectedIndex = 1
                   Dialogs.Find(Of ComboBox)(f, "cboIndexFields").Text = "Number"
                   Dialogs.Find(Of ComboBox)(f, "cboTables").Text = "Customer"
                   Dialogs.Find(Of ComboBox)(f, "cboColumns").Text = "Number"
                   Dialogs.Find(Of CheckBox)(f, "chkAutoFill").Checked = True
                   Dim oGrid As DataGridView = Dialogs.Find(Of DataGridView)(f, "databaseColumnDataGridView")
                   For Each oRow As DataGridViewRow In oGrid.Rows
                       ' The first cell is the column name and the second the index field. Every
                       ' column except the match column is mapped to the index field of the same
                       ' name.
                       If CStr(oRow.Cells(0).Value) <> "Number" Then oRow.Cells(1).Value = oRow.Cells(0).Value
                   Next
                   ' This choice makes the lookup run on DocPostProcess, so the runtime part below
                   ' clears the current field and fires that event.
                   Dialogs.Find(Of RadioButton)(f, "optDocumentPostprocess").Checked = True
                   Dialogs.Find(Of Button)(f, "cmdOK").PerformClick()
               End Sub)
        Assert.Empty(Setup(nAssoc, DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventProperties))

        ' 49 is the event mask the dialog stores for the choices made above.
        Assert.Equal("49", Sql("SELECT RuntimeEventsCaught FROM ValidationPlugInAssoc"))
        Dim strStorage As String = Sql("SELECT CustomStorageString FROM ValidationPlugInAssoc")
        ' The match column's type is stored with it: Number is an INTEGER column.
        Assert.Contains("<Table Name=""Customer"" Owner=""""><Columns><Column Name=""Number"" Match=""1"" IsNumeric=""1"" /><Column Name=""Name"" IndexField=""Name"" />" &
                        "<Column Name=""City"" IndexField=""City"" /></Columns></Table>", strStorage)
        Using oController As ValPluginRuntimeController = Runtime("42")
            oController.IndexField = ""
            Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess, oController.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventDocPostProcess))
            Assert.Equal("Smith/100 Leeds/100", Fields(oController))
        End Using

        ' Opened again, the dialog shows what was stored.
        OnForm("DbValPropertiesDialog",
               Sub(f)
                   Dim oGrid As DataGridView = Dialogs.Find(Of DataGridView)(f, "databaseColumnDataGridView")
                   strShown = Dialogs.Find(Of ComboBox)(f, "cboTables").Text & " " & String.Join(",", oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value))
                   Dialogs.Find(Of Button)(f, "cmdCancel").PerformClick()
               End Sub)
        Assert.Empty(Setup(nAssoc, DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventProperties))
        ' Number, the match column, shows no index field. Name and City come back mapped as saved.
        Assert.Equal("Customer Number=,Name=Name,City=City", strShown)
    End Sub

    <Fact>
    Public Sub PublishReportsAnUnreachableDatabaseAndValidateAMissingTableOrIndexField()
        Dim nAssoc As Integer = Assoc("Database Validation", "Customers", 41, "", Storage().Replace(Dsn, "Missing"))
        ' An unreachable database gives two Publish messages: a fixed one, then the ODBC text.
        ' Validate with the same settings reports nothing.
        Dim oMessages As List(Of String) = Setup(nAssoc, DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventPublish)
        Assert.Equal("Unable to connect to the validation database.", oMessages(0))
        Assert.Contains("Data source name not found", oMessages(1))
        Assert.Empty(Setup(nAssoc, DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventValidate))

        ' A table that does not exist is silent at Publish and is reported only by Validate.
        Sql("UPDATE ValidationPlugInAssoc SET CustomStorageString = '" & Storage().Replace("Name=""Customer""", "Name=""Gone""") & "'")
        Assert.Empty(Setup(nAssoc, DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventPublish))
        Assert.Equal({"A database column used by this validation is missing."}, Setup(nAssoc, DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventValidate))

        ' Town is not an index field of class 1, so Validate reports the missing index field.
        Sql("UPDATE ValidationPlugInAssoc SET CustomStorageString = '" & Storage().Replace("IndexField=""City""", "IndexField=""Town""") & "'")
        Assert.Empty(Setup(nAssoc, DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventPublish))
        Assert.Equal({"An index field used by this validation is missing."}, Setup(nAssoc, DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventValidate))
    End Sub
End Class
