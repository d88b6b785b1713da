''' <summary>
''' PDF bit depths whose numeric values are the depths themselves, 8 and 24.
''' </summary>
Public Enum PDFBitDepth
    Gray = 8
    Color = 24
End Enum
