' Stand-in for DevComponents DotNetBar's LabelX: a plain WinForms Label that keeps its background
' style, anti-alias and line alignment settings, and turns the padding and word-wrap settings
' into the Label's own.
Namespace DevComponents.DotNetBar

    Public Class LabelX
        Inherits System.Windows.Forms.Label

        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property AntiAlias As Boolean = True
        Public Property TextLineAlignment As StringAlignment = StringAlignment.Center

        ''' <summary>A plain Label wraps whenever it is not auto-sized, so this only keeps the value.</summary>
        Public Property WordWrap As Boolean

        Public Property PaddingLeft As Integer
            Get
                Return Padding.Left
            End Get
            Set(ByVal value As Integer)
                Padding = New Padding(value, Padding.Top, Padding.Right, Padding.Bottom)
            End Set
        End Property

        Public Property PaddingRight As Integer
            Get
                Return Padding.Right
            End Get
            Set(ByVal value As Integer)
                Padding = New Padding(Padding.Left, Padding.Top, value, Padding.Bottom)
            End Set
        End Property
    End Class

    Partial Public Class ElementStyle
        ''' <summary>Horizontal alignment of the caption; kept, the plain painting ignores it.</summary>
        Public Property TextAlignment As eStyleTextAlignment = eStyleTextAlignment.Near
    End Class

End Namespace
