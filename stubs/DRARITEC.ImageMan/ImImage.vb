' Stand-in for DRARITEC ImageMan's image classes (ImImage, ImPalette, Resolution), which the
' suite's image part (037's ImageCollection) calls. The vendor library is not in the repository.
' Only the members the suite calls are here; the pixels live in a Raster and are handled with
' System.Drawing (libgdiplus under Mono).
Imports System.Runtime.InteropServices

Namespace DRARITEC.ImageMan

    Public Enum ResolutionUnits
        DotsPerInch
        DotsPerCentimeter
    End Enum

    Public Class Resolution
        Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal units As ResolutionUnits)
            Me.X = If(units = ResolutionUnits.DotsPerCentimeter, CInt(x * 2.54), x)
            Me.Y = If(units = ResolutionUnits.DotsPerCentimeter, CInt(y * 2.54), y)
        End Sub
        ''' <summary>Dots per inch.</summary>
        Public ReadOnly Property X As Integer
        Public ReadOnly Property Y As Integer
    End Class

    ''' <summary>A copy of an image's palette; assign it back to ImImage.Palette to apply changes.</summary>
    Public Class ImPalette
        Public Property Colors As Color()

        Public Sub New(ByVal colors As Color())
            Me.Colors = If(colors Is Nothing, New Color() {}, CType(colors.Clone(), Color()))
        End Sub

        Public ReadOnly Property ColorsUsed As Integer
            Get
                Return Colors.Length
            End Get
        End Property

        Public ReadOnly Property Grayscale As Boolean
            Get
                Return Colors.Length > 0 AndAlso Colors.All(Function(c) c.R = c.G AndAlso c.G = c.B)
            End Get
        End Property

        ''' <summary>True when the first entry is the darkest one (black is index 0).</summary>
        Public ReadOnly Property BlackIsZero As Boolean
            Get
                Return Colors.Length = 0 OrElse Raster.Luma(Colors(0).ToArgb) <= Colors.Min(Function(c) Raster.Luma(c.ToArgb))
            End Get
        End Property
    End Class

    ''' <summary>One page: a raster plus resolution and a caller's tag.</summary>
    Public Class ImImage
        Implements IDisposable

        Friend Data As Raster

        Public Property Tag As Object
        Public Property Resolution As Resolution = New Resolution(96, 96, ResolutionUnits.DotsPerInch)

        Friend Sub New(ByVal data As Raster, ByVal resolution As Resolution)
            Me.Data = data
            If resolution IsNot Nothing Then Me.Resolution = resolution
        End Sub

        Public Sub New(ByVal bitmap As Bitmap)
            Me.New(Raster.FromBitmap(bitmap), New Resolution(CInt(bitmap.HorizontalResolution), CInt(bitmap.VerticalResolution), ResolutionUnits.DotsPerInch))
        End Sub

        ''' <summary>A blank page of the given format filled with the background colour.</summary>
        Public Sub New(ByVal width As Integer, ByVal height As Integer, ByVal format As PixelFormat, ByVal background As Color, ByVal palette As ImPalette)
            Dim bits As Integer = Raster.BitsOf(format)
            Dim colors As Color() = Nothing
            If bits <= 8 Then colors = If(palette IsNot Nothing AndAlso palette.ColorsUsed > 0, palette.Colors, Raster.GrayPalette(bits))
            Data = New Raster(width, height, bits, colors)
            Dim value As Integer = If(bits <= 8, Data.Nearest(background.ToArgb), background.ToArgb)
            For i As Integer = 0 To Data.Pixels.Length - 1
                Data.Pixels(i) = value
            Next
        End Sub

        Public ReadOnly Property Width As Integer
            Get
                Return Data.Width
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return Data.Height
            End Get
        End Property

        Public ReadOnly Property BitDepth As Integer
            Get
                Return Data.Bits
            End Get
        End Property

        Public ReadOnly Property PixelFormat As PixelFormat
            Get
                Return Raster.FormatOf(Data.Bits)
            End Get
        End Property

        Public Property Palette As ImPalette
            Get
                Return New ImPalette(Data.Palette)
            End Get
            Set(ByVal value As ImPalette)
                If Data.Palette IsNot Nothing AndAlso value IsNot Nothing Then Data.Palette = CType(value.Colors.Clone(), Color())
            End Set
        End Property

        Public Function Clone() As ImImage
            Return New ImImage(Data.Copy(), Resolution) With {.Tag = Tag}
        End Function

        ''' <summary>A new Bitmap of the page; the caller disposes it.</summary>
        Public Function GetBitmapImage() As Bitmap
            Dim bitmap As Bitmap = Data.ToBitmap()
            bitmap.SetResolution(Resolution.X, Resolution.Y)
            Return bitmap
        End Function

        ''' <summary>There are no GDI DIB sections under Mono: a packed DIB (header, palette, bits) in global memory.</summary>
        Public ReadOnly Property DibSection As IntPtr
            Get
                Using bitmap As Bitmap = GetBitmapImage(), stream As New MemoryStream
                    bitmap.Save(stream, ImageFormat.Bmp)
                    Dim bytes As Byte() = stream.ToArray()
                    Dim memory As IntPtr = Marshal.AllocHGlobal(bytes.Length - 14)
                    Marshal.Copy(bytes, 14, memory, bytes.Length - 14)
                    Return memory
                End Using
            End Get
        End Property

        Public Sub CopyToClipboard()
            Using bitmap As Bitmap = GetBitmapImage()
                System.Windows.Forms.Clipboard.SetImage(bitmap)
            End Using
        End Sub

        Public Shared Function PasteFromClipboard() As ImImage
            Using image As System.Drawing.Image = System.Windows.Forms.Clipboard.GetImage()
                If image Is Nothing Then Return Nothing
                Using bitmap As New Bitmap(image)
                    Return New ImImage(bitmap)
                End Using
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
