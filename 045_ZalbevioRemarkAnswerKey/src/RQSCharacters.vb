''' <summary>
''' Characters the key's messages quote names with.
''' </summary>
Public NotInheritable Class RQSCharacters

    Public Const DoubleQuote As String = """"

    Private Sub New()
    End Sub

End Class
