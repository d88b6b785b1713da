' Stand-in for DevComponents DotNetBar's Validator.Highlighter: draws a coloured frame around each
' control given a highlight colour, on the container it is set on.
Namespace DevComponents.DotNetBar.Validator

    Public Enum eHighlightColor
        None
        Red
        Blue
        Green
        Orange
        Custom
    End Enum

    Public Class Highlighter
        Inherits System.ComponentModel.Component

        Private ReadOnly m_Colors As New Dictionary(Of System.Windows.Forms.Control, eHighlightColor)
        Private m_Container As System.Windows.Forms.Control

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>Any text is accepted; nothing is checked.</summary>
        Public Property LicenseKey As String = ""

        Public Property ContainerControl As System.Windows.Forms.Control
            Get
                Return m_Container
            End Get
            Set(ByVal value As System.Windows.Forms.Control)
                If m_Container IsNot Nothing Then RemoveHandler m_Container.Paint, AddressOf PaintFrames
                m_Container = value
                If m_Container IsNot Nothing Then AddHandler m_Container.Paint, AddressOf PaintFrames
            End Set
        End Property

        Public Sub SetHighlightColor(ByVal control As System.Windows.Forms.Control, ByVal color As eHighlightColor)
            If color = eHighlightColor.None Then m_Colors.Remove(control) Else m_Colors(control) = color
            If m_Container IsNot Nothing Then m_Container.Invalidate()
        End Sub

        Public Function GetHighlightColor(ByVal control As System.Windows.Forms.Control) As eHighlightColor
            Return If(m_Colors.ContainsKey(control), m_Colors(control), eHighlightColor.None)
        End Function

        Private Sub PaintFrames(ByVal sender As Object, ByVal e As PaintEventArgs)
            For Each pair As KeyValuePair(Of System.Windows.Forms.Control, eHighlightColor) In m_Colors
                If pair.Key.Parent IsNot m_Container OrElse Not pair.Key.Visible Then Continue For
                ' Custom matches no known colour name, so Color.FromName gives a colour with every
                ' component zero and its frame cannot be seen. DotNetBar draws Custom from its
                ' custom highlight colours.
                Using p As New Pen(Color.FromName(pair.Value.ToString()), 2)
                    Dim r As Rectangle = pair.Key.Bounds
                    r.Inflate(2, 2)
                    e.Graphics.DrawRectangle(p, r)
                End Using
            Next
        End Sub
    End Class

End Namespace
