' A Windows form, exposed to COM under the given ProgId, that lists the names of the batch
' classes, document classes, field types and folder classes held by an admin application object.
' The host passes that object in through the write-only Application property, and all four refresh
' buttons read it from the shared field m_oApp. So Application must be set before any button is
' clicked: if it is not, reading a collection from Nothing raises NullReferenceException, which
' HandleException shows in a message box. Each handler follows the same pattern: clear the text
' box, walk the collection, append each name, and release each COM object as soon as it is used.
<System.Runtime.InteropServices.ProgId("SmpSetUp_NET.SmpSetUp")> Partial Public Class SmpSetUp

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the text one name per line by appending Name plus CR LF, so batch classes A and B
    ''' give "A" CR LF "B" CR LF, with a trailing line break. Clearing the box first keeps a second
    ''' click from duplicating the list.
    ''' </summary>
    Private Sub cmdRefreshBatchClasses_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshBatchClasses.Click

        Dim objBatchClasses As Galtarix.AscentCaptureAdminMod.BatchClasses = Nothing
        Dim objBatchClass As Galtarix.AscentCaptureAdminMod.BatchClass = Nothing

        Try
            txtBatchClasses.Text = ""
            objBatchClasses = m_oApp.BatchClasses
            For Each objBatchClass In objBatchClasses
                txtBatchClasses.Text = txtBatchClasses.Text & objBatchClass.Name & Chr(13) & Chr(10)
                ' Releasing each item inside the loop frees its COM reference right away instead
                ' of waiting for garbage collection. Setting the variable to Nothing stops the
                ' Finally block from releasing it a second time.
                If System.Runtime.InteropServices.Marshal.IsComObject(objBatchClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objBatchClass)
                objBatchClass = Nothing
            Next objBatchClass
        Catch ex As System.Exception
            HandleException(ex)
        Finally
            ' The item is still set here only when an exception left the loop after an item was
            ' fetched but before it was released, for example while reading Name.
            If objBatchClass Is Nothing = False Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objBatchClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objBatchClass)
                objBatchClass = Nothing
            End If
            ' If the exception came before the collection was assigned, the variable is still
            ' Nothing and this release is skipped.
            If objBatchClasses Is Nothing = False Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objBatchClasses) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objBatchClasses)
                objBatchClasses = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the batch class handler, applied to document classes and their text box.
    ''' </summary>
    Private Sub cmdRefreshDocumentClasses_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshDocumentClasses.Click

        Dim objDocumentClasses As Galtarix.AscentCaptureAdminMod.DocumentClasses = Nothing
        Dim objDocumentClass As Galtarix.AscentCaptureAdminMod.DocumentClass = Nothing

        Try
            txtDocumentClasses.Text = ""
            objDocumentClasses = m_oApp.DocumentClasses
            For Each objDocumentClass In objDocumentClasses
                txtDocumentClasses.Text = txtDocumentClasses.Text & objDocumentClass.Name & Chr(13) & Chr(10)
                If System.Runtime.InteropServices.Marshal.IsComObject(objDocumentClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objDocumentClass)
                objDocumentClass = Nothing
            Next objDocumentClass
        Catch ex As System.Exception
            HandleException(ex)
        Finally
            If objDocumentClass Is Nothing = False Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objDocumentClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objDocumentClass)
                objDocumentClass = Nothing
            End If
            If objDocumentClasses Is Nothing = False Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objDocumentClasses) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objDocumentClasses)
                objDocumentClasses = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Same pattern, listing field type names.
    ''' </summary>
    Private Sub cmdRefreshFieldTypes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshFieldTypes.Click

        Dim objFieldTypes As Galtarix.AscentCaptureAdminMod.FieldTypes = Nothing
        Dim objFieldType As Galtarix.AscentCaptureAdminMod.FieldType = Nothing

        Try
            txtFieldTypes.Text = ""
            objFieldTypes = m_oApp.FieldTypes
            For Each objFieldType In objFieldTypes
                txtFieldTypes.Text = txtFieldTypes.Text & objFieldType.Name & Chr(13) & Chr(10)
                If System.Runtime.InteropServices.Marshal.IsComObject(objFieldType) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objFieldType)
                objFieldType = Nothing
            Next objFieldType
        Catch ex As System.Exception
            HandleException(ex)
        Finally
            If objFieldType Is Nothing = False Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objFieldType) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objFieldType)
                objFieldType = Nothing
            End If
            If objFieldTypes Is Nothing = False Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objFieldTypes) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objFieldTypes)
                objFieldTypes = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern, listing folder class names.
    ''' </summary>
    Private Sub cmdRefreshFolderClasses_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshFolderClasses.Click

        Dim objFolderClasses As Galtarix.AscentCaptureAdminMod.FolderClasses = Nothing
        Dim objFolderClass As Galtarix.AscentCaptureAdminMod.FolderClass = Nothing

        Try
            txtFolderClasses.Text = ""
            objFolderClasses = m_oApp.FolderClasses
            For Each objFolderClass In objFolderClasses
                txtFolderClasses.Text = txtFolderClasses.Text & objFolderClass.Name & Chr(13) & Chr(10)
                If System.Runtime.InteropServices.Marshal.IsComObject(objFolderClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objFolderClass)
                objFolderClass = Nothing
            Next objFolderClass
        Catch ex As System.Exception
            HandleException(ex)
        Finally
            If objFolderClass Is Nothing = False Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objFolderClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objFolderClass)
                objFolderClass = Nothing
            End If
            If objFolderClasses Is Nothing = False Then
                If System.Runtime.InteropServices.Marshal.IsComObject(objFolderClasses) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objFolderClasses)
                objFolderClasses = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Shared by all four refresh handlers and set only through Application. It stays Nothing until
    ''' the host assigns it.
    ''' </summary>
    Private m_oApp As Galtarix.AscentCaptureAdminMod.AdminApplication

    ''' <summary>
    ''' There is no getter, so the admin application can only be supplied from outside and never
    ''' read back through this property.
    ''' </summary>
    Public WriteOnly Property Application() As Galtarix.AscentCaptureAdminMod.AdminApplication
        Set(ByVal Value As Galtarix.AscentCaptureAdminMod.AdminApplication)
            Try
                m_oApp = Value
            Catch ex As System.Exception
                MsgBox("Application error")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Only shows the message. The calling handler then runs its Finally block, so the text box
    ''' keeps any names appended before the failure.
    ''' </summary>
    Private Sub HandleException(ByVal ex As System.Exception)

        MsgBox(ex.Message)

    End Sub

End Class
