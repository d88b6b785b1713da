Partial Class MultiSelectComboBox
    Inherits System.Windows.Forms.ComboBox

    Private ReadOnly components As System.ComponentModel.IContainer = Nothing

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
