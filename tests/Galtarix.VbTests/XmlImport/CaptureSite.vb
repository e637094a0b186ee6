Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Galtarix.IDorvolinDb
Imports Galtarix.IKdoLib

''' <summary>
''' A capture installation of its own for programs that the tests start through ./start: its
''' machine registry and its server and local paths lie in a new temporary folder.
''' </summary>
Public Class CaptureSite
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "galtarix-site-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Environment As New Dictionary(Of String, String)
    Public Output As String

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Environment("MONO_REGISTRY_PATH") = Path.Combine(Folder, "registry")
        Environment("GALTARIX_VAR") = Path.Combine(Folder, "var")
    End Sub

    Public ReadOnly Property ServerPath As String
        Get
            Return Path.Combine(Folder, "var", "server")
        End Get
    End Property

    Public ReadOnly Property LocalPath As String
        Get
            Return Path.Combine(Folder, "var", "local")
        End Get
    End Property

    ''' <summary>A program of bin/ started as ./start does, in the site's folder, its output read.</summary>
    Protected Function StartInfo(strProgram As String, astrArgs() As String) As ProcessStartInfo
        Dim strStart As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "start"))
        Dim oInfo As New ProcessStartInfo(strStart, strProgram & " " & String.Join(" ", astrArgs.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = Folder}
        For Each oPair As KeyValuePair(Of String, String) In Environment
            oInfo.EnvironmentVariables(oPair.Key) = oPair.Value
        Next
        Return oInfo
    End Function

    ''' <summary>Runs a program of bin/ as ./start does, in the site's folder; answers its exit code.</summary>
    Public Function Run(strProgram As String, ParamArray astrArgs() As String) As Integer
        Using oProcess As Process = Process.Start(StartInfo(strProgram, astrArgs))
            Dim oError As Threading.Tasks.Task(Of String) = oProcess.StandardError.ReadToEndAsync()
            Output = oProcess.StandardOutput.ReadToEnd()
            Assert.True(oProcess.WaitForExit(120000), strProgram & " did not end")
            Output &= oError.Result
            Return oProcess.ExitCode
        End Using
    End Function

    ''' <summary>Sets a value of the site's machine registry (a new key, as Mono's file registry keeps it).</summary>
    Public Sub SetRegistry(strKey As String, strName As String, nValue As Integer)
        Dim strFolder As String = Path.Combine({Folder, "registry", "LocalMachine"}.Concat(strKey.ToLowerInvariant().Split("\"c)).ToArray())
        Directory.CreateDirectory(strFolder)
        File.WriteAllText(Path.Combine(strFolder, "values.xml"), String.Format("<values><value name=""{0}"" type=""int"">{1}</value></values>", strName, nValue))
    End Sub

    ''' <summary>Runs a program with a licence server (whose engine holds no licence) of its own; answers its exit code.</summary>
    Public Function RunLicensed(strProgram As String, ParamArray astrArgs() As String) As Integer
        Dim nExitCode As Integer
        WithLicenceServer(Sub() nExitCode = Run(strProgram, astrArgs))
        Return nExitCode
    End Function

    ''' <summary>
    ''' Does the job while the site's licence server runs, started through ./start on a free port: the
    ''' site's ServerPort, which its start takes as the clients do.
    ''' </summary>
    Protected Sub WithLicenceServer(oJob As Action)
        Dim oFree As New TcpListener(IPAddress.Loopback, 0)
        oFree.Start()
        Dim nPort As Integer = DirectCast(oFree.LocalEndpoint, IPEndPoint).Port
        oFree.Stop()
        SetRegistry("SOFTWARE\Galtarix\SALicClient", "ServerPort", nPort)
        Using oServer As Process = Process.Start(StartInfo("Galtarix.SAL.Server", {}))
            Try
                Assert.StartsWith("Licence server listening on port " & nPort & ";", oServer.StandardOutput.ReadLine())
                oJob()
            Finally
                If Not oServer.HasExited Then oServer.Kill()
                oServer.WaitForExit()
            End Try
        End Using
    End Sub
    ''' <summary>The rows of a query on a batch's database, each as its fields joined by "|".</summary>
    Public Function BatchRows(nBatchID As Integer, strSql As String, ParamArray astrFields() As String) As List(Of String)
        Dim oDb As New KdoDatabase
        oDb.OpenOldBatchMdb(Path.Combine(ServerPath, "Batches", CStr(nBatchID), "Batch.db"), ACVersionsEnum.CURRENT)
        Dim oRows As New List(Of String)
        Dim oRs As KdoRecordset = oDb.OpenRecordset(strSql)
        While Not oRs.EOF
            oRows.Add(String.Join("|", astrFields.Select(Function(f) oRs.FieldValueString(f))))
            oRs.MoveNext()
        End While
        oDb.Close()
        Return oRows
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class
