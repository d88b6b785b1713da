''' <summary>
''' Pairs a string key with one locale's translated value. Key and value start empty, not Nothing.
''' </summary>
Public Class TranslatedString 

    Public Property Key As String = String.Empty
    Public Property LocaleID As Integer
    Public Property Value As String = String.Empty

    Public Sub New()

    End Sub

    Public Sub New(key As String, localeId As Integer, value As String)

        Me.Key = key
        Me.LocaleID = localeId
        Me.Value = value

    End Sub

End Class
