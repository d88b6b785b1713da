''' <summary>
''' Merge modes; the brackets let the keywords And, Or and XOr serve as member names.
''' </summary>
Public Enum MergeType
    [And] = 0
    [Or] = 1
    [XOr] = 2
    Replace = 3
End Enum
