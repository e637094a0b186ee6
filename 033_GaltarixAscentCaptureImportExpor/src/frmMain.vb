' form1.frm
'
' FILE DESCRIPTION :
'
' Form to display message
'
'-------------------------------------------------------------------------------

Option Explicit On 
Option Strict On

''' <summary>
''' Runs one import/export job on a Work object inside a modal dialog and shows its progress
''' messages. Callers choose Transfer or Unpack, which store the pack file path and the procedure to
''' run, then call ShowDialog. OnShown then runs that procedure. Work's Message event appends text
''' to the message box. Errors are stored for ErrNum, ErrDesc and ErrSrc, and the button turns into
''' OK when a run ends.
''' </summary>
Public Class frmMain

	Private WithEvents m_work As Work

	Public Sub New(ByVal Work As Work)
		MyBase.New()

		' This call is required by the Windows Form Designer.
		Galtarix.RENLETEC.Configuration.AscentInfo.SetThreadUILanguage(Threading.Thread.CurrentThread)
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		m_work = Work
	End Sub

	Public ReadOnly Property ErrNum() As Integer
		Get
			Return iErrNum
		End Get
	End Property
	Public ReadOnly Property ErrDesc() As String
		Get
			Return sErrDesc
		End Get
	End Property
	Public ReadOnly Property ErrSrc() As String
		Get
			Return sErrSource
		End Get
	End Property
	Public WriteOnly Property SetImpExp() As Work
		Set(ByVal Value As Work)
			m_work = Value
		End Set
	End Property

	Public Sub ClearScreen()
		txtMsg.Clear()
	End Sub

	Private iErrNum As Integer
	Private sErrDesc As String
	Private sErrSource As String

	Const MaxLineLength As Short = 50
	Const MaxMsgLength As Short = 32767

	Private packFile As String

	Private Delegate Sub ImportExportAction()

	Private action As ImportExportAction

	''' <summary>
	''' One button does both jobs: while a run is going it asks Work to stop through DoCancel, and
	''' once it reads OK it hides the dialog and restores the Cancel text for the next run.
	''' </summary>
	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
		If (btnCancel.Text = My.Resources.Resources.strOk) Then
			btnCancel.Text = My.Resources.Resources.strCancel
			Me.Hide()
		Else
			m_work.DoCancel = True
		End If
	End Sub

	Private Sub TransferStart()
		Cursor = System.Windows.Forms.Cursors.AppStarting
		Try
			m_work.DoCancel = False
			' Export;  Pack any data into a cab file
			Work_Message(My.Resources.Resources.strTransferStarted)
			m_work.Transfer()

			' Pack is called only when Transfer was given a non-empty path.
			If (Not String.IsNullOrEmpty(packFile)) Then
				Work_Message(My.Resources.Resources.strTransferCompleted)
				' Create the cab file
				m_work.Pack(packFile)
			End If
			Work_Message(My.Resources.Resources.strCompleted)
			' With the message box hidden there is nothing to read, so the dialog closes itself on
			' success.
			If ((Not txtMsg.Visible)) Then
				Me.Hide()
			End If
		Catch exp As System.Exception
			iErrNum = Err.Number
			sErrDesc = Err.Description
			sErrSource = Err.Source
			' Error 122 shows no message, and error 75 gets an extra file or path hint.
			If (iErrNum <> 122) Then
				If (iErrNum = 75) Then
					sErrDesc = sErrDesc + vbCrLf + My.Resources.Resources.strFileOrPathErrorInfo
				End If
				Work_Message(My.Resources.Resources.strError & iErrNum & " - " & sErrDesc)
			End If
		Finally
			Cursor = Cursors.Default
			btnCancel.Text = My.Resources.Resources.strOk
		End Try
	End Sub

	Public Sub Work_Message(ByRef Msg As String) Handles m_work.Message
		If txtMsg.Visible Then
			Dim str As String = txtMsg.Text & Msg & vbCrLf

			' Keeps only the last MaxMsgLength characters: 32,760 existing characters plus a
			' 10-character line gives 32,770, so the first 3 are dropped.
			txtMsg.Text = Microsoft.VisualBasic.Right(str, MaxMsgLength)
			txtMsg.Select(txtMsg.TextLength - 1, 0)
			txtMsg.ScrollToCaret()
		End If
	End Sub

	Public Sub Transfer(ByVal sPackFile As String)
		packFile = sPackFile
		action = New ImportExportAction(AddressOf TransferStart)

		Me.ShowDialog()
	End Sub

	Public Sub Unpack(ByVal sPackFile As String)
		packFile = sPackFile
		action = New ImportExportAction(AddressOf UnpackProcedure)

		Me.ShowDialog()
	End Sub

	Private Sub UnpackProcedure()
		Cursor = Cursors.AppStarting
		Try
			m_work.DoCancel = False

			' Unpack any files
			m_work.UnPack(packFile)
			Work_Message(My.Resources.Resources.strCompleted)
		Catch exp As System.Exception
			iErrNum = Err.Number
			sErrDesc = Err.Description
			sErrSource = Err.Source
			If (iErrNum <> 122) Then
				If (iErrNum = 75) Then sErrDesc = sErrDesc + vbCrLf + My.Resources.Resources.strFileOrPathErrorInfo
				Work_Message(My.Resources.Resources.strError & iErrNum & " - " & sErrDesc)
			End If
		Finally
			Cursor = Cursors.Default
			btnCancel.Text = My.Resources.Resources.strOk
		End Try
	End Sub
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)
		' Update paints the form first, because action runs synchronously and blocks the UI thread
		' until it returns.
		Me.Update()
		action()
    End Sub
End Class
