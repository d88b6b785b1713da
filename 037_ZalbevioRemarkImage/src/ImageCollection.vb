Option Compare Text

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Imports AForge.Imaging
Imports AForge.Imaging.Filters

Imports DRARITEC.ImageMan
Imports DRARITEC.ImageMan.Codecs
Imports DRARITEC.ImageMan.Commands

''' <summary>
''' ImageCollection is a class that can be used to view and manipulate the global Remark Engine's collection of Images (multi-page images)
''' </summary>
''' <remarks></remarks>
<System.Reflection.DefaultMember("PageKey")> _
Public Class ImageCollection
    Implements IDisposable

#Region "Events"

    ''' <summary>
    ''' PageChanged event
    ''' </summary>
    ''' <remarks></remarks>
    Public Event PageChanged()

    ''' <summary>
    ''' AfterPageLoad event
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public Event AfterPageLoad(ByVal iPageIndex As Integer)

#End Region

#Region "Private Members"


    'These ImImage objects are used to house query information, but other than getting information, we don't perform
    'any active operations on them (e.g., rotate, deskew, etc.).  Any commands that work on the collection should
    'work on the current image (otherwise you will go void any changes). To work on the current image, clone the
    'query image and work on that.  Then store it back once done (and keep up to date, so no need to query the
    'original image (which will be out of date)

    Private oIMImages As DRARITEC.ImageMan.ImageCollection = Nothing
    ''' <summary>
    ''' This is the working copy of the collection's current page, and every command replaces it
    ''' with its result. It is a clone, so disposing it never disposes the collection's page.
    ''' </summary>
    Private oIMPage As DRARITEC.ImageMan.ImImage = Nothing
    ''' <summary>
    ''' The last area clipped by ClipPageDIB, kept so that the DIB it handed out stays valid until
    ''' the next clip.
    ''' </summary>
    Private oIMClip As DRARITEC.ImageMan.ImImage = Nothing

    'These command objects are used to manipulate the current page
    Private oBitDepthCommand As ModifyBitDepthCommand = Nothing
    ''' <summary>
    ''' This is created on first use and shared by Resize, Scale and AutoScale.
    ''' </summary>
    Private oScaleCommand As ScaleCommand = Nothing
    Private oMergeCommand As MergeCommand = Nothing

    Private _Authenticated As Boolean
    Private _AuthenticatedStatus As String
    Private _FileName As String
    Private _FileType As ImageFileType
    Private _BlackBitDepthReductionThreshold As Short
    Private _WhiteBitDepthReductionThreshold As Short
    Private _RaisePageChangedEvent As Boolean
    ''' <summary>
    ''' This is read by LoadImage and GetPageCount, so a change applies only to the next load.
    ''' </summary>
    Private _DefaultPDFResolution As Integer = 200
    Private _DefaultPDFBitDepth As PDFBitDepth = PDFBitDepth.Gray
    Private _DefaultBinarizationMethod As BinarizationType = BinarizationType.IterativeThreshold

    Private disposedValue As Boolean

#End Region

#Region "Constructor/Destructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Clear below creates the empty collection, so oIMImages is never Nothing afterwards;
        ' Exists and Combine read its Count without a null check.
        Try

            'Register the encoder/decoder
            RegisteredEncoders.Encoders.Add(New PdfEncoder)
            ' The PDF decoder is registered before anything loads, so LoadImage and GetPageCount
            ' can open PDF files.
            RegisteredDecoders.Decoders.Add(New PdfDecoder)

            'Init
            Me.Clear()

            'Init default members
            _BlackBitDepthReductionThreshold = -1
            ' -1 in both thresholds keeps BitDepth's palette path off.
            _WhiteBitDepthReductionThreshold = -1

            'Set default member values
            _RaisePageChangedEvent = True

            'Done
            Return

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Constructor that authenticates the engine with a serial number and authentication code
    ''' </summary>
    Public Sub New(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String)

        Me.New()
        Authenticate(sSerialNumber, sAuthenticationCode)

    End Sub

    ''' <summary>
    ''' Dispose
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposedValue Then

            If disposing Then

                If oIMImages IsNot Nothing Then oIMImages.Dispose()
                If oIMPage IsNot Nothing Then oIMPage.Dispose()
                If oIMClip IsNot Nothing Then oIMClip.Dispose()

            End If

        End If

        ' The flag is set after the first call, so later calls do nothing.
        Me.disposedValue = True

    End Sub

    ''' <summary>
    ''' Dispose
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' IsGrayScale returns True if the current page is an 8 bit grayscale image
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property IsGrayScale() As Boolean
        Get

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            ' Both conditions are needed: an 8-bit indexed page with a colour palette returns
            ' False.
            If oIMPage.PixelFormat = PixelFormat.Format8bppIndexed AndAlso oIMPage.Palette.Grayscale = True Then Return True

            Return False

        End Get
    End Property

    ''' <summary>
    ''' Raise the PageChanged event when the current page is modified
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RaisePageChangedEvent() As Boolean
        Get
            Return _RaisePageChangedEvent
        End Get
        Set(ByVal value As Boolean)
            _RaisePageChangedEvent = value
        End Set
    End Property

    ''' <summary>
    ''' Resolution used when loading PDF files
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DefaultPDFResolution() As Integer
        Get
            Return _DefaultPDFResolution
        End Get
        Set(ByVal value As Integer)
            _DefaultPDFResolution = value
        End Set
    End Property

    ''' <summary>
    ''' Bit depth used when loading PDF files
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DefaultPDFBitDepth() As PDFBitDepth
        Get
            Return _DefaultPDFBitDepth
        End Get
        Set(ByVal value As PDFBitDepth)
            _DefaultPDFBitDepth = value
        End Set
    End Property

    ''' <summary>
    ''' Binarization method used when converting to black and white
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DefaultBinarizationMethod() As BinarizationType
        Get
            Return _DefaultBinarizationMethod
        End Get
        Set(ByVal value As BinarizationType)
            _DefaultBinarizationMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True if the engine has been authenticated
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Authenticated() As Boolean
        Get
            Return _Authenticated
        End Get
    End Property

    ''' <summary>
    ''' Returns the status of the last authentication
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AuthenticatedStatus() As String
        Get
            Return _AuthenticatedStatus
        End Get
    End Property

    ''' <summary>
    ''' The name of the loaded file
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property FileName() As String
        Get
            Return _FileName
        End Get
    End Property

    ''' <summary>
    ''' The type of the loaded file
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property FileType() As ImageFileType
        Get
            Return _FileType
        End Get
    End Property

    ''' <summary>
    ''' Palette entries darker than this value are set to black when reducing to 1 bit (-1 to 255)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BlackBitDepthReductionThreshold() As Short
        Get
            Return _BlackBitDepthReductionThreshold
        End Get
        Set(ByVal value As Short)

            ' The range is -1 to 255, and BitDepth treats both -1 and 0 as off. Values outside the
            ' range throw.
            If value >= -1 And value <= 255 Then

                _BlackBitDepthReductionThreshold = value

            Else

                Throw FormatException(New Exception(My.Resources.ExceptionInvalidProperyValue), System.Reflection.MethodBase.GetCurrentMethod())

            End If

        End Set
    End Property

    ''' <summary>
    ''' Palette entries lighter than this value are set to white when reducing to 1 bit (-1 to 255)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property WhiteBitDepthReductionThreshold() As Short
        Get
            Return _WhiteBitDepthReductionThreshold
        End Get
        Set(ByVal value As Short)

            If value >= -1 And value <= 255 Then

                _WhiteBitDepthReductionThreshold = value

            Else

                Throw FormatException(New Exception(My.Resources.ExceptionInvalidProperyValue), System.Reflection.MethodBase.GetCurrentMethod())

            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns the compression of the loaded file
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Compression() As ImageCompression
        Get

            Select Case _FileType

                ' The result comes from _FileType as set at load time, not from the working page
                ' after edits.
                Case ImageFileType.JPG, ImageFileType.TIFJPG, ImageFileType.PDFJPG, ImageFileType.JP2

                    Return ImageCompression.JPG

                Case ImageFileType.PCX, ImageFileType.DCX, ImageFileType.PDFRLE

                    Return ImageCompression.RLE

                Case ImageFileType.TIFG3, ImageFileType.PDFG3

                    Return ImageCompression.G3

                Case ImageFileType.TIFG4, ImageFileType.PDFG4

                    Return ImageCompression.G4

                Case ImageFileType.TIFLZW, ImageFileType.PDFLZW, ImageFileType.GIF

                    Return ImageCompression.LZW

                Case ImageFileType.PDFPNG, ImageFileType.PNG

                    Return ImageCompression.PNG

                Case ImageFileType.TIFMODCCITT

                    Return ImageCompression.MODCCITT

                Case ImageFileType.TIFPACKBITS

                    Return ImageCompression.PackBits

                Case ImageFileType.None, ImageFileType.BMP, ImageFileType.TIFUncompressed, ImageFileType.PDFUncompressed, ImageFileType.EMF, ImageFileType.TGA

                    Return ImageCompression.None

                ' Unlisted types report no compression.
                Case Else

                    Return ImageCompression.None

            End Select

        End Get
    End Property

    ''' <summary>
    ''' Returns the number of pages in the collection
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property PageCount() As Integer
        Get

            If oIMImages IsNot Nothing Then Return oIMImages.Count

            Return 0

        End Get
    End Property

    ''' <summary>
    ''' The index of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PageIndex() As Integer
        Get

            If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

            ' This returns -1 when no pages are loaded, but throws when the engine is not
            ' authenticated.
            If oIMImages IsNot Nothing AndAlso oIMImages.Count > 0 Then Return oIMImages.CurrentImageIndex

            Return -1

        End Get
        Set(ByVal value As Integer)

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            ' Out-of-range values and the current index are ignored without error. A real move
            ' discards unsaved working edits.
            If value >= 0 AndAlso value < oIMImages.Count AndAlso value <> oIMImages.CurrentImageIndex Then

                oIMImages.CurrentImageIndex = value

                LoadPage()

            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns the key of the page at the given index
    ''' </summary>
    ''' <param name="iIndex"></param>
    ''' <remarks></remarks>
    Public ReadOnly Property PageKey(ByVal iIndex As Integer) As String
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            ' An out-of-range index gives an empty string rather than an exception, unlike Width,
            ' Height, XDPI and YDPI.
            If oIMImages IsNot Nothing AndAlso iIndex >= 0 AndAlso iIndex < oIMImages.Count Then Return oIMImages(iIndex).Tag.ToString

            Return String.Empty

        End Get
    End Property

    ''' <summary>
    ''' The key of the current page. Setting it moves to the page with that key.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PageKey() As String
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            If oIMImages IsNot Nothing AndAlso oIMImages.Count > 0 AndAlso oIMPage IsNot Nothing Then Return oIMPage.Tag.ToString

            Return String.Empty

        End Get
        Set(ByVal value As String)

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            Try

                ' Blank keys and unknown keys are ignored.
                If Not String.IsNullOrWhiteSpace(value) Then

                    Dim iIndex As Integer = GetIndexFromKey(value)

                    If iIndex >= 0 Then

                        PageIndex = iIndex

                        ' If the key belongs to the current page, PageIndex does nothing but
                        ' LoadPage still runs. Setting the current key therefore discards working
                        ' edits.
                        LoadPage()

                    End If

                End If

            Catch ex As Exception

                Throw

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Returns True if the engine holds at least one page
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Loaded() As Boolean
        Get

            If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

            ' Every Loaded check also enforces authentication, so an unauthenticated caller gets
            ' that exception before any no-image exception.
            Return oIMImages IsNot Nothing AndAlso oIMImages.Count > 0

        End Get
    End Property

    ''' <summary>
    ''' The bit depth of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BitDepth() As Short
        Get

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            Try

                Return oIMPage.BitDepth

            Catch ex As Exception

                Throw

            End Try

        End Get
        Set(ByVal value As Short)

            Dim bConverted As Boolean

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            Dim eDither As DitherOptions
            Dim iGray, iBlue, iGreen, iColors, iRed As Integer
            Dim oColor As System.Drawing.Color
            Dim oPalette As ImPalette

            Try

                ' Asking for the depth the page already has does nothing and raises no event.
                If value <> oIMPage.BitDepth Then

                    ' Burkes is the dither for every reduction unless a dithering method is chosen
                    ' below. It is also used for the 8-bit step of the palette path.
                    eDither = DitherOptions.Burkes

                    If value = 1 Then

                        ' The palette path runs only when at least one threshold is above 0; the
                        ' default of -1, or 0, leaves it off. DefaultBinarizationMethod is ignored
                        ' only on this path.
                        If _BlackBitDepthReductionThreshold > 0 OrElse _WhiteBitDepthReductionThreshold > 0 Then

                            iRed = 0
                            iBlue = 0
                            iGreen = 0
                            iGray = 0

                            'Reduce to a palette image first
                            If oIMPage.BitDepth > 8 Then

                                ' Pages above 8 bits are first reduced to an 8-bit palette, so the
                                ' thresholds work on palette entries instead of pixels.
                                If oBitDepthCommand Is Nothing Then oBitDepthCommand = New ModifyBitDepthCommand

                                oBitDepthCommand.BitDepth = 8
                                oBitDepthCommand.DitherOption = eDither
                                oIMPage = oBitDepthCommand.Process(oIMPage)

                            End If

                            iColors = oIMPage.Palette.ColorsUsed
                            oPalette = oIMPage.Palette
                            oColor = System.Drawing.Color.White

                            'Force the palette entries beyond the thresholds to black or white
                            For iColor As Integer = 0 To iColors - 1

                                oColor = oPalette.Colors(iColor)
                                iRed = oColor.R
                                iBlue = oColor.B
                                iGreen = oColor.G
                                ' Gray is the mean of the three channels, rounded by CInt. For
                                ' example, (100, 101, 101) averages 100.67 and gives 101.
                                iGray = CInt((iBlue + iRed + iGreen) / 3)

                                ' Example with black 60 and white 200: (50, 40, 30) has gray 40
                                ' and becomes black, and (220, 210, 230) has gray 220 and becomes
                                ' white. (120, 120, 120) is left for the 1-bit reduction below. A
                                ' gray value is never below 0, so a black threshold of -1 or 0
                                ' never fires.
                                If iGray < _BlackBitDepthReductionThreshold Then

                                    oPalette.Colors(iColor) = System.Drawing.Color.Black

                                ElseIf iGray > _WhiteBitDepthReductionThreshold And _WhiteBitDepthReductionThreshold > 0 Then

                                    oPalette.Colors(iColor) = System.Drawing.Color.White

                                End If

                            Next

                            ' The edited palette is written back before the 1-bit reduction below
                            ' reads the page.
                            oIMPage.Palette = oPalette

                        Else

                            ' Dithering methods only choose eDither for ModifyBitDepthCommand.
                            ' Threshold methods convert through AForge and set bConverted, which
                            ' skips ModifyBitDepthCommand. BinarizationType.None reduces with no
                            ' dithering.
                            Select Case DefaultBinarizationMethod

                                Case BinarizationType.None

                                    eDither = DitherOptions.None

                                Case BinarizationType.BayerDithering

                                    eDither = DitherOptions.Bayer

                                Case BinarizationType.BurkesDithering

                                    eDither = DitherOptions.Burkes

                                Case BinarizationType.FloydSteinburgDithering

                                    eDither = DitherOptions.FloydSteinberg

                                Case BinarizationType.BradleyLocalThreshold

                                    bConverted = ConvertToBlackAndWhite(BinarizationType.BradleyLocalThreshold)

                                Case BinarizationType.IterativeThreshold

                                    bConverted = ConvertToBlackAndWhite(BinarizationType.IterativeThreshold)

                                Case BinarizationType.OtsuThreshold

                                    bConverted = ConvertToBlackAndWhite(BinarizationType.OtsuThreshold)

                                Case BinarizationType.SISThreshold

                                    bConverted = ConvertToBlackAndWhite(BinarizationType.SISThreshold)

                                Case BinarizationType.Grayscale_Averaging

                                    bConverted = ConvertToBlackAndWhite(BinarizationType.Grayscale_Averaging)

                            End Select

                        End If

                    End If

                    ' This is also reached when a threshold method returned False because the page
                    ' was under 8 bits. That page is then reduced here with Burkes.
                    ' ConvertToBlackAndWhite raises PageChanged itself, so the event fires once
                    ' either way.
                    If bConverted = False Then

                        If oBitDepthCommand Is Nothing Then oBitDepthCommand = New ModifyBitDepthCommand

                        oBitDepthCommand.BitDepth = value
                        oBitDepthCommand.DitherOption = eDither
                        oIMPage = oBitDepthCommand.Process(oIMPage)

                        If RaisePageChangedEvent = True Then

                            RaiseEvent PageChanged()

                        End If

                    End If

                End If

            Catch ex As Exception

                Throw

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Returns the DIB section of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property DIB() As IntPtr
        Get

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            Try

                Return oIMPage.DibSection

            Catch ex As Exception

                Throw

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Horizontal resolution of the given page
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public Property XDPI(ByVal iPageIndex As Integer) As Single
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count Then

                ' The current page is read from the working copy, which can differ from the
                ' collection until SaveChanges.
                If iPageIndex = oIMImages.CurrentImageIndex Then Return oIMPage.Resolution.X

                Return oIMImages(iPageIndex).Resolution.X

            End If

            Throw FormatException(New Exception(My.Resources.ExceptionInvalidPageIndex), System.Reflection.MethodBase.GetCurrentMethod())

        End Get
        Set(ByVal value As Single)

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count Then

                If iPageIndex = oIMImages.CurrentImageIndex Then

                    ' CInt rounds, so 199.6 becomes 200; resolution is stored in whole DPI.
                    oIMPage.Resolution = New Resolution(CInt(value), CInt(oIMPage.Resolution.Y), ResolutionUnits.DotsPerInch)

                    If RaisePageChangedEvent = True Then

                        RaiseEvent PageChanged()

                    End If

                Else

                    ' For any other page the collection entry is changed directly, so the change
                    ' persists without SaveChanges and raises no PageChanged.
                    oIMImages(iPageIndex).Resolution = New Resolution(CInt(value), CInt(oIMImages(iPageIndex).Resolution.Y), ResolutionUnits.DotsPerInch)

                End If

            Else

                Throw FormatException(New Exception(My.Resources.ExceptionInvalidPageIndex), System.Reflection.MethodBase.GetCurrentMethod())

            End If

        End Set
    End Property

    ''' <summary>
    ''' Horizontal resolution of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public Property XDPI() As Single
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            Return oIMPage.Resolution.X

        End Get
        Set(ByVal value As Single)

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            oIMPage.Resolution = New Resolution(CInt(value), CInt(oIMPage.Resolution.Y), ResolutionUnits.DotsPerInch)

            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

        End Set
    End Property

    ''' <summary>
    ''' Vertical resolution of the given page
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public Property YDPI(ByVal iPageIndex As Integer) As Single
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count Then

                If iPageIndex = oIMImages.CurrentImageIndex Then Return oIMPage.Resolution.Y

                Return oIMImages(iPageIndex).Resolution.Y

            End If

            Throw FormatException(New Exception(My.Resources.ExceptionInvalidPageIndex), System.Reflection.MethodBase.GetCurrentMethod())

        End Get
        Set(ByVal value As Single)

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count Then

                If iPageIndex = oIMImages.CurrentImageIndex Then

                    oIMPage.Resolution = New Resolution(CInt(oIMPage.Resolution.X), CInt(value), ResolutionUnits.DotsPerInch)

                    If RaisePageChangedEvent = True Then

                        RaiseEvent PageChanged()

                    End If

                Else

                    oIMImages(iPageIndex).Resolution = New Resolution(CInt(oIMImages(iPageIndex).Resolution.X), CInt(value), ResolutionUnits.DotsPerInch)

                End If

            Else

                Throw FormatException(New Exception(My.Resources.ExceptionInvalidPageIndex), System.Reflection.MethodBase.GetCurrentMethod())

            End If

        End Set
    End Property

    ''' <summary>
    ''' Vertical resolution of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public Property YDPI() As Single
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            Return oIMPage.Resolution.Y

        End Get
        Set(ByVal value As Single)

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            oIMPage.Resolution = New Resolution(CInt(oIMPage.Resolution.X), CInt(value), ResolutionUnits.DotsPerInch)

            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

        End Set
    End Property

    ''' <summary>
    ''' Width of the given page
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public ReadOnly Property Width(ByVal iPageIndex As Integer) As Integer
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count Then

                ' The current page's size comes from the working copy, so crops and scaling show
                ' before SaveChanges.
                If iPageIndex = oIMImages.CurrentImageIndex Then Return oIMPage.Width

                Return oIMImages(iPageIndex).Width

            End If

            Throw FormatException(New Exception(My.Resources.ExceptionInvalidPageIndex), System.Reflection.MethodBase.GetCurrentMethod())

        End Get
    End Property

    ''' <summary>
    ''' Width of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Width() As Integer
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            Return oIMPage.Width

        End Get
    End Property

    ''' <summary>
    ''' Height of the given page
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public ReadOnly Property Height(ByVal iPageIndex As Integer) As Integer
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count Then

                If iPageIndex = oIMImages.CurrentImageIndex Then Return oIMPage.Height

                Return oIMImages(iPageIndex).Height

            End If

            Throw FormatException(New Exception(My.Resources.ExceptionInvalidPageIndex), System.Reflection.MethodBase.GetCurrentMethod())

        End Get
    End Property

    ''' <summary>
    ''' Height of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Height() As Integer
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            Return oIMPage.Height

        End Get
    End Property

    ''' <summary>
    ''' The page at the given index in the collection
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public Property Page(ByVal iPageIndex As Integer) As Object
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            ' This returns the collection entry, not the working copy.
            Return oIMImages(iPageIndex)

        End Get
        Set(ByVal value As Object)

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            ' Replacing the current page's entry does not reload the working copy.
            oIMImages(iPageIndex) = CType(value, ImImage)

        End Set
    End Property

    ''' <summary>
    ''' The working copy of the current page
    ''' </summary>
    ''' <remarks></remarks>
    <ComVisible(False)> Public ReadOnly Property ActivePage() As Object
        Get

            If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

            Return oIMPage

        End Get
    End Property

    ''' <summary>
    ''' The underlying image collection
    ''' </summary>
    ''' <remarks></remarks>
    <ComVisible(False)> Public Property Collection() As Object
        Get

            If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

            Return oIMImages

        End Get
        Set(ByVal value As Object)

            If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

            oIMImages = CType(value, DRARITEC.ImageMan.ImageCollection)

            ' The working copy is reloaded from the new collection's current page.
            LoadPage()

        End Set
    End Property

#End Region


#Region "Methods"

    ''' <summary>
    ''' ChangeKey changes the key of the page at the given index
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <param name="sNewKey"></param>
    ''' <remarks></remarks>
    Public Function ChangeKey(ByVal iPageIndex As Integer, ByVal sNewKey As String) As Boolean

        If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

        Try

            ' Keys stay unique and non-blank. A key already used by any page, compared
            ' case-insensitively, is refused and False is returned.
            If Exists(iPageIndex) AndAlso Not String.IsNullOrWhiteSpace(sNewKey) AndAlso Not Exists(sNewKey) Then

                oIMImages(iPageIndex).Tag = sNewKey

                ' The working copy carries its own tag, so it is updated too. Otherwise PageKey
                ' would still report the old key.
                If iPageIndex = PageIndex Then oIMPage.Tag = sNewKey

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' ChangeKey changes the key of the page with the given key
    ''' </summary>
    ''' <param name="sPageKey"></param>
    ''' <param name="sNewKey"></param>
    ''' <remarks></remarks>
    Public Function ChangeKey(ByVal sPageKey As String, ByVal sNewKey As String) As Boolean

        Try

            ' An unknown key gives -1, which Exists rejects, so the result is False.
            Dim iIndex As Integer = GetIndexFromKey(sPageKey)

            Return ChangeKey(iIndex, sNewKey)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' ChangeKey changes the key of the current page
    ''' </summary>
    ''' <param name="sNewKey"></param>
    ''' <remarks></remarks>
    Public Function ChangeKey(ByVal sNewKey As String) As Boolean

        If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

        Try

            Return ChangeKey(PageIndex, sNewKey)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' CalculateBlackAndWhiteThreshold returns an optimal threshold for black and white conversion using the supplied binarization method
    ''' (DefaultBinarizationMethod) set by the user in the registry or config file
    ''' And optionally the area of the image to analyze
    ''' </summary>
    ''' <param name="iLeft"></param>
    ''' <param name="iTop"></param>
    ''' <param name="iWidth"></param>
    ''' <param name="iHeight"></param>
    ''' <remarks></remarks>
    Public Function CalculateBlackAndWhiteThreshold(ByVal iLeft As Integer, _
                                                    ByVal iTop As Integer, _
                                                    ByVal iWidth As Integer, _
                                                    ByVal iHeight As Integer) As Integer

        Return CalculateBlackAndWhiteThreshold(DefaultBinarizationMethod, iLeft, iTop, iWidth, iHeight)

    End Function

    ''' <summary>
    ''' CalculateBlackAndWhiteThreshold returns an optimal threshold for black and white conversion using the supplied binarization filter type
    ''' And optionally the area of the image to analyze
    ''' </summary>
    ''' <param name="eFilterType"></param>
    ''' <param name="iLeft"></param>
    ''' <param name="iTop"></param>
    ''' <param name="iWidth"></param>
    ''' <param name="iHeight"></param>
    ''' <remarks></remarks>
    Public Function CalculateBlackAndWhiteThreshold(ByVal eFilterType As BinarizationType, _
                                                    ByVal iLeft As Integer, _
                                                    ByVal iTop As Integer, _
                                                    ByVal iWidth As Integer, _
                                                    ByVal iHeight As Integer) As Integer

        'Check that an image is loaded
        'Make sure we have an image loaded
        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Dim bmpImageFilter As Bitmap = Nothing


        Dim iThreshold As Integer


        Try

            ' Pages under 8 bits return 0 without any analysis.
            If oIMPage.BitDepth >= 8 Then

                'Get a bit map from the image
                bmpImageFilter = GetBitmap(oIMPage)

                'Define an analysis rectangle
                Dim rectAnalysis As New Rectangle(iLeft, iTop, iWidth, iHeight)

                ' Only IterativeThreshold, OtsuThreshold and SISThreshold produce a threshold. The
                ' dithering types and BradleyLocalThreshold throw. The rectangle is in page
                ' pixels.
                Select Case eFilterType

                    Case BinarizationType.IterativeThreshold

                        Dim oIterationFilter As New IterativeThreshold()
                        iThreshold = oIterationFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case BinarizationType.OtsuThreshold

                        Dim oOtsuFilter As New OtsuThreshold()
                        iThreshold = oOtsuFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case BinarizationType.SISThreshold

                        Dim oSISFilter As New SISThreshold()
                        iThreshold = oSISFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case Else

                        Throw New Exception(My.Resources.ExceptionUnsupportedFilterType)

                End Select

            End If

            Return iThreshold

        Catch ex As Exception

            Throw

        Finally

            If Not bmpImageFilter Is Nothing Then

                bmpImageFilter.Dispose()

            End If

        End Try

    End Function

    ''' <summary>
    ''' CalculateBlackAndWhiteThreshold returns an optimal threshold for the whole page using the binarization method selected by the
    ''' user in the registry or config file
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CalculateBlackAndWhiteThreshold() As Integer

        Return CalculateBlackAndWhiteThreshold(DefaultBinarizationMethod)

    End Function

    ''' <summary>
    ''' CalculateBlackAndWhiteThreshold returns an optimal threshold for the whole page using the supplied binarization filter type
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CalculateBlackAndWhiteThreshold(ByVal eFilterType As BinarizationType) As Integer

        'Make sure we have an image loaded
        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Dim bmpImageFilter As Bitmap = Nothing

        Dim iThreshold As Integer

        Try

            ' Pages under 8 bits return 0 here too.
            If oIMPage.BitDepth >= 8 Then

                'Get a bit map from the image
                bmpImageFilter = GetBitmap(oIMPage)

                'Analyze the whole page
                Dim rectAnalysis As New Rectangle(0, 0, oIMPage.Width, oIMPage.Height)

                Select Case eFilterType

                    Case BinarizationType.IterativeThreshold

                        Dim oIterationFilter As New IterativeThreshold()
                        iThreshold = oIterationFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case BinarizationType.OtsuThreshold

                        Dim oOtsuFilter As New OtsuThreshold()
                        iThreshold = oOtsuFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case BinarizationType.SISThreshold

                        Dim oSISFilter As New SISThreshold()
                        iThreshold = oSISFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case Else

                        Throw New Exception(My.Resources.ExceptionUnsupportedFilterType)

                End Select

            End If

            Return iThreshold

        Catch ex As Exception

            Throw

        Finally

            If Not bmpImageFilter Is Nothing Then

                bmpImageFilter.Dispose()

            End If

        End Try

    End Function

    ''' <summary>
    ''' ConvertToBlackAndWhite converts an image to black and white using the binarization filter selected by the
    ''' user in the registry or config file, analyzing the given area of the image
    ''' </summary>
    ''' <param name="iLeft"></param>
    ''' <param name="iTop"></param>
    ''' <param name="iWidth"></param>
    ''' <param name="iHeight"></param>
    ''' <remarks></remarks>
    Public Function ConvertToBlackAndWhite(ByVal iLeft As Integer, _
                                           ByVal iTop As Integer, _
                                           ByVal iWidth As Integer, _
                                           ByVal iHeight As Integer) As Boolean

        Return ConvertToBlackAndWhite(DefaultBinarizationMethod, iLeft, iTop, iWidth, iHeight)

    End Function

    ''' <summary>
    ''' ConvertToBlackAndWhite converts an image to black and white using the supplied binarization filter type
    ''' And optionally the area of the image to analyze
    ''' </summary>
    ''' <param name="eFilterType"></param>
    ''' <param name="iLeft"></param>
    ''' <param name="iTop"></param>
    ''' <param name="iWidth"></param>
    ''' <param name="iHeight"></param>
    ''' <remarks></remarks>
    Public Function ConvertToBlackAndWhite(ByVal eFilterType As BinarizationType, _
                                           ByVal iLeft As Integer, _
                                           ByVal iTop As Integer, _
                                           ByVal iWidth As Integer, _
                                           ByVal iHeight As Integer) As Boolean

        'Check that an image is loaded
        'Make sure we have an image loaded
        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Dim bRetval As Boolean

        Dim iThreshold As Integer

        Dim bmpImageFilter As Bitmap = Nothing
        Dim bmpFilterResults As Bitmap = Nothing

        Dim rectCrop As System.Drawing.Rectangle

        Try

            If oIMPage.BitDepth >= 8 Then

                'Get a bit map from the image and crop it so the filter does not translate any black border to 50% gray
                bmpImageFilter = GetBitmap(oIMPage)

                'Get the crop area
                rectCrop = New Rectangle(0, 0, bmpImageFilter.Width - 1, bmpImageFilter.Height - 1)

                'Define an analysis rectangle
                Dim rectAnalysis As New Rectangle(iLeft, iTop, iWidth, iHeight)

                Select Case eFilterType

                    Case BinarizationType.IterativeThreshold

                        Dim oIterationFilter As New IterativeThreshold()
                        iThreshold = oIterationFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case BinarizationType.OtsuThreshold

                        Dim oOtsuFilter As New OtsuThreshold()
                        iThreshold = oOtsuFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case BinarizationType.SISThreshold

                        Dim oSISFilter As New SISThreshold()
                        iThreshold = oSISFilter.CalculateThreshold(bmpImageFilter, rectAnalysis)

                    Case Else

                        Throw New Exception(My.Resources.ExceptionUnsupportedFilterType)

                End Select

                ' The threshold comes from rectAnalysis only but is applied to the whole bitmap.
                ' rectCrop then cuts a 1 bpp copy one pixel narrower and shorter, so 2550 x 3300
                ' becomes 2549 x 3299, losing the right column and bottom row.
                Dim oThresholdFilter As New Threshold()
                oThresholdFilter.ThresholdValue = iThreshold
                oThresholdFilter.ApplyInPlace(bmpImageFilter)

                'Crop out the border
                bmpFilterResults = bmpImageFilter.Clone(rectCrop, PixelFormat.Format1bppIndexed)

                oIMPage = New ImImage(bmpFilterResults) With {.Tag = oIMPage.Tag}

                If RaisePageChangedEvent = True Then

                    RaiseEvent PageChanged()

                End If

                bRetval = True

            End If

            Return bRetval

        Catch ex As Exception

            Throw

        Finally

            If bmpImageFilter IsNot Nothing Then bmpImageFilter.Dispose()
            If bmpFilterResults IsNot Nothing Then bmpFilterResults.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' ConvertToBlackAndWhite convert an image to black and white using the supplied binarization filter selected by the
    ''' user in the registry or config file
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ConvertToBlackAndWhite() As Boolean

        Return ConvertToBlackAndWhite(DefaultBinarizationMethod)

    End Function

    ''' <summary>
    ''' ConvertToBlackAndWhite converts an image using supplied binarization filter type
    ''' </summary>
    ''' <param name="eFilterType"></param>
    ''' <remarks></remarks>
    Public Function ConvertToBlackAndWhite(ByVal eFilterType As BinarizationType) As Boolean

        'Make sure we have an image loaded
        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Dim bRetval As Boolean

        Dim bmpImageFilter As Bitmap = Nothing
        Dim eBWImage As IFilter
        Dim bmpFilterResults As Bitmap = Nothing
        Dim rectCrop As System.Drawing.Rectangle

        Try

            ' Pages under 8 bits are left as they are and False is returned. BitDepth's setter
            ' uses that result to fall back to ModifyBitDepthCommand.
            If oIMPage.BitDepth >= 8 Then

                'Get a bitmap from the image and crop it so the filter does not translate any black border to 50% gray
                bmpImageFilter = GetBitmap(oIMPage)

                'Get the crop area
                rectCrop = New Rectangle(0, 0, bmpImageFilter.Width - 1, bmpImageFilter.Height - 1)

                'Select the image binarization algorithm
                Select Case eFilterType

                    Case BinarizationType.BayerDithering

                        eBWImage = New BayerDithering

                    Case BinarizationType.BradleyLocalThreshold

                        eBWImage = New BradleyLocalThresholding

                    Case BinarizationType.BurkesDithering

                        eBWImage = New BurkesDithering

                    Case BinarizationType.FloydSteinburgDithering

                        eBWImage = New FloydSteinbergDithering

                    Case BinarizationType.IterativeThreshold

                        eBWImage = New IterativeThreshold

                    Case BinarizationType.OtsuThreshold

                        eBWImage = New OtsuThreshold

                    Case BinarizationType.SISThreshold

                        eBWImage = New SISThreshold

                    Case BinarizationType.Grayscale_Averaging

                        eBWImage = Nothing

                    ' Any type not listed throws before the page is touched.
                    Case Else

                        Throw New Exception(My.Resources.ExceptionUnsupportedFilterType)

                End Select

                ' Apply gives a new bitmap. The source is disposed at once and its variable reused
                ' for the cropped result, so the Finally block disposes both the filter output and
                ' the crop.
                bmpFilterResults = If(eBWImage Is Nothing, ConvertRGBToBlackAndWhite(bmpImageFilter), eBWImage.Apply(bmpImageFilter))
                bmpImageFilter.Dispose()

                'Crop out the border
                bmpImageFilter = bmpFilterResults.Clone(rectCrop, PixelFormat.Format1bppIndexed)

                'Update the imImage object
                oIMPage = New ImImage(bmpImageFilter) With {.Tag = oIMPage.Tag}

                'Raise the PageChanged Event
                If RaisePageChangedEvent = True Then

                    RaiseEvent PageChanged()

                End If

                bRetval = True

            End If

            Return bRetval

        Catch ex As Exception

            Throw

        Finally

            If bmpImageFilter IsNot Nothing Then bmpImageFilter.Dispose()
            If bmpFilterResults IsNot Nothing Then bmpFilterResults.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Rotate the current page by the given angle, filling with the given background color
    ''' </summary>
    ''' <param name="dAngle"></param>
    ''' <param name="oBackgroundColor"></param>
    ''' <remarks></remarks>
    Public Sub Rotate(ByVal dAngle As Double, ByVal oBackgroundColor As System.Drawing.Color)

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            ' A Static local lives as long as this instance and keeps its value between calls.
            ' Every property the command uses is set again on each call.
            Static oRotateCommand As New RotateCommand

            'Use the positive equivalent of a negative angle
            If dAngle < 0 Then dAngle = 360 + dAngle

            ' Negative angles get one full turn added, so -90 becomes 270. Only one turn is added,
            ' so an angle below -360 stays negative.
            oRotateCommand.Angle = dAngle
            oRotateCommand.BackgroundColor = oBackgroundColor
            oIMPage = oRotateCommand.Process(oIMPage)

            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Rotate the current page by the given angle, filling with white
    ''' </summary>
    ''' <param name="dAngle"></param>
    ''' <remarks></remarks>
    Public Sub Rotate(ByVal dAngle As Double)

        Try

            Rotate(dAngle, System.Drawing.Color.White)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Invert the colors of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Invert()

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Static oInvertCommand As New InvertColorsCommand

            oIMPage = oInvertCommand.Process(oIMPage)

            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Remove speckles up to the given size from the current page
    ''' </summary>
    ''' <param name="iMaximumSpeckleSize"></param>
    ''' <remarks></remarks>
    Public Sub Despeckle(ByVal iMaximumSpeckleSize As Integer)

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Static oDespeckleCommand As New DespeckleCommand

            oDespeckleCommand.MaximumSpeckSize = iMaximumSpeckleSize
            oIMPage = oDespeckleCommand.Process(oIMPage)

            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Remove speckles up to 3 pixels from the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Despeckle()

        Try

            Despeckle(3)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Crop the current page
    ''' </summary>
    ''' <param name="iTop"></param>
    ''' <param name="iLeft"></param>
    ''' <param name="iHeight"></param>
    ''' <param name="iWidth"></param>
    ''' <remarks></remarks>
    Public Function Crop(ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iHeight As Integer, ByVal iWidth As Integer) As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            ' The argument order is top, left, height, width, not Rectangle's x, y, width, height.
            oIMPage = Crop(oIMPage, iTop, iLeft, iHeight, iWidth)

            ' PageChanged is raised before the result is checked.
            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

            Return Not oIMPage Is Nothing

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Deskew the current page, filling with the given background color
    ''' </summary>
    ''' <param name="oBackgroundColor"></param>
    ''' <remarks></remarks>
    Public Sub Deskew(ByVal oBackgroundColor As System.Drawing.Color)

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Static oDeskewCommand As New DeskewCommand

            oDeskewCommand.BackgroundColor = oBackgroundColor
            oIMPage = oDeskewCommand.Process(oIMPage)

            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Deskew the current page, filling with white
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Deskew()

        Try

            Deskew(System.Drawing.Color.White)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Clean the borders of the current page
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CleanBorders()

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Static oCleanBorderCommand As New CleanBorderCommand

            oIMPage = oCleanBorderCommand.Process(oIMPage)

            ' PageChanged is raised only when the command reports that it cleaned something.
            If RaisePageChangedEvent = True AndAlso oCleanBorderCommand.Cleaned Then

                RaiseEvent PageChanged()

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Resize the current page to the given size
    ''' </summary>
    ''' <param name="iNewWidth"></param>
    ''' <param name="iNewHeight"></param>
    ''' <remarks></remarks>
    Public Sub Resize(ByVal iNewWidth As Integer, ByVal iNewHeight As Integer)

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            If oScaleCommand Is Nothing Then oScaleCommand = New ScaleCommand

            oScaleCommand.Height = iNewHeight
            oScaleCommand.Width = iNewWidth
            ' oScaleCommand is shared with Scale and AutoScale, so BestFit and ScaleOption are set
            ' on every call.
            oScaleCommand.BestFit = False
            oScaleCommand.ScaleOption = ScaleOptions.Smooth
            oIMPage = oScaleCommand.Process(oIMPage)

            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Make the current page a 100x100 thumbnail
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ThumbNail() As Boolean

        Return Me.ThumbNail(New System.Drawing.Size(100, 100))

    End Function

    ''' <summary>
    ''' Make the current page a thumbnail of the given size
    ''' </summary>
    ''' <param name="iWidth"></param>
    ''' <param name="iHeight"></param>
    ''' <remarks></remarks>
    Public Function ThumbNail(ByVal iWidth As Integer, ByVal iHeight As Integer) As Boolean

        Return Me.ThumbNail(New System.Drawing.Size(iWidth, iHeight))

    End Function

    ''' <summary>
    ''' Make the current page a thumbnail of the given maximum size
    ''' </summary>
    ''' <param name="eMaxSize"></param>
    ''' <remarks></remarks>
    Public Function ThumbNail(ByVal eMaxSize As System.Drawing.Size) As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Static oThumbNailCommand As New ThumbNailCommand

            oThumbNailCommand.Size = eMaxSize
            ' The working page itself becomes the thumbnail, and reaches the collection only
            ' through SaveChanges. No PageChanged is raised.
            oIMPage = oThumbNailCommand.Process(oIMPage)

            Return True

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Scale the current page to the given resolution
    ''' </summary>
    ''' <param name="iTargetResolution"></param>
    ''' <remarks></remarks>
    Public Function Scale(ByVal iTargetResolution As Integer) As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            If oScaleCommand Is Nothing Then oScaleCommand = New ScaleCommand

            ' The new size keeps the physical size: 2550 x 3300 at 300 DPI scaled to 200 gives
            ' 1700 x 2200. VB "/" divides in floating point before CInt rounds.
            Dim iNewHeight As Integer = CInt(oIMPage.Height * (iTargetResolution / oIMPage.Resolution.Y))
            Dim iNewWidth As Integer = CInt(oIMPage.Width * (iTargetResolution / oIMPage.Resolution.X))

            oScaleCommand.Width = iNewWidth
            oScaleCommand.Height = iNewHeight
            oScaleCommand.BestFit = False
            oScaleCommand.ScaleOption = ScaleOptions.Smooth
            oIMPage = oScaleCommand.Process(oIMPage)
            ' Both resolutions are set to the target after scaling. Scale raises no PageChanged.
            oIMPage.Resolution = New Resolution(iTargetResolution, iTargetResolution, ResolutionUnits.DotsPerInch)

            Return True

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Scale the current page so that its horizontal and vertical resolutions are equal
    ''' </summary>
    ''' <remarks></remarks>
    Public Function AutoScale() As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Dim bRetval As Boolean
        Dim sResolution, sNewSize As Single

        Try

            If oScaleCommand Is Nothing Then oScaleCommand = New ScaleCommand

            ' The lower-resolution axis is stretched to match the higher one. With X 200, Y 100
            ' and height 1100, the new height is 2200 and both resolutions become 200. Equal
            ' resolutions return True with no change.
            If oIMPage.Resolution.X > oIMPage.Resolution.Y Then

                sResolution = oIMPage.Resolution.X
                sNewSize = oIMPage.Height * (sResolution / oIMPage.Resolution.Y)

                oScaleCommand.Width = oIMPage.Width
                oScaleCommand.Height = CInt(sNewSize)
                oScaleCommand.BestFit = False
                oScaleCommand.ScaleOption = ScaleOptions.Smooth
                oIMPage = oScaleCommand.Process(oIMPage)
                oIMPage.Resolution = New Resolution(CInt(sResolution), CInt(sResolution), ResolutionUnits.DotsPerInch)

                ' True only if the scaler produced exactly the requested height.
                bRetval = oIMPage.Height = CInt(sNewSize)

                If RaisePageChangedEvent = True Then

                    RaiseEvent PageChanged()

                End If

            ElseIf oIMPage.Resolution.Y > oIMPage.Resolution.X Then

                sResolution = oIMPage.Resolution.Y
                sNewSize = oIMPage.Width * (sResolution / oIMPage.Resolution.X)

                ' BestFit and ScaleOption are not set in this branch, so whatever the shared
                ' oScaleCommand last held applies.
                oScaleCommand.Width = CInt(sNewSize)
                oScaleCommand.Height = oIMPage.Height
                oIMPage = oScaleCommand.Process(oIMPage)
                oIMPage.Resolution = New Resolution(CInt(sResolution), CInt(sResolution), ResolutionUnits.DotsPerInch)

                ' True only if the scaler produced exactly the requested width.
                bRetval = oIMPage.Width = CInt(sNewSize)

                If RaisePageChangedEvent = True Then

                    RaiseEvent PageChanged()

                End If

            Else

                bRetval = True

            End If

        Catch ex As Exception

            Throw

        End Try

        Return bRetval

    End Function

    ''' <summary>
    ''' Load a range of pages of an image file and display the start page
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <param name="iStartPage"></param>
    ''' <param name="iEndPage"></param>
    ''' <remarks></remarks>
    Public Function Load(ByVal sImageFile As String, ByVal iStartPage As Integer, ByVal iEndPage As Integer) As Boolean

        ' The first page of the range is the one shown.
        Return Load(sImageFile, iStartPage, iStartPage, iEndPage)

    End Function

    ''' <summary>
    ''' Load a range of pages of an image file and display the given page
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <param name="iPageIndex"></param>
    ''' <param name="iStartPage"></param>
    ''' <param name="iEndPage"></param>
    ''' <remarks></remarks>
    Public Function Load(ByVal sImageFile As String, ByVal iPageIndex As Integer, ByVal iStartPage As Integer, ByVal iEndPage As Integer) As Boolean

        If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Clear()

            If FileIO.FileSystem.FileExists(sImageFile) AndAlso LoadImage(oIMImages, sImageFile, iStartPage, iEndPage) Then

                _FileName = sImageFile

                'The page index is relative to the first loaded page
                iPageIndex = iPageIndex - iStartPage

                ' iPageIndex is now relative to the first loaded page: loading pages 5 to 9 and
                ' asking for page 7 shows collection index 2. An index outside the loaded range
                ' leaves the collection's own current page.
                If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count AndAlso oIMImages.CurrentImageIndex <> iPageIndex Then oIMImages.CurrentImageIndex = iPageIndex

                LoadPage()

            End If

            Return oIMImages.Count > 0

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Load an image file and display the given page. If the file is already loaded, only the page changes.
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public Function Load(ByVal sImageFile As String, ByVal iPageIndex As Integer) As Boolean

        If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            ' The name is compared case-insensitively. When it matches and pages are loaded, the
            ' file is not read again and only the page changes. LoadPage still discards working
            ' edits, and changes made to the file on disk since loading are not picked up.
            If StrComp(FileName, sImageFile, CompareMethod.Text) = 0 AndAlso oIMImages.Count > 0 Then

                If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count AndAlso oIMImages.CurrentImageIndex <> iPageIndex Then oIMImages.CurrentImageIndex = iPageIndex

                LoadPage()

            Else

                ' Clear runs before the file is checked, so a missing file leaves the engine empty
                ' and Load returns False.
                Clear()

                If FileIO.FileSystem.FileExists(sImageFile) AndAlso LoadImage(oIMImages, sImageFile) Then

                    _FileName = sImageFile

                    If iPageIndex >= 0 AndAlso iPageIndex < oIMImages.Count AndAlso oIMImages.CurrentImageIndex <> iPageIndex Then oIMImages.CurrentImageIndex = iPageIndex

                    LoadPage()

                End If

            End If

            Return oIMImages.Count > 0

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Load an image file and display the first page
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <remarks></remarks>
    Public Function Load(ByVal sImageFile As String) As Boolean

        Return Load(sImageFile, 0)

    End Function

    ''' <summary>
    ''' Load several image files into the collection
    ''' </summary>
    ''' <param name="sImageFileArr"></param>
    ''' <remarks></remarks>
    Public Function Load(ByVal sImageFileArr() As String) As Boolean

        If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

        Dim oImages As DRARITEC.ImageMan.ImageCollection
        Dim oImage As ImImage

        Try

            Clear()

            _FileName = String.Empty

            oImages = New DRARITEC.ImageMan.ImageCollection

            For Each sImageFile As String In sImageFileArr

                ' Missing files, and files that yield no pages, are skipped without error.
                ' LoadImage empties oImages on each call, but AppendPage stored clones, so pages
                ' already appended survive.
                If FileIO.FileSystem.FileExists(sImageFile) AndAlso LoadImage(oImages, sImageFile) Then

                    For Each oImage In oImages

                        ' This stops at the first page that cannot be added, keeping the pages
                        ' appended so far.
                        If AppendPage(oImage) = False Then Return False

                    Next

                End If

            Next

            ' _FileType ends as the type of the last file read.
            LoadPage()

            Return oIMImages.Count > 0

        Catch ex As Exception

            Throw

        Finally

            If oImages IsNot Nothing Then

                Clear(oImages)
                oImages.Dispose()

            End If

        End Try

    End Function

    ''' <summary>
    ''' Append an image file to the collection
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <remarks></remarks>
    Public Function Append(ByVal sImageFile As String) As Boolean

        Try

            Return Me.Append(New String() {sImageFile})

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Append several image files to the collection
    ''' </summary>
    ''' <param name="sImageFileArr"></param>
    ''' <remarks></remarks>
    Public Function Append(ByVal sImageFileArr() As String) As Boolean

        If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

        Dim oImages As DRARITEC.ImageMan.ImageCollection
        Dim oImage As ImImage

        Try

            oImages = New DRARITEC.ImageMan.ImageCollection

            For Each sImageFile As String In sImageFileArr

                If FileIO.FileSystem.FileExists(sImageFile) AndAlso LoadImage(oImages, sImageFile) Then

                    For Each oImage In oImages

                        If AppendPage(oImage) = False Then Return False

                    Next

                End If

            Next

            ' The current page is reloaded, so unsaved edits to the working copy are discarded;
            ' call SaveChanges first to keep them.
            LoadPage()

            Return oIMImages.Count > 0

        Catch ex As Exception

            Throw

        Finally

            If oImages IsNot Nothing Then

                Clear(oImages)
                oImages.Dispose()

            End If

        End Try

    End Function

    ''' <summary>
    ''' Store the working copy of the current page back into the collection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveChanges()

        Try

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            ' Commands only ever change oIMPage, so edits reach the collection only here. A clone
            ' is stored, so later edits to the working copy stay out of the collection until
            ' SaveChanges is called again.
            oIMImages.CurrentImage = oIMPage.Clone()

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Discard the changes to the current page and load it again from the collection
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ReloadPage() As Boolean

        Try

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            Return LoadPage()

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Authenticate the engine with a serial number and authentication code
    ''' </summary>
    ''' <param name="sSerialNumber"></param>
    ''' <param name="sAuthenticationCode"></param>
    ''' <remarks></remarks>
    Public Function Authenticate(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String) As Boolean

        Try

            ' State is reset first, so a failed or throwing attempt leaves the engine
            ' unauthenticated and every gated member throwing.
            _Authenticated = False
            _AuthenticatedStatus = String.Empty

            ' The serial number must be exactly 8 characters and the code exactly 32. Anything
            ' else never reaches the manager.
            If Not String.IsNullOrEmpty(sSerialNumber) AndAlso Not String.IsNullOrEmpty(sAuthenticationCode) AndAlso sSerialNumber.Length = 8 AndAlso sAuthenticationCode.Length = 32 Then

                Dim oManager As New Zalbevio.Security.Manager

                _Authenticated = oManager.Authenticate("PRODUCT_CODE_PLACEHOLDER", sSerialNumber, sAuthenticationCode)
                _AuthenticatedStatus = oManager.Status

            Else

                ' Status is set before throwing, so AuthenticatedStatus explains the failure after
                ' the exception. The serial number is checked first.
                _AuthenticatedStatus = My.Resources.ExceptionInvalidCredentials

                If String.IsNullOrEmpty(sSerialNumber) OrElse sSerialNumber.Length <> 8 Then Throw New ArgumentException(My.Resources.ExceptionInvalidCredentials, "Serial Number")

                If String.IsNullOrEmpty(sAuthenticationCode) OrElse sAuthenticationCode.Length <> 32 Then Throw New ArgumentException(My.Resources.ExceptionInvalidCredentials, "Authentication Code")

            End If

            Return _Authenticated

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Clear all pages
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()

        Try

            Clear(oIMImages)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Clear the given collection, creating it if needed
    ''' </summary>
    ''' <param name="oImages"></param>
    ''' <remarks></remarks>
    Private Sub Clear(ByRef oImages As DRARITEC.ImageMan.ImageCollection)

        Try

            ' The first call, made from the constructor, creates the collection with these
            ' settings. Collections created elsewhere, such as those in Load and Append, are only
            ' emptied here, not configured.
            If oImages Is Nothing Then

                oImages = New DRARITEC.ImageMan.ImageCollection
                oImages.ClearOnLoad = True
                oImages.AutoDispose = True
                oImages.LoadAttributes = True
                oImages.AsyncLoading = False

                Return

            End If

            ' The loop runs backwards so RemoveAt does not shift the pages still to be visited.
            ' Each page is disposed before it is removed.
            For iImage As Integer = oImages.Count - 1 To 0 Step -1

                oImages(iImage).Dispose()
                oImages.RemoveAt(iImage)

            Next

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Save all pages to a file, optionally appending to an existing file
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <param name="eSaveFormat"></param>
    ''' <param name="bAppend"></param>
    ''' <remarks></remarks>
    Public Function Save(ByVal sImageFile As String, ByVal eSaveFormat As ImageFileType, ByVal bAppend As Boolean) As Boolean

        Dim sTempFile As String = String.Empty

        Try

            ' This saves oIMImages, so working-copy edits not yet stored by SaveChanges are not
            ' written.
            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            ' Pages are written to a temp file first, and the target is replaced only after
            ' SaveImage succeeds. A failed save therefore leaves any existing file as it was.
            sTempFile = Path.GetTempFileName()

            ' For append, the temp file starts as a copy of the existing file.
            If bAppend AndAlso File.Exists(sImageFile) Then FileIO.FileSystem.CopyFile(sImageFile, sTempFile, True)

            If SaveImage(oIMImages, sTempFile, eSaveFormat) Then

                ' Between the delete and the copy the target file does not exist.
                If File.Exists(sImageFile) Then File.Delete(sImageFile)

                File.Copy(sTempFile, sImageFile)

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        Finally

            ' Errors while removing the temp file are ignored so they cannot replace the save's
            ' result or exception.
            Try

                If File.Exists(sTempFile) Then File.Delete(sTempFile)

            Catch ex As Exception

            End Try

        End Try

    End Function

    ''' <summary>
    ''' Save all pages to a file
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <param name="eSaveFormat"></param>
    ''' <remarks></remarks>
    Public Function Save(ByVal sImageFile As String, ByVal eSaveFormat As ImageFileType) As Boolean

        Try

            Return Save(sImageFile, eSaveFormat, False)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Save all pages to a stream
    ''' </summary>
    ''' <param name="oStream"></param>
    ''' <param name="eSaveFormat"></param>
    ''' <remarks></remarks>
    Public Function Save(ByVal oStream As Stream, ByVal eSaveFormat As ImageFileType) As Boolean

        If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

        Dim sTempFile As String = Path.GetTempFileName()

        Try

            If Not SaveImage(oIMImages, sTempFile, eSaveFormat) Then Return False

            Using oFile As FileStream = File.OpenRead(sTempFile)

                oFile.CopyTo(oStream)

            End Using

            Return True

        Finally

            File.Delete(sTempFile)

        End Try

    End Function

    ''' <summary>
    ''' Save all pages to a Group 4 TIFF file
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <remarks></remarks>
    Public Function Save(ByVal sImageFile As String) As Boolean

        Try

            Return Save(sImageFile, ImageFileType.TIFG4, False)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Save a single image to a file, optionally appending to an existing file
    ''' </summary>
    ''' <param name="oImage"></param>
    ''' <param name="sImageFile"></param>
    ''' <param name="eSaveFormat"></param>
    ''' <param name="bAppend"></param>
    ''' <remarks></remarks>
    Private Function SavePage(ByRef oImage As ImImage, ByVal sImageFile As String, ByVal eSaveFormat As ImageFileType, ByVal bAppend As Boolean) As Boolean

        Dim sTempFile As String = String.Empty

        Try

            sTempFile = Path.GetTempFileName()

            If bAppend AndAlso File.Exists(sImageFile) Then FileIO.FileSystem.CopyFile(sImageFile, sTempFile, True)

            Using oImages As New DRARITEC.ImageMan.ImageCollection

                ' The page still belongs to the caller, whether it is the working copy or a clip.
                ' AutoDispose is therefore off for this short-lived collection, which the Using
                ' block disposes.
                oImages.AutoDispose = False
                oImages.Add(oImage)

                If SaveImage(oImages, sTempFile, eSaveFormat) Then

                    If File.Exists(sImageFile) Then File.Delete(sImageFile)

                    ' This follows the same replace-after-success order as Save.
                    FileIO.FileSystem.CopyFile(sTempFile, sImageFile, True)

                    Return True

                End If

                Return False

            End Using

        Catch ex As Exception

            Throw

        Finally

            Try

                If File.Exists(sTempFile) Then File.Delete(sTempFile)

            Catch ex As Exception

            End Try

        End Try

    End Function

    ''' <summary>
    ''' Save the current page to a file, optionally appending to an existing file
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <param name="eSaveFormat"></param>
    ''' <param name="bAppend"></param>
    ''' <remarks></remarks>
    Private Function SavePage(ByVal sImageFile As String, ByVal eSaveFormat As ImageFileType, ByVal bAppend As Boolean) As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Return SavePage(oIMPage, sImageFile, eSaveFormat, bAppend)

    End Function

    ''' <summary>
    ''' Save the current page to a file
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <param name="eSaveFormat"></param>
    ''' <remarks></remarks>
    Public Function SavePage(ByVal sImageFile As String, ByVal eSaveFormat As ImageFileType) As Boolean

        Return SavePage(oIMPage, sImageFile, eSaveFormat, False)

    End Function

    ''' <summary>
    ''' Save the current page to a Group 4 TIFF file
    ''' </summary>
    ''' <param name="sImageFile"></param>
    ''' <remarks></remarks>
    Public Function SavePage(ByVal sImageFile As String) As Boolean

        Return SavePage(oIMPage, sImageFile, ImageFileType.TIFG4, False)

    End Function

    ''' <summary>
    ''' Remove the page at the given index from the collection
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public Function RemovePage(ByVal iPageIndex As Integer) As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            ' This is compared before RemoveAt, because removal shifts the indexes after it.
            Dim bCurrentPage As Boolean = oIMImages.CurrentImageIndex = iPageIndex

            oIMImages.RemoveAt(iPageIndex)

            ' The working copy is reloaded only when the current page went. Removing another page
            ' keeps the working copy and its edits. Removing the last page triggers no reload.
            If bCurrentPage AndAlso oIMImages.Count > 0 Then LoadPage()

            Return True

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Remove the page with the given key from the collection
    ''' </summary>
    ''' <param name="sKey"></param>
    ''' <remarks></remarks>
    Public Function RemovePage(ByVal sKey As String) As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Dim iIndex As Integer = GetIndexFromKey(sKey)

            If Exists(iIndex) Then Return RemovePage(iIndex)

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Remove the page at the given index and save the file (the file is deleted when no pages are left)
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public Function DeletePage(ByVal iPageIndex As Integer) As Boolean

        Try

            If RemovePage(iPageIndex) Then

                ' The file named by FileName is rewritten in its loaded FileType. Unsaved working
                ' edits are not included.
                If oIMImages.Count > 0 Then Return Save(FileName, FileType, False)

                ' With no pages left, the file itself is deleted from disk.
                File.Delete(FileName)

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Remove the page with the given key and save the file
    ''' </summary>
    ''' <param name="sKey"></param>
    ''' <remarks></remarks>
    Public Function DeletePage(ByVal sKey As String) As Boolean

        Try

            Dim iIndex As Integer = GetIndexFromKey(sKey)

            If iIndex >= 0 Then Return DeletePage(iIndex)

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Move to the next page
    ''' </summary>
    ''' <remarks></remarks>
    Public Function MoveNext() As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            ' At the last page this returns False without moving. A move goes through PageIndex,
            ' which reloads the working copy.
            If PageCount > PageIndex + 1 Then

                PageIndex = PageIndex + 1

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Move to the previous page
    ''' </summary>
    ''' <remarks></remarks>
    Public Function MovePrevious() As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            If PageIndex > 0 Then

                PageIndex = PageIndex - 1

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Move to the first page
    ''' </summary>
    ''' <remarks></remarks>
    Public Function MoveFirst() As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            If PageCount > 0 Then

                PageIndex = 0

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Move to the last page
    ''' </summary>
    ''' <remarks></remarks>
    Public Function MoveLast() As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            If PageCount > 0 Then

                PageIndex = PageCount - 1

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Combine all pages into one page, one below the other
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Combine() As Boolean

        ' All the parameterless Combine overloads cover the whole collection, from index 0 to
        ' Count - 1.
        Return Combine(0, oIMImages.Count - 1, False, False)

    End Function

    ''' <summary>
    ''' Combine all pages into one page
    ''' </summary>
    ''' <param name="bSideBySide"></param>
    ''' <remarks></remarks>
    Public Function Combine(ByVal bSideBySide As Boolean) As Boolean

        Return Combine(0, oIMImages.Count - 1, bSideBySide, False)

    End Function

    ''' <summary>
    ''' Combine all pages into one page, optionally with a divider
    ''' </summary>
    ''' <param name="bSideBySide"></param>
    ''' <param name="bDivider"></param>
    ''' <remarks></remarks>
    Public Function Combine(ByVal bSideBySide As Boolean, ByVal bDivider As Boolean) As Boolean

        Return Combine(0, oIMImages.Count - 1, bSideBySide, bDivider)

    End Function

    ''' <summary>
    ''' Combine a range of pages into one page, one below the other
    ''' </summary>
    ''' <param name="iStartPageIndex"></param>
    ''' <param name="iEndPageIndex"></param>
    ''' <remarks></remarks>
    Public Function Combine(ByVal iStartPageIndex As Integer, ByVal iEndPageIndex As Integer) As Boolean

        Return Combine(iStartPageIndex, iEndPageIndex, False, False)

    End Function

    ''' <summary>
    ''' Combine a range of pages into one page
    ''' </summary>
    ''' <param name="iStartPageIndex"></param>
    ''' <param name="iEndPageIndex"></param>
    ''' <param name="bSideBySide"></param>
    ''' <remarks></remarks>
    Public Function Combine(ByVal iStartPageIndex As Integer, ByVal iEndPageIndex As Integer, ByVal bSideBySide As Boolean) As Boolean

        Return Combine(iStartPageIndex, iEndPageIndex, bSideBySide, False)

    End Function

    ''' <summary>
    ''' Combine a range of pages into one page, side by side or one below the other, optionally with a black divider
    ''' </summary>
    ''' <param name="iStartPageIndex"></param>
    ''' <param name="iEndPageIndex"></param>
    ''' <param name="bSideBySide"></param>
    ''' <param name="bDivider"></param>
    ''' <remarks></remarks>
    Public Function Combine(ByVal iStartPageIndex As Integer, ByVal iEndPageIndex As Integer, ByVal bSideBySide As Boolean, ByVal bDivider As Boolean) As Boolean

        Dim iCombinedHeight, iCombinedWidth As Integer
        Dim iDivider As Integer
        Dim oCombined As ImImage
        Dim lstOffsets As List(Of Integer)

        Try

            ' At least two pages are needed, because iEndPageIndex must be greater than
            ' iStartPageIndex. A one-page or reversed range returns False and changes nothing.
            If iStartPageIndex >= 0 AndAlso iStartPageIndex < oIMImages.Count AndAlso iEndPageIndex > iStartPageIndex Then

                ' The divider is a hundredth of an inch at the working page's horizontal
                ' resolution, rounded by CInt. At 200 DPI it is 2 pixels, at 300 DPI 3 pixels, and
                ' at 150 DPI CInt(1.5) gives 2. Without bDivider the gap is 0.
                iDivider = If(bDivider, CInt(XDPI / 100), 0)

                lstOffsets = New List(Of Integer)

                If oMergeCommand Is Nothing Then oMergeCommand = New MergeCommand

                'Calculate the size of the combined page and the offset of each page
                For iPage As Integer = iStartPageIndex To iEndPageIndex

                    If bSideBySide Then

                        ' All offsets are collected before any merging, because the merge loop
                        ' removes pages as it goes. For example, side by side, widths 1700 and
                        ' 1800 with a 2-pixel divider give offsets 0 and 1702 and a width of 3502.
                        ' The height is that of the taller page. No divider follows the last page.
                        lstOffsets.Add(iCombinedWidth)
                        iCombinedHeight = If(oIMImages(iPage).Height > iCombinedHeight, oIMImages(iPage).Height, iCombinedHeight)
                        iCombinedWidth += oIMImages(iPage).Width + If(iPage < iEndPageIndex, iDivider, 0)

                    Else

                        ' This is the stacked layout: heights 2200 and 2300 with a 2-pixel divider
                        ' give offsets 0 and 2202, a height of 4502, and the width of the wider
                        ' page.
                        lstOffsets.Add(iCombinedHeight)
                        iCombinedWidth = If(oIMImages(iPage).Width > iCombinedWidth, oIMImages(iPage).Width, iCombinedWidth)
                        iCombinedHeight += oIMImages(iPage).Height + If(iPage < iEndPageIndex, iDivider, 0)

                    End If

                Next

                ' The combined page takes its pixel format, palette and resolution from the
                ' working page, not from the pages being merged. With a divider the background is
                ' black, so the gaps and any area beside a smaller page come out black. Without
                ' one they come out white.
                oCombined = New ImImage(iCombinedWidth, iCombinedHeight, oIMPage.PixelFormat, If(bDivider, System.Drawing.Color.Black, System.Drawing.Color.White), oIMPage.Palette) With {.Resolution = oIMPage.Resolution}

                'Merge each page into the combined page and remove it
                For iPage As Integer = iStartPageIndex To iEndPageIndex

                    ' This always reads the page at iStartPageIndex, because RemovePage at the end
                    ' of each pass shifts the next page of the range into that slot. lstOffsets is
                    ' still indexed by position within the range.
                    oMergeCommand.OverlayImage = oIMImages(iStartPageIndex)
                    oMergeCommand.MergeOperation = MergeOperations.Copy

                    If bSideBySide Then

                        oMergeCommand.xOffset = lstOffsets(iPage - iStartPageIndex)
                        oMergeCommand.yOffset = 0

                    Else

                        oMergeCommand.xOffset = 0
                        oMergeCommand.yOffset = lstOffsets(iPage - iStartPageIndex)

                    End If

                    oCombined = oMergeCommand.Process(oCombined)

                    ' RemovePage reloads the working copy whenever the current page is removed.
                    ' oCombined was created before this loop, so its format is fixed from the
                    ' working page as it was at the start.
                    RemovePage(iStartPageIndex)

                Next

                'Assign a guid as its key
                oCombined.Tag = Guid.NewGuid.ToString

                ' When the range ran to the end of the collection, iStartPageIndex now equals
                ' Count, so the page is appended instead of inserted.
                If iStartPageIndex < oIMImages.Count Then

                    oIMImages.Insert(iStartPageIndex, oCombined)

                Else

                    oIMImages.Add(oCombined)

                End If

                ' The working copy is cloned again from whichever page the collection now reports
                ' as current.
                Return ReloadPage()

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Copy the current page to the clipboard
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CopyToClipboard() As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            oIMPage.CopyToClipboard()

            Return True

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Paste an image from the clipboard, appending, inserting or replacing at the given page
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <param name="ePasteAction"></param>
    ''' <remarks></remarks>
    Public Function PasteFromClipboard(ByVal iPageIndex As Integer, ByVal ePasteAction As ImagePasteAction) As Boolean

        If Not _Authenticated Then Throw FormatException(New Exception(My.Resources.ExceptionEngineNotAuthenticated), System.Reflection.MethodBase.GetCurrentMethod())

        Dim bHasImage As Boolean
        Dim oDataObject As System.Windows.Forms.IDataObject
        Dim oImage As ImImage

        Try

            oDataObject = System.Windows.Forms.Clipboard.GetDataObject()

            ' Only DIB data on the clipboard counts. Anything else returns False and leaves the
            ' collection untouched.
            bHasImage = oDataObject.GetDataPresent(System.Windows.Forms.DataFormats.Dib)

            If bHasImage Then

                oImage = ImImage.PasteFromClipboard()

                'Assign a guid as its key
                oImage.Tag = Guid.NewGuid.ToString

                ' With an empty collection the image is always appended, whatever the action.
                If oIMImages.Count = 0 OrElse ePasteAction = ImagePasteAction.Append Then

                    oIMImages.Add(oImage)

                    If oIMImages.Count = 1 Then LoadPage()

                ElseIf ePasteAction = ImagePasteAction.Insert Then

                    oIMImages.Insert(iPageIndex, oImage)

                Else

                    ' Replace changes only the collection entry. If it is the current page, the
                    ' working copy keeps the old image until it is reloaded.
                    oIMImages(iPageIndex) = oImage

                End If

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Paste an image from the clipboard at the current page
    ''' </summary>
    ''' <param name="ePasteAction"></param>
    ''' <remarks></remarks>
    Public Function PasteFromClipboard(ByVal ePasteAction As ImagePasteAction) As Boolean

        Return PasteFromClipboard(PageIndex, ePasteAction)

    End Function

    ''' <summary>
    ''' Insert an image from the clipboard at the given page
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <remarks></remarks>
    Public Function PasteFromClipboard(ByVal iPageIndex As Integer) As Boolean

        Return PasteFromClipboard(iPageIndex, ImagePasteAction.Insert)

    End Function

    ''' <summary>
    ''' Append an image from the clipboard
    ''' </summary>
    ''' <remarks></remarks>
    Public Function PasteFromClipboard() As Boolean

        ' The index is ignored for Append.
        Return PasteFromClipboard(PageIndex, ImagePasteAction.Append)

    End Function

    ''' <summary>
    ''' Returns True if a page with the given key exists
    ''' </summary>
    ''' <param name="sKey"></param>
    ''' <remarks></remarks>
    Public Function Exists(ByVal sKey As String) As Boolean

        Try

            ' Unlike Exists by index, this throws through GetIndexFromKey when nothing is loaded.
            Return GetIndexFromKey(sKey) >= 0

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Returns True if a page with the given index exists
    ''' </summary>
    ''' <param name="iIndex"></param>
    ''' <remarks></remarks>
    Public Function Exists(ByVal iIndex As Integer) As Boolean

        Try

            ' This needs neither authentication nor loaded pages.
            If iIndex >= 0 AndAlso iIndex < oIMImages.Count Then Return True

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Save an area of the current page to a file
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ClipPage(ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iHeight As Integer, ByVal iWidth As Integer, ByVal sClipFile As String, ByVal eClipFormat As ImageFileType) As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            ' This crops a separate copy; the working page is left unchanged.
            Using oClip As ImImage = Crop(oIMPage, iTop, iLeft, iHeight, iWidth)

                Return Me.SavePage(oClip, sClipFile, eClipFormat, False)

            End Using

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Return an area of the current page as a bitmap
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ClipPageBitmap(ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iHeight As Integer, ByVal iWidth As Integer) As Bitmap

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Using oClip As ImImage = Crop(oIMPage, iTop, iLeft, iHeight, iWidth)

                Return oClip.GetBitmapImage()

            End Using

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Return an area of the current page as an image
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ClipPageImage(ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iHeight As Integer, ByVal iWidth As Integer) As System.Drawing.Image

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            Using oClip As ImImage = Crop(oIMPage, iTop, iLeft, iHeight, iWidth)

                Return oClip.GetBitmapImage()

            End Using

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Return an area of the current page as a DIB
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ClipPageDIB(ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iHeight As Integer, ByVal iWidth As Integer) As IntPtr

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            oIMClip = Crop(oIMPage, iTop, iLeft, iHeight, iWidth)

            Return oIMClip.DibSection

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' DropOut sets the palette entries dominated by the given color(s) to white
    ''' </summary>
    ''' <param name="eColor"></param>
    ''' <param name="iThreshold"></param>
    ''' <remarks></remarks>
    Public Function DropOut(ByVal eColor As DropOutColor, Optional ByVal iThreshold As Integer = 20) As Boolean

        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        ' None is a no-op that reports success.
        If eColor = DropOutColor.None Then Return True

        Dim iRed As Integer = 0
        Dim iBlue As Integer = 0
        Dim iGreen As Integer = 0
        Dim iDifference As Integer = 0
        Dim iColors As Integer
        Dim oColor As System.Drawing.Color
        Dim oPalette As ImPalette
        Dim oDropOutBitDepthCommand As ModifyBitDepthCommand

        Try

            ' 1-bit pages have no colour to drop, so they return False unchanged.
            If oIMPage.BitDepth = 1 Then Return False

            'Reduce to a palette image first
            If oIMPage.BitDepth > 8 Then

                ' Pages above 8 bits are reduced to an 8-bit palette with Burkes dithering. That
                ' reduction stays on the working page even though only palette entries change
                ' afterwards.
                oDropOutBitDepthCommand = New ModifyBitDepthCommand
                oDropOutBitDepthCommand.BitDepth = 8
                oDropOutBitDepthCommand.DitherOption = DitherOptions.Burkes
                oIMPage = oDropOutBitDepthCommand.Process(oIMPage)

            End If

            iColors = oIMPage.Palette.ColorsUsed
            oPalette = oIMPage.Palette
            oColor = System.Drawing.Color.White

            ' DropOutColor is used as flags, so one call can drop several colours. Each pass reads
            ' the palette as the previous pass left it, and entries already made white match no
            ' later pass.
            If (eColor And DropOutColor.Red) = DropOutColor.Red Then

                For iColor As Integer = 0 To iColors - 1

                    oColor = oPalette.Colors(iColor)
                    iRed = oColor.R
                    iBlue = oColor.B
                    iGreen = oColor.G

                    ' A channel is dominant when it is at least as large as one other channel and
                    ' strictly larger than the remaining one. Pure grays therefore never match,
                    ' while a tie such as (200, 200, 150) matches both red and green.
                    If (iRed >= iBlue And iRed > iGreen) OrElse (iRed > iBlue And iRed >= iGreen) Then

                        ' The distances to the two other channels are summed. (200, 180, 190)
                        ' gives 10 + 20 = 30 and turns white at the default 20, while (120, 110,
                        ' 115) gives 15 and is kept.
                        iDifference = iRed - iBlue + (iRed - iGreen)

                        If iDifference >= iThreshold Then oPalette.Colors(iColor) = System.Drawing.Color.White

                    End If

                Next

            End If

            If (eColor And DropOutColor.Green) = DropOutColor.Green Then

                For iColor As Integer = 0 To iColors - 1

                    oColor = oPalette.Colors(iColor)
                    iRed = oColor.R
                    iBlue = oColor.B
                    iGreen = oColor.G

                    If (iGreen >= iBlue And iGreen > iRed) OrElse (iGreen > iBlue And iGreen >= iRed) Then

                        iDifference = iGreen - iBlue + (iGreen - iRed)

                        If iDifference >= iThreshold Then oPalette.Colors(iColor) = System.Drawing.Color.White

                    End If

                Next

            End If

            If (eColor And DropOutColor.Blue) = DropOutColor.Blue Then

                For iColor As Integer = 0 To iColors - 1

                    oColor = oPalette.Colors(iColor)
                    iRed = oColor.R
                    iBlue = oColor.B
                    iGreen = oColor.G

                    If (iBlue >= iRed And iBlue > iGreen) OrElse (iBlue > iRed And iBlue >= iGreen) Then

                        iDifference = iBlue - iRed + (iBlue - iGreen)

                        If iDifference >= iThreshold Then oPalette.Colors(iColor) = System.Drawing.Color.White

                    End If

                Next

            End If

            ' Only palette entries change; pixel indexes stay the same and the page remains a
            ' palette image.
            oIMPage.Palette = oPalette

            If RaisePageChangedEvent = True Then

                RaiseEvent PageChanged()

            End If

            Return True

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' GetFilledPixelCount returns the amount of pixels filled in a rectangular area in an image.  The Image must
    ''' be black and white.  The rectangle coordinates
    ''' will be treated as screen coordinates (upper left is 0,0). When taking an interest rectangle from
    ''' an application like Microsoft Paint, this method should work 'out of the box'.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetFilledPixelCount(ByRef oImage As Object, ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iHeight As Integer, ByVal iWidth As Integer) As Integer

        Try

            ' Only 1-bit images are counted; deeper ones throw.
            If CType(oImage, ImImage).BitDepth > 1 Then Throw New Exception(My.Resources.ExceptionNotBlackAndWhite)

            Dim rectScanArea As New System.Drawing.Rectangle

            ' The arguments arrive as top, left, height and width and are mapped to the
            ' rectangle's Y, X, Height and Width.
            rectScanArea.X = iLeft
            rectScanArea.Y = iTop
            rectScanArea.Height = iHeight
            rectScanArea.Width = iWidth

            Return DRARITEC.ImageMan.Analyze.GetMonochromeBlackPixelCount(CType(oImage, DRARITEC.ImageMan.ImImage), rectScanArea)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' GetFilledPixelCount returns the amount of pixels filled in a rectangular area in the current page.  The Image must
    ''' be black and white.  The rectangle coordinates
    ''' will be treated as screen coordinates (upper left is 0,0). When taking an interest rectangle from
    ''' an application like Microsoft Paint, this method should work 'out of the box'.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetFilledPixelCount(ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iHeight As Integer, ByVal iWidth As Integer) As Integer

        Try

            If CType(oIMPage, ImImage).BitDepth > 1 Then Throw New Exception(My.Resources.ExceptionNotBlackAndWhite)

            Dim rectScanArea As New System.Drawing.Rectangle

            rectScanArea.X = iLeft
            rectScanArea.Y = iTop
            rectScanArea.Height = iHeight
            rectScanArea.Width = iWidth

            Return DRARITEC.ImageMan.Analyze.GetMonochromeBlackPixelCount(oIMPage, rectScanArea)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' GetFilledPixelCount returns the amount of black pixels in an image.  The Image must be black and white.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetFilledPixelCount() As Integer

        Try

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            'Check Image type
            If oIMPage.BitDepth > 1 Then Throw New Exception(My.Resources.ExceptionNotBlackAndWhite)

            'Get the black cound
            Return DRARITEC.ImageMan.Analyze.GetMonochromeBlackPixelCount(oIMPage)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' GetColorHistogram returns the rgb color histogram for the image or whole page.  The Image must not be black and white.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetColorHistogram(Optional ByVal iLeft As Integer = Nothing, _
                                      Optional ByVal iTop As Integer = Nothing, _
                                      Optional ByVal iWidth As Integer = Nothing, _
                                      Optional ByVal iHeight As Integer = Nothing) As Integer(,)
        'Check that an image is loaded
        'Make sure we have an image loaded
        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        ' Grayscale pages and pages under 8 bits get this 1x1 array of zeros rather than an
        ' exception. A width or height of 0, the default, means the whole page.
        Dim iRetArr(0, 0) As Integer

        Try

            'Check that we have a valid image 
            '(not black and white and not grayscale)
            If oIMPage.Palette.Grayscale = False AndAlso oIMPage.BitDepth >= 8 Then

                'Was a rectangle specified?
                If iWidth = 0 OrElse iHeight = 0 Then

                    'No, return data for whole page
                    iRetArr = DRARITEC.ImageMan.Analyze.GetColorHistogram(oIMPage)

                Else

                    'Yes, return data for the specified rectangle
                    Dim rectScanArea As New System.Drawing.Rectangle(iLeft, iTop, iWidth, iHeight)
                    iRetArr = DRARITEC.ImageMan.Analyze.GetColorHistogram(oIMPage, rectScanArea)

                End If

            End If

            Return iRetArr

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' GetGrayScaleHistogram returns the brightness level histogram for the image or specified page coordinates.  The Image must be grayscale.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetGrayScaleHistogram(Optional ByVal iLeft As Integer = Nothing, _
                                          Optional ByVal iTop As Integer = Nothing, _
                                          Optional ByVal iWidth As Integer = Nothing, _
                                          Optional ByVal iHeight As Integer = Nothing) As Integer()
        'Check that an image is loaded
        'Make sure we have an image loaded
        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        ' Pages without a grayscale palette get this one-element zero array.
        Dim iRetArr(0) As Integer

        Try

            'Check that we have a valid grayscale image before calling GetGrayScaleHistogram
            If oIMPage.Palette.Grayscale = True Then

                'Was a rectangle specified?
                If iWidth = 0 OrElse iHeight = 0 Then

                    'No, return data for whole page
                    iRetArr = DRARITEC.ImageMan.Analyze.GetGrayscaleHistogram(oIMPage)

                Else

                    'Yes, return data for the specified rectangle
                    Dim rectScanArea As New System.Drawing.Rectangle(iLeft, iTop, iWidth, iHeight)

                    iRetArr = DRARITEC.ImageMan.Analyze.GetGrayscaleHistogram(oIMPage, rectScanArea)

                End If

            End If

            Return iRetArr

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' IsInverted examines the ratio of black pixels to white pixels in an image and determines 
    ''' if the image has white text on a black background.  If so, then the image is inverted.
    ''' Returns True if the image should be inverted.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsInverted() As Boolean

        Try

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            'Check Image type
            If oIMPage.BitDepth > 1 Then Throw New Exception(My.Resources.ExceptionNotBlackAndWhite)

            'Get the black vs. white ratio
            Return DRARITEC.ImageMan.Analyze.IsTextColorInverted(oIMPage)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' IsInverted examines the the average coverage and determines if the image is 
    ''' inverted (or not).
    ''' Returns True if the image should be inverted.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsInverted(ByVal dCoverage As Double) As Boolean

        Try

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            'Check Image type
            If oIMPage.BitDepth > 1 Then Throw New Exception(My.Resources.ExceptionNotBlackAndWhite)

            'Get the black vs. white ratio
            Return DRARITEC.ImageMan.Analyze.IsTextColorInverted(oIMPage, dCoverage)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' IsBlankPage analyzes a black and white image and determines 
    ''' if the image is merely a scanning sheet.
    ''' Returns True if the image is a scanning sheet.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsBlankPage() As Boolean

        Try

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            'Check Image type
            If oIMPage.BitDepth > 1 Then Throw New Exception(My.Resources.ExceptionNotBlackAndWhite)

            'Check for a blank page
            Return DRARITEC.ImageMan.Analyze.IsBlankPage(oIMPage)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' IsFlipped tries to determine if the foreground text is not horizontal.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsFlipped() As Boolean

        Try

            If Me.Loaded = False Then Throw New Exception(My.Resources.ExceptionNoImageLoaded)

            'Check Image type
            If oIMPage.BitDepth > 1 Then Throw New Exception(My.Resources.ExceptionNotBlackAndWhite)

            'Check the text orientation
            Return DRARITEC.ImageMan.Analyze.IsTextFlipped(oIMPage)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' ImageMan 7.0 does not recognize VB.NET/C# pass by reference as an issue, and
    ''' always keeps the variable as parameter.  Recast the parameter for non subscribers to this method.
    ''' (ImageMan 6.0 would recast the parameter automatically and the customer will call method (ImImage)
    ''' AppendPage without needing to define the Variant parameter
    ''' To allow pass by reference, we pass an object and cast to the correct class after implementing.
    ''' The customer should format the pass-by-reference from their client as VARIANT, otherwise VB6
    ''' or VB.NET may be creating a second copy of the object (which if ImImage is passed it would convert
    ''' it to VARIANT and everything works).  Unfortunately both VB6 and VB.NET will pass by value and convert
    ''' the variant to an HGlobal handle or 'byte' array prior to calling the navigator, but there is no way
    ''' we can control that in VB.NET... pain.  Hence use COM invisible method and create visible methods 
    ''' for COM.
    '''
    ''' Append a page (at the end!) to the collection
    ''' </summary>
    ''' <param name="oImage"></param>
    ''' <remarks>Returns true if successful</remarks>
    <ComVisible(False)> Public Function AppendPage(ByRef oImage As ImImage) As Boolean

        ' An existing tag is kept as the key, and a GUID is assigned only when there is none. A
        ' clone is stored, so the caller's object stays separate from the collection. Nothing
        ' returns False, and the current page is not changed.
        Try

            'Validate
            If oImage Is Nothing = False Then

                'Assign a guid as its key
                If oImage.Tag Is Nothing Then oImage.Tag = Guid.NewGuid.ToString

                'set the key
                If oIMImages.Add(oImage.Clone) >= 0 Then

                    Return True

                End If

            End If

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Append a page (at the end!) to the collection
    ''' </summary>
    ''' <param name="oImage"></param>
    ''' <remarks>Returns true if successful</remarks>
    <ComVisible(False)> Public Function AppendPage(ByRef oImage As Object) As Boolean

        Try

            'Validate
            If oImage Is Nothing = False Then

                ' Anything other than an ImImage fails here with InvalidCastException.
                Return AppendPage(CType(oImage, ImImage))

            End If

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Insert a page at the specified index.
    ''' </summary>
    ''' <param name="iPageIndex"></param>
    ''' <param name="oImage"></param>
    ''' <remarks>Returns true if successful</remarks>
    <ComVisible(False)> Public Function InsertPage(ByVal iPageIndex As Integer, ByRef oImage As Object) As Boolean

        ' Unlike AppendPage, this inserts the caller's object itself, not a clone. The inserted
        ' page becomes current and the working copy is reloaded, so unsaved edits to the previous
        ' page are lost.
        Try

            'Validate
            If oImage Is Nothing = False Then

                'Typecast
                Dim oIM As ImImage = CType(oImage, ImImage)

                'Assign a guid as its key
                If oIM.Tag Is Nothing Then oIM.Tag = Guid.NewGuid.ToString

                'Insert page
                oIMImages.Insert(iPageIndex, oIM)

                'Display
                oIMImages.CurrentImageIndex = iPageIndex

                'refresh
                LoadPage()

                Return True

            End If

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' GetDefaultImageFileExtension returns the default file extension for the given image format.
    ''' </summary>
    ''' <param name="eFileType"></param>
    ''' <remarks></remarks>
    Public Shared Function GetDefaultImageFileExtension(ByVal eFileType As ImageFileType) As String

        Try

            Select Case eFileType

                Case ImageFileType.None

                    Return String.Empty

                Case ImageFileType.PDFUncompressed, ImageFileType.PDFG3, ImageFileType.PDFG4, ImageFileType.PDFPNG, ImageFileType.PDFJPG, ImageFileType.PDFLZW, ImageFileType.PDFRLE

                    Return ".pdf"

                Case ImageFileType.TIFUncompressed, ImageFileType.TIFG3, ImageFileType.TIFG4, ImageFileType.TIFMODCCITT, ImageFileType.TIFLZW, ImageFileType.TIFPACKBITS, ImageFileType.TIFJPG

                    Return ".tif"

                Case Else

                    ' Other types use the lower-case enum name, so PNG gives ".png" and JP2 gives
                    ' ".jp2".
                    Return "." & eFileType.ToString.ToLower

            End Select

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' ConvertRGBToBlackAndWhite Converts a 32 bit ARGB image to 1 bit data by determining if the
    ''' sum of the RGB color components is greater than 500 (those are white) or not (those are black)
    ''' </summary>
    ''' <param name="oSourceImage"></param>
    ''' <remarks></remarks>
    Private Function ConvertRGBToBlackAndWhite(ByRef oSourceImage As Bitmap) As Bitmap

        Try

            ' Get the source
            Dim bmSrc As Bitmap = Nothing

            If oSourceImage.PixelFormat <> PixelFormat.Format32bppArgb Then

                bmSrc = New Bitmap(oSourceImage.Width, oSourceImage.Height, PixelFormat.Format32bppArgb)

                bmSrc.SetResolution(oSourceImage.HorizontalResolution, oSourceImage.VerticalResolution)

                Using gm As Graphics = Graphics.FromImage(bmSrc)

                    gm.DrawImageUnscaled(oSourceImage, 0, 0)

                End Using

            Else

                bmSrc = oSourceImage

            End If

            ' Lock the bitmap's pixel bits
            Dim bmSrcData As BitmapData = _
              bmSrc.LockBits( _
                New Rectangle(0, 0, bmSrc.Width, bmSrc.Height), _
                ImageLockMode.ReadOnly, _
                PixelFormat.Format32bppArgb)
            Dim iSrcSize As Integer = bmSrcData.Stride * bmSrcData.Height
            Dim bySrcBitArr(iSrcSize - 1) As Byte
            'Copy the bitmap into the source buffer
            Marshal.Copy(bmSrcData.Scan0, bySrcBitArr, 0, iSrcSize)
            bmSrc.UnlockBits(bmSrcData)

            ' Create the destination bitmap
            Dim bmDst As New Bitmap(bmSrc.Width, bmSrc.Height, PixelFormat.Format1bppIndexed)
            bmDst.SetResolution(oSourceImage.HorizontalResolution, oSourceImage.VerticalResolution)
            ' Lock the destination bitmap's bits
            Dim bmDstData As BitmapData = _
              bmDst.LockBits( _
                New Rectangle( _
                    0, 0, _
                    bmDst.Width, _
                    bmDst.Height), _
                ImageLockMode.WriteOnly, _
                PixelFormat.Format1bppIndexed)
            Dim iDestSize As Integer = bmDstData.Stride * bmDstData.Height
            Dim byDestBitArr(iDestSize - 1) As Byte

            ' Initialize for processing
            Dim ySrcIndex As Integer = 0
            Dim iTotalGray As Integer = 0
            Dim iDestIndex As Integer = 0
            Dim yPixels As Byte = 0
            Dim cNewBit As Integer = &H80
            Dim iSrcWidth As Integer = bmSrc.Height
            Dim iSrcHeight As Integer = bmSrc.Width

            'Set the threshold here
            Dim iBlackThreshold As Integer = 500

            'Create a 'Stride' for loop to convert the image.  For each pixeel in the Src Image, add the 
            'Argb values and
            ' if > half way, set to 1 (white), 0 (black)
            For yLine As Integer = 0 To iSrcWidth - 1
                ySrcIndex = yLine * bmSrcData.Stride
                iDestIndex = yLine * bmDstData.Stride
                yPixels = 0
                cNewBit = &H80


                For xColumn As Integer = 0 To iSrcHeight - 1
                    'Create the gray threshold mask
                    iTotalGray = CInt(bySrcBitArr(ySrcIndex)) + CInt(bySrcBitArr(ySrcIndex + 1)) + CInt(bySrcBitArr(ySrcIndex + 2))

                    'If the equivalent gray is white, set the bit at the cNewBit bit location
                    'Since we initialize the byDestBitArr array to 0, else leave it
                    If iTotalGray > iBlackThreshold Then yPixels += CByte(cNewBit)


                    'Next pixel
                    If cNewBit = 1 Then
                        'Next byte, set values and clear data
                        byDestBitArr(iDestIndex) = yPixels
                        iDestIndex += 1
                        yPixels = 0
                        cNewBit = &H80
                    Else
                        cNewBit >>= 1
                    End If

                    ySrcIndex += 4
                Next xColumn

                'Scan line complete, set value
                If cNewBit <> &H80 Then byDestBitArr(iDestIndex) = yPixels
            Next yLine

            'Lastly, set the Destination buffer
            Marshal.Copy(byDestBitArr, 0, bmDstData.Scan0, iDestSize)
            bmDst.UnlockBits(bmDstData)
            If Object.ReferenceEquals(bmSrc, oSourceImage) = False Then bmSrc.Dispose()

            Return bmDst

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Private crop routine
    ''' </summary>
    ''' <param name="iHeight"></param>
    ''' <param name="iLeft"></param>
    ''' <param name="iTop"></param>
    ''' <param name="iWidth"></param>
    ''' <param name="oImage"></param>
    ''' <remarks></remarks>
    Private Function Crop(ByRef oImage As ImImage, _
                          ByVal iTop As Integer, _
                          ByVal iLeft As Integer, _
                          ByVal iHeight As Integer, _
                          ByVal iWidth As Integer) As ImImage

        Try

            Static oCropCommand As New CropCommand

            'Have a cmdCrop Command
            Dim oRect As System.Drawing.Rectangle = oCropCommand.SourceArea()

            'Crop the Current image
            oRect.X = iLeft
            ' All four fields of SourceArea are overwritten, so nothing carries over through the
            ' static command from an earlier crop.
            oRect.Y = iTop
            oRect.Height = iHeight
            oRect.Width = iWidth
            oCropCommand.SourceArea() = oRect

            Return oCropCommand.Process(oImage)

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Private routine to find the key in the collection
    ''' </summary>
    ''' <param name="sKey"></param>
    ''' <remarks></remarks>
    Private Function GetIndexFromKey(ByVal sKey As String) As Integer

        'Make sure we have an image loaded
        If Me.Loaded = False Then Throw FormatException(New Exception(My.Resources.ExceptionNoImageLoaded), System.Reflection.MethodBase.GetCurrentMethod())

        Try

            'Scan to see if the key aleady exists
            For iImage As Integer = 0 To oIMImages.Count - 1

                ' The comparison is case-insensitive and the first match wins. Tag.ToString needs
                ' a tag on every page; pages get a GUID when they are loaded, appended, inserted
                ' or pasted.
                If String.Compare(sKey, oIMImages(iImage).Tag.ToString, True) = 0 Then

                    Return iImage

                End If

            Next

            ' -1 means not found. Callers treat any negative index as absent.
            Return -1

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' GetPageCount returns the number of pages in an image file
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <remarks></remarks>
    Public Function GetPageCount(ByVal sFileName As String) As Integer

        Dim oPdfDecoder As PdfDecoder

        Try

            If File.Exists(sFileName) Then

                'Open a stream and create appropriate decoder
                Using oStream As New SeekableReadOnlyStream(New FileStream(sFileName, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read))

                    Using oDecoder As DRARITEC.ImageMan.ImDecoder = RegisteredDecoders.GetDecoder(oStream)

                        If oDecoder Is Nothing OrElse oDecoder.IsImage(oStream) = False Then Throw New DRARITEC.ImageMan.ImageLoadException(My.Resources.ExceptionUnsupportedImageFormat)

                        'Update the default PDF resolution
                        If TypeOf oDecoder Is PdfDecoder Then

                            oPdfDecoder = CType(oDecoder, PdfDecoder)

                            ' These are the same PDF settings as in LoadImage, so counting and
                            ' loading use one configuration.
                            oPdfDecoder.DPI = Me.DefaultPDFResolution
                            oPdfDecoder.LoadImImageAtOriginalColorDepth = False

                            Select Case Me.DefaultPDFBitDepth

                                Case PDFBitDepth.Gray

                                    oPdfDecoder.ColorDepth = PdfColorDepth.Grayscale

                                Case PDFBitDepth.Color

                                    oPdfDecoder.ColorDepth = PdfColorDepth.Color

                            End Select

                        End If

                        'Set the stream to be read and get the page count
                        oDecoder.Stream = oStream

                        Return oDecoder.Pages

                    End Using

                End Using

            End If

            ' A missing file gives 0.
            Return 0

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Load an image file and assigns it internally to a collection of images, optionally with a start page and end page
    ''' within the set. The default collection is queried (i.e., us IMImages.
    '''
    ''' This routine also initializes the current page according to the document iFileType, and create a guid for the tag property
    ''' of each loaded page.  The calling process should save this if using the same cache (as it is shared across nav clients).
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="iStartPage"></param>
    ''' <param name="iEndPage"></param>
    ''' <param name="oImageCollection"></param>
    ''' <remarks></remarks>
    Private Function LoadImage(ByRef oImageCollection As DRARITEC.ImageMan.ImageCollection, _
                               ByVal sFileName As String, _
                               Optional ByVal iStartPage As Integer = -1, _
                               Optional ByVal iEndPage As Integer = -1) As Boolean

        ' The target collection is emptied first, and its pages are disposed. A missing file
        ' returns False. _FileType is set from the decoder and the number of pages read.
        Try

            'Clear the image collection
            Clear(oImageCollection)

            'Check if file exists
            If File.Exists(sFileName) Then

                'Open a stream and create appropriate decoder
                Using oStream As New SeekableReadOnlyStream(New FileStream(sFileName, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read))

                    Using oDecoder As DRARITEC.ImageMan.ImDecoder = RegisteredDecoders.GetDecoder(oStream)

                        ' This throws ImageLoadException when no registered decoder recognises the
                        ' stream. PDF works only because the constructor registers its decoder.
                        If oDecoder Is Nothing OrElse oDecoder.IsImage(oStream) = False Then Throw New DRARITEC.ImageMan.ImageLoadException(My.Resources.ExceptionUnsupportedImageFormat)

                        'Update the default PDF resolution
                        If TypeOf oDecoder Is PdfDecoder Then

                            Dim oPdfDecoder As PdfDecoder = CType(oDecoder, PdfDecoder)

                            oPdfDecoder.DPI = Me.DefaultPDFResolution
                            oPdfDecoder.LoadImImageAtOriginalColorDepth = False

                            Select Case Me.DefaultPDFBitDepth

                                Case PDFBitDepth.Gray

                                    oPdfDecoder.ColorDepth = PdfColorDepth.Grayscale

                                Case PDFBitDepth.Color

                                    oPdfDecoder.ColorDepth = PdfColorDepth.Color

                            End Select

                        End If

                        'Set the stream to be read and get the page count
                        oDecoder.Stream = oStream

                        'Get the total number of pages
                        Dim iCount As Integer
                        iCount = oDecoder.Pages

                        'Validate starting and ending pages, set total pages to load to be loaded
                        If iStartPage < 0 OrElse iStartPage > iCount - 1 Then iStartPage = 0
                        ' Bounds are clamped rather than rejected. With 10 pages, a start of 12
                        ' becomes 0. An end of 20, -1, or any end before the start becomes 9. So
                        ' start 3 and end 20 loads pages 3 to 9 and iCount becomes 7. The defaults
                        ' of -1 load the whole file.
                        If iEndPage < 0 OrElse iEndPage > iCount - 1 OrElse iEndPage < iStartPage Then iEndPage = iCount - 1
                        iCount = iEndPage - iStartPage + 1

                        ' Each loaded page gets a new GUID tag, which becomes its key for PageKey,
                        ' ChangeKey, Exists, RemovePage and DeletePage.
                        Dim oImage As DRARITEC.ImageMan.ImImage

                        'Add each page
                        For iPage As Integer = iStartPage To iEndPage

                            'Set the page
                            oDecoder.Page = iPage

                            'Load the page
                            oImage = oDecoder.Load(Nothing)

                            'Assign a guid as its key
                            oImage.Tag = Guid.NewGuid.ToString

                            'Add the page to the collection
                            oImageCollection.Add(oImage)

                        Next

                        'Set the image type
                        _FileType = GetFileType(oDecoder, iCount)

                    End Using

                End Using

                'Done
                Return oImageCollection.Count > 0

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Load the current page of the active image
    ''' </summary>
    ''' <remarks></remarks>
    Private Function LoadPage() As Boolean

        ' This replaces the working copy with a fresh clone of the collection's current page.
        ' Every caller therefore drops any edit made since the last SaveChanges; that includes
        ' PageIndex, PageKey, Load, Append, InsertPage, RemovePage, ReloadPage and Collection. The
        ' old working copy is disposed before the clone is taken. When nothing is loaded it
        ' returns False and oIMPage is left as it was. AfterPageLoad reports the collection index
        ' of the page now held.
        Try

            'Load the current image
            If Me.Loaded Then

                'Dispose of the active image
                If oIMPage IsNot Nothing Then oIMPage.Dispose()

                'Copy the current page in the collection to the page member 
                oIMPage = CType(oIMImages.CurrentImage.Clone(), ImImage)

                'Raise event that the current image has changed
                RaiseEvent AfterPageLoad(oIMImages.CurrentImageIndex)

                'Done
                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

#End Region


End Class
