' Professional tool strip renderer that replaces the strip border with three one-pixel horizontal
' lines across the top. The lines use successively lighter grey-brown tones, from 149 to 215 in
' each channel, giving a raised edge.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Drawing
Imports System.Windows.Forms

Public Class CustomStatusStripRenderer
    Inherits ToolStripProfessionalRenderer

    Private Shared borderColor1 As Color = Color.FromArgb(149, 147, 133)
    Private Shared borderColor2 As Color = Color.FromArgb(191, 189, 176)
    Private Shared borderColor3 As Color = Color.FromArgb(215, 212, 197)

    Private Sub Draw3DBorder(ByVal g As Graphics, ByVal rect As Rectangle)
        Using p1 As New Pen(borderColor1), p2 As New Pen(borderColor2), p3 As New Pen(borderColor3)
            g.DrawLine(p1, rect.X, rect.Y, rect.X + rect.Width, rect.Y)
            g.DrawLine(p2, rect.X, rect.Y + 1, rect.X + rect.Width, rect.Y + 1)
            g.DrawLine(p3, rect.X, rect.Y + 2, rect.X + rect.Width, rect.Y + 2)
        End Using
    End Sub

    Protected Overrides Sub OnRenderToolStripBorder(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        ' The base border method is not called, so the default border is never drawn. Only rows 0
        ' to 2 of this 7-pixel-high rectangle receive lines.
        Draw3DBorder(e.Graphics, New Rectangle(0, 0, e.ToolStrip.Width, 7))
    End Sub
End Class
