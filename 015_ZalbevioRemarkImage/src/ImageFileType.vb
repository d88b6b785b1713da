''' <summary>
''' Corresponds to DRARITEC codec object names
''' </summary>
Public Enum ImageFileType
    ''' <summary>
    ''' Values are implicit from 0, so inserting a member renumbers every later one.
    ''' </summary>
    None
    PCX
    BMP
    JPG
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
