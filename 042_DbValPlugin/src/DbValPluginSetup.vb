' Handles the design-time events of the database validation plugin. SetupEvent sends the
' properties event to DbValPropertiesDialog, the publish event to a warning pass and the validate
' event to an error pass. Each pass loads a fresh DbValidation in publish mode from the setup data
' and disposes it afterwards. The two passes split the reporting between them: connection failures
' are reported as warnings, and missing tables, columns and index fields are reported as errors.
Imports Galtarix.ValPMgr
Imports System.Data.OleDb
Imports DbValPlugin.Help

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.Guid("AB235C41-9F8A-4324-B5BD-8464FBC6F5B1")>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("DbValPlugin.DbValPluginSetup")> _
Public Class DbValPluginSetup
    Implements IValPluginSetup

    ''' <summary>
    ''' Setup events other than these three are ignored.
    ''' </summary>
    Public Sub SetupEvent(ByVal nEventType As DorvolinValPluginSetupEvent, ByVal oSetupData As ValPluginSetupData) Implements IValPluginSetup.SetupEvent
        Select Case nEventType
            Case DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventProperties
                ShowPropertiesDialog(oSetupData)

            Case DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventPublish
                PublishWarnings(oSetupData)

            Case DorvolinValPluginSetupEvent.DorvolinValPluginSetupEventValidate
                PublishErrors(oSetupData)

        End Select
    End Sub

    Private Sub ShowPropertiesDialog(ByRef oSetupData As ValPluginSetupData)
        Try
            Using frmDbvProp = New DbValPropertiesDialog()
                frmDbvProp.FormShow(oSetupData)
            End Using
        Catch ex As Galtarix.RENLETEC.Error.DorvolinException
            MessageBox.Show(ex.Message, My.Resources.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub PublishWarnings(ByRef oSetupData As ValPluginSetupData)
        Using dbVal = New DbValidation
            dbVal.Mode = DorvolinDbValMode.DorvolinDbValModePublish
            Try
                'load the database object from script
                dbVal.Load(oSetupData, True)
            Catch ex As System.Data.Common.DbException
                'connection failed.
                oSetupData.ReturnMessage(My.Resources.Resources.strUnableToConnect)
                ' A connection failure returns two messages, the fixed text first and then the
                ' driver's own detail.
                oSetupData.ReturnMessage(ex.Message)
            Catch ex As ColumnNotFoundException
                'harmless and expected exception
            Catch ex As TableNotInDatabaseException
                ' As a missing column: PublishErrors reports it.
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Returns at the first load problem, staying silent on connection failures because the warning
    ''' pass reports them. Otherwise it checks the input index field and then each index field that
    ''' is not display-only, stopping at the first missing one, so at most one missing-field message
    ''' is returned.
    ''' </summary>
    Private Sub PublishErrors(ByRef oSetupData As ValPluginSetupData)
        Dim dbVal As DbValidation
        dbVal = New DbValidation
        Try
            dbVal.Mode = DorvolinDbValMode.DorvolinDbValModePublish
            Try
                'load the database object from script
                dbVal.Load(oSetupData, True)
            Catch ex As System.Data.Common.DbException
                'connection failed.
                Exit Sub
            Catch ex As TableNotInDatabaseException
                oSetupData.ReturnMessage(ex.Message)
                Exit Sub
            Catch ex As ColumnNotFoundException
                oSetupData.ReturnMessage(My.Resources.Resources.strMissingColumn)
                Exit Sub
            End Try

            If CheckIndexField(oSetupData, dbVal.InputIndexField) Then
                For Each column As DbValColumn In dbVal.LookupTable.Columns.Values
                    If Not column.DisplayOnly Then
                        If Not CheckIndexField(oSetupData, column.IndexField) Then Exit For
                    End If
                Next
            End If
        Finally
            If Not dbVal Is Nothing Then dbVal.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' An empty name passes without a lookup; any error while fetching the definition is reported
    ''' with the missing-index-field message and returns False.
    ''' </summary>
    Private Function CheckIndexField(ByVal oSetupData As IValPluginSetupData, ByVal strIndexField As String) As Boolean
        On Error GoTo indexerr
        If strIndexField <> "" Then
            Dim id As IIndexFieldDefinition
            id = oSetupData.IndexFieldDefinitions(strIndexField)
        End If
        CheckIndexField = True
        Exit Function

indexerr:
        ' problem with index field must be due to missing index field in KCMA
        Dim errString As String
        errString = My.Resources.Resources.strMissingIndexField
        oSetupData.ReturnMessage(errString)
        CheckIndexField = False
    End Function
End Class
