''' <summary>
''' Color choices valued 1, 2 and 4, distinct bits that can be combined with Or.
''' </summary>
Public Enum DropOutColor
    None = 0
    Red = 1
    Green = 2
    Blue = 4
End Enum
