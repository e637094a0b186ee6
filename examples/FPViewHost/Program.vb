Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Galtarix.UnattendedModules

''' <summary>
''' Does the Forms Processing module's part for its driver (056's CImp): connects a session as the
''' module, logs in with the command line's -u:user -p:password, and processes the batches that
''' wait for the module, or with /b:N that batch alone. Each change of the display state prints
''' one line, and so does each line of the module's log. Exit code 1 on an error.
''' </summary>
Module Program
    Function Main() As Integer
        AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStateChanged
        Try
            Using oSession As New AscentSession With {.ApplicationName = "Galtarix Capture Forms Processing"},
                  oLogin As New UserLogin,
                  oImp As New CImp
                oSession.CreateLogin()
                oSession.ProcessID = oImp.Pid
                oLogin.Login(oImp.Pid, oSession, True, False, False)
                oImp.Create(oSession)
                oSession.Connect()
                Dim oBatch As Match = Regex.Match(Command(), "[/-]b:(\d+)", RegexOptions.IgnoreCase)
                If oBatch.Success Then
                    oImp.StartBatch(CInt(oBatch.Groups(1).Value))
                Else
                    While oImp.StartNextBatch()
                    End While
                End If
            End Using
            Return 0
        Catch ex As Exception
            Console.WriteLine("{0}: {1}", ex.GetType().Name, ex.Message)
            Return 1
        End Try
    End Function

    Private Sub OnStateChanged(sender As Object, e As PropertyChangedEventArgs)
        Console.WriteLine("{0} = {1}", e.PropertyName, GetType(ApplicationState).GetProperty(e.PropertyName).GetValue(ApplicationState.Instance))
    End Sub
End Module
