''' <summary>
''' Defaults kept as enum constants, each readable as an Integer; -1 also equals CInt(True) in VB.
''' </summary>
Public Enum DefaultValues
    PDFResolution = 200
    BlackBitDepthReductionThreshold = -1
    WhiteBitDepthReductionThreshold = -1
    RaisePageChangedEvent = -1
    SavePageChanges = -1
End Enum
