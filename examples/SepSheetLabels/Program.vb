Imports System.Windows.Forms
Imports Galtarix.SepSheet
Imports Galtarix.SeparatorSheet.Forms

''' <summary>
''' Shows the patch-code label (035) of each patch code named ("None", "Patch I", ...; every code
''' when none is named), each under its name as 047's PatchCodeConverter gives it, and prints the names.
''' </summary>
Module Program
    <STAThread()>
    Function Main(ByVal args() As String) As Integer
        Dim oConverter As New PatchCodeConverter
        Dim codes As New List(Of PatchCode)
        Try
            For Each strName As String In args
                codes.Add(CType(oConverter.ConvertFrom(strName), PatchCode))
            Next
        Catch ex As ArgumentOutOfRangeException
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        If codes.Count = 0 Then codes.AddRange([Enum].GetValues(GetType(PatchCode)).Cast(Of PatchCode)().Distinct())

        Dim frm As New Form With {.Text = "Patch codes", .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Dim pnl As New FlowLayoutPanel With {.AutoSize = True}
        For Each code As PatchCode In codes
            Dim strName As String = oConverter.ConvertToString(code)
            Console.WriteLine(strName)
            Dim pnlCode As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True}
            pnlCode.Controls.Add(New Label With {.Text = strName, .AutoSize = True})
            pnlCode.Controls.Add(New PatchCodeLabel With {.PatchCode = code, .Orientation = Orientation.Vertical, .AutoSize = True})
            pnl.Controls.Add(pnlCode)
        Next
        frm.Controls.Add(pnl)
        Application.Run(frm)
        Return 0
    End Function
End Module
