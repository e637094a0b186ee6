Imports System.Reflection

''' <summary>
''' Closes the message boxes that the code under test shows, and keeps their texts, so that a
''' modal dialog does not stop a test.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly m_timer As New Timer With {.Interval = 50}

    Public Sub New()
        AddHandler m_timer.Tick, AddressOf CloseMessageBoxes
        m_timer.Start()
    End Sub

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
                Exit For
            End If
        Next
    End Sub

    Public Shared Function Find(Of T As Control)(owner As Control, name As String) As T
        Return DirectCast(owner.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class
