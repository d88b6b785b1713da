''' <summary>
''' Named integer defaults; several members are -1, which is Visual Basic's integer value of True.
''' </summary>
Public Enum DefaultValues
    PDFResolution = 200
    BitDepthReductionThreshold = 129
    BlackBitDepthReductionThreshold = -1
    WhiteBitDepthReductionThreshold = -1
    RaisePageChangedEvent = -1
    SavePageChanges = -1
End Enum
