''' <summary>
''' Answers the next form of that name (or text) that opens, on the thread that shows it, so that
''' a modal dialog of the code under test does not stop a test.
''' </summary>
Public Class AnsweredForm
    Implements IDisposable

    Public Shown As Boolean
    Private ReadOnly m_oTimer As New Timer With {.Interval = 50}

    Public Sub New(strName As String, oAnswer As Action(Of Form))
        AddHandler m_oTimer.Tick,
            Sub()
                Dim oForm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso (f.Name = strName OrElse f.Text = strName))
                If oForm Is Nothing Then Return
                m_oTimer.Stop()
                Shown = True
                oAnswer(oForm)
            End Sub
        m_oTimer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oTimer.Dispose()
    End Sub
End Class
