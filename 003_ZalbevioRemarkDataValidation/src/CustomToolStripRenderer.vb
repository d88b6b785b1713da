' Paints a fixed fill and border behind selected buttons that appear in DangerButtons; every other
' item keeps the professional renderer's look.
Imports System.Windows.Forms

Public Class CustomToolStripRenderer
    Inherits ToolStripProfessionalRenderer

    Public Property DangerButtons As List(Of ToolStripButton) = New List(Of ToolStripButton)

    Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)
        ' TryCast below yields Nothing for non-button items, which Contains will not find.
        If Not e.Item.Selected OrElse Not DangerButtons.Any() Then
            MyBase.OnRenderButtonBackground(e)
            Return
        End If

        Dim button As ToolStripButton = TryCast(e.Item, ToolStripButton)
        If Not DangerButtons.Contains(button) Then
            MyBase.OnRenderButtonBackground(e)
        Else
            ' The size is cut by one so DrawRectangle's outline, which reaches one pixel past the
            ' given width and height, stays inside the item.
            Dim area As New Rectangle(0, 0, e.Item.Size.Width - 1, e.Item.Size.Height - 1)
            Dim fillColor As Color = Color.FromArgb(235, 178, 190)

            Using backgroundBrush As New SolidBrush(fillColor)
                e.Graphics.FillRectangle(backgroundBrush, area)
                Using borderPen As New Pen(color:=Color.FromArgb(red:=228, green:=0, blue:=43))
                    e.Graphics.DrawRectangle(borderPen, area)
                End Using
            End Using
        End If
    End Sub

End Class
