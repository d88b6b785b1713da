' Stand-in for DevComponents DotNetBar's Controls.ComboBoxEx: a plain WinForms ComboBox. With an
' owner-drawn list it draws each item's text itself (a ComboItem shows its Text).
Namespace DevComponents.DotNetBar.Controls

    Public Class ComboBoxEx
        Inherits System.Windows.Forms.ComboBox

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            If e.Index < 0 OrElse e.Index >= Items.Count Then
                MyBase.OnDrawItem(e)
                Return
            End If
            e.DrawBackground()
            Using b As New SolidBrush(If((e.State And DrawItemState.Selected) = DrawItemState.Selected, SystemColors.HighlightText, ForeColor))
                e.Graphics.DrawString(GetItemText(Items(e.Index)), Font, b, e.Bounds)
            End Using
            e.DrawFocusRectangle()
            ' A DrawItem handler of the caller paints over the plain item.
            MyBase.OnDrawItem(e)
        End Sub
    End Class

End Namespace
