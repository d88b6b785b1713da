' Stand-in for DevComponents DotNetBar's Controls.ListViewEx: a plain WinForms ListView whose Border
' style object keeps what is set.
Namespace DevComponents.DotNetBar.Controls

    Public Class ListViewEx
        Inherits System.Windows.Forms.ListView

        Public ReadOnly Property Border As New ElementStyle()
    End Class

End Namespace
