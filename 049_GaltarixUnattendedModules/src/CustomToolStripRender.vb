' System renderer that paints separators and menu item backgrounds in the item's own BackColor,
' then lets the base renderer draw on top.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms

Public Class CustomToolStripRender
    Inherits ToolStripSystemRenderer

    Protected Overrides Sub OnRenderSeparator(ByVal e As System.Windows.Forms.ToolStripSeparatorRenderEventArgs)
        Dim stripSeparator = DirectCast(e.Item, ToolStripSeparator)
        Using separatorBrush As New SolidBrush(stripSeparator.BackColor)
            ' The whole current clip region is filled, not just the separator line, so the item's
            ' BackColor shows behind the base drawing.
            e.Graphics.FillRegion(separatorBrush, e.Graphics.Clip)
        End Using
        MyBase.OnRenderSeparator(e)
    End Sub

    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        Dim menuItem As ToolStripMenuItem = DirectCast(e.Item, ToolStripMenuItem)
        Using menuItemBrush As New SolidBrush(menuItem.BackColor)
            ' VisibleClipBounds limits the fill to the area currently being painted for this item.
            e.Graphics.FillRectangle(menuItemBrush, e.Graphics.VisibleClipBounds)
        End Using
        MyBase.OnRenderMenuItemBackground(e)
    End Sub
End Class
