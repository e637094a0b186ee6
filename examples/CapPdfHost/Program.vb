Imports System.IO
Imports System.Windows.Forms
Imports Galtarix.CapPdf
Imports Galtarix.ReleaseLib

''' <summary>
''' The release setup script's part: gives the setup form a document class's release setup data
''' (sample index and batch fields; the custom properties and links kept in the file given, lines
''' "name=value" and "Link|destination|source type|source"), shows it until its settings are valid,
''' saves them into the data on OK and prints and keeps them.
''' </summary>
Module Program
    <STAThread()>
    Function Main(ByVal args() As String) As Integer
        Dim file As String = If(args.Length > 0, args(0), Nothing)
        Dim rd As New ReleaseSetupData
        rd.IndexFields.AddRange({"Invoice Number", "Customer", "Invoice Date"})
        rd.BatchFields.Add("Batch Description")
        If file IsNot Nothing AndAlso System.IO.File.Exists(file) Then
            For Each line As String In System.IO.File.ReadAllLines(file)
                Dim parts() As String = line.Split("|"c)
                If parts.Length = 4 AndAlso parts(0) = "Link" Then
                    rd.Links.Add(New Galtarix.ReleaseLib.Link With {.Destination = parts(1), .SourceType = CType([Enum].Parse(GetType(LinkSourceType), parts(2)), LinkSourceType), .Source = parts(3)})
                ElseIf line.Contains("=") Then
                    rd.CustomProperties(line.Substring(0, line.IndexOf("="c))) = line.Substring(line.IndexOf("="c) + 1)
                End If
            Next
        End If

        Using frm As New frmAdobeAcrobatSetup(rd)
            Do
                frm.ShowDialog()
                Try
                    frm.Apply(rd, True)
                    Exit Do
                Catch ex As Exception
                    Console.WriteLine("invalid: " & ex.Message)
                    frm.SetValidateFocus()
                End Try
            Loop
        End Using

        Dim lines As New List(Of String)
        For Each kv As KeyValuePair(Of String, String) In rd.CustomProperties
            lines.Add(kv.Key & "=" & kv.Value)
        Next
        For Each l As Galtarix.ReleaseLib.Link In rd.Links
            lines.Add("Link|" & l.Destination & "|" & l.SourceType.ToString() & "|" & l.Source)
        Next
        For Each line As String In lines
            Console.WriteLine(line)
        Next
        If file IsNot Nothing Then System.IO.File.WriteAllLines(file, lines)
        Return 0
    End Function
End Module
