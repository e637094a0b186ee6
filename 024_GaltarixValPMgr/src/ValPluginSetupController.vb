' Drives setup plugins for validation plug-in associations and caches one ValPluginSetupData per
' association ID. Callers set Session and Association and then call SetupEvent. SetupEvent reuses
' or creates the data object, reloads it from the database, lets the plugin handle the event and
' returns the messages the plugin reported. UnloadPlugins, which the constructor also runs,
' empties the cache and clears Association.
Option Explicit On

Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices

' Controller class that maintains an end user data for an assoc

<ComVisible(True)>
<Guid("7DA31044-0A2B-42DE-88B4-E979127F6168")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("ValPMgr.ValPluginSetupController")>
Public Class ValPluginSetupController
    Implements IValPluginSetupController
    Implements IDisposable

    Public Sub New()
        ' Creates the empty cache, so SetupEvent's lookup always has a dictionary to search.
        UnloadPlugins()
    End Sub
    Private m_oDataObjects As Dictionary(Of String, ValPluginSetupData)
    Private m_oAssociation As AbsValidationPlugInAssoc
    Private m_oAbsSession As AbsAdminSession

    ' DB session
    Public Property Session() As AbsAdminSession Implements IValPluginSetupController.Session
        Get
            Return m_oAbsSession
        End Get
        Set(value As AbsAdminSession)
            m_oAbsSession = value
        End Set
    End Property

    ' Assoc
    Public Property Association() As AbsValidationPlugInAssoc Implements IValPluginSetupController.Association
        Get
            Return m_oAssociation
        End Get
        Set(value As AbsValidationPlugInAssoc)
            m_oAssociation = value
        End Set
    End Property

    ' Releases refs to plugins and data
    Public Sub UnloadPlugins() Implements IValPluginSetupController.UnloadPlugins
        m_oDataObjects = New Dictionary(Of String, ValPluginSetupData)
        m_oAssociation = Nothing
    End Sub

    ' Fires an end user event and returns a collection of messages
    Public Function SetupEvent(nEventType As DorvolinValPluginSetupEvent) As List(Of String)
        Dim oData As ValPluginSetupData = Nothing
        ' The association ID is the lookup key, and a missing entry leaves oData as Nothing.
        ' Association must be set before this call, or this line fails.
        m_oDataObjects.TryGetValue(m_oAssociation.ValidationPlugInAssocID, oData)

        ' Create only once
        If (oData Is Nothing) Then
            oData = New ValPluginSetupData()
            oData.InitDB(Me)
            ' InitDB sets AssocID from the same association, so the key used by Add matches the
            ' key used by the lookup.
            m_oDataObjects.Add(oData.AssocID, oData)
        Else
            ' Refresh assoc data
            oData.InitDB(Me)
        End If

        ' The data object is both the target and the argument, so the plugin receives this same
        ' object as its setup data.
        oData.SetupEvent(Me, nEventType, oData)
        ' InitDB has just replaced the list, so it holds only the messages from this event.
        Return oData.MessageCollection
    End Function

    ' Fires an end user event and returns an enumerator object for returned messages
    Public Function SetupEventAsIEnumerator(nEventType As DorvolinValPluginSetupEvent) As System.Collections.IEnumerator
        Return SetupEvent(nEventType).GetEnumerator()
    End Function

    ''' <summary>
    ''' COM clients reach SetupEvent through this method and get an enumerator instead of the List.
    ''' </summary>
    Private Function IValPluginSetupController_SetupEvent(nEventType As DorvolinValPluginSetupEvent) As IEnumerator Implements IValPluginSetupController.SetupEvent
        Return SetupEventAsIEnumerator(nEventType)
    End Function

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        If Not m_oAssociation Is Nothing Then
            Call New ComDisposer(m_oAssociation).Dispose()
        End If
        If Not m_oAbsSession Is Nothing Then
            Call New ComDisposer(m_oAbsSession).Dispose()
        End If
    End Sub
End Class
