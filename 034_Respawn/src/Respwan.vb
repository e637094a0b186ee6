' Waits a delay in seconds, then launches the command line without waiting for it. A leading
' numeric token sets the delay and is dropped; otherwise the delay is 60 seconds and the whole
' line runs.
Imports System.Threading

Module Respwan
    Sub Main()
        Dim countArgs As Integer = My.Application.CommandLineArgs.Count

        If countArgs = 0 Then Exit Sub

        ' Process the list of remaining arguments, if any.
        Dim Count As Integer, time As String = "60"

        If countArgs Then
            Dim location As Integer = InStr(1, Command(), " ", CompareMethod.Text)

            Dim com As String
            ' For "30 calc", location is 3 and time is "30 "; with no space it stays "60".
            If location > 1 Then
                ' Then there is more than time in command so retrieve time
                time = Left(Command(), location)
            End If

            If IsNumeric(time) Then
                Count = CInt(time)
                com = Right(Command(), Len(Command()) - location)
            Else
                Count = 60
                com = Command()
            End If

            ' Runs at least once, so a zero delay still sleeps a second.
            Do
                Thread.Sleep(1000)
                Count = Count - 1
            Loop Until Count <= 0

            com = LTrim(com)

            Try
                Shell(com, AppWinStyle.NormalFocus, False)

            Catch exc As IO.FileNotFoundException
            Catch exc As ArgumentException
            End Try
        End If
    End Sub
End Module
