Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' The ODBC data source dialog: lists the data sources the driver manager knows and takes a user
''' name and password. ConnectionString holds the choice ("DSN=...;UID=...;PWD=...").
''' </summary>
Friend Class frmODBC
    Inherits Form

    ''' <summary>
    ''' A drop-down list, so only a data source the driver manager reported can be chosen; its Text
    ''' is the selected item's name.
    ''' </summary>
    Private ReadOnly cboDataSources As New ComboBox With {.Name = "cboDataSources", .Location = New Point(125, 12), .Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtUserName As New TextBox With {.Name = "txtUserName", .Location = New Point(125, 42), .Width = 200}
    Private ReadOnly txtPassword As New TextBox With {.Name = "txtPassword", .Location = New Point(125, 72), .Width = 200, .UseSystemPasswordChar = True}

    <DllImport("odbc32.dll")> Private Shared Function SQLAllocHandle(ByVal nType As Short, ByVal hInput As IntPtr, ByRef hOutput As IntPtr) As Short
    End Function
    <DllImport("odbc32.dll")> Private Shared Function SQLSetEnvAttr(ByVal hEnv As IntPtr, ByVal nAttribute As Integer, ByVal pValue As IntPtr, ByVal nLength As Integer) As Short
    End Function
    ''' <summary>
    ''' The name and description buffers are filled by the driver manager up to the given maximum,
    ''' and the lengths are written back through ByRef.
    ''' </summary>
    <DllImport("odbc32.dll")> Private Shared Function SQLDataSources(ByVal hEnv As IntPtr, ByVal nDirection As Short, ByVal strName As StringBuilder, ByVal nNameMax As Short, ByRef nNameLength As Short, ByVal strDescription As StringBuilder, ByVal nDescriptionMax As Short, ByRef nDescriptionLength As Short) As Short
    End Function
    <DllImport("odbc32.dll")> Private Shared Function SQLFreeHandle(ByVal nType As Short, ByVal hHandle As IntPtr) As Short
    End Function

    Public Sub New()
        Text = My.Resources.strDataSourceName
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(340, 140)
        ' Setting DialogResult on the buttons closes a modal dialog with that result when they are
        ' clicked, so no click handlers are needed.
        Dim cmdOK As New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(169, 105), .DialogResult = DialogResult.OK}
        Dim cmdCancel As New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(250, 105), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {
            New Label With {.Text = My.Resources.strDataSourceName, .Location = New Point(10, 15), .AutoSize = True}, cboDataSources,
            New Label With {.Text = "User name:", .Location = New Point(10, 45), .AutoSize = True}, txtUserName,
            New Label With {.Text = "Password:", .Location = New Point(10, 75), .AutoSize = True}, txtPassword, cmdOK, cmdCancel})
        ' Enter and Escape act as OK and Cancel.
        AcceptButton = cmdOK
        CancelButton = cmdCancel

        ' The driver manager's data sources (SQL_HANDLE_ENV 1, ODBC 3, SQL_FETCH_FIRST 2 then NEXT 1).
        Dim hEnv As IntPtr
        ' If the environment handle cannot be allocated, the list stays empty and the dialog still
        ' opens, with nothing selected.
        If SQLAllocHandle(1, IntPtr.Zero, hEnv) <> 0 Then Return
        SQLSetEnvAttr(hEnv, 200, New IntPtr(3), 0)
        ' Both buffers hold 256 characters, matching the maximum passed on each call.
        Dim strName As New StringBuilder(256), strDescription As New StringBuilder(256)
        Dim nName, nDescription As Short
        Dim nDirection As Short = 2
        ' Masking off bit 0 keeps the loop going on return codes 0 and 1 alike; any other code,
        ' such as 100 (100 And Not 1 = 100) or -1 (giving -2), ends the enumeration.
        While (SQLDataSources(hEnv, nDirection, strName, 256, nName, strDescription, 256, nDescription) And Not 1) = 0
            cboDataSources.Items.Add(strName.ToString())
            ' The first call fetches the first source; every later call fetches the next one.
            nDirection = 1
        End While
        ' Reached only with an allocated handle, since allocation failure returned earlier.
        SQLFreeHandle(1, hEnv)
        ' Preselecting the first source gives ConnectionString a DSN even when the user never
        ' opens the list.
        If cboDataSources.Items.Count > 0 Then cboDataSources.SelectedIndex = 0
    End Sub

    Public ReadOnly Property ConnectionString() As String
        Get
            ' Built from the controls' current text at the moment it is read, with the values
            ' inserted exactly as typed.
            Return "DSN=" & cboDataSources.Text & ";UID=" & txtUserName.Text & ";PWD=" & txtPassword.Text
        End Get
    End Property
End Class
