Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' A capture site of its own (CaptureSite) for the unattended modules (032, 062): batch class
''' Invoices, and batches that an import (examples/XmlImportHost) made, each with two documents of
''' one and two page images. A module runs as ./start runs it, while the test waits.
''' </summary>
Public Class ModuleSite
    Inherits CaptureSite

    Public Sub New(ParamArray astrBatches() As String)
        Dim strIn As String = Path.Combine(Folder, "in")
        Directory.CreateDirectory(strIn)
        For Each strPage As String In {"a", "b", "c"}
            Using oImage As New System.Drawing.Bitmap(96, 128)
                oImage.Save(Path.Combine(strIn, strPage & ".png"), ImageFormat.Png)
            End Using
        Next
        File.WriteAllText(Path.Combine(strIn, "import.xml"), "<ImportSession UserID='Admin'><Batches>" & String.Concat(astrBatches.Select(Function(b) _
            "<Batch Name='" & b & "' BatchClassName='Invoices'><Documents>" &
            "<Document FormTypeName='Invoice Form'><Pages><Page ImportFileName='a.png'/></Pages></Document>" &
            "<Document FormTypeName='Letter'><Pages><Page ImportFileName='b.png'/><Page ImportFileName='c.png'/></Pages></Document>" &
            "</Documents></Batch>")) & "</Batches></ImportSession>")
        Assert.Equal(0, Run("Galtarix.DataHost", "sql", "admin", "INSERT INTO BatchDef (Name) VALUES ('Invoices')"))
        Assert.Equal(0, Run("Galtarix.XmlImport.Host", "/f:" & Path.Combine(strIn, "import.xml")))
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
