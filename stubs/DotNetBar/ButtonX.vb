' Stand-in for DevComponents DotNetBar's ButtonX: a plain WinForms Button that keeps the colour
' table, style, colour name and theme setting it is given (the plain button look is used for all of them).
Namespace DevComponents.DotNetBar

    Partial Public Class ButtonX
        Inherits System.Windows.Forms.Button

        Public Property ColorTable As eButtonColor = eButtonColor.Orange
        Public Property Style As eDotNetBarStyle = eDotNetBarStyle.Office2007
        Public Property ThemeAware As Boolean
        ''' <summary>Name of a custom colour table; kept, the plain look ignores it.</summary>
        Public Property CustomColorName As String = ""
    End Class

End Namespace
