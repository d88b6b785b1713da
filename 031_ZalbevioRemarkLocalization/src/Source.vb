''' <summary>
''' Holds one translation source: its id, name, abbreviation, restriction flag and priority.
''' </summary>
Public Class Source

    Public Property ID As Integer
    Public Property Name As String
    Public Property Abbreviation As String
    Public Property Restricted As Boolean
    Public Property Priority As Integer

End Class
