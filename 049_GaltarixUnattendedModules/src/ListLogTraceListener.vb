' Trace listener that shows each completed message, with a time prefix, in the ListBox held by
' ApplicationState. It can also append the message to a per-batch text file. Write only buffers
' fragments; WriteLine joins them with the final text, trims the list and writes the file line.
' Assigning Batch closes any open file first and opens a new one only when LogToFile is set. Close
' and Dispose clear Batch so the file is released.
Option Strict On
Option Explicit On
Option Infer On

Imports Galtarix.Ascent
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Public Class ListLogTraceListener
    Inherits System.Diagnostics.TraceListener

    ''' <summary>
    ''' Removal happens before the add only when the count already exceeds this value, so the list
    ''' settles at 201 entries.
    ''' </summary>
    Private Const MAX_LIST_SIZE As Integer = 200
    Private stringBuilder As New StringBuilder()
    Private logFileWriter As StreamWriter

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal strName As String)
        MyBase.New(strName)
    End Sub

    Public WriteOnly Property Batch As Batch
        Set(value As Batch)

            If logFileWriter IsNot Nothing Then
                logFileWriter.Dispose()

                logFileWriter = Nothing
            End If

            ' For Id 255 this gives ImageDir\000000FF\log, with the file named after the entry
            ' assembly.
            If ApplicationState.Instance.LogToFile AndAlso value IsNot Nothing Then
                Dim sLogPath As String = String.Format(
                        "{0}\{1:X8}\log",
                        value.BatchClass.ImageDir,
                        value.Id)

                Directory.CreateDirectory(sLogPath)

                Dim sLogFileName As String = String.Format(
                        "{0}\{1}.txt",
                        sLogPath,
                        My.Application.Info.AssemblyName)

                ' Opens in append mode with UTF-16 encoding. AutoFlush puts each line on disk as
                ' soon as it is written.
                logFileWriter = New StreamWriter(
                        sLogFileName,
                        True,
                        Encoding.Unicode)
                logFileWriter.AutoFlush = True
            End If
        End Set
    End Property

    Public Overrides Sub Close()
        Batch = Nothing
        MyBase.Close()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Batch = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Overrides Sub Write(ByVal message As String)
        ' A fragment starting with DefaultSource is dropped only when nothing is buffered, so a
        ' leading source-name header does not reach the line.
        If stringBuilder.Length = 0 And message.StartsWith("DefaultSource") Then
            Return
        End If

        stringBuilder.Append(message)
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        If stringBuilder.Length > 0 Then
            message = stringBuilder.Append(message).ToString
            stringBuilder.Length = 0
        End If

        ' {0:T} is the current culture's long time pattern.
        message = String.Format(
                "{0:T}   {1}",
                Date.Now,
                message)

        Dim ListBox As ListBox = ApplicationState.Instance.LogListBox

        If ListBox.Items.Count > MAX_LIST_SIZE Then
            ListBox.Items.RemoveAt(0)
        End If

        ListBox.Items.Add(message)

        If ApplicationState.Instance.AutoScrollLog Then
            ListBox.SelectedIndex = ListBox.Items.Count - 1
        End If

        If logFileWriter IsNot Nothing Then
            logFileWriter.WriteLine(message)
        End If
    End Sub
End Class
