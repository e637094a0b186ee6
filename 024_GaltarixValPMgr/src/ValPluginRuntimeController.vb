' COM entry point through which a host drives validation plug-ins. PrepareDocumentClass loads a
' document class once, caches it by name and makes it current. RuntimeEvent, RuntimeScriptEvent
' and CatchesRuntimeEvent then forward to that current class and pass this controller along, so
' plug-ins can read its Caller, IndexField, SupportsUI and ErrorMessage. The index-field
' properties read and write the current class's IndexFields, and Dispose releases the session
' object if one was assigned.
Imports System.Runtime.InteropServices

<ProgId("ValPMgr.ValPluginRuntimeController"), _
Guid("7B0E350A-F4C7-431A-8AF1-5B61C6AEF1EB"), _
ClassInterface(ClassInterfaceType.None), _
ComVisible(True)> _
Public Class ValPluginRuntimeController
    Implements IValPluginRuntimeController
    Implements IDisposable

    ''' <summary>
    ''' Cache of loaded document classes keyed by name. Entries are only ever added, so switching
    ''' back to a class reuses its plug-ins and its index-field values.
    ''' </summary>
    Private m_oDocumentClasses As New Dictionary(Of String, ValPluginDocumentClass)
    ''' <summary>
    ''' The current class, which stays Nothing until PrepareDocumentClass or the DocumentClass
    ''' setter runs. While it is Nothing, most members return a neutral result or throw.
    ''' </summary>
    Private m_oDocumentClass As ValPluginDocumentClass
    Private m_oAbsOpsSession As Galtarix.AbsDB.AbsOpsSession
    Private m_strIndexField As String = String.Empty
    Private m_nCaller As DorvolinValPluginRuntimeCaller = DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerUnknown
    Private m_bSupportsUI As Boolean
    Private m_strErrorMessage As String = String.Empty

    Public Property Session() As Galtarix.AbsDB.AbsOpsSession Implements IValPluginRuntimeController.Session
        Get
            Return m_oAbsOpsSession
        End Get
        Set(ByVal Value As Galtarix.AbsDB.AbsOpsSession)
            m_oAbsOpsSession = Value
        End Set
    End Property

    Public Property DocumentClass() As String Implements IValPluginRuntimeController.DocumentClass
        Get
            If m_oDocumentClass Is Nothing Then
                Return String.Empty
            Else
                Return m_oDocumentClass.Name
            End If
        End Get
        Set(ByVal Value As String)
            ' Only a name already in the cache can be selected. Any other name throws
            ' KeyNotFoundException before either field changes. A successful selection clears
            ' IndexField, so a field affinity never carries over from one class to another.
            m_oDocumentClass = m_oDocumentClasses.Item(Value)
            m_strIndexField = String.Empty
        End Set
    End Property

    ''' <summary>
    ''' Unlike IndexFieldConfidence, this property is not mapped to the COM interface. It needs a
    ''' current class and throws for an unknown field name.
    ''' </summary>
    Public Property IndexFieldValue(ByVal strIndexFieldName As String) As String
        Get
            Return m_oDocumentClass.IndexFields.Item(strIndexFieldName).Value
        End Get
        Set(ByVal Value As String)
            ' Writing through IndexField.Value sets Changed, so a host write also makes
            ' IndexesChanged true until the next dispatch clears it.
            m_oDocumentClass.IndexFields.Item(strIndexFieldName).Value = Value
        End Set
    End Property

    Public Property IndexFieldConfidence(ByVal strIndexFieldName As String) As Integer Implements IValPluginRuntimeController.IndexFieldConfidence
        Get
            Return m_oDocumentClass.IndexFields.Item(strIndexFieldName).Confidence
        End Get
        Set(ByVal Value As Integer)
            m_oDocumentClass.IndexFields.Item(strIndexFieldName).Confidence = Value
        End Set
    End Property

    Public Property IndexField() As String Implements IValPluginRuntimeController.IndexField
        Get
            Return m_strIndexField
        End Get
        Set(ByVal Value As String)
            m_strIndexField = Value
        End Set
    End Property

    Public Property Caller() As DorvolinValPluginRuntimeCaller Implements IValPluginRuntimeController.Caller
        Get
            Return m_nCaller
        End Get
        Set(ByVal Value As DorvolinValPluginRuntimeCaller)
            m_nCaller = Value
        End Set
    End Property

    Public ReadOnly Property IndexesChanged() As Boolean Implements IValPluginRuntimeController.IndexesChanged
        Get
            If m_oDocumentClass Is Nothing Then
                Return False
            Else
                Return m_oDocumentClass.IndexFields.Changed
            End If
        End Get
    End Property

    Public Property SupportsUI() As Boolean Implements IValPluginRuntimeController.SupportsUI
        Get
            Return m_bSupportsUI
        End Get
        Set(ByVal value As Boolean)
            m_bSupportsUI = value
        End Set
    End Property

    Public ReadOnly Property HasPlugins() As Boolean Implements IValPluginRuntimeController.HasPlugins
        Get
            If m_oDocumentClass Is Nothing Then
                Return False
            Else
                Return m_oDocumentClass.HasPlugins()
            End If
        End Get
    End Property

    Public Property ErrorMessage() As String Implements IValPluginRuntimeController.ErrorMessage
        Get
            Return m_strErrorMessage
        End Get
        Set(ByVal Value As String)
            m_strErrorMessage = Value
        End Set
    End Property

    Public Sub PrepareDocumentClass(ByVal oAbsDocumentClass As Galtarix.AbsDB.AbsDocumentDef) Implements IValPluginRuntimeController.PrepareDocumentClass
        Dim oClsDocumentClass As ValPluginDocumentClass = Nothing
        ' The cache is checked by the definition's name first, so a second call for the same class
        ' skips InitDB and keeps its plug-ins and field values.
        If Not m_oDocumentClasses.TryGetValue(oAbsDocumentClass.Name, oClsDocumentClass) Then
            oClsDocumentClass = New ValPluginDocumentClass
            oClsDocumentClass.InitDB(Me, oAbsDocumentClass)
            m_oDocumentClasses.Add(oClsDocumentClass.Name, oClsDocumentClass)
        End If

        ' Going through the DocumentClass setter makes the class current and clears IndexField,
        ' even when the class was already cached.
        Me.DocumentClass = oClsDocumentClass.Name
    End Sub

    Public Function RuntimeEvent(ByVal nEventType As DorvolinValPluginRuntimeEvent) As Galtarix.ValPMgr.DorvolinValPluginRuntimeResult Implements IValPluginRuntimeController.RuntimeEvent

        Dim bTrue As Boolean = True
        ' With no current class there is nothing to dispatch, so the event is reported as a
        ' success.
        If bTrue = (m_oDocumentClass Is Nothing) Then
            Return DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess
        End If

        ' Check for the actual unload event
        If bTrue = (nEventType = DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventUnloadBatch) Then
            Return m_oDocumentClass.RuntimeEvent(Me, nEventType)
        End If

        ' Hand off the work
        Return m_oDocumentClass.RuntimeEvent(Me, nEventType)

    End Function

    Public Function RuntimeScriptEvent(ByVal strName As String, ByVal strParam As String) As String Implements IValPluginRuntimeController.RuntimeScriptEvent
        If m_oDocumentClass IsNot Nothing Then
            Return m_oDocumentClass.RuntimeScriptEvent(Me, strName, strParam)
        End If
        Throw New InvalidOperationException("Call PrepareDocumentClass before calling RuntimeScriptEvent")
    End Function

    ''' <summary>
    ''' Clears ErrorMessage on every call, even when there is no current class, and then hands the
    ''' mask and field-affinity test to the current class.
    ''' </summary>
    Public Function CatchesRuntimeEvent(ByVal nEventType As DorvolinValPluginRuntimeEvent) As Boolean Implements IValPluginRuntimeController.CatchesRuntimeEvent

        ' Initialize error message
        m_strErrorMessage = String.Empty

        ' Check for obvious condition
        If m_oDocumentClass Is Nothing Then
            Return False
        End If

        ' Hand off the work
        Return m_oDocumentClass.CatchesRuntimeEvent(Me, nEventType)

    End Function

#Region "IDisposable Support"

    ''' <summary>
    ''' Set at the end of every Dispose(Boolean) call, so a second Dispose releases nothing more.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If m_oAbsOpsSession IsNot Nothing Then
                    ' ComDisposer calls FinalReleaseComObject only when the session is a COM
                    ' object. Clearing the field afterwards makes Session return Nothing.
                    Call New ComDisposer(m_oAbsOpsSession).Dispose()
                    m_oAbsOpsSession = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this instance, because cleanup has already
        ' been done.
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#End Region

End Class
