''' <summary>
''' The reader settings a host hands the Reader before InitializeTemplate: the scanner model, the
''' units fitted to it (duplex, imaging, barcode, printer, rejecter) and how a batch is scanned.
''' </summary>
<ComClass()>
Public Class Config

    Public Enum Model
        SekonicSR3500Hybrid
        SekonicSR6500Hybrid
        SekonicSR8000Hybrid
        DatawinHermeraC
    End Enum

    ''' <summary>
    ''' The values are the Sekonic image colour types (black and white, grey, colour), which the
    ''' reader passes to the driver as they are.
    ''' </summary>
    Public Enum ReaderColorDepth
        BlackAndWhite = 0
        Grayscale = 1
        Color = 2
    End Enum

    Public Property ReaderType As Model = Model.SekonicSR3500Hybrid

    ''' <summary>Barcodes are read from the template's barcode fields.</summary>
    Public Property Barcode As Boolean

    Public Property ColorDepth As ReaderColorDepth = ReaderColorDepth.Grayscale

    ''' <summary>Sheets are fed continuously instead of one request a sheet.</summary>
    Public Property Continuous As Boolean

    ''' <summary>The reader reads both sides; both sides are read when the form is two-sided too (DuplexForm).</summary>
    Public Property Duplex As Boolean

    Public Property DuplexForm As Boolean

    ''' <summary>Page images are saved when the reader's imaging unit is enabled too (ImagingEnabled).</summary>
    Public Property Image As Boolean

    Public Property ImagingEnabled As Boolean

    ''' <summary>A printer is fitted; it prints on the sheets when PrinterActive, PrinterDistance from the leading edge.</summary>
    Public Property Printer As Boolean

    Public Property PrinterActive As Boolean

    Public Property PrinterDistance As Integer

    ''' <summary>A reject stacker is fitted; without it, rejected sheets go to the main stacker.</summary>
    Public Property Rejecter As Boolean

    ''' <summary>Image resolution, in dots per inch.</summary>
    Public Property Resolution As Integer = 200

    ''' <summary>Milliseconds the Datawin reader waits for the scanner's next data before it asks again.</summary>
    Public Property TimeOut As Integer = 500

End Class
