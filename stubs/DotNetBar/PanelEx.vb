' Stand-in for DevComponents DotNetBar's PanelEx and its ItemStyle: a plain WinForms Panel that
' paints the style's first background colour and border plainly.
Namespace DevComponents.DotNetBar

    ''' <summary>A style colour: a colour, or a part of the colour scheme.</summary>
    Public Class ItemStyleColor
        Public Property Color As Color = Color.Empty
        Public Property ColorSchemePart As eColorSchemePart = eColorSchemePart.None
    End Class

    Public Class ItemStyle
        Public ReadOnly Property BackColor1 As New ItemStyleColor()
        Public ReadOnly Property BackColor2 As New ItemStyleColor()
        Public ReadOnly Property BorderColor As New ItemStyleColor()
        Public ReadOnly Property ForeColor As New ItemStyleColor()
        Public Property Border As eBorderType = eBorderType.None
        Public Property BorderSide As eBorderSide = eBorderSide.All
        Public Property GradientAngle As Integer
        Public Property Alignment As StringAlignment = StringAlignment.Near
    End Class

    Public Class PanelEx
        Inherits System.Windows.Forms.Panel

        Public ReadOnly Property Style As New ItemStyle()
        Public Property CanvasColor As Color = SystemColors.Control
        Public Property ColorSchemeStyle As eDotNetBarStyle = eDotNetBarStyle.Office2007

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            ' Only BackColor1.Color is painted. BackColor2 and GradientAngle, which PanelEx uses
            ' for a gradient fill, are ignored, and so is ColorSchemePart. A style set only
            ' through a scheme part therefore gets the plain panel background.
            If Not Style.BackColor1.Color.IsEmpty Then
                Using b As New SolidBrush(Style.BackColor1.Color)
                    e.Graphics.FillRectangle(b, ClientRectangle)
                End Using
            Else
                MyBase.OnPaintBackground(e)
            End If
            If Style.Border = eBorderType.None Then Return
            Dim r As Rectangle = ClientRectangle
            ' Every Border value other than None draws the same one-pixel line in one colour,
            ' unlike PanelEx, whose border types each draw their own way.
            Using p As New Pen(If(Style.BorderColor.Color.IsEmpty, SystemColors.ControlDark, Style.BorderColor.Color))
                If (Style.BorderSide And eBorderSide.Left) <> 0 Then e.Graphics.DrawLine(p, r.Left, r.Top, r.Left, r.Bottom - 1)
                If (Style.BorderSide And eBorderSide.Right) <> 0 Then e.Graphics.DrawLine(p, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
                If (Style.BorderSide And eBorderSide.Top) <> 0 Then e.Graphics.DrawLine(p, r.Left, r.Top, r.Right - 1, r.Top)
                If (Style.BorderSide And eBorderSide.Bottom) <> 0 Then e.Graphics.DrawLine(p, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
            End Using
        End Sub
    End Class

End Namespace
