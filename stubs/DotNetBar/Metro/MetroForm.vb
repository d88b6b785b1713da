' Stand-in for DevComponents DotNetBar's MetroForm: a plain WinForms Form (the Metro frame is
' drawn by the system).
Namespace DevComponents.DotNetBar.Metro

    Public Class MetroForm
        Inherits System.Windows.Forms.Form
    End Class

End Namespace
