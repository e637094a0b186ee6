''' <summary>
''' Represents one document class at runtime: its index fields plus a list of validation plug-in
''' associations, each holding a plug-in object created for it. InitDB loads both once. After that,
''' RuntimeEvent sends an event to each plug-in in order, RuntimeScriptEvent routes a named call to
''' the first matching plug-in, and CatchesRuntimeEvent answers whether any plug-in wants an event.
''' The controller field is set just before a plug-in call and cleared in Finally. Plug-ins that
''' read Caller, SupportsUI or ErrorMessage through their runtime data therefore reach the calling
''' controller only during that call.
''' </summary>
Friend Class ValPluginDocumentClass
    Private m_strName As String
    ''' <summary>
    ''' Bitwise OR of every association's RuntimeEventsCaught mask, so a single AND in
    ''' CatchesRuntimeEvent rules out any event that no plug-in handles.
    ''' </summary>
    Private m_lRuntimeEventsCaught As Integer
    Private m_oController As ValPluginRuntimeController
    Private m_oIndexFields As IndexFields
    Private m_oDataCollection As New List(Of ValPluginRuntimeData)

    Friend Sub InitDB(ByVal oController As ValPluginRuntimeController, ByRef oAbsDocumentClass As Galtarix.AbsDB.AbsDocumentDef)
        m_oController = Nothing
        m_strName = oAbsDocumentClass.Name()
        m_oIndexFields = New IndexFields
        m_oIndexFields.InitDB(oAbsDocumentClass)

        ' Get all runtime validation plugins...
        Dim oAssocColl As Galtarix.AbsDB.AbsValidationPlugInAssocColl = oAbsDocumentClass.GetValidationPlugInAssocColl(2, Galtarix.AbsDB.AbsCollType.kAbsCollAll)
        Dim oItemEnum As System.Collections.IEnumerator = Nothing

        Dim oAbsValidationPluginAssoc As Galtarix.AbsDB.AbsValidationPlugInAssoc
        Dim oPluginData As ValPluginRuntimeData
        m_lRuntimeEventsCaught = 0
        Try
            oItemEnum = oAssocColl.GetEnumerator
            Do While oItemEnum.MoveNext()
                oAbsValidationPluginAssoc = CType(oItemEnum.Current(), Galtarix.AbsDB.AbsValidationPlugInAssoc)
                oPluginData = New ValPluginRuntimeData
                oPluginData.InitDB(Me, oAbsValidationPluginAssoc)
                m_oDataCollection.Add(oPluginData)
                ' Example: associations with masks 1 and 4 give 5, so event value 4 passes the
                ' quick test in CatchesRuntimeEvent and event value 2 fails it.
                m_lRuntimeEventsCaught = m_lRuntimeEventsCaught Or oPluginData.RuntimeEventsCaught
            Loop
        Finally
            ' Dispose the item enumerator
            If TypeOf (oItemEnum) Is IDisposable Then CType(oItemEnum, IDisposable).Dispose()
        End Try

    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_strName
        End Get
    End Property

    Public ReadOnly Property Controller() As ValPluginRuntimeController
        Get
            Return m_oController
        End Get
    End Property

    Public ReadOnly Property IndexFields() As IndexFields
        Get
            Return m_oIndexFields
        End Get
    End Property

    Public ReadOnly Property HasPlugins() As Boolean
        Get
            Return (m_oDataCollection.Count > 0)
        End Get
    End Property

    Public Function RuntimeEvent(ByVal oController As ValPluginRuntimeController, ByVal nEventType As DorvolinValPluginRuntimeEvent) As Galtarix.ValPMgr.DorvolinValPluginRuntimeResult
        Try
            ' Clearing Changed first makes IndexesChanged report only the writes that plug-ins
            ' make during this dispatch.
            m_oIndexFields.Changed = False
            Dim oPluginData As ValPluginRuntimeData
            Dim oPlugin As IValPluginRuntime
            Dim nResult As DorvolinValPluginRuntimeResult
            For Each oPluginData In m_oDataCollection
                oPlugin = oPluginData.Plugin
                m_oController = oController
                nResult = oPlugin.RuntimeEvent(nEventType, oPluginData)
                ' The first result other than success stops the loop and is returned, so later
                ' plug-ins never see the event. An exception also propagates, after Finally has
                ' cleared the controller.
                If nResult <> DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess Then
                    Return nResult
                End If
            Next
            Return DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess
        Finally
            m_oController = Nothing
        End Try

    End Function

    Public Function RuntimeScriptEvent(ByVal oController As ValPluginRuntimeController, ByVal strName As String, ByVal strParam As String) As String
        Try
            m_oIndexFields.Changed = False
            Dim oPluginData As ValPluginRuntimeData
            Dim oPlugin As IValPluginRuntime
            For Each oPluginData In m_oDataCollection
                ' Names are compared without regard to case, and only the first match runs. When
                ' nothing matches, an ApplicationException built from the ScriptNotFoundError
                ' resource is thrown.
                If oPluginData.Name.Equals(strName, StringComparison.OrdinalIgnoreCase) Then
                    oPlugin = oPluginData.Plugin
                    m_oController = oController
                    Return oPlugin.RuntimeScriptEvent(oPluginData, strParam)
                End If
            Next
            Throw New ApplicationException(String.Format(My.Resources.ScriptNotFoundError, strName))
        Finally
            m_oController = Nothing
        End Try

    End Function

    Public Function CatchesRuntimeEvent(ByVal oController As ValPluginRuntimeController, ByVal nEventType As DorvolinValPluginRuntimeEvent) As Boolean

        Const kVBFalse As Integer = 0

        Dim lEvent As Integer
        Dim strIndexField As String
        Dim oPluginData As ValPluginRuntimeData

        ' Get the event type
        lEvent = CInt(nEventType)

        ' Examine them to see if any of them
        ' catch this runtime event
        If (lEvent And m_lRuntimeEventsCaught) = kVBFalse Then
            Return False
        End If

        ' Loop through each plug-in in this collection
        For Each oPluginData In m_oDataCollection

            ' Get the index field name
            strIndexField = oPluginData.ProcessOnlyIndexFieldName

            ' If the collection doesn't have an index field
            ' affinity, or if it does and the index fields match,
            ' then we're OK
            If (lEvent And oPluginData.RuntimeEventsCaught) <> kVBFalse AndAlso (String.IsNullOrEmpty(strIndexField) Or (strIndexField = oController.IndexField)) Then
                Return True
            End If

        Next

        ' If we made it this far without returning True, then
        ' this document class doesn't catch this runtime event
        ' for whatever reason
        Return False

    End Function
End Class
