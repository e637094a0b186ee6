' A dialog that edits a confidence setting kept as a custom storage string on the active batch
' class. OnLoad first applies defaults (95%, manual validation, slider disabled) and then replaces
' them with the stored value. OK writes the slider value back, prefixed with "-" when manual
' validation is chosen, so the sign carries the option and the magnitude carries the percentage.
' SetApp must run before the form loads or OK is clicked, because both use m_oApp. OK and Cancel
' hide the form rather than closing it.
Option Strict On
Option Explicit On 
Imports Galtarix.KHelpFinder
Imports Galtarix.AscentCaptureAdminMod
Imports System.Runtime.InteropServices

<Guid("A3418F65-D92B-3B61-A65F-2D8A2BD4AFB2"), ClassInterface(ClassInterfaceType.None), ProgId("VBNetSampleWorkflowSetup.WorkflowAgentSetup")> _
Partial Friend Class WorkflowAgentSetup

	Private m_oApp As Galtarix.AscentCaptureAdminMod.AdminApplication
    ''' <summary>
    ''' Percentage used when the batch class has no stored value.
    ''' </summary>
    Private Const lDEFAULT_CONFIDENCE As Long = 95
    ''' <summary>
    ''' Key under which the signed confidence string is stored on the batch class.
    ''' </summary>
    Private Const strCUSTOM_STORAGE_NAME As String = "Galtarix.ACWFSample.NET.Confidence"

	Private Const lHELP_ID As Long = 32871

	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
	End Sub

	Public Sub SetApp(ByVal oApp As Galtarix.AscentCaptureAdminMod.AdminApplication)
		m_oApp = oApp
	End Sub
	
	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		If OptManuallyValidate.Checked Then
            ' For example, slider 80 with manual validation stores "-80".
            m_oApp.ActiveBatchClass.CustomStorageString(strCUSTOM_STORAGE_NAME) = "-" & SliderConfidence.Value
        Else
            ' For example, slider 80 with validation skipped stores "80".
            m_oApp.ActiveBatchClass.CustomStorageString(strCUSTOM_STORAGE_NAME) = CStr(SliderConfidence.Value)
		End If
        Me.Hide()
    End Sub

	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
	End Sub
	
	Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
		Dim oKHelp As KChmHlp
		oKHelp = New KChmHlp
		' Opens help topic lHELP_ID from the "Admin" help file in the application's startup
		' folder.
		Call oKHelp.ShowHelp(System.Windows.Forms.Application.StartupPath & System.IO.Path.DirectorySeparatorChar & "Admin", lHELP_ID)
	End Sub
	
	Private Sub OptSkipManual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptSkipManual.CheckedChanged
		' The confidence controls are editable only while manual validation is skipped.
		If OptSkipManual.Checked Then
			lblConfidence.Enabled = True
            SliderConfidence.Enabled = True
        Else
			lblConfidence.Enabled = False
            SliderConfidence.Enabled = False
		End If
	End Sub
	
	Private Sub SliderConfidence_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles SliderConfidence.Scroll
        ' Keeps the percentage label in step with the slider as it moves.
        lblConfidence.Text = CStr(SliderConfidence.Value) & "%"
    End Sub
	
	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim lConfidence As Long
        Dim strConfidence As String

        MyBase.OnLoad(e)

        ' Defaults are set first, and the Finally block then overlays any stored value on top of
        ' them.
        Try
            lblConfidence.Text = lDEFAULT_CONFIDENCE & "%"
            SliderConfidence.Value = CInt(lDEFAULT_CONFIDENCE)
            lblConfidence.Enabled = False
            SliderConfidence.Enabled = False
            OptManuallyValidate.Checked = True
        Finally
            Try
                strConfidence = m_oApp.ActiveBatchClass.CustomStorageString(strCUSTOM_STORAGE_NAME)
            Catch
                strConfidence = ""
            End Try
            If strConfidence <> "" Then
                ' For "-80", lConfidence is -80, the slider and label show 80, and manual
                ' validation stays selected.
                lConfidence = CLng(strConfidence)
                lblConfidence.Text = Math.Abs(lConfidence) & "%"
                SliderConfidence.Value = CInt(Math.Abs(lConfidence))
                ' The test reads the text rather than the number, so "-0" still counts as manual
                ' validation.
                If Not strConfidence.TrimStart().StartsWith("-", System.StringComparison.Ordinal) Then
                    lblConfidence.Enabled = True
                    SliderConfidence.Enabled = True
                    OptSkipManual.Checked = True
                End If
            End If
        End Try
    End Sub
End Class
