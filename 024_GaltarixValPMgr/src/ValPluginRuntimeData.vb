' Pairs one validation plug-in association with the plug-in object created for it, and is the data
' object handed to that plug-in on every call. InitDB copies the association's settings and
' creates the plug-in from its runtime ProgID. The remaining properties read through the owning
' document class to its index fields and its controller, so they reflect whichever controller that
' class is dispatching for at the moment.
Imports System.Runtime.InteropServices

<ProgId("ValPMgr.ValPluginRuntimeData"), _
Guid("31357FCE-39DA-441C-8B6B-B3546D0412FA"), _
ClassInterface(ClassInterfaceType.None), _
ComVisible(True)> _
Public Class ValPluginRuntimeData
    Implements IValPluginData
    Implements IValPluginRuntimeData

    Private m_oDocumentClass As ValPluginDocumentClass
    Private m_oPlugin As IValPluginRuntime
    Private m_strName As String = String.Empty
    Private m_lRuntimeEventsCaught As Integer
    Private m_strProcessOnlyIndexFieldName As String = String.Empty
    Private m_strCustomStorageString As String = String.Empty

    Friend Sub InitDB(ByVal oDocumentClass As ValPluginDocumentClass, ByVal oAbsValidationPluginAssoc As Galtarix.AbsDB.AbsValidationPlugInAssoc)
        m_oPlugin = Nothing
        m_oDocumentClass = oDocumentClass
        m_strName = oAbsValidationPluginAssoc.Name
        m_lRuntimeEventsCaught = oAbsValidationPluginAssoc.RuntimeEventsCaught
        m_strProcessOnlyIndexFieldName = oAbsValidationPluginAssoc.ProcessOnlyIndexFieldName
        m_strCustomStorageString = oAbsValidationPluginAssoc.CustomStorageString
        Dim strRuntimeProgID As String = oAbsValidationPluginAssoc.ValidationPlugIn.RuntimeProgID
        ' CreateObject makes a new instance for every association, even when the same ProgID was
        ' created before. CType throws InvalidCastException if the object does not implement
        ' IValPluginRuntime.
        Dim oPlugin As IValPluginRuntime = CType(CreateObject(strRuntimeProgID), IValPluginRuntime)
        m_oPlugin = oPlugin
        ' Only the first instance for each ProgID goes into the shared g_oPluginColl. Later
        ' instances serve their own associations but are not recorded there.
        If Not g_oPluginColl.ContainsKey(strRuntimeProgID) Then
            g_oPluginColl.Add(strRuntimeProgID, oPlugin)
        End If

    End Sub

    Public ReadOnly Property Name() As String Implements IValPluginRuntimeData.Name
        Get
            Return m_strName
        End Get
    End Property

    Public ReadOnly Property RuntimeEventsCaught() As Integer Implements IValPluginRuntimeData.RuntimeEventsCaught
        Get
            Return m_lRuntimeEventsCaught
        End Get
    End Property

    Public ReadOnly Property ProcessOnlyIndexFieldName() As String Implements IValPluginRuntimeData.ProcessOnlyIndexFieldName
        Get
            Return m_strProcessOnlyIndexFieldName
        End Get
    End Property

    Public ReadOnly Property CustomStorageString() As String Implements IValPluginData.CustomStorageString
        Get
            Return m_strCustomStorageString
        End Get
    End Property

    Public ReadOnly Property Caller() As DorvolinValPluginRuntimeCaller Implements IValPluginRuntimeData.Caller
        Get
            ' The document class sets its controller only during a dispatch, so these pass-through
            ' properties throw NullReferenceException if they are read outside one.
            Return m_oDocumentClass.Controller.Caller
        End Get
    End Property

    Public ReadOnly Property IndexFieldName() As String Implements IValPluginRuntimeData.IndexFieldName
        Get
            Return m_oDocumentClass.Controller.IndexField
        End Get
    End Property

    Public ReadOnly Property IndexFields() As IIndexFields Implements IValPluginRuntimeData.IndexFields
        Get
            Return m_oDocumentClass.IndexFields
        End Get
    End Property

    Public ReadOnly Property SupportsUI() As Boolean Implements IValPluginRuntimeData.SupportsUI
        Get
            Return m_oDocumentClass.Controller.SupportsUI
        End Get
    End Property

    Public Property ErrorMessage() As String Implements IValPluginRuntimeData.ErrorMessage
        Get
            Return m_oDocumentClass.Controller.ErrorMessage
        End Get
        Set(ByVal Value As String)
            ' Writing here sets the controller's ErrorMessage, which the host can read after the
            ' call and which CatchesRuntimeEvent clears.
            m_oDocumentClass.Controller.ErrorMessage = Value
        End Set
    End Property

    Friend Property Plugin() As IValPluginRuntime
        Get
            Return m_oPlugin
        End Get
        Set(ByVal Value As IValPluginRuntime)
            m_oPlugin = Value
        End Set
    End Property

    Public Sub LogError(ByVal Err1 As Integer, ByVal Err2 As Integer, ByVal Err3 As Integer, ByVal ErrorMessage As String, ByVal CodeModule As String, ByVal LineNumber As Integer) Implements IValPluginRuntimeData.LogError, IValPluginData.LogError
        Dim oAbsLogin As New Galtarix.AbsDB.CAbsLogin
        ' A new login object is created on every call. The error codes, module name, line number
        ' and message pass through unchanged, and the remaining arguments are zero or empty
        ' strings.
        oAbsLogin.LogError(24, CodeModule, LineNumber, 0, Err1, Err2, Err3, ErrorMessage, "", "")
    End Sub

End Class
