Imports Galtarix.AbsDB
Imports Galtarix.ValPMgr

''' <summary>
''' The host's part for the validation plug-in manager (024): the Validation and Verification
''' modules create ValPMgr.ValPluginRuntimeController and the Administration module creates
''' ValPMgr.ValPluginSetupController, both by ProgId. The document classes, index fields and
''' plug-in associations are rows of the system database (DocumentDef, IndexField,
''' ValidationPlugIn, ValidationPlugInAssoc).
''' </summary>
Module Program
    Private Const Usage As String =
        "Galtarix.ValidationHost validate <DocumentDefID> [/verify] [<field>=<value> ...]" & vbLf &
        "Galtarix.ValidationHost script <DocumentDefID> <name> <param> [<field>=<value> ...]" & vbLf &
        "Galtarix.ValidationHost setup <ValidationPlugInAssocID> properties|publish|validate"

    Function Main(args As String()) As Integer
        Try
            Select Case If(args.Length < 2, "", args(0))
                Case "validate" : Return Validate(CInt(args(1)), args.Skip(2).ToArray())
                Case "script" : Return Script(CInt(args(1)), args(2), args(3), args.Skip(4).ToArray())
                Case "setup" : Return Setup(CInt(args(1)), args(2))
            End Select
            Console.Error.WriteLine(Usage)
            Return 2
        Catch e As Exception
            Console.Error.WriteLine(e.GetType().Name & ": " & e.Message)
            Return 1
        End Try
    End Function

    ''' <summary>The runtime controller with the document class prepared and the values typed in.</summary>
    Private Function Prepare(nDocumentDefID As Integer, astrValues As IEnumerable(Of String), eCaller As DorvolinValPluginRuntimeCaller) As ValPluginRuntimeController
        Dim oController As ValPluginRuntimeController = CreateObject("ValPMgr.ValPluginRuntimeController")
        oController.Session = New AbsOpsSession()
        oController.Caller = eCaller
        oController.PrepareDocumentClass(New AbsDocumentDef(oController.Session, nDocumentDefID))
        For Each strValue As String In astrValues
            Dim i As Integer = strValue.IndexOf("="c)
            oController.IndexFieldValue(strValue.Substring(0, i)) = strValue.Substring(i + 1)
        Next
        Return oController
    End Function

    ''' <summary>Fires the event when a plug-in catches it; prints and returns its result.</summary>
    Private Function Fire(oController As ValPluginRuntimeController, strEvent As String, eEvent As DorvolinValPluginRuntimeEvent) As DorvolinValPluginRuntimeResult
        If Not oController.CatchesRuntimeEvent(eEvent) Then Return DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess
        Dim eResult As DorvolinValPluginRuntimeResult = oController.RuntimeEvent(eEvent)
        Console.WriteLine("{0}{1}: {2}{3}", strEvent,
                          If(oController.IndexField = "", "", " " & oController.IndexField), CInt(eResult),
                          If(oController.ErrorMessage = "", "", " " & oController.ErrorMessage))
        Return eResult
    End Function

    ''' <summary>
    ''' One document as the Validation module runs it: load, document pre-process, each index field
    ''' pre and post, document post-process, unload; a failure stops the document. Prints the fields.
    ''' </summary>
    Private Function Validate(nDocumentDefID As Integer, args As String()) As Integer
        Dim eCaller As DorvolinValPluginRuntimeCaller = If(args.Contains("/verify"),
            DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerVerification,
            DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerValidation)
        Using oController As ValPluginRuntimeController = Prepare(nDocumentDefID, args.Where(Function(a) a <> "/verify"), eCaller)
            Dim eResult As DorvolinValPluginRuntimeResult = Fire(oController, "Load", DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventLoadValidation)
            If eResult = 0 Then eResult = Fire(oController, "DocumentPre", DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventDocPreProcess)
            Dim oFields As AbsIndexFieldColl = New AbsDocumentDef(oController.Session, nDocumentDefID).GetIndexFieldColl(2, AbsCollType.kAbsCollAll)
            For Each oField As AbsIndexField In oFields
                If eResult <> 0 Then Exit For
                oController.IndexField = oField.Name
                eResult = Fire(oController, "FieldPre", DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPreField)
                If eResult = 0 Then eResult = Fire(oController, "FieldPost", DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventPostField)
            Next
            If eResult = 0 Then
                oController.IndexField = ""
                eResult = Fire(oController, "DocumentPost", DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventDocPostProcess)
            End If
            oController.IndexField = ""
            Fire(oController, "Unload", DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventUnloadValidation)
            For Each oField As AbsIndexField In oFields
                Console.WriteLine("{0}={1} ({2})", oField.Name, oController.IndexFieldValue(oField.Name), oController.IndexFieldConfidence(oField.Name))
            Next
            Return If(eResult = 0, 0, 1)
        End Using
    End Function

    ''' <summary>A script's call of a plug-in by name, between the load and unload of the document class.</summary>
    Private Function Script(nDocumentDefID As Integer, strName As String, strParam As String, args As String()) As Integer
        Using oController As ValPluginRuntimeController = Prepare(nDocumentDefID, args, DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerValidation)
            Fire(oController, "Load", DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventLoadValidation)
            Try
                Console.WriteLine(oController.RuntimeScriptEvent(strName, strParam))
            Finally
                Fire(oController, "Unload", DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventUnloadValidation)
            End Try
            Return 0
        End Using
    End Function

    ''' <summary>
    ''' A setup event of the Administration module: prints the plug-in's messages, then the
    ''' association as stored (what the plug-in's Apply wrote).
    ''' </summary>
    Private Function Setup(nAssocID As Integer, strEvent As String) As Integer
        Dim eEvent As DorvolinValPluginSetupEvent = DirectCast([Enum].Parse(GetType(DorvolinValPluginSetupEvent), "DorvolinValPluginSetupEvent" & strEvent, True), DorvolinValPluginSetupEvent)
        Using oController As ValPluginSetupController = CreateObject("ValPMgr.ValPluginSetupController")
            oController.Session = New AbsAdminSession()
            oController.Association = New AbsValidationPlugInAssoc(oController.Session, nAssocID)
            Dim oMessages As List(Of String) = oController.SetupEvent(eEvent)
            For Each strMessage As String In oMessages
                Console.WriteLine(strMessage)
            Next
            Dim oAssoc As New AbsValidationPlugInAssoc(oController.Session, nAssocID)
            Console.WriteLine("Name={0}" & vbLf & "RuntimeEventsCaught={1}" & vbLf & "ProcessOnlyIndexFieldName={2}" & vbLf & "CustomStorageString={3}",
                              oAssoc.Name, oAssoc.RuntimeEventsCaught, oAssoc.ProcessOnlyIndexFieldName, oAssoc.CustomStorageString)
            Return If(oMessages.Count = 0, 0, 1)
        End Using
    End Function
End Module
