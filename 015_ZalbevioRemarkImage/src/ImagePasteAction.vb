''' <summary>
''' Paste modes with explicit values, so each number stays fixed if members are reordered.
''' </summary>
Public Enum ImagePasteAction
    Insert = 0
    Overwrite = 1
    Append = 2
End Enum
