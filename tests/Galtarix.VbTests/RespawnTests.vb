Imports System.IO

Public Class RespawnTests
    ''' <summary>
    ''' Starts ReSpawn.exe under mono with the argument string passed as given, and only the exe
    ''' path is quoted. Shell execute is off, so the process is started directly.
    ''' </summary>
    Private Shared Function RunRespawn(args As String) As Process
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReSpawn.exe")
        Return Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False})
    End Function

    <Fact>
    Public Sub WaitsTheGivenSecondsThenRunsTheCommand()
        ' A GUID file name in the temp folder, so no earlier file can make File.Exists pass.
        Dim marker As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Using p As Process = RunRespawn("2 touch " & marker)
            ' The 30-second limit bounds the wait. The asserts then check that at least 2 s passed
            ' and that touch ran.
            p.WaitForExit(30000)
        End Using
        Assert.True(watch.Elapsed.TotalSeconds >= 2)
        Assert.True(File.Exists(marker))
        File.Delete(marker)
    End Sub

    <Fact>
    Public Sub NonNumericFirstWordWaitsSixtySecondsThenRunsTheWholeCommand()
        Dim marker As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' The first word is not a number, so the expected delay is the 60-second default and the
        ' whole string is run as the command.
        Using p As Process = RunRespawn("touch " & marker)
            p.WaitForExit(90000)
        End Using
        Assert.True(watch.Elapsed.TotalSeconds >= 60)
        Assert.True(File.Exists(marker))
        File.Delete(marker)
    End Sub
End Class
