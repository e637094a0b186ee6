' Runs a database lookup for the validation plugin at runtime and writes the matching row's
' columns into the document's index fields. The host calls RuntimeEvent, which stores the event
' data and type in fields and dispatches on the event. The load event configures m_oValidation,
' and the unload event clears the lookup connection cache and disposes it. The four document and
' field events go through ValidationApplies, DoDatabaseLookup and then the no-match,
' multiple-match or fill step. The module-wide g_oLookup returns rows as XML, which
' XMLStringToDataTable turns into a table of strings, and RuntimeScriptEvent serves script calls
' through the same lookup with a caller-supplied parameter.
Imports Galtarix.ValPMgr
Imports Galtarix.RENLETEC.Xml
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports DbValPlugin.Help

''' <summary>
''' The fixed GUID and ProgId are how COM clients locate this class, and ClassInterfaceType.None
''' exposes it only through the interfaces it implements, so changing any of them breaks existing
''' registrations.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.Guid("75663BDC-4656-426E-9171-CC968CFF8123")>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("DbValPlugin.DbValPluginRuntime")> _
Public Class DbValPluginRuntime
    Implements IValPluginRuntime
    Implements IDisposable

    ''' <summary>
    ''' Replaced on every RuntimeEvent and RuntimeScriptEvent call, so the helper methods act on the
    ''' data of the call in progress.
    ''' </summary>
    Private m_oRuntimeData As ValPluginRuntimeData ' Runtime Data
    ''' <summary>
    ''' Created with the instance and configured by LoadValidation; its trigger, match behaviors,
    ''' column mappings and input field drive the later lookup steps.
    ''' </summary>
    Private m_oValidation As New DbValidation

    ''' <summary>
    ''' Read by ValidationApplies to match the event in progress against the configured trigger.
    ''' </summary>
    Private m_lEventType As DorvolinValPluginRuntimeEvent   'Runtime Event Type
    Private m_strMatchColumn As String

    ''' <summary>
    ''' Returns Success for the load, unload and setup-error events and for any event it does not
    ''' list; the four document and field events return whatever DoDatabaseValidation decides.
    ''' </summary>
    Private Function RuntimeEvent(ByVal nEventType As DorvolinValPluginRuntimeEvent, ByVal oRuntimeData As ValPluginRuntimeData) As DorvolinValPluginRuntimeResult Implements IValPluginRuntime.RuntimeEvent
        Dim udtStatus As DorvolinValPluginRuntimeResult  ' Result of the runtime process
        m_oRuntimeData = oRuntimeData
        m_lEventType = nEventType

' Target of the Retry jump; resetting udtStatus here keeps a retried pass from reusing the result
' of the pass that failed.
Try_Handler:
        'Set the return type to default
        udtStatus = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess
        Try
            Select Case nEventType
                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventLoadValidation
                    udtStatus = LoadValidation()

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventUnloadValidation
                    udtStatus = UnloadValidation()

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventDocumentPreProcess
                    udtStatus = DoDatabaseValidation()

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventDocumentPostProcess
                    udtStatus = DoDatabaseValidation()

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventFieldPreProcess
                    udtStatus = DoDatabaseValidation()

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventFieldPostProcess
                    udtStatus = DoDatabaseValidation()

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventHasSetupError
                    udtStatus = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess

                Case Else
                    udtStatus = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess
            End Select

            RuntimeEvent = udtStatus
        Catch e As Exception
            'copied from pl 5 dll (had additional exception mgmt there)
            Dim ee = New DbvError(m_oRuntimeData.Name, e.Message, True)
            Dim eeResult = ee.ShowDialog
            ee.Dispose()
            ' Every caught exception first shows the DbvError dialog; Retry reruns the whole
            ' dispatch from Try_Handler, and any other button falls through to the classification
            ' below.
            If Windows.Forms.DialogResult.Retry = eeResult Then
                GoTo Try_Handler
            End If
          
            'copied from pl 5 dll (had additional exception mgmt there)
            If TypeOf e Is FormatException OrElse TypeOf e Is OverflowException OrElse _
                (TypeOf e Is OdbcException AndAlso _
                (e.Message.Contains("CLI0111E") OrElse e.Message.Contains("CLI0112E") OrElse e.Message.Contains("CLI0113E") OrElse e.Message.Contains("CLI0114E") OrElse
                    e.Message.Contains("SQL0420N"))) Then

                ' Conversion errors and the listed ODBC message codes are treated like a failed
                ' match unless FatalErrorToQC is set: Continue yields Success and any other
                ' behavior yields RetEdt, while with FatalErrorToQC set the exception is rethrown
                ' to the host.
                If m_oValidation IsNot Nothing AndAlso Not m_oValidation.FatalErrorToQC Then
                    If m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue Then
                        udtStatus = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess
                    Else
                        udtStatus = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultRetEdt
                    End If
                Else
                    Throw
                End If
            ElseIf m_oValidation IsNot Nothing AndAlso Not m_oValidation.FatalErrorToQC AndAlso m_oValidation.NoMatchBehavior <> DorvolinDbValNoMatch.DorvolinDbValNoMatchRemainOnField Then
                'database validation failed. 
                If m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue Then
                    MessageBox.Show(My.Resources.Resources.strLookupFailure, My.Resources.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    udtStatus = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess
                Else
                    ' Also reached when NoMatchBehavior is None: HandleNoMatch throws
                    ' InvalidNoMatchBehaviorException, it is caught here, and RetEdt is returned
                    ' instead of the exception reaching the host.
                    udtStatus = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultRetEdt
                End If
            Else
                ' With FatalErrorToQC set, or with RemainOnField chosen, the exception reaches the
                ' host after the dialog has been shown.
                Throw
            End If

            RuntimeEvent = udtStatus
        End Try
    End Function

    ''' <summary>
    ''' Uses the current value of the configured input field as the lookup parameter, and builds the
    ''' query by passing the stored setup string and strParam through UpdateRuntimeParam. Returns
    ''' the lookup's XML, which XMLStringToDataTable receives by reference and rewrites with
    ''' reformatted dates and numbers; an empty reply is returned unchanged.
    ''' </summary>
    Private Function RuntimeScriptEvent(ByVal oRuntimeData As ValPluginRuntimeData, ByVal strParam As String) As String Implements IValPluginRuntime.RuntimeScriptEvent
        Dim dt As DataTable
        Dim p As String, strQuery As String
        RuntimeScriptEvent = String.Empty

        m_oRuntimeData = oRuntimeData

        m_lEventType = DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventScriptFunction
        p = m_oRuntimeData.IndexFields(m_oValidation.InputIndexField).Value
        ' g_oLookup lives at module level, so the first instance that needs it creates it, and
        ' plugin instances in the process then share it.
        If g_oLookup Is Nothing Then
            g_oLookup = New DBLookup.DBLookupMgr()
        End If
        'Init must be called before calling the Lookup method
        g_oLookup.Init(False)
        strQuery = m_oValidation.UpdateRuntimeParam(m_oRuntimeData.CustomStorageString, strParam)
        RuntimeScriptEvent = g_oLookup.Lookup(strQuery, p)
        'Lookup passes back the rows in an XML string and the code takes that and converts it to a dataset
        dt = New DataTable
        If Len(RuntimeScriptEvent) > 0 Then dt = XMLStringToDataTable(RuntimeScriptEvent)
    End Function

    ''' <summary>
    ''' Must run before the lookup events, because ValidationApplies and DoDatabaseLookup read the
    ''' trigger, the behaviors and the input field from m_oValidation.
    ''' </summary>
    Public Function LoadValidation() As DorvolinValPluginRuntimeResult
        m_oValidation.Mode = DorvolinDbValMode.DorvolinDbValModeRuntime
        m_oValidation.Name = m_oRuntimeData.Name
        m_oValidation.Load(m_oRuntimeData, False)
        Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess
    End Function

    'PR5011
    Public Function UnloadValidation() As DorvolinValPluginRuntimeResult
        'release the cache of any connections to external log files
        If g_oLookup IsNot Nothing Then
            ' The lookup manager object itself stays in g_oLookup for later calls; only its cached
            ' connections are dropped.
            g_oLookup.Lookup("ClearConnectionCache", "")
        End If
        Dispose()
        Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess
    End Function

    ''' <summary>
    ''' Starts from ErrorDefault and moves to Success only when the validation does not apply to
    ''' this event or the lookup reports success. A RemainOnField outcome or a cancelled choice
    ''' therefore returns ErrorDefault, with the error message already stored by the handler.
    ''' </summary>
    Public Function DoDatabaseValidation() As DorvolinValPluginRuntimeResult
        Dim lngCustomErr As Integer, strErrSource As String = String.Empty
        DoDatabaseValidation = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultErrorDefault

        If ValidationApplies() Then
            If DoDatabaseLookup(lngCustomErr) Then
                DoDatabaseValidation = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess
            End If
        Else
            DoDatabaseValidation = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultSuccess
        End If
    End Function

    ''' <summary>
    ''' Verification callers are skipped unless ApplyToVerification is set. Document events apply
    ''' when the trigger names that event, and field events also require the field being processed
    ''' to be the input field. For example, FieldPostProcess on field B with input field A returns
    ''' False. Any other event type raises DorvolinDbValErrInvalidTrigger.
    ''' </summary>
    Public Function ValidationApplies() As Boolean
        Dim blnSameIdxField As Boolean

        If (Not m_oValidation.ApplyToVerification) And (m_oRuntimeData.Caller = DorvolinValPluginRuntimeCaller.DorvolinValPluginRuntimeCallerVerify) Then
            ValidationApplies = False
        Else
            blnSameIdxField = (m_oRuntimeData.IndexFieldName = m_oValidation.InputIndexField)
            Select Case m_lEventType
                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventDocumentPreProcess
                    ValidationApplies = (m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPreProcess)

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventDocumentPostProcess
                    ValidationApplies = (m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPostProcess)

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventFieldPreProcess
                    ValidationApplies = ((m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPreProcess) And (blnSameIdxField))

                Case DorvolinValPluginRuntimeEvent.DorvolinValPluginRuntimeEventFieldPostProcess
                    ValidationApplies = ((m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPostProcess) And (blnSameIdxField))

                Case Else
                    'Not sure if we should be raising an error here...
                    Err.Raise(modEnums.DorvolinDbValResource.DorvolinDbValErrInvalidTrigger)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Decides by row count: no rows go to HandleNoMatch, two or more go to HandleMultipleMatch,
    ''' and exactly one row is copied into the index fields and counts as success.
    ''' </summary>
    Public Function DoDatabaseLookup(ByRef lngCustomError As Integer) As Boolean
        Dim rc As String
        Dim dt As DataTable

        'PR3200 FIX
        'the operation var was being used to pass the SELECT query into the lookup DLL and was not being set here in PL 5.
        Dim p As String, strQuery As String

        p = m_oRuntimeData.IndexFields(m_oValidation.InputIndexField).Value

        If g_oLookup Is Nothing Then
            g_oLookup = New DBLookup.DBLookupMgr()
        End If

        g_oLookup.Init(False)

        ' The stored setup string is passed as the query unchanged, whereas RuntimeScriptEvent
        ' first runs it through UpdateRuntimeParam.
        strQuery = m_oRuntimeData.CustomStorageString
        rc = g_oLookup.Lookup(strQuery, p)

        dt = New DataTable
        ' An empty reply leaves an empty table, so it is handled as no match.
        If Len(rc) > 0 Then
            dt = XMLStringToDataTable(rc)
        End If

        If dt.Rows.Count = 0 Then
            DoDatabaseLookup = HandleNoMatch()
        ElseIf dt.Rows.Count > 1 Then
            DoDatabaseLookup = HandleMultipleMatch(dt)
        Else
            FillIndexFields(dt.Rows(0))
            DoDatabaseLookup = True
        End If
    End Function

    ''' <summary>
    ''' RemainOnField stores a message naming the match column and returns False. Continue returns
    ''' True and leaves the fields as they are. None or any other value throws, and RuntimeEvent's
    ''' handler turns that into RetEdt or rethrows it.
    ''' </summary>
    Private Function HandleNoMatch() As Boolean
        Select Case m_oValidation.NoMatchBehavior
            Case DorvolinDbValNoMatch.DorvolinDbValNoMatchRemainOnField
                m_oRuntimeData.ErrorMessage = String.Format(My.Resources.Resources.strNoMatch, m_oValidation.LookupTable.MatchColumn)
                'runtime error dialog displayed
                Return False

            Case DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue
                'no runtime error; define an error message for noting in QC's event viewer
                'UI will be left unaltered
                Return True

            Case Else
                Throw New InvalidNoMatchBehaviorException()
        End Select
    End Function

    ''' <summary>
    ''' Choose lets the user pick one row in DbvMulti and fills the fields from it, returning False
    ''' on cancel. RemainOnField stores a message naming the match column. Continue accepts the
    ''' lookup without changing any field, and any other value throws.
    ''' </summary>
    Private Function HandleMultipleMatch(ByVal dataTable As DataTable) As Boolean
        Select Case m_oValidation.MultipleMatchBehavior
            Case DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchChoose
                Dim frmChoose As DbvMulti
                frmChoose = New DbvMulti
                Try
                    If DialogResult.OK = frmChoose.ShowForm(m_oValidation.Name, dataTable) Then
                        FillIndexFields(frmChoose.SelectedRow)
                        Return True
                    Else
                        Dim tmpOps As String = My.Resources.Resources.strUserCancel
                        Return False
                    End If
                Finally
                    ' Disposing in Finally releases the form on OK, on cancel and on any exception
                    ' from ShowForm or FillIndexFields.
                    frmChoose.Dispose()
                End Try

            Case DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchRemainOnField
                m_oRuntimeData.ErrorMessage = String.Format(My.Resources.Resources.strMultipleMatch, m_oValidation.LookupTable.MatchColumn)
                Return False

            Case DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchContinue
                Return True

            Case Else
                Throw New InvalidMultipleMatchBehaviorException()

        End Select
    End Function

    ''' <summary>
    ''' Copies each mapped lookup column from the row into its index field as a string, with DBNull
    ''' becoming an empty string, and sets its confidence to 100. A missing index field or a missing
    ''' result column is rethrown as IndexFieldNotFoundException or ColumnNotFoundException naming
    ''' it.
    ''' </summary>
    Public Sub FillIndexFields(ByVal dataRow As DataRow)
        For Each column As DbValColumn In m_oValidation.LookupTable.Columns.Values
            If column.IsMapped Then
                Dim idxField As IIndexField
                Dim Value As Object
                Dim strValue As String

                Try
                    ' m_oRuntimeData of obj type ValPluginRuntimeData. Index fields is Collection of IIndexField, indeed same as ValPluginRuntimeData.IndexField.
                    idxField = m_oRuntimeData.IndexFields(column.IndexField)
                Catch ex As Exception
                    Throw New IndexFieldNotFoundException(Nothing, column.IndexField, ex)
                End Try
                
                strValue = String.Empty
                Try
                    Value = dataRow(column.Name)
                    If Not IsDBNull(Value) Then
                        strValue = CStr(Value)
                    End If
                Catch ex As ArgumentException
                    Throw New ColumnNotFoundException(Nothing, column.Name, ex)
                End Try
                ' With NeverOverwrite set, only an empty index field is written: a field holding
                ' "X" keeps "X" and its confidence, even when the row holds another value.
                If Not m_oValidation.NeverOverwrite Or String.IsNullOrEmpty(idxField.Value) Then
                    idxField.Value = strValue
                    idxField.Confidence = 100 'set to high Confidence
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Expects Rows/Row/Columns/Column elements, with each Column carrying Name and DBDataType
    ''' attributes and its value as text; every table column is typed String. Dates and numbers are
    ''' normalized to the current culture both in the table and in the XML, and strXML is replaced
    ''' by the rewritten XML for the caller.
    ''' </summary>
    Private Function XMLStringToDataTable(ByRef strXML As String) As DataTable
        Dim dt As DataTable
        dt = New DataTable

        Dim strName As String
        Dim row As DataRow
        Dim strXMLDBDataType As String
        Dim dtValue As Date
        Dim sValue As String ''strValue is with Value property, here Value property is a string hence sValue, for IIndexField.Value property value is a string
        Dim Xml As New DataElement
        Dim rowSubElement As DataElement
        Dim columnSubElement As DataElement
        Dim xmlColumn As DataElement
        Dim xmlColumns As List(Of DataElement)
        Dim rows As DataElement

        '' To make sure the Value property of Galtarix.Xml.DataElement use to set xml
        Xml.SetXmlString(strXML)
        rows = Xml.FindSingleChildElementByName("Rows")

        'Use to get title in table header        
        Dim xmlSchema As DataElement
        Dim xmlColumnSchema As List(Of DataElement)
        ' Column names come from the first Row only, so every later row must use names from that
        ' list or the DataRow indexer throws.
        xmlSchema = rows.FindSingleChildElementByName("Row/Columns")
        xmlColumnSchema = xmlSchema.FindAllChildElementsByName("Column")
        For Each xmlColumn In xmlColumnSchema
            strName = xmlColumn.GetStringAttribute("Name", String.Empty)
            dt.Columns.Add(strName, GetType(String))
        Next

        'Assuming title which is already added are in order then writing rows and adding columns in that rows

        Dim xmlRows As List(Of DataElement)
        xmlRows = Xml.FindAllChildElementsByName("Rows/Row") '' Taking <ROWS> element
        '' Get the list of ROW element which has column information
        For Each rowSubElement In xmlRows
            xmlColumns = rowSubElement.FindAllChildElementsByName("Columns/Column") '' Taking the specific row's <ROW> element
            '' Get the list of COLUMNS element which has column's name and it's value
            row = dt.NewRow
            For Each columnSubElement In xmlColumns
                strName = columnSubElement.GetStringAttribute("Name", String.Empty)   ' To get the column name
                strXMLDBDataType = columnSubElement.GetStringAttribute("DBDataType", String.Empty)  'To get the Database type (datetime, string etc)
                If Len(columnSubElement.ElementText) > 0 Then
                    ' CDate and CStr both use the current culture, so a parsed date ends up as
                    ' text in that culture's default date format.
                    If strXMLDBDataType = "System.DateTime" Then
                        ' Validating the date with Index Field format i.e. MM/DD/YYYY HH:MM:SS AM/PM
                        dtValue = CDate(columnSubElement.ElementText) 'if wrong date format this should throw an exception
                        sValue = CStr(dtValue)
                        row(strName) = sValue
                        'Re-set the value back to ensure that the date format is the ODBC recognised format
                        columnSubElement.ElementText = sValue
                    ElseIf strXMLDBDataType = "System.Double" Or strXMLDBDataType = "System.Single" Or strXMLDBDataType = "System.Decimal" Then
                        Dim nValue As Double
                        nValue = 0
                        ' Invariant parsing is tried first, then the current culture. "1,234.5"
                        ' gives 1234.5, printed with the current culture's separators.
                        If Double.TryParse(columnSubElement.ElementText, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture.NumberFormat, nValue) Then
                            ' For example, under a culture whose decimal separator is a comma,
                            ' "2.5" parses invariantly to 2.5 and is stored as "2,5".
                            row(strName) = nValue.ToString(Globalization.CultureInfo.CurrentCulture.NumberFormat)
                            columnSubElement.ElementText = nValue.ToString(Globalization.CultureInfo.CurrentCulture.NumberFormat)
                        ElseIf Double.TryParse(columnSubElement.ElementText, nValue) Then
                            row(strName) = nValue.ToString(Globalization.CultureInfo.CurrentCulture.NumberFormat)
                            columnSubElement.ElementText = nValue.ToString(Globalization.CultureInfo.CurrentCulture.NumberFormat)
                        Else
                            ' Text that neither parse accepts is stored as it is and left
                            ' unchanged in the XML.
                            row(strName) = columnSubElement.ElementText
                        End If

                    Else
                        row(strName) = columnSubElement.ElementText
                    End If
                Else
                    ' An empty element yields an empty string, not DBNull.
                    row(strName) = columnSubElement.ElementText
                End If
            Next
            dt.Rows.Add(row) '' Adding column name and it's value in a table (dt)
        Next

        strXML = Xml.GetXmlString
        XMLStringToDataTable = dt
    End Function

    ''' <summary>
    ''' Only m_oValidation is disposed; the shared g_oLookup is left for other instances.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_oValidation.Dispose()
    End Sub
End Class
