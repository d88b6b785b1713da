Namespace Embedded

    ''' <summary>
    ''' The table the original program hid its own strings in (the Key constructor's version
    ''' separator, the report header's entry names, the product name and code separator handed to
    ''' the licence library, the text-key separators and markers). The hidden strings are not in the
    ''' repository and are not decoded: no string is read here, so every path that needs one stops
    ''' at this exception.
    ''' </summary>
    Public NotInheritable Class EmbeddedStringTable

        Private Sub New()
        End Sub

        Public Shared Function ReadString(ByVal index As Integer) As String
            Throw New NotSupportedException(String.Format("Embedded string {0} is hidden by the original program and is not in the repository.", index))
        End Function

    End Class

End Namespace
