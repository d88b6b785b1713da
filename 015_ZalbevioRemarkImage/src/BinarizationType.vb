Public Enum BinarizationType
    ''' <summary>
    ''' None is 0, so an unset value means no binarization.
    ''' </summary>
    None = 0
    IterativeThreshold = 1
    OtsuThreshold = 2
    SISThreshold = 3
    BradleyLocalThreshold = 4
    BayerDithering = 5
    BurkesDithering = 6
    FloydSteinburgDithering = 7
    ''' <summary>
    ''' Black where the sum of the red, green and blue values is 500 or less (ConvertRGBToBlackAndWhite).
    ''' </summary>
    Grayscale_Averaging = 8
End Enum
