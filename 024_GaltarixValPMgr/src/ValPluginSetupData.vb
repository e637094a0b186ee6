' Holds an editable copy of one association's settings, which a setup plugin reads and changes.
' InitDB reloads the name, caught events, process-only field, custom storage string and index
' field definitions from the controller's association. It also starts an empty message list and,
' on first use, creates the plugin from its setup ProgID. SetupEvent hands this object to the
' plugin, which can change the properties, add messages and call Apply to write the values back.
Option Explicit On

Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices

<ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("ValPMgr.ValPluginSetupData")>
<Guid("147BF0F8-32AD-42BD-9899-893156E2A22F")>
Public Class ValPluginSetupData
    Implements IValPluginData
    Implements IValPluginSetupData

    Private m_oController As ValPluginSetupController
    Private m_oPlugin As IValPluginSetup

    Private m_oAssociation As AbsValidationPlugInAssoc
    Private m_lAssocID As Integer
    Private m_strName As String = String.Empty
    Private m_lRuntimeEventsCaught As Integer
    Private m_strProcessOnlyIndexFieldName As String = String.Empty
    Private m_oIndexFieldDefinitions As IndexFieldDefinitions
    Private m_strCustomStorageString As String = String.Empty
    Private m_oMessageCollection As List(Of String)
    ''' <summary>
    ''' Clears everything except the plugin and the association ID, so the plugin instance survives
    ''' a refresh by InitDB.
    ''' </summary>
    Private Sub ResetNotPlugin()
        m_oController = Nothing
        m_oAssociation = Nothing
        m_strName = String.Empty
        m_lRuntimeEventsCaught = 0
        m_strProcessOnlyIndexFieldName = String.Empty
        m_oIndexFieldDefinitions = Nothing
        m_strCustomStorageString = String.Empty
        m_oMessageCollection = Nothing
    End Sub

    ' Initializes data from AbsDB
    Friend Sub InitDB(oController As ValPluginSetupController)
        ResetNotPlugin()
        ' Needs oController.Association to be set, because every field below is read from it.
        m_oAssociation = oController.Association

        m_lAssocID = m_oAssociation.ValidationPlugInAssocID
        m_strName = m_oAssociation.Name
        m_lRuntimeEventsCaught = m_oAssociation.RuntimeEventsCaught
        m_strProcessOnlyIndexFieldName = m_oAssociation.ProcessOnlyIndexFieldName
        m_strCustomStorageString = m_oAssociation.CustomStorageString

        m_oIndexFieldDefinitions = New IndexFieldDefinitions()
        ' Each refresh builds a fresh definitions object from the association's document
        ' definition.
        m_oIndexFieldDefinitions.InitDB(m_oAssociation.DocumentDef)

        m_oMessageCollection = New List(Of String)

        ' Only the first InitDB creates the plugin; later refreshes keep the same instance and its
        ' state.
        If m_oPlugin Is Nothing Then
            ' Create setup plugin
            Dim oValidationPlugIn As AbsValidationPlugIn = m_oAssociation.ValidationPlugIn
            Dim strProgID As String = oValidationPlugIn.SetupProgID
            ' CreateObject binds late through the ProgID, and the resulting object must implement
            ' IValPluginSetup for this assignment to succeed.
            m_oPlugin = CreateObject(strProgID)
        End If
    End Sub

    ''' <summary>
    ''' This setter and the ones below change only this copy; the association receives the values
    ''' only when Apply runs.
    ''' </summary>
    Public Property Name() As String Implements IValPluginSetupData.Name
        Get
            Return m_strName
        End Get
        Set(strValue As String)
            m_strName = strValue
        End Set
    End Property

    Public Property RuntimeEventsCaught() As Integer Implements IValPluginSetupData.RuntimeEventsCaught
        Get
            Return m_lRuntimeEventsCaught
        End Get
        Set(lValue As Integer)
            m_lRuntimeEventsCaught = lValue
        End Set
    End Property

    Public Property ProcessOnlyIndexFieldName() As String Implements IValPluginSetupData.ProcessOnlyIndexFieldName
        Get
            Return m_strProcessOnlyIndexFieldName
        End Get
        Set(strValue As String)
            m_strProcessOnlyIndexFieldName = strValue
        End Set
    End Property

    ' Get index field definitions
    Public ReadOnly Property IndexFieldDefinitions() As IIndexFieldDefinitions Implements IValPluginSetupData.IndexFieldDefinitions
        Get
            Return m_oIndexFieldDefinitions
        End Get
    End Property

    ' Gets custom storage string for the plugin
    Public Property CustomStorageString() As String Implements IValPluginData.CustomStorageString
        Get
            Return m_strCustomStorageString
        End Get
        Set(Value As String)
            m_strCustomStorageString = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to Nothing makes the next InitDB create a new plugin instance.
    ''' </summary>
    Friend Property Plugin As IValPluginSetup
        Get
            Return m_oPlugin
        End Get
        Set(oValue As IValPluginSetup)
            m_oPlugin = oValue
        End Set
    End Property

    ''' <summary>
    ''' InitDB sets this value, and the controller uses it as the cache key.
    ''' </summary>
    Friend ReadOnly Property AssocID As Integer
        Get
            Return m_lAssocID
        End Get
    End Property

    ' List of messages returned by the plugin
    Friend ReadOnly Property MessageCollection() As List(Of String)
        Get
            ' Nothing until InitDB runs; it grows with each ReturnMessage until the next InitDB
            ' replaces it.
            Return m_oMessageCollection
        End Get
    End Property

    ' Applies data to AbsDB
    Public Sub Apply() Implements IValPluginSetupData.Apply
        ' Uses m_oController, which is set only while SetupEvent runs, so Apply works only from
        ' inside the plugin's handling of an event.
        m_oController.Session.BeginTransaction()
        Try
            ' Plugin should adjust customstoragestring; properties
            m_oAssociation.Name = m_strName
            m_oAssociation.RuntimeEventsCaught = m_lRuntimeEventsCaught
            m_oAssociation.ProcessOnlyIndexFieldName = m_strProcessOnlyIndexFieldName
            m_oAssociation.CustomStorageString = m_strCustomStorageString

            ' The four writes are committed together. On any exception the transaction is
            ' cancelled and the original exception is rethrown to the plugin.
            m_oController.Session.EndTransaction()
        Catch
            m_oController.Session.CancelTransaction()
            Throw
        End Try
    End Sub

    ' Return warning/error message to setup controller
    Public Sub ReturnMessage(strMessage As String) Implements IValPluginSetupData.ReturnMessage
        m_oMessageCollection.Add(strMessage)
    End Sub

    ' Logs an error to AbsDB
    Public Sub LogError(Err1 As Integer, Err2 As Integer, Err3 As Integer, ErrorMessage As String, CodeModule As String, LineNumber As Integer) Implements IValPluginSetupData.LogError, IValPluginData.LogError
        ' Logging goes through a new login object on each call rather than through the
        ' controller's session.
        Dim oLogin As AbsDB.CAbsLogin = New AbsDB.CAbsLogin
        Dim LogType As Integer = 24  ' plugin error

        oLogin.LogError(LogType, CodeModule, LineNumber, 0, Err1, Err2, Err3, ErrorMessage, "", "")
    End Sub

    ' Fires a controller event
    Friend Sub SetupEvent(oController As ValPluginSetupController, nEventType As DorvolinValPluginSetupEvent, oSetupData As ValPluginSetupData)
        Try
            ' The controller is kept only for the length of the call. Finally clears it even when
            ' the plugin throws, and the exception still reaches the caller.
            m_oController = oController
            m_oPlugin.SetupEvent(nEventType, oSetupData)
        Finally
            m_oController = Nothing
        End Try
    End Sub
End Class
