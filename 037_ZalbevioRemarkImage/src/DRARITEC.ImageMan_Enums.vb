''' <summary>
''' Enumerations name image file formats, compression schemes, paste modes, colour drop-out
''' channels, binarization methods and PDF bit depths.
''' </summary>
Public Enum ImageFileType
    None
    PCX
    BMP
    JPG
    ''' <summary>
    ''' Each TIF and PDF member pairs a container with one compression, so a single value selects
    ''' both.
    ''' </summary>
    TIFUncompressed
    TIFG3
    TIFG4
    TIFMODCCITT
    TIFLZW
    TIFPACKBITS
    TIFJPG
    DCX
    PDFUncompressed
    PDFG3
    PDFG4
    PDFPNG
    PDFJPG
    PDFLZW
    PDFRLE
    EMF
    GIF
    JP2
    PNG
    TGA
End Enum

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

Public Enum ImagePasteAction
    Insert
    Overwrite
    Append
End Enum

''' <summary>
''' Members are distinct bits (1, 2, 4), so Red Or Blue gives 5 and collides with no single colour.
''' </summary>
Public Enum DropOutColor
    None = 0
    Red = 1
    Green = 2
    Blue = 4
End Enum

Public Enum BinarizationType
    None
    IterativeThreshold
    OtsuThreshold ' Otsu thresholding
    SISThreshold
    BradleyLocalThreshold ' Bradley Adaptive (Local) Thresholding
    BayerDithering ' Bayer Dithering
    BurkesDithering ' Burkes Dithering
    FloydSteinburgDithering ' FloydSteinburg Dithering

End Enum

''' <summary>
''' Underlying values equal bits per pixel, so CInt gives 8 or 24 directly.
''' </summary>
Public Enum PDFBitDepth
    Gray = 8
    Color = 24
End Enum
