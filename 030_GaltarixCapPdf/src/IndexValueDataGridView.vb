Imports Galtarix.ReleaseLib

''' <summary>
''' A grid of links (rows bound to Link) whose DataGridViewIndexValueColumn offers the setup's
''' index and batch fields as sources; choosing one also sets the row's SourceType.
''' </summary>
Public Class IndexValueDataGridView
    Inherits DataGridView

    Private m_setupData As ReleaseSetupData

    Public Property SetupData() As ReleaseSetupData
        Get
            Return m_setupData
        End Get
        Set(ByVal value As ReleaseSetupData)
            m_setupData = value
            For Each column As DataGridViewColumn In Columns
                If TypeOf column Is DataGridViewIndexValueColumn Then
                    Dim items As DataGridViewComboBoxCell.ObjectCollection = CType(column, DataGridViewIndexValueColumn).Items
                    items.Clear()
                    items.Add(String.Empty)
                    If value IsNot Nothing Then
                        items.AddRange(value.IndexFields.ToArray())
                        items.AddRange(value.BatchFields.ToArray())
                    End If
                End If
            Next
        End Set
    End Property

    Protected Overrides Sub OnCellValueChanged(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnCellValueChanged(e)
        If e.RowIndex < 0 OrElse Not TypeOf Columns(e.ColumnIndex) Is DataGridViewIndexValueColumn Then Return
        Dim link As Link = TryCast(Rows(e.RowIndex).DataBoundItem, Link)
        If link Is Nothing OrElse m_setupData Is Nothing Then Return
        If m_setupData.IndexFields.Contains(link.Source) Then
            link.SourceType = LinkSourceType.IndexField
        ElseIf m_setupData.BatchFields.Contains(link.Source) Then
            link.SourceType = LinkSourceType.BatchField
        Else
            link.SourceType = LinkSourceType.None
        End If
    End Sub

    ''' <summary>A combo cell commits its choice at once, so the source type follows it.</summary>
    Protected Overrides Sub OnCurrentCellDirtyStateChanged(ByVal e As EventArgs)
        MyBase.OnCurrentCellDirtyStateChanged(e)
        If IsCurrentCellDirty AndAlso TypeOf CurrentCell Is DataGridViewComboBoxCell Then CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
End Class

''' <summary>The column in which a link's source is chosen from the setup's fields.</summary>
Public Class DataGridViewIndexValueColumn
    Inherits DataGridViewComboBoxColumn

    Public Sub New()
        Name = "IndexValue"
        DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        Items.Add(String.Empty)
    End Sub
End Class
