' Stand-in for DevComponents DotNetBar's CheckBoxX: a plain WinForms CheckBox that keeps its
' style and background style settings.
Namespace DevComponents.DotNetBar.Controls

    Public Class CheckBoxX
        Inherits System.Windows.Forms.CheckBox

        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property Style As eDotNetBarStyle = eDotNetBarStyle.Office2007
    End Class

End Namespace
