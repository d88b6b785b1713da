''' <summary>
''' A font added to a document's PDF library: its id there and the characters it was added for.
''' </summary>
Friend Class DocumentFont
    Friend Property FontId As Integer
    Friend Property Contents As String
    Friend Property IsSubset As Boolean
End Class
