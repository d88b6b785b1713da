' Stand-in for DevComponents DotNetBar's Controls.GroupPanel: a plain WinForms Panel with a caption
' (its Text) at the top; its Style object keeps what is set and is painted plainly.
Namespace DevComponents.DotNetBar.Controls

    Public Class GroupPanel
        Inherits System.Windows.Forms.Panel

        Private ReadOnly m_Style As New ElementStyle()

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public ReadOnly Property Style As ElementStyle
            Get
                Return m_Style
            End Get
        End Property

        ''' <summary>Styles for the pointer over and pressed states; kept, the plain painting uses Style.</summary>
        Public ReadOnly Property StyleMouseOver As New ElementStyle()
        Public ReadOnly Property StyleMouseDown As New ElementStyle()

        Public Property CanvasColor As Color = SystemColors.Control
        Public Property ColorSchemeStyle As eDotNetBarStyle = eDotNetBarStyle.Office2007
        Public Property DrawTitleBox As Boolean = True

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            PerformLayout()
            Invalidate()
        End Sub

        Private ReadOnly Property CaptionHeight As Integer
            Get
                Return If(String.IsNullOrEmpty(Text), 0, Font.Height + 4)
            End Get
        End Property

        ''' <summary>Children are laid out below the caption.</summary>
        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim r As Rectangle = MyBase.DisplayRectangle
                Dim h As Integer = CaptionHeight
                Return New Rectangle(r.X, r.Y + h, r.Width, Math.Max(0, r.Height - h))
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim r As New Rectangle(0, 0, Width, Height)
            m_Style.PaintBackground(e.Graphics, r, Color.Empty)
            If CaptionHeight > 0 Then
                Using b As New SolidBrush(If(m_Style.TextColor.IsEmpty, ForeColor, m_Style.TextColor))
                    e.Graphics.DrawString(Text, Font, b, 4, 2)
                End Using
            End If
        End Sub
    End Class

End Namespace
