' Stand-in for DevComponents DotNetBar's Editors.ComboItem: an item of a ComboBoxEx list that
' carries its text and a Tag.
Namespace DevComponents.Editors

    Public Class ComboItem
        Public Property Text As String = ""
        Public Property Tag As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

End Namespace
