' Provides the setup dialog for a database validation step. It reads a stored configuration from
' the setup data into a DbValidation object, copies that object's settings into the controls on
' each tab, and writes them back on OK, on Apply, or when the user confirms a save on Cancel.
' FormShow is the entry point: it binds the grid to the setup data, fills every tab through
' LoadData, and then shows the form modally. The Apply button's Enabled state acts as the form's
' dirty flag: handlers set it on any edit, and SaveData only saves while it is set. Changing
' connection settings discards the current DbValidation and builds a new one, so the table and
' column lists are reloaded. Validating handlers record errors on an ErrorProvider, and
' ShowValidationResults reports the first error and brings its tab forward.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Galtarix.ValPMgr
Imports DbValPlugin.modEnums
Imports DbValPlugin.My.Resources

''' <summary>
''' Database validate form.
''' </summary>
Friend Class DbValPropertiesDialog

    ' the setup data from Galtarix.ValPMgr
    Private m_oSetupData As ValPluginSetupData

    ' the single validation object
    Private m_oValidation As New DbValidation

    ' indicates whether this change resulted from a button click
    Private m_bButtonClick As Boolean

    Private Const INVALID_COLUMN As Short = -1

    ''' <summary>
    ''' Collects, during LoadData, whether loading itself changed the configuration (for example,
    ''' CheckIndexFields cleared a deleted index field), so that Apply can start enabled.
    ''' </summary>
    Private m_bEnableApply As Boolean
    ''' <summary>
    ''' Result of ACIServerPresent, read once per FormShow. SetKCNServerControlEnabledStates uses it
    ''' to enable or disable the whole remote-connection frame.
    ''' </summary>
    Private m_bACIServerActive As Boolean
    Private m_bCacheTabsLoaded As Boolean

    ''' <summary>
    ''' Sets up and displays the form.
    ''' </summary>
    ''' <param name="oSetupData">Setup data object that will received the results of the database validation setup.</param>
    Public Sub FormShow(ByRef oSetupData As ValPluginSetupData)

        ' save the setup data object
        m_oSetupData = oSetupData

        ' Set before LoadData so that the grid already holds the setup data when
        ' LoadTableSettingsTab builds and binds its columns.
        databaseColumnDataGridView.SetupData = m_oSetupData
        'used to only enable apply button when user has changed something
        m_bButtonClick = False

        ' Detected before loading, because LoadKCNServerTab ends by calling
        ' SetKCNServerControlEnabledStates, which reads this flag.
        m_bACIServerActive = ACIServerPresent()

        ' The window that is active at this moment is passed to ShowDialog below as the dialog's
        ' owner.
        Dim formOwner As IWin32Window = UnsafeNativeMethods.GetActiveWindow()

        ' load the data into the cards
        LoadData()

        ' Blocks until the dialog closes. The caller sees the results through m_oSetupData, which
        ' StoreSetupData updates and applies.
        Me.ShowDialog(formOwner)
    End Sub

    Private Sub LoadData()
        ' The mode is set before Load, so loading runs in setup mode.
        m_oValidation.Mode = DorvolinDbValMode.DorvolinDbValModeSetup

        Try
            ' If loading fails because of a missing column, a missing table or any other database
            ' error, the stored configuration string is cleared and a warning is shown. The tabs
            ' are then still filled from whatever state m_oValidation reached.
            m_oValidation.Load(m_oSetupData, False)

        Catch ex As ColumnNotFoundException
            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(My.Resources.strMissingColumn, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As TableNotInDatabaseException
            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(My.Resources.strMissingColumn, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As DbException
            m_oSetupData.CustomStorageString = String.Empty
            ' General database errors show the provider's own message rather than the fixed
            ' missing-column text used above.
            MessageBox.Show(ex.Message, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        txtName.Text = m_oSetupData.Name

        ' Reset only after Load. CheckIndexFields, reached through LoadTableSettingsTab, may set
        ' it back to True when stored settings had to be altered.
        m_bEnableApply = False

        LoadDatabaseTab()
        LoadTableSettingsTab()
        LoadOptionsTab()
        LoadWorkstationTab()
        LoadKCNServerTab()

        ' Applied last because the tab loaders assign control values whose change handlers enable
        ' Apply. This overrides all of those with the flag collected during loading.
        cmdApply.Enabled = m_bEnableApply
    End Sub

    ''' <summary>
    ''' Fills the connection tab: type first, then the name, workgroup, user and password held by
    ''' the connection.
    ''' </summary>
    Private Sub LoadDatabaseTab()
        ' initialize the dialog box
        Dim eDatabaseType As DorvolinDbType = m_oValidation.Connection.DatabaseType
        ' OnUpdateDatabaseType blanks the connection, password and workgroup boxes, so it must run
        ' before the stored values are copied in below.
        OnUpdateDatabaseType(eDatabaseType)
        ' Selecting the item raises cboDatabaseTypes_SelectedIndexChanged. That handler does
        ' nothing here, because the selected type equals the connection's type.
        SetDatabaseType(eDatabaseType)

        With m_oValidation.Connection
            ' Each assignment raises a TextChanged handler that calls OnDbChange. While the form
            ' is not yet visible, that only enables Apply, and LoadData resets Apply afterwards.
            txtConnection.Text = .Name
            txtWorkgroup.Text = .WorkgroupFilename
            txtUserName.Text = .UserName
            txtPassword.Text = .Password
        End With

    End Sub

    Private Sub SetDatabaseType(ByRef eDatabaseType As DorvolinDbType)
        ' Converts the type to a zero-based list index by subtracting 1, so a type value of 1
        ' selects index 0. It is the inverse of GetDatabaseType, which maps index 0 to Access and
        ' index 1 to ODBC.
        cboDatabaseTypes.SelectedIndex = CInt(eDatabaseType - 1)
    End Sub

    ''' <summary>
    ''' Fills the index field list, the table and match column combos, and the mapping grid from
    ''' m_oValidation, after removing references to deleted index fields.
    ''' </summary>
    Private Sub LoadTableSettingsTab()
        Dim strIndexField As String
        Dim oDef As IIndexFieldDefinition
        Dim strSelectIndexField As String

        ' Columns are created only on the first load, so showing the tab again adds no duplicates.
        ' The first column is read-only and bound to each column object's Name; the second is the
        ' custom mapping column.
        If 0 = databaseColumnDataGridView.Columns.Count Then
            databaseColumnDataGridView.AutoGenerateColumns = False
            databaseColumnDataGridView.Columns.Add("Column", My.Resources.strDatabaseColumn)
            databaseColumnDataGridView.Columns(0).DataPropertyName = "Name"
            databaseColumnDataGridView.Columns(0).ReadOnly = True
            databaseColumnDataGridView.Columns.Add(New DataGridViewDatabaseColumnColumn)
        End If

        ' check for deleted index fields
        CheckIndexFields()

        ' store the currently selected index field
        strSelectIndexField = m_oValidation.InputIndexField

        ' initialize the dialog box
        For Each oDef In m_oSetupData.IndexFieldDefinitions
            ' The previously selected index field was captured before this loop and is restored
            ' afterwards by setting the combo text.
            strIndexField = oDef.Name
            cboIndexFields.Items.Add(strIndexField)
        Next

        ' restore the selected index field
        If strSelectIndexField <> "" Then cboIndexFields.Text = strSelectIndexField

        ' Order matters. LoadTables fills cboTables, OnUpdateTables loads the lookup table if none
        ' is set yet and reselects it, and OnUpdateMatchColumns then needs that table to fill
        ' cboColumns and bind the grid.
        LoadTables()
        OnUpdateTables()
        OnUpdateMatchColumns()

        ' Grid visibility is set explicitly, because assigning Checked its current value raises no
        ' CheckStateChanged event.
        chkAutoFill.Checked = m_oValidation.AutoFill
        databaseColumnDataGridView.Visible = chkAutoFill.Checked

    End Sub

    Private Sub LoadTables()
        ' When there are no tables or no lookup table, both combos are emptied. Otherwise the
        ' table names are listed and the lookup table is reselected.
        If m_oValidation.Tables Is Nothing Or m_oValidation.LookupTable Is Nothing Then
            cboTables.Items.Clear()
            cboColumns.Items.Clear()
        Else
            LoadComboBox(cboTables, _
                         m_oValidation.Tables.Values, _
                         m_oValidation.LookupTable.Name)
        End If
    End Sub

    ''' <summary>
    ''' Checks the input index field and tablel fields for non-existent
    ''' index fields.
    '''
    ''' If a non-existent index field is found, it is set to an empty string.
    ''' </summary>
    Public Sub CheckIndexFields()
        Dim oDef As IIndexFieldDefinition
        Dim oCol As DbValColumn
        Dim oColumns As Dictionary(Of String, DbValColumn).ValueCollection.Enumerator
        Dim bDirty As Boolean

        ' check for a deleted index field
        If m_oValidation.InputIndexField <> "" Then
            Try
                ' Indexing the definitions throws KeyNotFoundException for an unknown name. The
                ' exception serves as the existence test; oDef itself is not used afterwards.
                oDef = m_oSetupData.IndexFieldDefinitions(m_oValidation.InputIndexField)

            Catch ex As KeyNotFoundException
                bDirty = True
                m_oValidation.InputIndexField = ""

            End Try
        End If

        ' Only mapped columns are checked. A mapped column whose index field no longer exists is
        ' unmapped by clearing its IndexField.
        If m_oValidation.LookupTable IsNot Nothing Then
            oColumns = m_oValidation.LookupTable.Columns.Values.GetEnumerator()
            While oColumns.MoveNext()
                oCol = oColumns.Current
                If oCol.IsMapped Then
                    Try
                        oDef = m_oSetupData.IndexFieldDefinitions(oCol.IndexField)

                    Catch ex As KeyNotFoundException
                        bDirty = True
                        oCol.IndexField = ""

                    End Try
                End If
            End While
        End If

        ' One warning covers every cleared field, and Apply is flagged so that the cleaned
        ' configuration can be saved.
        If bDirty Then
            MessageBox.Show(My.Resources.strMissingSetupIndexField, _
                            My.Resources.strDatabaseValidation, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
            m_bEnableApply = True
        End If
    End Sub

    ''' <summary>
    ''' Clears the combo, then adds the Name of each item. Every item is cast to IDbVal, so the
    ''' collection may hold only IDbVal objects. A Nothing collection leaves the combo empty. A
    ''' non-empty strSelect becomes the combo text, which raises the combo's SelectedIndexChanged
    ''' handler when it matches an item.
    ''' </summary>
    Private Sub LoadComboBox( _
        ByVal cboControl As ComboBox, _
        ByVal oCollection As ICollection, _
        ByRef strSelect As String)

        Dim oEnumerator As IEnumerator
        Dim oObj As IDbVal
        Dim strName As String

        cboControl.Items.Clear()

        If oCollection IsNot Nothing Then
            oEnumerator = oCollection.GetEnumerator()

            While oEnumerator.MoveNext()
                oObj = CType(oEnumerator.Current, IDbVal)
                strName = oObj.Name
                cboControl.Items.Add(strName)
            End While

            ' restore the previous selection
            If strSelect <> "" Then cboControl.Text = strSelect
        End If
    End Sub

    Private Sub LoadOptionsTab()
        ' Each option is checked only when the stored trigger equals its value; a value matching
        ' none leaves every trigger option clear. Checking an option raises its CheckedChanged
        ' handler, which runs OnUpdateTrigger.
        optDocumentPreprocess.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPreProcess
        optFieldPreprocess.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPreProcess
        optFieldPostprocess.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPostProcess
        optDocumentPostprocess.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPostProcess
        optScriptDriven.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValTriggerNone

        ' If a stored behavior matches no option, its group stays unchecked, and SaveOptionsTab
        ' then keeps the stored value unchanged.
        optNoMatchRemain.Checked = m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchRemainOnField
        optNoMatchContinue.Checked = m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue
        optMultipleRemain.Checked = m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchRemainOnField
        optMultipleContinue.Checked = m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchContinue
        optMultipleChoose.Checked = m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchChoose
        chkNeverOverwrite.Checked = m_oValidation.NeverOverwrite
        chkVerificationInValidation.Checked = m_oValidation.ApplyToVerification
        chkFatalErrorToQC.Checked = m_oValidation.FatalErrorToQC
    End Sub

    ''' <summary>
    ''' Updates the database properties to the specified database type.
    ''' </summary>
    ''' <param name="eDatabaseType">New database type.</param>
    Public Sub OnUpdateDatabaseType(ByVal eDatabaseType As DorvolinDbType)
        ' Stays False for any type other than Access or ODBC, so the workgroup controls are
        ' disabled in that case.
        Dim bEnableWorkgroup As Boolean

        ' Cleared for every type. LoadDatabaseTab refills these boxes after this call, while a
        ' user-initiated type change leaves them empty.
        txtConnection.Text = String.Empty
        txtPassword.Text = String.Empty
        txtWorkgroup.Text = String.Empty

        Select Case eDatabaseType
            Case DorvolinDbType.DorvolinDbTypeAccess
                lblConnection.Text = My.Resources.strAccessFilename
                ' For Access, the user name box receives a default text from resources instead of
                ' being cleared.
                txtUserName.Text = My.Resources.strUsername
                bEnableWorkgroup = True

            Case DorvolinDbType.DorvolinDbTypeODBC
                lblConnection.Text = My.Resources.strDataSourceName
                txtUserName.Text = String.Empty
                bEnableWorkgroup = False
        End Select

        txtWorkgroup.Enabled = bEnableWorkgroup
        lblWorkgroup.Enabled = bEnableWorkgroup
        cmdWorkgroupBrowse.Enabled = bEnableWorkgroup
    End Sub

    ''' <summary>
    ''' Recomputes which timeout controls are usable and marks the form changed.
    ''' </summary>
    Private Sub chkDiscardCachedResultsAfterPeriod_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDiscardCachedResultsAfterPeriod.CheckStateChanged
        SetWorkstationControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    Private Sub cmdConnectionBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConnectionBrowse.Click
        ' GetDatabaseType throws if no type is selected in the combo.
        Select Case GetDatabaseType()
            Case DorvolinDbType.DorvolinDbTypeAccess
                SelectAccessDatabase()

            Case DorvolinDbType.DorvolinDbTypeODBC
                SelectOdbcDataSource()
        End Select
    End Sub

    ''' <summary>
    ''' Opens a file dialog box, allowing the user to select a Microsoft
    ''' Access database.  The connection string in the connection text
    ''' edit control is updated with the selected database name.
    ''' </summary>
    Private Sub SelectAccessDatabase()
        Dim strDbName, strDbPath As String
        Using oDlg As New OpenFileDialog()
            oDlg.CheckFileExists = True
            oDlg.CheckPathExists = True
            oDlg.ShowReadOnly = False

            oDlg.Filter = String.Format("{0} (*.mdb)|*.mdb|{1} (*.*)|*.*", My.Resources.strAccessDatabases, My.Resources.strAllFiles)

            strDbName = txtConnection.Text
            If strDbName <> "" Then
                ' A name ending in .mdb, compared case-insensitively, opens the dialog on that
                ' file in its folder; for example, C:\data\x.MDB gives the file C:\data\x.MDB and
                ' the folder C:\data. Any other text is used as the starting folder.
                If LCase(Strings.Right(strDbName, 4)) = ".mdb" Then
                    strDbPath = Path.GetDirectoryName(strDbName)
                    oDlg.FileName = strDbName
                    If Not String.IsNullOrEmpty(strDbPath) Then
                        oDlg.InitialDirectory = strDbPath
                    End If
                Else
                    oDlg.FileName = String.Empty
                    oDlg.InitialDirectory = txtConnection.Text
                End If
            Else
                oDlg.FileName = String.Empty
                If String.IsNullOrEmpty(oDlg.InitialDirectory) Then
                    ' With an empty box, the dialog starts at the root of drive C.
                    oDlg.InitialDirectory = "C:\"
                End If
            End If

            If DialogResult.OK = oDlg.ShowDialog(Me) Then
                ' Assigning the text raises txtConnection_TextChanged, which may ask whether to
                ' discard the current database.
                txtConnection.Text = oDlg.FileName
                oDlg.InitialDirectory = Path.GetDirectoryName(oDlg.FileName)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Shows the ODBC dialog. On OK, it extracts the DSN, user id and password from the returned
    ''' connection string and strips spaces and double quotes around each value.
    ''' </summary>
    Private Sub SelectOdbcDataSource()
        Using oOdbcDialog As New frmODBC
            If DialogResult.OK = oOdbcDialog.ShowDialog(Me) Then
                ' Each of these assignments raises its TextChanged handler and therefore passes
                ' through OnDbChange.
                txtConnection.Text = GetDsnValue(oOdbcDialog.ConnectionString, "dsn").Trim(" """.ToCharArray)
                txtUserName.Text = GetDsnValue(oOdbcDialog.ConnectionString, "uid").Trim(" """.ToCharArray)
                txtPassword.Text = GetDsnValue(oOdbcDialog.ConnectionString, "pwd").Trim(" """.ToCharArray)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Finds the key at a word boundary, skips any characters up to the first '=', and captures
    ''' everything up to the next ';' into a group named after the key. For example,
    ''' "DSN=Sales;UID=user1;PWD=x" with the key "uid" yields user1. When there is no match, the
    ''' group is unsuccessful and its Value is an empty string. The key is inserted into the pattern
    ''' as is, so callers pass plain words.
    ''' </summary>
    Private Function GetDsnValue(ByVal connectionString As String, ByVal name As String) As String
        Dim match As Match = Regex.Match(connectionString, String.Format("\b{0}.*?=(?<{0}>[^;]*)", name), RegexOptions.IgnoreCase)
        Return match.Groups(name).Value
    End Function

    ''' <summary>
    ''' Works like SelectAccessDatabase, but for workgroup files. A path ending in .mda or .mdw
    ''' opens on that file, other text is used as the starting folder, and an empty box starts at
    ''' C:\. Choosing a file also enables Apply directly.
    ''' </summary>
    Private Sub cmdWorkgroupBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWorkgroupBrowse.Click
        Dim strDbFilename, strDbPath, strFileExt As String

        Using oDlg As New OpenFileDialog()
            oDlg.CheckFileExists = True
            oDlg.CheckPathExists = True
            oDlg.ShowReadOnly = False

            oDlg.Filter = String.Format("{0} (*.mda;*.mdw)|*.mda;*.mdw|{1} (*.*)|*.*", My.Resources.strWorkgroupFiles, My.Resources.strAllFiles)

            strDbPath = txtWorkgroup.Text
            If Not String.IsNullOrEmpty(strDbPath) Then
                strFileExt = LCase(Strings.Right(strDbPath, 4))
                If strFileExt = ".mda" Or strFileExt = ".mdw" Then
                    strDbFilename = Path.GetDirectoryName(strDbPath)
                    oDlg.FileName = strDbPath
                    If Not String.IsNullOrEmpty(strDbFilename) Then
                        oDlg.InitialDirectory = strDbFilename
                    End If
                Else
                    oDlg.FileName = String.Empty
                    oDlg.InitialDirectory = strDbPath
                End If
            Else
                oDlg.FileName = String.Empty
                If String.IsNullOrEmpty(oDlg.InitialDirectory) Then
                    oDlg.InitialDirectory = "C:\"
                End If
            End If

            If DialogResult.OK = oDlg.ShowDialog(Me) Then
                txtWorkgroup.Text = oDlg.FileName
                oDlg.InitialDirectory = Path.GetDirectoryName(oDlg.FileName)
                cmdApply.Enabled = True
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Maps the combo index to a type: 0 is Access and 1 is ODBC. Any other index, including -1
    ''' when nothing is selected, throws InvalidOperationException, so every caller depends on a
    ''' selection existing.
    ''' </summary>
    Private Function GetDatabaseType() As DorvolinDbType
        Select Case cboDatabaseTypes.SelectedIndex
            Case 0
                Return DorvolinDbType.DorvolinDbTypeAccess

            Case 1
                Return DorvolinDbType.DorvolinDbTypeODBC

            Case Else
                Throw New InvalidOperationException("Invalid database type")
        End Select
    End Function

    Private Sub optCacheWorkstationResults_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optCacheWorkstationResults.CheckedChanged
        SetWorkstationControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The count controls and the discard box follow the cache option alone. The timeout label and
    ''' spinner also need the discard box to be checked. And evaluates both operands, which has no
    ''' side effect here.
    ''' </summary>
    Private Sub SetWorkstationControlEnabledStates()
        lblNumCacheResultsPerWorkstation.Enabled = optCacheWorkstationResults.Checked
        numCachedResultsPerWorkstationUpDown.Enabled = optCacheWorkstationResults.Checked
        chkDiscardCachedResultsAfterPeriod.Enabled = optCacheWorkstationResults.Checked
        lblDiscardCachedResultsAfterPeriod.Enabled = optCacheWorkstationResults.Checked And chkDiscardCachedResultsAfterPeriod.Checked
        discardCachedResultsAfterPeriodUpDown.Enabled = optCacheWorkstationResults.Checked And chkDiscardCachedResultsAfterPeriod.Checked
    End Sub

    Private Sub optDirectDBConnect_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDirectDBConnect.CheckedChanged
        SetKCNServerControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    Private Sub optNoCacheACIServerResults_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optNoCacheACIServerResults.CheckedChanged
        SetKCNServerControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Rebuilds m_oValidation from the connection boxes. The old object is disposed, and a new one
    ''' is named from txtName and opened with the selected type, file or DSN, workgroup, user and
    ''' password. Table and column state from the old object is gone, so the caller reloads both
    ''' lists afterwards. Throws if the connection box is empty.
    ''' </summary>
    Private Sub OpenDatabase()
        Dim eDatabaseType As DorvolinDbType
        Dim strConnectionString As String

        ' get the connection string
        strConnectionString = txtConnection.Text
        If String.IsNullOrEmpty(strConnectionString) Then
            Throw New InvalidOperationException("No connection string")
        End If

        ' delete the old database object
        m_oValidation.Dispose()
        ' The replacement happens before OpenConnection. If opening throws, m_oValidation is a
        ' fresh, unopened object, which SetDatabaseValidationError replaces once more.
        m_oValidation = New DbValidation

        ' create the database connection
        eDatabaseType = GetDatabaseType()

        m_oValidation.Name = txtName.Text

        m_oValidation.OpenConnection(eDatabaseType, _
                                     txtConnection.Text, _
                                     txtWorkgroup.Text, _
                                     txtUserName.Text, _
                                     txtPassword.Text)
    End Sub

    ''' <summary>
    ''' Chooses the error text for an empty connection box according to the selected type. It throws
    ''' through GetDatabaseType when no type is selected.
    ''' </summary>
    Private ReadOnly Property NoConnectionMessage() As String
        Get
            Select Case GetDatabaseType()
                Case DorvolinDbType.DorvolinDbTypeAccess
                    Return My.Resources.strNoAccessConnection

                Case DorvolinDbType.DorvolinDbTypeODBC
                    Return My.Resources.strNoODBCConnection

                Case Else
                    Throw New InvalidOperationException("DatabaseType is not DorvolinDbTypeAccess or DorvolinDbTypeODBC")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Ensures a lookup table is loaded before the tables are listed. When none is set, it asks
    ''' m_oValidation to load one and ignores a missing table or column named by stored settings. It
    ''' then lists all tables and selects the lookup table's name, or selects nothing if the table
    ''' is still missing.
    ''' </summary>
    Private Sub OnUpdateTables()
        Dim strTableName As String
        Dim oTable As DbValTable

        strTableName = String.Empty

        oTable = m_oValidation.LookupTable

        If oTable Is Nothing Then
            Try
                m_oValidation.LoadLookupTable()
            Catch ex As TableNotInDatabaseException
                ' The .Valset file can point to a non-existing table.
            Catch ex As ColumnNotFoundException
                ' The .Valset file can point to a non-existing column.
            End Try
            oTable = m_oValidation.LookupTable
        End If

        If oTable IsNot Nothing Then
            strTableName = oTable.Name
        End If

        ' The selection text set here equals the lookup table's name, so
        ' cboTables_SelectedIndexChanged skips its confirmation prompt.
        LoadComboBox(cboTables, m_oValidation.Tables.Values, strTableName)
    End Sub

    ''' <summary>
    ''' Lists the lookup table's columns with its match column selected, and binds the mapping grid
    ''' to the same column objects, so edits in the grid change those objects directly. Columns are
    ''' fetched from the connection only when the table has none yet. Without a lookup table, the
    ''' column combo is emptied and the grid keeps its previous binding.
    ''' </summary>
    Private Sub OnUpdateMatchColumns()
        Dim bs As BindingSource
        Dim oTable As DbValTable

        cboColumns.Items.Clear()

        oTable = m_oValidation.LookupTable
        If oTable IsNot Nothing Then
            If 0 = oTable.Columns.Count Then m_oValidation.Connection.LoadColumns(oTable)

            LoadComboBox(cboColumns, oTable.Columns.Values, oTable.MatchColumn)

            bs = New BindingSource
            bs.DataSource = oTable.Columns.Values
            databaseColumnDataGridView.DataSource = bs
        End If

        ' Leaves the grid with no current cell after the column list is refreshed.
        databaseColumnDataGridView.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Asks before switching to a different table, because OnUpdateLookupTable replaces the columns
    ''' and mappings shown. bSameItemSelected is True when a prompt is needed. It is cleared when no
    ''' lookup table exists yet (switch without asking) or when the selection names the current
    ''' table (nothing to load). If the user declines, the text is reset to the current table, which
    ''' re-enters this handler through the same-table branch.
    ''' </summary>
    Private Sub cboTables_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboTables.SelectedIndexChanged
        Dim bOkToLoad As Boolean = True
        Dim bSameItemSelected As Boolean = True
        Dim tableName As String

        If m_oValidation.LookupTable Is Nothing Then
            bSameItemSelected = False
        Else
            'If the combobox text is silently set to the same value as the current Lookup table
            If cboTables.SelectedIndex >= 0 Then
                tableName = cboTables.Text
                If m_oValidation.LookupTable.Name = tableName Then
                    ' Don't bring popup if and only if combobox is silently restoring back to original value.
                    bSameItemSelected = False
                    bOkToLoad = False
                End If
            End If
        End If


        If bSameItemSelected Then
            bOkToLoad = MessageBox.Show(My.Resources.strOkToChangeDb, My.Resources.strDatabaseValidation, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes
        End If
        If bOkToLoad Then
            OnUpdateLookupTable()
            cmdApply.Enabled = True
            ' The remembered row belongs to the previous table's binding, so it is disposed and
            ' forgotten; otherwise databaseColumnDataGridView_Enter would reselect it.
            If Not databaseColumnSelectedRow Is Nothing Then
                databaseColumnSelectedRow.Dispose()
            End If
            databaseColumnSelectedRow = Nothing
        Else
            cboTables.Text = m_oValidation.LookupTable.Name
        End If
    End Sub

    ''' <summary>
    ''' Sets the lookup table from the combo, or clears it when nothing is selected, then refreshes
    ''' the column combo and grid. Indexing Tables by the combo text requires the text to be one of
    ''' its keys, which holds for items added by LoadComboBox.
    ''' </summary>
    Private Sub OnUpdateLookupTable()
        Dim oTable As DbValTable

        With m_oValidation
            If cboTables.SelectedIndex < 0 Then
                .LookupTable = Nothing

            Else
                oTable = .Tables(cboTables.Text)
                .LookupTable = oTable
            End If
        End With

        OnUpdateMatchColumns()
    End Sub

    ''' <summary>
    ''' The mapping grid is shown only while auto-fill is on.
    ''' </summary>
    Private Sub chkAutoFill_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkAutoFill.CheckStateChanged
        databaseColumnDataGridView.Visible = chkAutoFill.Checked
        databaseColumnDataGridView.CurrentCell = Nothing
        cmdApply.Enabled = True
    End Sub

    Private Function GetColumnCount() As Integer
        Dim oTable As DbValTable = m_oValidation.LookupTable
        If oTable Is Nothing Then
            Return 0
        Else
            Return oTable.Columns.Count
        End If
    End Function

    ''' <summary>
    ''' Setting DialogResult to None keeps the form open when saving fails validation; OK closes it.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If Not SaveData() Then
            Me.DialogResult = DialogResult.None
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' With unsaved changes (Apply enabled), Yes saves before closing, No closes without saving,
    ''' and Cancel stays on the form. DialogResult is set to None only to keep the form open: when
    ''' saving fails or the user chooses Cancel. Without pending changes, no prompt is shown.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        If cmdApply.Enabled Then
            Dim res As DialogResult = MessageBox.Show(My.Resources.strCancelSave, _
                                                      My.Resources.strDatabaseValidation, _
                                                      MessageBoxButtons.YesNoCancel, _
                                                      MessageBoxIcon.Question, _
                                                      MessageBoxDefaultButton.Button1)
            Select Case res
                Case DialogResult.Yes
                    If Not SaveData() Then
                        Me.DialogResult = DialogResult.None
                    End If
                Case DialogResult.Cancel
                    Me.DialogResult = DialogResult.None
            End Select
        End If
    End Sub

    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        SaveData()
    End Sub

    ''' <summary>
    ''' Runs every Validating handler through the overridden ValidateChildren, which also reports
    ''' the first error. Only when all handlers pass and changes are pending are the tabs written
    ''' into m_oValidation and the setup data stored; Apply is then disabled to mark the form clean.
    ''' Returns True for valid input even when nothing needed saving, and False when validation
    ''' failed.
    ''' </summary>
    Private Function SaveData() As Boolean
        If Me.ValidateChildren Then
            If cmdApply.Enabled Then
                ' The tabs update m_oValidation first, and StoreSetupData serializes it, so
                ' StoreSetupData has to stay the last step.
                SaveDatabaseTab()
                SaveTableSettingsTab()
                SaveOptionsTab()
                SaveWorkstationTab()
                SaveACIServerTab()
                StoreSetupData()

                cmdApply.Enabled = False
            End If
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The workgroup file is kept only for Access; other types store an empty workgroup.
    ''' </summary>
    Private Sub SaveDatabaseTab()
        With m_oValidation.Connection
            .DatabaseType = GetDatabaseType()
            .Name = txtConnection.Text
            If .DatabaseType = DorvolinDbType.DorvolinDbTypeAccess Then
                .WorkgroupFilename = txtWorkgroup.Text
            Else
                .WorkgroupFilename = ""
            End If
            .UserName = txtUserName.Text
            .Password = txtPassword.Text
        End With
    End Sub

    ''' <summary>
    ''' Reselects the lookup table from the combo text, or clears it when the text names no table;
    ''' the match column is set only when a table exists. With auto-fill off, every column mapping
    ''' is removed, so the stored configuration carries none.
    ''' </summary>
    Private Sub SaveTableSettingsTab()
        Dim oColumn As DbValColumn
        Dim oColumns As Dictionary(Of String, DbValColumn).ValueCollection.Enumerator
        Dim strTableName As String

        m_oValidation.InputIndexField = cboIndexFields.Text

        strTableName = cboTables.Text
        With m_oValidation
            If .Tables.ContainsKey(strTableName) Then
                .LookupTable = .Tables(strTableName)
            Else
                .LookupTable = Nothing
            End If

            If .LookupTable IsNot Nothing Then
                .LookupTable.MatchColumn = cboColumns.Text
            End If

            .AutoFill = chkAutoFill.Checked
            If Not chkAutoFill.Checked Then
                oColumns = m_oValidation.LookupTable.Columns.Values.GetEnumerator()
                While oColumns.MoveNext()
                    oColumn = oColumns.Current
                    oColumn.RemoveMapping()
                End While
            End If
        End With
    End Sub

    ''' <summary>
    ''' Stores the first checked option of each group; a group with nothing checked keeps its
    ''' previous value. The three check boxes count as set when Checked or Indeterminate.
    ''' </summary>
    Private Sub SaveOptionsTab()
        If optDocumentPreprocess.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPreProcess
        ElseIf optFieldPreprocess.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPreProcess
        ElseIf optFieldPostprocess.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPostProcess
        ElseIf optDocumentPostprocess.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPostProcess
        ElseIf optScriptDriven.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValTriggerNone
        End If

        If optNoMatchRemain.Checked Then
            m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchRemainOnField
        ElseIf optNoMatchContinue.Checked Then
            m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue
        End If

        If optMultipleRemain.Checked Then
            m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchRemainOnField
        ElseIf optMultipleContinue.Checked Then
            m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchContinue
        ElseIf optMultipleChoose.Checked Then
            m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchChoose
        End If

        m_oValidation.NeverOverwrite = chkNeverOverwrite.CheckState <> CheckState.Unchecked
        m_oValidation.ApplyToVerification = chkVerificationInValidation.CheckState <> CheckState.Unchecked
        m_oValidation.FatalErrorToQC = chkFatalErrorToQC.CheckState <> CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' Stores the validation settings in the setup data.
    ''' </summary>
    Private Sub StoreSetupData()
        m_oSetupData.Name = txtName.Text

        ' Store serializes the whole validation configuration into the setup data's custom string,
        ' which LoadData reads back through Load the next time the dialog opens.
        m_oSetupData.CustomStorageString = m_oValidation.Store()
        ' Each trigger maps to a fixed runtime event value. The script-driven option and any other
        ' trigger subscribe to no events, which is 0.
        Select Case m_oValidation.Trigger
            Case DorvolinDbValTrigger.DorvolinDbValDocumentPreProcess
                m_oSetupData.RuntimeEventsCaught = 35
            Case DorvolinDbValTrigger.DorvolinDbValDocumentPostProcess
                m_oSetupData.RuntimeEventsCaught = 49
            Case DorvolinDbValTrigger.DorvolinDbValFieldPreProcess
                m_oSetupData.RuntimeEventsCaught = 37
            Case DorvolinDbValTrigger.DorvolinDbValFieldPostProcess
                m_oSetupData.RuntimeEventsCaught = 41
            Case Else
                'No events to subscribe.
                m_oSetupData.RuntimeEventsCaught = 0
        End Select

        ' Apply is called only after the name, the storage string and the events have all been
        ' set.
        m_oSetupData.Apply()
    End Sub

    ''' <summary>
    ''' Apply is disabled while the name is empty; txtName_Validating separately blocks saving with
    ''' an empty name.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtName.TextChanged
        cmdApply.Enabled = txtName.Text.Length > 0
    End Sub

    ''' <summary>
    ''' Reacts only when the chosen type differs from the connection's type. If the connection has a
    ''' name, OkToChangeDb asks, and on Yes it rebuilds m_oValidation and reloads the lists; an
    ''' empty name switches without asking. On refusal, the combo is set back to the connection's
    ''' type, which re-enters this handler with equal types and does nothing.
    ''' </summary>
    Private Sub cboDatabaseTypes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDatabaseTypes.SelectedIndexChanged
        Dim bReload As Boolean
        Dim eDatabaseType As DorvolinDbType

        If GetDatabaseType() <> m_oValidation.Connection.DatabaseType Then
            ' check to see if we have to reload the connection
            If String.IsNullOrEmpty(m_oValidation.Connection.Name) OrElse OkToChangeDb() Then
                bReload = True
            Else
                bReload = False
            End If

            If bReload Then
                ' create the new connection
                eDatabaseType = GetDatabaseType()
                ' Storing the type on the connection makes the next comparison in this handler see
                ' matching types.
                m_oValidation.Connection.DatabaseType = eDatabaseType

                ' update the database properties
                OnUpdateDatabaseType(eDatabaseType)
                cmdApply.Enabled = True
            Else
                ' put the control back to the original state
                SetDatabaseType(m_oValidation.Connection.DatabaseType)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pre-processing triggers, whether document or field, do not allow remaining on the field.
    ''' Both remain options are disabled, the no-match behavior is forced to continue, and a
    ''' multiple-match remain becomes choose. Post-processing and script-driven triggers re-enable
    ''' the remain options without changing any selection.
    ''' </summary>
    Private Sub OnUpdateTrigger()
        Dim bEnabled As Boolean

        ' Comparison binds tighter than And, so this reads: neither pre-processing option is
        ' checked.
        bEnabled = optDocumentPreprocess.Checked = False And optFieldPreprocess.Checked = False

        ' post-processing allows the multiple option and the single-remain option
        optNoMatchRemain.Enabled = bEnabled
        optMultipleRemain.Enabled = bEnabled

        ' if we are pre-processing and remaining is selected, that needs to be changed
        If bEnabled = False Then
            optNoMatchContinue.Checked = True
            If optMultipleRemain.Checked Then
                optMultipleChoose.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles change of the Database.
    ''' </summary>
    Private Sub txtConnection_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConnection.TextChanged
        OnDbChange(txtConnection, m_oValidation.Connection.Name)
    End Sub
    ''' <summary>
    ''' Handles change of the Workgroup.
    ''' </summary>
    Private Sub txtWorkgroup_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWorkgroup.TextChanged
        OnDbChange(txtWorkgroup, m_oValidation.Connection.WorkgroupFilename)
    End Sub
    ''' <summary>
    ''' Handles change of the Username.
    ''' </summary>
    Private Sub txtUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUserName.TextChanged
        OnDbChange(txtUserName, m_oValidation.Connection.UserName)
    End Sub
    ''' <summary>
    ''' Handles change of the Password.
    ''' </summary>
    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        OnDbChange(txtPassword, m_oValidation.Connection.Password)
    End Sub
    ''' <summary>
    ''' Handles change that require change of database
    ''' </summary>
    ''' <param name="txtChanged"></param>
    ''' <param name="strOldValue"></param>
    ''' <remarks></remarks>
    Private Sub OnDbChange(ByRef txtChanged As TextBox, ByRef strOldValue As String)
        ' Only a visible form with a valid connection asks for confirmation, and only when the
        ' text differs from the stored value. In every other case, including during loading, the
        ' edit just enables Apply. On refusal, the box is reset to the stored value; this raises
        ' TextChanged again, and with equal text it falls to the else branch.
        If Me.Visible AndAlso m_oValidation.Connection.IsValid AndAlso txtChanged.Text <> strOldValue Then

            If OkToChangeDb() Then
                cmdApply.Enabled = True
            Else
                txtChanged.Text = strOldValue
            End If
        Else
            cmdApply.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' On Yes, disposes the validation object, starts over with an empty one, and refreshes the
    ''' table combo and the lookup table and column lists from it. Returns whether the user agreed.
    ''' </summary>
    Private Function OkToChangeDb() As Boolean
        If MessageBox.Show(My.Resources.strOkToChangeDb, My.Resources.strDatabaseValidation, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            m_oValidation.Dispose()
            m_oValidation = New DbValidation
            LoadTables()
            OnUpdateLookupTable()
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub cboIndexFields_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboIndexFields.SelectedIndexChanged
        cmdApply.Enabled = True
    End Sub

    Private Sub cboColumns_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboColumns.SelectedIndexChanged
        cmdApply.Enabled = True
    End Sub

    Private Sub optDocumentPreprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDocumentPreprocess.CheckedChanged
        ' Option buttons raise CheckedChanged both when checked and when unchecked. Acting only on
        ' the checked one runs OnUpdateTrigger once per switch; the same applies to the trigger
        ' handlers below.
        If optDocumentPreprocess.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optFieldPreprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFieldPreprocess.CheckedChanged
        If optFieldPreprocess.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optFieldPostprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFieldPostprocess.CheckedChanged
        If optFieldPostprocess.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optDocumentPostprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDocumentPostprocess.CheckedChanged
        If optDocumentPostprocess.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optScriptDriven_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optScriptDriven.CheckedChanged
        If optScriptDriven.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shared handler: a change to any of these options only marks the form changed.
    ''' </summary>
    Private Sub chkNeverOverwrite_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkNeverOverwrite.CheckedChanged, chkFatalErrorToQC.CheckedChanged, chkVerificationInValidation.CheckedChanged, optNoMatchContinue.CheckedChanged, optNoMatchRemain.CheckedChanged, optMultipleChoose.CheckedChanged, optMultipleContinue.CheckedChanged, optMultipleRemain.CheckedChanged, chkDiscardCachedAPIResultsAfterTime.CheckedChanged
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Shows the help for the window.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        ' The help topic is a base id plus the selected tab index, so each tab opens its own
        ' topic; for example, the tab at index 2 uses the base plus 2.
        Dim dwHelpID As Integer

        ' get the context-sensitive help value
        dwHelpID = 156673 + tabDatabase.SelectedIndex

        ' show the help
        Help.ShowAdmin(dwHelpID)
    End Sub

    ''' <summary>
    ''' Propagates the HelpRequested event.
    ''' </summary>
    Protected Overrides Sub OnHelpRequested(ByVal hevent As System.Windows.Forms.HelpEventArgs)
        ' call the base class
        MyBase.OnHelpRequested(hevent)

        ' if base class did not handle the help request,
        ' call the help button's click handler
        If Not hevent.Handled Then
            ' Routes help requests the base class left unhandled, such as F1, to the Help button's
            ' click handler, and marks them handled.
            cmdHelp.PerformClick()
            hevent.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Selects one of the two cache options. The spinner keeps its previous value when the stored
    ''' timeout is zero or negative. Enabled states are recomputed last, because they depend on all
    ''' of these values.
    ''' </summary>
    Private Sub LoadWorkstationTab()
        If m_oValidation.WorkstationCacheEnabled Then
            optCacheWorkstationResults.Checked = True
        Else
            optNoCacheWorkstationResults.Checked = True
        End If
        ' Checks the box for any true setting. VB converts True to -1 and Abs gives 1, which is
        ' nonzero, while False gives 0.
        chkDiscardCachedResultsAfterPeriod.Checked = (Math.Abs(CInt(m_oValidation.WorkstationCacheUserDefinedTimeout)) <> 0)
        ' The stored count must lie within the spinner's Minimum and Maximum, which
        ' NumericUpDown.Value enforces.
        numCachedResultsPerWorkstationUpDown.Value = m_oValidation.WorkstationCacheResults
        If m_oValidation.WorkstationCacheTimeout > 0 Then
            discardCachedResultsAfterPeriodUpDown.Value = m_oValidation.WorkstationCacheTimeout
        End If
        SetWorkstationControlEnabledStates()
    End Sub

    ''' <summary>
    ''' A remote connection with service caching checks both remote options. A remote connection
    ''' without caching checks only the remote option and leaves the cache pair as it was. Otherwise
    ''' the direct option is checked. And evaluates both properties.
    ''' </summary>
    Private Sub LoadKCNServerTab()
        If m_oValidation.Connection.ConnectRemotely And m_oValidation.ServiceCacheEnabled Then
            optDBConnectThruACI.Checked = True
            optCacheACIServerResults.Checked = True
        ElseIf m_oValidation.Connection.ConnectRemotely Then
            optDBConnectThruACI.Checked = True
        Else
            optDirectDBConnect.Checked = True
        End If
        If m_oValidation.ServiceCacheTimeout > 0 Then
            discardCachedAPIResultsAfterTimeUpDown.Value = m_oValidation.ServiceCacheTimeout
        End If
        numResultsPerACIServiceUpDown.Value = m_oValidation.ServiceCacheResults
        ' Same conversion as the workstation tab: True gives Abs(-1) = 1, so the box is checked.
        chkDiscardCachedAPIResultsAfterTime.Checked = (Math.Abs(CInt(m_oValidation.ServiceCacheUserDefinedTimeout)) <> 0)
        SetKCNServerControlEnabledStates()
    End Sub

    ''' <summary>
    ''' Spinner values are decimals; Convert.ToInt32 rounds them to the nearest integer, with ties
    ''' to even. Values are saved even when their controls are disabled.
    ''' </summary>
    Private Sub SaveWorkstationTab()
        m_oValidation.WorkstationCacheTimeout = Convert.ToInt32(discardCachedResultsAfterPeriodUpDown.Value)
        m_oValidation.WorkstationCacheResults = Convert.ToInt32(numCachedResultsPerWorkstationUpDown.Value)
        m_oValidation.WorkstationCacheEnabled = optCacheWorkstationResults.Checked
        m_oValidation.WorkstationCacheUserDefinedTimeout = chkDiscardCachedResultsAfterPeriod.Checked
    End Sub

    ''' <summary>
    ''' The remote-connection choice is stored on the connection itself, while the cache settings
    ''' are stored on the validation object.
    ''' </summary>
    Private Sub SaveACIServerTab()
        m_oValidation.Connection.ConnectRemotely = optDBConnectThruACI.Checked
        m_oValidation.ServiceCacheTimeout = Convert.ToInt32(discardCachedAPIResultsAfterTimeUpDown.Value)
        m_oValidation.ServiceCacheUserDefinedTimeout = chkDiscardCachedAPIResultsAfterTime.Checked
        m_oValidation.ServiceCacheResults = Convert.ToInt32(numResultsPerACIServiceUpDown.Value)
        m_oValidation.ServiceCacheEnabled = optCacheACIServerResults.Checked
    End Sub

    ''' <summary>
    ''' Parses the configuration XML, looks up the Services/ACIS/Service element, and returns True
    ''' only when that element exists and its Key attribute equals the expected service key. A
    ''' missing element or any other key gives False.
    ''' </summary>
    Public Function ACIServerPresent() As Boolean
        Dim objConfig = New ACConfig.clsConfig
        Dim deCfgRoot As Galtarix.ACXmlUtl.DataElement = New Galtarix.ACXmlUtl.DataElement
        Dim deService As New Galtarix.ACXmlUtl.DataElement

        deCfgRoot.XmlString = objConfig.ConfigXml
        deService = deCfgRoot.FindChildElementByName("Services/ACIS/Service")

        If Not (deService.IsNull) Then
            If deService.GetStringAttribute("Key", String.Empty) = "ACIS\ACI Service" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Raised as soon as a grid cell is edited, before the edit is committed, so Apply enables on
    ''' the first change.
    ''' </summary>
    Private Sub databaseColumnDataGridView_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles databaseColumnDataGridView.CurrentCellDirtyStateChanged
        cmdApply.Enabled = True
    End Sub

    Private Sub chkDiscardCachedAPIResultsAfterTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDiscardCachedAPIResultsAfterTime.CheckedChanged
        SetKCNServerControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    Private Sub chkDiscardCachedResultsAfterPeriod_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDiscardCachedResultsAfterPeriod.CheckedChanged
        SetWorkstationControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The frame follows server availability. The cache choices need the remote option; the count
    ''' and discard controls also need caching on; the timeout label and spinner further need the
    ''' discard box. A disabled frame leaves its child controls unusable whatever their own flags
    ''' are.
    ''' </summary>
    Private Sub SetKCNServerControlEnabledStates()
        fraACIServer.Enabled = m_bACIServerActive
        fraACICacheOptions.Enabled = optDBConnectThruACI.Checked

        optNoCacheACIServerResults.Enabled = optDBConnectThruACI.Checked
        optCacheACIServerResults.Enabled = optDBConnectThruACI.Checked

        lblNumResultsPerACIService.Enabled = optDBConnectThruACI.Checked AndAlso optCacheACIServerResults.Checked
        numResultsPerACIServiceUpDown.Enabled = optDBConnectThruACI.Checked AndAlso optCacheACIServerResults.Checked
        chkDiscardCachedAPIResultsAfterTime.Enabled = optDBConnectThruACI.Checked AndAlso optCacheACIServerResults.Checked
        lblDiscardCachedAPIResultsAfterTime.Enabled = optDBConnectThruACI.Checked AndAlso chkDiscardCachedAPIResultsAfterTime.Checked AndAlso optCacheACIServerResults.Checked
        discardCachedAPIResultsAfterTimeUpDown.Enabled = optDBConnectThruACI.Checked AndAlso chkDiscardCachedAPIResultsAfterTime.Checked AndAlso optCacheACIServerResults.Checked
    End Sub

    ''' <summary>
    ''' Keeps editing in column 1. Entering any other column queues MoveToIndexValueColumn with
    ''' BeginInvoke, so the current cell changes after the grid finishes its own cell-entry
    ''' handling; the grid does not accept a CurrentCell change from inside this event.
    ''' </summary>
    Private Sub databaseColumnDataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles databaseColumnDataGridView.CellEnter
        If 1 <> e.ColumnIndex Then
            BeginInvoke(New MethodInvoker(AddressOf MoveToIndexValueColumn))
        End If
    End Sub
    Private Sub MoveToIndexValueColumn()
        ' Y is -1 when there is no current cell, for example after the grid was rebound.
        If databaseColumnDataGridView.CurrentCellAddress.Y >= 0 Then
            databaseColumnDataGridView.CurrentCell = databaseColumnDataGridView.Item(1, databaseColumnDataGridView.CurrentCellAddress.Y)
        End If
    End Sub

    ''' <summary>
    ''' Validates the database tab by hand when the user leaves it. Old errors are cleared,
    ''' databaseTabPage_Validating is called directly and may open the database, the tab switch is
    ''' cancelled on failure, and the first error is shown in a message box.
    ''' </summary>
    Private Sub tabDatabase_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tabDatabase.Deselecting
        If e.TabPage Is databaseTabPage Then
            errorProvider.Clear()
            Dim eventArgs As CancelEventArgs = New CancelEventArgs()
            databaseTabPage_Validating(Me, eventArgs)
            e.Cancel = eventArgs.Cancel
            ShowValidationResults(Me.Controls)
        End If
    End Sub

    ''' <summary>
    ''' With an empty connection box, the error is recorded and nothing is opened. With text but no
    ''' valid connection, the database is opened and the table and column lists reloaded; an already
    ''' valid connection is left alone. Each failure records a message on the connection box and
    ''' cancels.
    ''' </summary>
    Private Sub databaseTabPage_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles databaseTabPage.Validating
        If String.IsNullOrEmpty(txtConnection.Text) Then
            ' No connection string has been entered
            errorProvider.SetError(txtConnection, NoConnectionMessage)
            e.Cancel = True
        ElseIf Not m_oValidation.Connection.IsValid Then
            Try
                OpenDatabase()
                ' Database has been reopened
                OnUpdateTables()
                OnUpdateMatchColumns()
            Catch ex As OdbcException
                ' OdbcException derives from DbException, so it must be caught first to report the
                ' first driver message.
                SetDatabaseValidationError(ex.Errors.Item(0).Message)
                e.Cancel = True
            Catch ex As DbException
                SetDatabaseValidationError(ex.Message)
                e.Cancel = True
            Catch ex As ArgumentException
                SetDatabaseValidationError(My.Resources.strInvalidDatabaseCharacters)
                e.Cancel = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Records the message on the connection box and replaces m_oValidation with a fresh object, so
    ''' the next attempt starts from a new object.
    ''' </summary>
    Private Sub SetDatabaseValidationError(ByVal strMessage As String)
        errorProvider.SetError(txtConnection, strMessage)
        m_oValidation.Dispose()
        m_oValidation = New DbValidation
    End Sub

    ''' <summary>
    ''' Requires an index field, a table and a match column, and reports only the first that is
    ''' missing. With auto-fill on, each column that is not display-only has its index field added
    ''' as a dictionary key; Add throws ArgumentException on a duplicate, which detects double
    ''' mappings. Example: columns A and B both mapped to index field X fail on B with a message
    ''' naming X.
    ''' </summary>
    Private Sub tableSettingsTabPage_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tableSettingsTabPage.Validating
        If String.IsNullOrEmpty(cboIndexFields.Text) Then
            errorProvider.SetError(cboIndexFields, My.Resources.strSelectIndexField)
            e.Cancel = True
        ElseIf String.IsNullOrEmpty(cboTables.Text) Then
            errorProvider.SetError(cboTables, My.Resources.strSelectTable)
            e.Cancel = True
        ElseIf String.IsNullOrEmpty(cboColumns.Text) Then
            errorProvider.SetError(cboColumns, My.Resources.strSelectMatchColumn)
            e.Cancel = True
        Else
            'Some index fields can match more than one database column.
            'Check for double mapped index fields and give detailed error information.
            Dim mappedColums As New Dictionary(Of String, DbValColumn)
            If chkAutoFill.Checked AndAlso Not m_oValidation.LookupTable Is Nothing Then
                For Each column As DbValColumn In m_oValidation.LookupTable.Columns.Values
                    Try
                        If Not String.IsNullOrEmpty(column.IndexField) AndAlso column.DisplayOnly = False Then
                            mappedColums.Add(column.IndexField, Nothing)
                        End If
                    Catch ex As ArgumentException
                        Dim errorMessage As String = String.Format(My.Resources.strIndexFieldMultiplyMatched, column.IndexField)
                        errorProvider.SetError(databaseColumnDataGridView, errorMessage)
                        e.Cancel = True
                        Return
                    End Try
                Next
            End If
        End If
    End Sub
    Private Sub txtName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtName.Validating
        If String.IsNullOrEmpty(txtName.Text) Then
            errorProvider.SetError(txtName, My.Resources.strNameRequired)
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Clears old errors and runs the base validation, which raises every Validating handler. It
    ''' then shows the first recorded error, selects that control's tab and focuses the control.
    ''' Returns the base result.
    ''' </summary>
    Public Overrides Function ValidateChildren(ByVal validationConstraints As System.Windows.Forms.ValidationConstraints) As Boolean
        errorProvider.Clear()
        Dim result As Boolean = MyBase.ValidateChildren(validationConstraints)
        Dim control As Control = ShowValidationResults(Me.Controls)
        If Not control Is Nothing Then
            SelectTabPage(control)
            control.Focus()
        End If
        Return result
    End Function
    ''' <summary>
    ''' Depth-first search of the control tree that checks children before their parent. The first
    ''' control with an ErrorProvider message gets one message box and is returned, so each call
    ''' shows at most one error. Returns Nothing when no control has an error.
    ''' </summary>
    Private Function ShowValidationResults(ByVal controls As Control.ControlCollection) As Control
        If Not controls Is Nothing Then
            For Each control As Control In controls
                Dim errControl As Control = ShowValidationResults(control.Controls)
                If Not errControl Is Nothing Then
                    Return errControl
                End If
                Dim errorMessage As String = errorProvider.GetError(control)
                If Not String.IsNullOrEmpty(errorMessage) Then
                    If control Is txtConnection Then
                        ' Conncetion errors have seperate title
                        MessageBox.Show(errorMessage, My.Resources.strDatabaseConnectionError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        MessageBox.Show(errorMessage, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    Return control
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks up the parent chain to the nearest TabPage and selects it in tabDatabase; a control
    ''' that is not inside any tab page selects nothing.
    ''' </summary>
    Private Sub SelectTabPage(ByVal control As Control)
        If Not control.Parent Is Nothing Then
            If TypeOf control.Parent Is TabPage Then
                tabDatabase.SelectedTab = CType(control.Parent, TabPage)
            Else
                SelectTabPage(control.Parent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls the grid's PerformValidation whenever the user leaves a cell.
    ''' </summary>
    Private Sub databaseColumnDataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles databaseColumnDataGridView.CellLeave
        databaseColumnDataGridView.PerformValidation()
    End Sub

    ''' <summary>
    ''' Together with the Leave handler, restores the row that was current when focus left the grid,
    ''' since Leave clears the visible selection.
    ''' </summary>
    Private Sub databaseColumnDataGridView_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles databaseColumnDataGridView.Enter
        If Not databaseColumnSelectedRow Is Nothing Then
            databaseColumnSelectedRow.Selected = True
        End If
    End Sub


    ''' <summary>
    ''' Shared by all Validating handlers: they record messages here, and ValidateChildren and
    ''' ShowValidationResults clear and read them.
    ''' </summary>
    Private errorProvider As New ErrorProvider(Me.components)
    ''' <summary>
    ''' Row that was current when the grid last lost focus. It is reselected on Enter and disposed
    ''' when the lookup table changes.
    ''' </summary>
    Private databaseColumnSelectedRow As DataGridViewRow

    Private Sub databaseColumnDataGridView_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles databaseColumnDataGridView.Leave
        databaseColumnSelectedRow = databaseColumnDataGridView.CurrentRow
        databaseColumnDataGridView.ClearSelection()
    End Sub

    Private Sub tabDatabase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabDatabase.SelectedIndexChanged
        ' Switching tabs leaves the grid without a current cell.
        databaseColumnDataGridView.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Any spinner change marks the form changed, including the assignments made while loading;
    ''' LoadData resets Apply after all tabs are filled.
    ''' </summary>
    Private Sub UpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles discardCachedResultsAfterPeriodUpDown.ValueChanged, numCachedResultsPerWorkstationUpDown.ValueChanged, discardCachedAPIResultsAfterTimeUpDown.ValueChanged, numResultsPerACIServiceUpDown.ValueChanged
        cmdApply.Enabled = True
    End Sub
End Class
