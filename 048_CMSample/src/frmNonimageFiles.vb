' Shows a list of file names passed in as a Collection, one ListView row each, and closes the form
' when its Close button is clicked.
Option Strict Off
Option Explicit On
Friend Class frmNonImageFiles
	Inherits System.Windows.Forms.Form
	
	Private Const THIS_FILE As String = "frmNonImageFiles"

#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
#End Region 

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	' Fills list box with passed list of files
	Public Sub FillNonImageFilesList(ByRef oNonImgFilesColl As Collection)
		' Clearing first makes repeated calls replace the rows instead of appending.
		Me.lvNonimageFiles.Clear()
		Me.lvNonimageFiles.BeginUpdate()
		
		Dim sFileName As String
		Dim item As System.Windows.Forms.ListViewItem
		
        ' VB Collections are 1-based; an empty collection adds no rows.
        For i As Short = 1 To oNonImgFilesColl.Count
            sFileName = oNonImgFilesColl.Item(i)
            item = New System.Windows.Forms.ListViewItem(sFileName)
            lvNonimageFiles.Items.Add(item)
        Next i

        ' Ends the update started above so the list repaints once.
        Me.lvNonimageFiles.EndUpdate()
    End Sub
End Class
