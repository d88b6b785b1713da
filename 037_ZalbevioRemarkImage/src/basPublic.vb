' Helpers that turn an ImageMan image into a displayable GDI+ bitmap, map a decoder and page count
' to an ImageFileType, and save an image collection to a file in a chosen format. SaveImage picks
' an encoder by format and passes each image through AdjustBitdepth so its pixel format is one the
' encoder accepts. Multipage formats (DCX, PDF, TIFF) append every image in the collection to the
' same stream. Single-page formats write only the current image. One ModifyBitDepthCommand is
' created lazily per SaveImage call and reused for every image. FormatException tags an
' exception's Source with a method name, but only while a debugger is attached.
Imports System.IO
Imports DRARITEC.ImageMan
Imports DRARITEC.ImageMan.Codecs
Imports DRARITEC.ImageMan.Commands
Imports DRARITEC.ImageMan.Transforms
Imports AForge
Imports AForge.Imaging
Imports AForge.Imaging.Filters

Module basPublic

    ''' <summary>
    ''' Returns a bitmap for display. Greyscale images whose palette has black at a non-zero index
    ''' are given a grey palette and then inverted, so their pixels draw with the expected
    ''' brightness. Because oImage is ByVal, the caller's image is never replaced by the 8-bit copy.
    ''' </summary>
    Friend Function GetBitmap(ByVal oImage As DRARITEC.ImageMan.ImImage) As System.Drawing.Bitmap

        Try

            ' Greyscales with bitdepths > 8 do not draw correctly due to limitations in the PixelFormat enum,
            ' so if the image has a bitdepth > 8, we convert it to 8 bits
            If oImage.BitDepth > 8 Then
                Dim oCommand As ModifyBitDepthCommand = New ModifyBitDepthCommand()
                oCommand.BitDepth = 8
                oCommand.PaletteOption = PaletteOptions.InputPalette

                ' Using InputPalette keeps the source palette when going down to 8 bits, so the
                ' greyscale test below still sees the original palette flags.
                oImage = oCommand.Process(oImage)
            End If

            ' True only for greyscale palettes where BlackIsZero is False. A black-is-zero
            ' greyscale bitmap is returned exactly as GetBitmapImage produced it.
            Dim bGrayscale As Boolean = (oImage.Palette.Grayscale AndAlso Not oImage.Palette.BlackIsZero)
            Dim oBitmap As System.Drawing.Bitmap = oImage.GetBitmapImage

            If bGrayscale Then
                ' The palette is replaced first so the bitmap is treated as plain 8-bit grey, and
                ' Invert then flips every pixel value, so 0 becomes 255.
                AForge.Imaging.Image.SetGrayscalePalette(oBitmap)

                ' Static means the filter is built on the first greyscale call and the same
                ' instance is reused by every later call.
                Static oFilter As AForge.Imaging.Filters.Invert = New AForge.Imaging.Filters.Invert
                oFilter.ApplyInPlace(oBitmap)
            End If

            Return oBitmap
        Catch oException As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Cases are tested top to bottom, and the first decoder type that matches decides the result.
    ''' TIFF output depends on the decoder's compression, PCX output on the page count, and every
    ''' PDF is reported as PDFLZW whatever its real compression.
    ''' </summary>
    Friend Function GetFileType(ByRef oDecoder As DRARITEC.ImageMan.ImDecoder, ByVal iNumPages As Integer) As ImageFileType

        Try
            Select Case True
                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.PcxDecoder
                    ' For example, 3 pages gives DCX and 1 page gives PCX. IIf returns Object,
                    ' which is converted back to ImageFileType on return.
                    Return IIf(iNumPages > 1, ImageFileType.DCX, ImageFileType.PCX)

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.TifDecoder
                    Dim oTifDecoder As DRARITEC.ImageMan.Codecs.TifDecoder = CType(oDecoder, DRARITEC.ImageMan.Codecs.TifDecoder)

                    ' This mapping is the reverse of the one in SaveImage, so a TIFF type read
                    ' here can be saved again with the same compression. For example, RLE maps to
                    ' TIFMODCCITT and back.
                    Select Case oTifDecoder.Compression
                        Case TifCompression.CCITTG4
                            Return ImageFileType.TIFG4

                        Case TifCompression.Lzw
                            Return ImageFileType.TIFLZW

                        Case TifCompression.Uncompressed
                            Return ImageFileType.TIFUncompressed

                        Case TifCompression.CCITT
                            Return ImageFileType.TIFG3

                        Case TifCompression.JPEG
                            Return ImageFileType.TIFJPG

                        Case TifCompression.RLE
                            Return ImageFileType.TIFMODCCITT

                        Case TifCompression.PACKBITS
                            Return ImageFileType.TIFPACKBITS

                        Case Else
                            ' Any compression not listed falls back to uncompressed TIFF rather
                            ' than None.
                            Return ImageFileType.TIFUncompressed
                    End Select

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.BmpDecoder
                    Return ImageFileType.BMP

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.EmfDecoder
                    Return ImageFileType.EMF

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.GifDecoder
                    Return ImageFileType.GIF

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.Jp2Decoder
                    Return ImageFileType.JP2

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.JpgDecoder
                    Return ImageFileType.JPG

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.PdfDecoder
                    Return ImageFileType.PDFLZW

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.PngDecoder
                    Return ImageFileType.PNG

                Case TypeOf oDecoder Is DRARITEC.ImageMan.Codecs.TgaDecoder
                    Return ImageFileType.TGA

                Case Else
                    ' None tells callers the decoder is not one of the recognised types.
                    Return ImageFileType.None

            End Select
        Catch oException As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the image unchanged when the encoder accepts its pixel format. Otherwise it returns
    ''' a converted copy in the last format of the encoder's SupportedPixelFormats. oBitDepthCommand
    ''' is ByRef so a command created here goes back to the caller and is reused for later images.
    ''' oImage itself is never reassigned, so callers must use the return value.
    ''' </summary>
    Private Function AdjustBitdepth(ByRef oImage As DRARITEC.ImageMan.ImImage, ByRef oEncoder As DRARITEC.ImageMan.ImEncoder, ByRef oBitDepthCommand As DRARITEC.ImageMan.Commands.ModifyBitDepthCommand) As DRARITEC.ImageMan.ImImage

        Try

            ' Adjust the bit depth as necessary
            If Not oEncoder.IsCompatiblePixelFormat(oImage.PixelFormat) Then
                If oBitDepthCommand Is Nothing Then
                    oBitDepthCommand = New DRARITEC.ImageMan.Commands.ModifyBitDepthCommand
                End If

                ' The target format depends on the order of the encoder's list. PixelFormat is set
                ' on every call because the same command may serve different encoders.
                oBitDepthCommand.PixelFormat = CType(oEncoder, DRARITEC.ImageMan.ImEncoder).SupportedPixelFormats.Cast(Of PixelFormat).Last
                Return oBitDepthCommand.Process(oImage)
            Else
                Return oImage
            End If
        Catch oException As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Writes the collection to sImageFile in eSaveFormat, PCX by default. For single-page formats
    ''' the converted image replaces CurrentImage in the caller's collection. For DCX, PDF and TIFF
    ''' every image is converted into a loop-local copy and the collection is left as it was.
    ''' </summary>
    Friend Function SaveImage(ByRef oImageCollection As DRARITEC.ImageMan.ImageCollection, _
                              ByVal sImageFile As String, _
                              Optional ByVal eSaveFormat As ImageFileType = ImageFileType.PCX) As Boolean

        Try
            ' Shared by every AdjustBitdepth call below, so at most one conversion command exists
            ' per save.
            Dim oBitDepthCommand As DRARITEC.ImageMan.Commands.ModifyBitDepthCommand = Nothing

            ' FileShare.None keeps other openers out until the Using block disposes the stream.
            ' OpenOrCreate opens an existing file without truncating it.
            Using oStream As FileStream = New FileStream(sImageFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)

                Try
                    Select Case eSaveFormat
                        Case ImageFileType.PNG
                            Using oPngEncoder As DRARITEC.ImageMan.Codecs.PngEncoder = New DRARITEC.ImageMan.Codecs.PngEncoder()
                                ' Assigning the result back changes the caller's collection,
                                ' because the converted image stays as its current image after the
                                ' save.
                                oImageCollection.CurrentImage = AdjustBitdepth(oImageCollection.CurrentImage, oPngEncoder, oBitDepthCommand)
                                ' The PNG metadata comes from the application's assembly
                                ' information.
                                oPngEncoder.Copyright = My.Application.Info.Copyright
                                oPngEncoder.Source = My.Application.Info.ProductName

                                oPngEncoder.Save(oStream, oImageCollection.CurrentImage)
                            End Using

                        Case ImageFileType.BMP
                            Using oBmpEncoder As DRARITEC.ImageMan.Codecs.BmpEncoder = New DRARITEC.ImageMan.Codecs.BmpEncoder()
                                oImageCollection.CurrentImage = AdjustBitdepth(oImageCollection.CurrentImage, oBmpEncoder, oBitDepthCommand)
                                oBmpEncoder.Save(oStream, oImageCollection.CurrentImage)
                            End Using

                        Case ImageFileType.DCX
                            Using oDcxEncoder As DRARITEC.ImageMan.Codecs.DcxEncoder = New DRARITEC.ImageMan.Codecs.DcxEncoder()
                                ' With Append set, each Save call in the loop adds the image as
                                ' another page of the same stream.
                                oDcxEncoder.Append = True

                                For Each oImage As DRARITEC.ImageMan.ImImage In oImageCollection
                                    ' Only the loop variable is reassigned, so the collection
                                    ' still holds the unconverted images.
                                    oImage = AdjustBitdepth(oImage, oDcxEncoder, oBitDepthCommand)

                                    ' The stream is rewound before every page, so each Save starts
                                    ' from the beginning of the stream and appends after what
                                    ' earlier iterations wrote.
                                    oStream.Seek(0, SeekOrigin.Begin)

                                    oDcxEncoder.Save(oStream, oImage)
                                Next
                            End Using

                        Case ImageFileType.EMF
                            ' The bit-depth check here repeats the logic of AdjustBitdepth and
                            ' shares the same lazily created command.
                            Using oEmfEncoder As DRARITEC.ImageMan.Codecs.EmfEncoder = New DRARITEC.ImageMan.Codecs.EmfEncoder()

                                ' Adjust the bit depth as necessary
                                If Not oEmfEncoder.IsCompatiblePixelFormat(oImageCollection.CurrentImage.PixelFormat) Then
                                    If oBitDepthCommand Is Nothing Then
                                        oBitDepthCommand = New ModifyBitDepthCommand
                                    End If

                                    oBitDepthCommand.PixelFormat = CType(oEmfEncoder, ImEncoder).SupportedPixelFormats.Cast(Of PixelFormat).Last
                                    oImageCollection.CurrentImage = oBitDepthCommand.Process(oImageCollection.CurrentImage)
                                End If

                                oEmfEncoder.Save(oStream, oImageCollection.CurrentImage)
                            End Using

                        Case ImageFileType.GIF
                            Using oGifEncoder As DRARITEC.ImageMan.Codecs.GifEncoder = New DRARITEC.ImageMan.Codecs.GifEncoder()
                                oImageCollection.CurrentImage = AdjustBitdepth(oImageCollection.CurrentImage, oGifEncoder, oBitDepthCommand)
                                oGifEncoder.Save(oStream, oImageCollection.CurrentImage)
                            End Using

                        Case ImageFileType.JP2
                            Using oJp2Encoder As DRARITEC.ImageMan.Codecs.Jp2Encoder = New DRARITEC.ImageMan.Codecs.Jp2Encoder()
                                oImageCollection.CurrentImage = AdjustBitdepth(oImageCollection.CurrentImage, oJp2Encoder, oBitDepthCommand)
                                ' JP2 and JPG are written at LossyQuality 100, while JPEG
                                ' compression inside PDF and TIFF uses 99.
                                oJp2Encoder.LossyQuality = 100

                                oJp2Encoder.Save(oStream, oImageCollection.CurrentImage)
                            End Using

                        Case ImageFileType.JPG
                            Using oJpgEncoder As DRARITEC.ImageMan.Codecs.JpgEncoder = New DRARITEC.ImageMan.Codecs.JpgEncoder()
                                oImageCollection.CurrentImage = AdjustBitdepth(oImageCollection.CurrentImage, oJpgEncoder, oBitDepthCommand)
                                oJpgEncoder.LossyQuality = 100

                                oJpgEncoder.Save(oStream, oImageCollection.CurrentImage)
                            End Using

                        Case ImageFileType.PCX
                            Using oPcxEncoder As DRARITEC.ImageMan.Codecs.PcxEncoder = New DRARITEC.ImageMan.Codecs.PcxEncoder()
                                oImageCollection.CurrentImage = AdjustBitdepth(oImageCollection.CurrentImage, oPcxEncoder, oBitDepthCommand)
                                oPcxEncoder.Save(oStream, oImageCollection.CurrentImage)
                            End Using

                        ' Every PDF variant shares one encoder. The inner Select only sets its
                        ' compression, and the page loop is the same append-and-rewind pattern
                        ' used for DCX.
                        Case ImageFileType.PDFUncompressed, ImageFileType.PDFG3, ImageFileType.PDFG4, ImageFileType.PDFPNG, ImageFileType.PDFJPG, ImageFileType.PDFLZW, ImageFileType.PDFRLE
                            Using oPdfEncoder As DRARITEC.ImageMan.Codecs.PdfEncoder = New DRARITEC.ImageMan.Codecs.PdfEncoder()
                                oPdfEncoder.Append = True

                                Select Case eSaveFormat
                                    Case ImageFileType.PDFG3
                                        oPdfEncoder.Compression = PdfCompression.CCITT

                                    Case ImageFileType.PDFG4
                                        oPdfEncoder.Compression = PdfCompression.CCITTG4

                                    Case ImageFileType.PDFJPG
                                        oPdfEncoder.Compression = PdfCompression.JPEG
                                        oPdfEncoder.JpegLossyQuality = 99

                                    Case ImageFileType.PDFLZW
                                        oPdfEncoder.Compression = PdfCompression.Lzw

                                    Case ImageFileType.PDFPNG
                                        oPdfEncoder.Compression = PdfCompression.Png

                                    Case ImageFileType.PDFRLE
                                        oPdfEncoder.Compression = PdfCompression.RLE

                                    Case ImageFileType.PDFUncompressed
                                        oPdfEncoder.Compression = PdfCompression.NoCompression
                                End Select

                                For Each oImage As DRARITEC.ImageMan.ImImage In oImageCollection
                                    oImage = AdjustBitdepth(oImage, oPdfEncoder, oBitDepthCommand)

                                    oStream.Seek(0, SeekOrigin.Begin)

                                    oPdfEncoder.Save(oStream, oImage)
                                Next
                            End Using

                        ' Every TIFF variant shares one encoder. The inner Select chooses the
                        ' compression, and pages are appended exactly as in the PDF branch.
                        Case ImageFileType.TIFUncompressed, ImageFileType.TIFG3, ImageFileType.TIFG4, ImageFileType.TIFMODCCITT, ImageFileType.TIFLZW, ImageFileType.TIFPACKBITS, ImageFileType.TIFJPG
                            Using oTifEncoder As DRARITEC.ImageMan.Codecs.TifEncoder = New DRARITEC.ImageMan.Codecs.TifEncoder()
                                oTifEncoder.Append = True

                                Select Case eSaveFormat
                                    Case ImageFileType.TIFG3
                                        oTifEncoder.Compression = TifCompression.CCITT

                                    Case ImageFileType.TIFG4
                                        oTifEncoder.Compression = TifCompression.CCITTG4

                                    Case ImageFileType.TIFJPG
                                        oTifEncoder.Compression = TifCompression.JPEG
                                        oTifEncoder.JpegLossyQuality = 99

                                    Case ImageFileType.TIFLZW
                                        oTifEncoder.Compression = TifCompression.Lzw

                                    Case ImageFileType.TIFMODCCITT
                                        oTifEncoder.Compression = TifCompression.RLE

                                    Case ImageFileType.TIFPACKBITS
                                        oTifEncoder.Compression = TifCompression.PACKBITS

                                    Case ImageFileType.TIFUncompressed
                                        oTifEncoder.Compression = TifCompression.Uncompressed
                                End Select

                                For Each oImage As ImImage In oImageCollection
                                    oImage = AdjustBitdepth(oImage, oTifEncoder, oBitDepthCommand)

                                    oStream.Seek(0, SeekOrigin.Begin)
                                    oTifEncoder.Save(oStream, oImage)
                                Next
                            End Using
                        ' Any value without an encoder branch ends up here, including None and
                        ' TGA, which GetFileType can return. No file content is written in that
                        ' case.
                        Case Else
                            Throw New Exception(My.Resources.ExceptionFormatNotSupportedForSaving)
                    End Select


                    ' True is reached only after a successful save. Every failure leaves as an
                    ' exception, so this function never returns False.
                    Return True
                Catch oException As Exception
                    Throw
                End Try
            End Using
        Catch oException As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the same exception object it was given, not a copy. When a debugger is attached and
    ''' both arguments are set, its Source is changed in place. For example, Source "App" and method
    ''' GetBitmap give "App - GetBitmap", and calling it again on the same exception appends the
    ''' name a second time.
    ''' </summary>
    Friend Function FormatException(ByVal oException As Exception, ByVal oMethod As System.Reflection.MethodBase) As Exception

        Try
            Dim oFormattedException As Exception = oException

            If System.Diagnostics.Debugger.IsAttached AndAlso oException IsNot Nothing AndAlso oMethod IsNot Nothing Then
                oFormattedException.Source = oException.Source & " - " & oMethod.Name
            End If

            Return oFormattedException
        Catch
            ' Any error while formatting is swallowed, and the input exception is returned as it
            ' stands.
            Return oException
        End Try
    End Function

End Module
