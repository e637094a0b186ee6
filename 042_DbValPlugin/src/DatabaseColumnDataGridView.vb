Imports Galtarix.ValPMgr

''' <summary>
''' The grid of the lookup table's columns (DbValColumn rows) on the Table settings tab: each
''' column's name and the index field it fills.
''' </summary>
Friend Class DatabaseColumnDataGridView
    Inherits DataGridView

    Private m_oSetupData As ValPluginSetupData

    ''' <summary>The setup data whose index fields the mapping column offers.</summary>
    Public Property SetupData() As ValPluginSetupData
        Get
            Return m_oSetupData
        End Get
        Set(ByVal value As ValPluginSetupData)
            m_oSetupData = value
        End Set
    End Property

    ''' <summary>
    ''' Cells are entered only once the grid is on screen: binding rows to a grid not yet shown makes
    ''' no cell current on Windows (Mono's grid does, and the dialog's CellEnter handler posts to its
    ''' window, which does not exist yet).
    ''' </summary>
    Protected Overrides Sub OnCellEnter(ByVal e As DataGridViewCellEventArgs)
        If IsHandleCreated Then MyBase.OnCellEnter(e)
    End Sub

    ''' <summary>Commits the cell being edited, so its value reaches the column it shows.</summary>
    Public Sub PerformValidation()
        If IsCurrentCellDirty Then CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
End Class

''' <summary>
''' The mapping column: a drop-down of the document class's index fields (and none) bound to the
''' database column's IndexField.
''' </summary>
Friend Class DataGridViewDatabaseColumnColumn
    Inherits DataGridViewComboBoxColumn

    Public Sub New()
        Name = "IndexField"
        HeaderText = "Index Field"
        DataPropertyName = "IndexField"
    End Sub

    Protected Overrides Sub OnDataGridViewChanged()
        MyBase.OnDataGridViewChanged()
        Dim oGrid As DatabaseColumnDataGridView = TryCast(DataGridView, DatabaseColumnDataGridView)
        Items.Clear()
        Items.Add(String.Empty)
        If oGrid IsNot Nothing AndAlso oGrid.SetupData IsNot Nothing Then
            For Each oDef As IIndexFieldDefinition In oGrid.SetupData.IndexFieldDefinitions
                Items.Add(oDef.Name)
            Next
        End If
    End Sub
End Class
