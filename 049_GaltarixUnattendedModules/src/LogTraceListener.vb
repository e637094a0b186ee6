' File log listener that writes one file per month. The month is appended as yyMM to the base file
' name. When the default per-user location would be used, output goes instead to a Logs folder
' under the LocalPath registry value. Each line keeps only the second and fourth tab-separated
' fields, after the current date and time.
Option Strict On
Option Explicit On
Option Infer On

Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Logging

Public NotInheritable Class LogTraceListener
    Inherits FileLogTraceListener

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal strName As String)
        MyBase.New(strName)

        If LogFileLocation.LocalUserApplicationDirectory = Me.Location Then
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(
                            "SOFTWARE\Galtarix Image Products\Ascent Capture\3.0")
                Me.CustomLocation = String.Format(
                        "{0}\Logs",
                        key.GetValue("LocalPath")
                )
            End Using
        End If

        Me.BaseFileName = String.Format(
                "{0}_{1}",
                Me.BaseFileName,
                Date.Now.ToString("yyMM"))
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        Dim a() As String = message.Split(CChar(vbTab))

        MyBase.WriteLine(
                String.Format(
                        "{0} {1} {2}",
                        Date.Now,
                        a(1),
                        a(3)))
    End Sub
End Class
