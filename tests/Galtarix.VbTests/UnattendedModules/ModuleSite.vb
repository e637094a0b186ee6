Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' A capture site of its own (CaptureSite) for the modules that take waiting batches (032, 056,
''' 062): batch class Invoices, and batches made as the README tells (rows of the runtime stand-in's
''' tables through Galtarix.DataHost, the page images in the batch's image folder), each with two
''' documents of one and two page images. A module runs as ./start runs it, while the test waits.
''' </summary>
Public Class ModuleSite
    Inherits CaptureSite

    Public Sub New(ParamArray astrBatches() As String)
        Assert.Equal(0, Run("Galtarix.DataHost", "sql", "admin", "INSERT INTO BatchDef (Name) VALUES ('Invoices')"))
        For nBatchID As Integer = 1 To astrBatches.Length
            Dim strImages As String = Path.Combine(ServerPath, "Images", nBatchID.ToString("X8"))
            Dim astrPages() As String = {1, 2, 3}.Select(Function(n) Path.Combine(strImages, n.ToString("X8") & ".png")).ToArray()
            Directory.CreateDirectory(strImages)
            For Each strPage As String In astrPages
                Using oImage As New System.Drawing.Bitmap(96, 128)
                    oImage.Save(strPage, ImageFormat.Png)
                End Using
            Next
            Assert.Equal(0, Run("Galtarix.DataHost", "sql", "batch:" & nBatchID, String.Format(
                "UPDATE Batch SET BatchDefID = 1, Name = '{0}'; INSERT INTO ImportBatch (BatchID, State) VALUES ({1}, 'Ready'); " &
                "INSERT INTO ImportDocument (DocID, FormType) VALUES (1, 'Invoice Form'), (2, 'Letter'); " &
                "INSERT INTO ImportPage (PageID, DocID, ImageFile) VALUES (1, 1, '{2}'), (2, 2, '{3}'), (3, 2, '{4}')",
                astrBatches(nBatchID - 1), nBatchID, astrPages(0), astrPages(1), astrPages(2))))
        Next
    End Sub

    ''' <summary>The modules (process IDs) that have closed the batch.</summary>
    Public Function ClosedBy(nBatchID As Integer) As List(Of String)
        Return BatchRows(nBatchID, "SELECT ProcessID FROM BatchModule", "ProcessID")
    End Function

    ''' <summary>
    ''' Starts the module's window with a licence server of its own (the module's log asks it for the
    ''' Enterprise licence), waits until the condition holds (at most a minute), and ends the module.
    ''' </summary>
    Public Sub RunUntil(strProgram As String, oDone As Func(Of Boolean), ParamArray astrArgs() As String)
        WithLicenceServer(Sub() RunUntilDone(strProgram, oDone, astrArgs))
    End Sub

    Private Sub RunUntilDone(strProgram As String, oDone As Func(Of Boolean), astrArgs() As String)
        Dim strStart As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "start"))
        Dim oInfo As New ProcessStartInfo(strStart, strProgram & " " & String.Join(" ", astrArgs)) With {.UseShellExecute = False, .WorkingDirectory = Folder}
        For Each oPair As KeyValuePair(Of String, String) In Environment
            oInfo.EnvironmentVariables(oPair.Key) = oPair.Value
        Next
        Using oProcess As Process = Process.Start(oInfo)
            Try
                Dim oWatch As Stopwatch = Stopwatch.StartNew()
                While Not oDone() AndAlso oWatch.Elapsed.TotalSeconds < 60
                    Threading.Thread.Sleep(500)
                End While
                Assert.True(oDone(), strProgram & " did not get done")
            Finally
                If Not oProcess.HasExited Then oProcess.Kill()
            End Try
        End Using
    End Sub
End Class
