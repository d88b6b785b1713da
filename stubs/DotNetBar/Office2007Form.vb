' Stand-in for DevComponents DotNetBar's Office2007Form: a plain WinForms Form that keeps the
' frame setting it is given.
Namespace DevComponents.DotNetBar

    Public Class Office2007Form
        Inherits System.Windows.Forms.Form

        Public Property FlattenMDIBorder As Boolean = True
    End Class

End Namespace
