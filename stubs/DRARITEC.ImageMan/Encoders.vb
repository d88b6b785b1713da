' Stand-in for DRARITEC ImageMan's encoders (DRARITEC.ImageMan.Codecs): PNG, BMP, GIF and JPEG
' through System.Drawing, TIFF pages appended through BitMiracle.LibTiff.NET, PDF pages appended
' through PDFsharp. The PCX, DCX, EMF and JPEG 2000 encoders are here by name only and refuse to
' save.
Imports BitMiracle.LibTiff.Classic

Namespace DRARITEC.ImageMan.Codecs

    Public MustInherit Class GdiEncoder
        Inherits ImEncoder
        Protected MustOverride ReadOnly Property Format As ImageFormat

        Public Overrides Sub Save(ByVal stream As Stream, ByVal image As ImImage)
            Using bitmap As Bitmap = image.GetBitmapImage()
                Write(stream, bitmap)
            End Using
        End Sub

        Protected Overridable Sub Write(ByVal stream As Stream, ByVal bitmap As Bitmap)
            bitmap.Save(stream, Format)
        End Sub
    End Class

    Public Class PngEncoder
        Inherits GdiEncoder
        Public Property Copyright As String
        Public Property Source As String
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Png
        Public Overrides ReadOnly Property SupportedPixelFormats As PixelFormat() = {PixelFormat.Format1bppIndexed, PixelFormat.Format8bppIndexed, PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb}

        ''' <summary>
        ''' Writes the PNG with the page's resolution as a pHYs chunk (libgdiplus writes none) and
        ''' Copyright and Source as tEXt chunks, after the header chunk.
        ''' </summary>
        Protected Overrides Sub Write(ByVal stream As Stream, ByVal bitmap As Bitmap)
            Dim png As Byte()
            Using memory As New MemoryStream
                bitmap.Save(memory, Format)
                png = memory.ToArray()
            End Using
            stream.Write(png, 0, 33)
            Dim perMetre = Function(dpi As Single) BitConverter.GetBytes(CInt(Math.Round(dpi / 0.0254))).Reverse()
            WriteChunk(stream, Text.Encoding.ASCII.GetBytes("pHYs").Concat(perMetre(bitmap.HorizontalResolution)).Concat(perMetre(bitmap.VerticalResolution)).Concat({CByte(1)}).ToArray())
            For Each item In {Tuple.Create("Copyright", Copyright), Tuple.Create("Source", Source)}
                If String.IsNullOrEmpty(item.Item2) Then Continue For
                WriteChunk(stream, Text.Encoding.GetEncoding(28591).GetBytes("tEXt" & item.Item1 & ChrW(0) & item.Item2))
            Next
            stream.Write(png, 33, png.Length - 33)
        End Sub

        ''' <summary>Writes a chunk whose body is its type and data, with its length and CRC.</summary>
        Private Shared Sub WriteChunk(ByVal stream As Stream, ByVal body As Byte())
            stream.Write(BitConverter.GetBytes(body.Length - 4).Reverse().ToArray(), 0, 4)
            stream.Write(body, 0, body.Length)
            stream.Write(BitConverter.GetBytes(Crc32(body)).Reverse().ToArray(), 0, 4)
        End Sub

        Private Shared Function Crc32(ByVal data As Byte()) As UInteger
            Dim crc As UInteger = &HFFFFFFFFUI
            For Each b As Byte In data
                crc = crc Xor b
                For k As Integer = 0 To 7
                    crc = If((crc And 1UI) <> 0, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
                Next
            Next
            Return crc Xor &HFFFFFFFFUI
        End Function
    End Class

    Public Class BmpEncoder
        Inherits GdiEncoder
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Bmp
        Public Overrides ReadOnly Property SupportedPixelFormats As PixelFormat() = Common

        ''' <summary>Puts the page's resolution in the header, where libgdiplus always writes 96 dpi.</summary>
        Protected Overrides Sub Write(ByVal stream As Stream, ByVal bitmap As Bitmap)
            Using memory As New MemoryStream
                bitmap.Save(memory, Format)
                Dim bmp As Byte() = memory.ToArray()
                BitConverter.GetBytes(CInt(Math.Round(bitmap.HorizontalResolution / 0.0254))).CopyTo(bmp, 38)
                BitConverter.GetBytes(CInt(Math.Round(bitmap.VerticalResolution / 0.0254))).CopyTo(bmp, 42)
                stream.Write(bmp, 0, bmp.Length)
            End Using
        End Sub
    End Class

    Public Class GifEncoder
        Inherits GdiEncoder
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Gif
        Public Overrides ReadOnly Property SupportedPixelFormats As PixelFormat() = Indexed
    End Class

    Public Class JpgEncoder
        Inherits GdiEncoder
        Public Property LossyQuality As Integer = 75
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Jpeg
        Public Overrides ReadOnly Property SupportedPixelFormats As PixelFormat() = Rgb

        Protected Overrides Sub Write(ByVal stream As Stream, ByVal bitmap As Bitmap)
            WriteJpeg(stream, bitmap, LossyQuality)
        End Sub

        Friend Shared Sub WriteJpeg(ByVal stream As Stream, ByVal bitmap As Bitmap, ByVal quality As Integer)
            Dim codec As ImageCodecInfo = ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid)
            Using parameters As New EncoderParameters(1)
                parameters.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, CLng(quality))
                bitmap.Save(stream, codec, parameters)
            End Using
        End Sub
    End Class

    ''' <summary>Encoders of formats this stand-in cannot write.</summary>
    Public MustInherit Class UnsupportedEncoder
        Inherits ImEncoder
        Public Overrides ReadOnly Property SupportedPixelFormats As PixelFormat() = Common
        Public Overrides Sub Save(ByVal stream As Stream, ByVal image As ImImage)
            Throw New NotSupportedException(Me.GetType().Name & " is not available in the ImageMan stand-in.")
        End Sub
    End Class

    Public Class PcxEncoder
        Inherits UnsupportedEncoder
    End Class

    Public Class DcxEncoder
        Inherits UnsupportedEncoder
        Public Property Append As Boolean
    End Class

    Public Class EmfEncoder
        Inherits UnsupportedEncoder
    End Class

    Public Class Jp2Encoder
        Inherits UnsupportedEncoder
        Public Property LossyQuality As Integer
    End Class

    ''' <summary>TIFF pages; with Append a page is added to the TIFF already in the stream.</summary>
    Public Class TifEncoder
        Inherits ImEncoder
        Public Property Append As Boolean
        Public Property Compression As TifCompression = TifCompression.Uncompressed
        Public Property JpegLossyQuality As Integer = 75

        Public Overrides ReadOnly Property SupportedPixelFormats As PixelFormat()
            Get
                Select Case Compression
                    Case TifCompression.CCITT, TifCompression.CCITTG4, TifCompression.RLE : Return Bilevel
                    Case TifCompression.JPEG : Return Rgb
                    Case Else : Return Common
                End Select
            End Get
        End Property

        Public Overrides Sub Save(ByVal stream As Stream, ByVal image As ImImage)
            Dim r As Raster = image.Data
            If r.Bits = 32 Then r = Commands.ModifyBitDepthCommand.Convert(r, 24, Commands.DitherOptions.None)
            Dim mode As String = If(Append AndAlso stream.Length > 0, "a", "w")
            If mode = "w" Then stream.SetLength(0)
            Using tiff As Tiff = Tiff.ClientOpen("stream", mode, stream, New KeepOpenStream)
                tiff.SetField(TiffTag.IMAGEWIDTH, r.Width)
                tiff.SetField(TiffTag.IMAGELENGTH, r.Height)
                tiff.SetField(TiffTag.XRESOLUTION, CDbl(image.Resolution.X))
                tiff.SetField(TiffTag.YRESOLUTION, CDbl(image.Resolution.Y))
                tiff.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH)
                tiff.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
                tiff.SetField(TiffTag.SUBFILETYPE, FileType.PAGE)
                Dim code As BitMiracle.LibTiff.Classic.Compression
                Select Case Compression
                    Case TifCompression.CCITT : code = BitMiracle.LibTiff.Classic.Compression.CCITTFAX3
                    Case TifCompression.CCITTG4 : code = BitMiracle.LibTiff.Classic.Compression.CCITTFAX4
                    Case TifCompression.RLE : code = BitMiracle.LibTiff.Classic.Compression.CCITTRLE
                    Case TifCompression.Lzw : code = BitMiracle.LibTiff.Classic.Compression.LZW
                    Case TifCompression.PACKBITS : code = BitMiracle.LibTiff.Classic.Compression.PACKBITS
                    Case TifCompression.JPEG : code = BitMiracle.LibTiff.Classic.Compression.JPEG
                    Case Else : code = BitMiracle.LibTiff.Classic.Compression.NONE
                End Select
                tiff.SetField(TiffTag.COMPRESSION, code)
                If code = BitMiracle.LibTiff.Classic.Compression.JPEG Then tiff.SetField(TiffTag.JPEGQUALITY, JpegLossyQuality)
                Dim gray As Boolean = r.Bits = 8 AndAlso New ImPalette(r.Palette).Grayscale AndAlso r.Palette.Length = 256 AndAlso r.Palette.Select(Function(c, i) c.R = i).All(Function(ok) ok)
                Dim line As Byte()
                If r.Bits = 1 Then
                    ' Bilevel pages are stored white-is-zero with 1 for black, as fax images are.
                    tiff.SetField(TiffTag.BITSPERSAMPLE, 1)
                    tiff.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                    tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE)
                    line = New Byte((r.Width + 7) \ 8 - 1) {}
                ElseIf r.Bits = 8 Then
                    tiff.SetField(TiffTag.BITSPERSAMPLE, 8)
                    tiff.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                    If gray Then
                        tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK)
                    Else
                        tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.PALETTE)
                        Dim channel = Function(shift As Integer) Enumerable.Range(0, 256).Select(Function(i) CShort(If(i < r.Palette.Length, ((r.Palette(i).ToArgb >> shift) And 255) * 257, 0))).ToArray()
                        tiff.SetField(TiffTag.COLORMAP, channel(16), channel(8), channel(0))
                    End If
                    line = New Byte(r.Width - 1) {}
                Else
                    tiff.SetField(TiffTag.BITSPERSAMPLE, 8)
                    tiff.SetField(TiffTag.SAMPLESPERPIXEL, 3)
                    tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB)
                    line = New Byte(r.Width * 3 - 1) {}
                End If
                tiff.SetField(TiffTag.ROWSPERSTRIP, If(code = BitMiracle.LibTiff.Classic.Compression.JPEG, 16, r.Height))
                For y As Integer = 0 To r.Height - 1
                    Array.Clear(line, 0, line.Length)
                    For x As Integer = 0 To r.Width - 1
                        Dim i As Integer = y * r.Width + x
                        Select Case r.Bits
                            Case 1 : If r.IsDark(i) Then line(x \ 8) = line(x \ 8) Or CByte(&H80 >> (x Mod 8))
                            Case 8 : line(x) = CByte(r.Pixels(i))
                            Case Else
                                line(x * 3) = CByte((r.Pixels(i) >> 16) And 255) : line(x * 3 + 1) = CByte((r.Pixels(i) >> 8) And 255) : line(x * 3 + 2) = CByte(r.Pixels(i) And 255)
                        End Select
                    Next
                    tiff.WriteScanline(line, y)
                Next
                tiff.WriteDirectory()
            End Using
        End Sub
    End Class

    ''' <summary>PDF pages through PDFsharp, each image filling a page of its physical size.</summary>
    Public Class PdfEncoder
        Inherits ImEncoder
        Public Property Append As Boolean
        Public Property Compression As PdfCompression = PdfCompression.NoCompression
        Public Property JpegLossyQuality As Integer = 75

        Public Overrides ReadOnly Property SupportedPixelFormats As PixelFormat()
            Get
                Select Case Compression
                    Case PdfCompression.CCITT, PdfCompression.CCITTG4, PdfCompression.RLE : Return Bilevel
                    Case PdfCompression.JPEG : Return Rgb
                    Case Else : Return Common
                End Select
            End Get
        End Property

        Public Overrides Sub Save(ByVal stream As Stream, ByVal image As ImImage)
            Dim document As PdfSharp.Pdf.PdfDocument
            If Append AndAlso stream.Length > 0 Then
                Dim existing As New MemoryStream
                stream.Position = 0
                stream.CopyTo(existing)
                existing.Position = 0
                document = PdfSharp.Pdf.IO.PdfReader.Open(existing, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            Else
                document = New PdfSharp.Pdf.PdfDocument()
            End If
            Using document
                Using picture As New MemoryStream
                    ' JPEG pages are embedded as JPEG (DCT); the others as BMP, which PDFsharp stores
                    ' flate-compressed, or CCITT-compressed when the page is bilevel.
                    Using bitmap As Bitmap = image.GetBitmapImage()
                        If Compression = PdfCompression.JPEG Then
                            JpgEncoder.WriteJpeg(picture, bitmap, JpegLossyQuality)
                        Else
                            bitmap.Save(picture, ImageFormat.Bmp)
                        End If
                    End Using
                    picture.Position = 0
                    Dim page As PdfSharp.Pdf.PdfPage = document.AddPage()
                    page.Width = PdfSharp.Drawing.XUnit.FromPoint(image.Width * 72.0 / image.Resolution.X)
                    page.Height = PdfSharp.Drawing.XUnit.FromPoint(image.Height * 72.0 / image.Resolution.Y)
                    Using graphics = PdfSharp.Drawing.XGraphics.FromPdfPage(page), picture2 = PdfSharp.Drawing.XImage.FromStream(picture)
                        graphics.DrawImage(picture2, 0, 0, page.Width.Point, page.Height.Point)
                    End Using
                    stream.SetLength(0)
                    document.Save(stream, False)
                End Using
            End Using
        End Sub
    End Class

End Namespace
