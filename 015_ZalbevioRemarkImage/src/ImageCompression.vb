''' <summary>
''' Compression choices numbered from zero in declaration order, so reordering members changes their
''' values.
''' </summary>
Public Enum ImageCompression
    None
    RLE
    G3
    G4
    MODCCITT
    LZW
    PackBits
    JPG
    PNG
End Enum
