' Shows a DataTable of matches in a grid inside a modal dialog and lets the user pick one row. The
' caller calls ShowForm with a name and the table, and reads SelectedRow after the dialog closes.
' A double-click or the Enter key both press the accept button, and F1 help goes through the help
' button.
Imports Galtarix.KHelpFinder.Interop.Help

Partial Friend Class DbvMulti

   Private dataTable As DataTable
   Private m_oCurrentRow As DataRowView = Nothing

   Public Function ShowForm(ByVal strValidationName As String, ByVal dataTable As DataTable) As System.Windows.Forms.DialogResult
      Me.txtDatabaseLookup.Text = strValidationName
      ' The table must be stored before ShowDialog, because showing the form raises OnLoad, which
      ' binds it to the grid.
      Me.dataTable = dataTable
      Return Me.ShowDialog
   End Function


   Protected Overrides Sub OnLoad(ByVal e As EventArgs)
      MyBase.OnLoad(e)
      LoadGrid()
   End Sub

   Private Sub LoadGrid()
      Me.matchDataGridView.DataSource = dataTable
      Me.matchDataGridView.AutoResizeColumns()
   End Sub

   Public ReadOnly Property SelectedRow() As DataRow
      Get
         If m_oCurrentRow IsNot Nothing Then
            Return m_oCurrentRow.Row
         Else
            ' Without a row recorded by Enter, the result is whatever row the grid has current
            ' when this is read.
            Dim row As DataRowView = Me.matchDataGridView.CurrentRow.DataBoundItem
            Return row.Row
         End If
      End Get
   End Property

   Private Sub matchDataGridView_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles matchDataGridView.CellDoubleClick
      Me.AcceptButton.PerformClick()
   End Sub

   Private Sub matchDataGridView_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles matchDataGridView.PreviewKeyDown
      If e.KeyCode = Keys.Enter Then
         ' Enter stores its row here so SelectedRow returns that row.
         m_oCurrentRow = Me.matchDataGridView.CurrentRow.DataBoundItem
         Me.AcceptButton.PerformClick()
      End If
   End Sub

   Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
      ShowRuntime(156688)
   End Sub


   Protected Overrides Sub OnHelpRequested(ByVal hevent As System.Windows.Forms.HelpEventArgs)
      MyBase.OnHelpRequested(hevent)

      ' Routes help to the help button only when the base handler left the request unhandled, then
      ' marks it handled.
      If (Not hevent.Handled) Then
         Me.cmdHelp.PerformClick()
         hevent.Handled = True
      End If
   End Sub
End Class
