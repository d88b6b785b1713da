' Stand-in for DevComponents DotNetBar's ElementStyle (the .Style and .Border objects of its
' controls): keeps every value that is set and paints a background, border and caption plainly.
Namespace DevComponents.DotNetBar

    Public Class ElementStyle
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property BackColorGradientAngle As Integer
        ''' <summary>
        ''' Only kept: PaintBackground always blends linearly, whereas DotNetBar paints Radial as a
        ''' radial gradient.
        ''' </summary>
        Public Property BackColorGradientType As eGradientType = eGradientType.Linear
        Public Property BorderColor As Color = Color.Empty
        ''' <summary>
        ''' Only kept: PaintBackground draws BorderColor or the ControlDark fallback, whereas
        ''' DotNetBar takes the colour from this scheme part when it is set.
        ''' </summary>
        Public Property BorderColorSchemePart As eColorSchemePart = eColorSchemePart.None
        Public Property BorderBottom As eStyleBorderType = eStyleBorderType.None
        Public Property BorderLeft As eStyleBorderType = eStyleBorderType.None
        Public Property BorderRight As eStyleBorderType = eStyleBorderType.None
        Public Property BorderTop As eStyleBorderType = eStyleBorderType.None
        Public Property BorderBottomWidth As Integer
        Public Property BorderLeftWidth As Integer
        Public Property BorderRightWidth As Integer
        Public Property BorderTopWidth As Integer
        Public Property CornerDiameter As Integer
        Public Property CornerType As eCornerType = eCornerType.Square
        Public Property TextColor As Color = Color.Empty
        Public Property TextColorSchemePart As eColorSchemePart = eColorSchemePart.None
        Public Property TextLineAlignment As eStyleTextAlignment = eStyleTextAlignment.Near
        ''' <summary>Name of a predefined style; kept, the plain painting ignores it.</summary>
        Public Property [Class] As String = ""

        ''' <summary>Fills the rectangle with BackColor (blended to BackColor2 when both are set) and draws the set borders.</summary>
        Friend Sub PaintBackground(ByVal g As Graphics, ByVal r As Rectangle, ByVal fallbackBack As Color)
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Dim back As Color = If(BackColor.IsEmpty, fallbackBack, BackColor)
            If Not back.IsEmpty AndAlso back.A > 0 Then
                If Not BackColor2.IsEmpty AndAlso BackColor2 <> back Then
                    Using b As New Drawing2D.LinearGradientBrush(r, back, BackColor2, CSng(BackColorGradientAngle))
                        g.FillRectangle(b, r)
                    End Using
                Else
                    Using b As New SolidBrush(back)
                        g.FillRectangle(b, r)
                    End Using
                End If
            End If
            Dim line As Color = If(BorderColor.IsEmpty, SystemColors.ControlDark, BorderColor)
            DrawSide(g, line, BorderTop, BorderTopWidth, r.Left, r.Top, r.Right - 1, r.Top)
            DrawSide(g, line, BorderBottom, BorderBottomWidth, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
            DrawSide(g, line, BorderLeft, BorderLeftWidth, r.Left, r.Top, r.Left, r.Bottom - 1)
            DrawSide(g, line, BorderRight, BorderRightWidth, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1)
        End Sub

        Private Shared Sub DrawSide(ByVal g As Graphics, ByVal c As Color, ByVal kind As eStyleBorderType, ByVal width As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
            If kind = eStyleBorderType.None OrElse width <= 0 Then Return
            Using p As New Pen(c, width)
                g.DrawLine(p, x1, y1, x2, y2)
            End Using
        End Sub
    End Class

End Namespace
