' Stand-in for DevComponents DotNetBar's Controls.TextBoxX: a plain WinForms TextBox whose Border
' style object keeps what is set.
Namespace DevComponents.DotNetBar.Controls

    Public Class TextBoxX
        Inherits System.Windows.Forms.TextBox

        Private ReadOnly m_Border As New ElementStyle()

        ''' <summary>Font of the hint text shown while the box is empty; kept, the plain box shows no hint.</summary>
        Public Property WatermarkFont As Font

        Public ReadOnly Property Border As ElementStyle
            Get
                Return m_Border
            End Get
        End Property
    End Class

End Namespace
