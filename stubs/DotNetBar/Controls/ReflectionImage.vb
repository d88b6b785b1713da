' Stand-in for DevComponents DotNetBar's ReflectionImage: a plain WinForms PictureBox showing the
' image without the mirrored reflection.
Namespace DevComponents.DotNetBar.Controls

    Public Class ReflectionImage
        Inherits System.Windows.Forms.PictureBox

        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property ReflectionEnabled As Boolean = True
    End Class

End Namespace
