Option Strict Off
Option Explicit On 
Friend Class clsAscentMsg
	
	' The error messages passed back from KTM Utility are
	' sent as ascent messages to the application.
	'
	' That means that this object exists only to send
	' ascent messages.  If one is to be sent, the application
	' will instantiate this object and call the Post method
	' immediately.
	'
	' If no error code/document ID messages are to be sent,
	' this object is not used at all, and no message is ever
	' sent to the calling application.
	'
	' We get our parameters from the command line.
	'
	' Command line arguments:
	'   -W windowHandle
	'   -M messageNumber
	'
	' Given the window handle and message number, we can
	' use Windows PostMessage to pass the document ID
	' and error code.
	
	' window handle and message number
	Private m_lWindowHandle As Integer
	Private m_lMessageNum As Integer

	Public ReadOnly Property WindowHandle() As Integer
		Get
			WindowHandle = m_lWindowHandle
		End Get
	End Property
	
	Public ReadOnly Property MessageNum() As Integer
		Get
			MessageNum = m_lMessageNum
		End Get
	End Property
	
	Public Sub Post()
		Dim lWParam As Integer
		Dim lLParam As Integer
		
		' Post the message to the window
		' The parameters are typically the document ID
		' and the error code.
		'
		' KTM does not send us a document ID, so we
		' just send 0.
		If Me.WindowHandle <> 0 Then
			lLParam = 0
			' PostMessage queues the message and returns without waiting, so nothing here learns
			' whether the window handled it.
			PostMessage(Me.WindowHandle, Me.MessageNum, 0, lLParam)
		End If
		
	End Sub
	
	' PostMessage - posts a message to the given window.
	Private Declare Sub PostMessage Lib "User32"  Alias "PostMessageA"(ByVal hwnd As Integer, ByVal msg As Integer, ByVal wp As Integer, ByVal lp As Integer)
	
	Public Sub New()
		Dim oCmdLine As clsCmdLine
		
		oCmdLine = New clsCmdLine
		
		If oCmdLine.IsOption("W") Then
			' Val reads only the leading number, so "123abc" gives 123 and text without digits
			' gives 0, which stops Post from sending. CInt throws on values outside the Integer
			' range.
			m_lWindowHandle = CInt(Val(oCmdLine.GetOptionParameter("W")))
		End If
		
		If oCmdLine.IsOption("M") Then
			' A missing -M option leaves the message number at 0.
			m_lMessageNum = CInt(Val(oCmdLine.GetOptionParameter("M")))
		End If
		
	End Sub
End Class
