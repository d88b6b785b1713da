' Stand-in for the AForge.NET imaging library (AForge.Imaging, AForge.Imaging.Filters), which the
' suite's image part calls for binarization. Only the called members: the threshold finders
' (iterative, Otsu, SIS), Bradley local thresholding, Bayer/Burkes/Floyd-Steinberg dithering,
' Threshold, Invert and Image.SetGrayscalePalette. Filters read any 1-, 8-, 24- or 32-bit bitmap as
' grey levels. Apply returns a 1-bit bitmap (0 black, 1 white): Mono's Bitmap.Clone cannot change
' the pixel format, so a 1-bit result is what lets the caller's 1-bit clone come out 1-bit.
Imports System.Runtime.InteropServices

Namespace AForge.Imaging

    Public NotInheritable Class Image
        ''' <summary>Gives an 8-bit indexed bitmap the 256-level grey ramp.</summary>
        Public Shared Sub SetGrayscalePalette(ByVal image As Bitmap)
            ' AForge throws UnsupportedImageFormatException, a subclass of ArgumentException, with
            ' this message; this stub throws a plain ArgumentException, so a Catch for the AForge
            ' type will not catch it.
            If image.PixelFormat <> PixelFormat.Format8bppIndexed Then Throw New ArgumentException("Source image is not 8 bpp image.")
            Dim palette As ColorPalette = image.Palette
            For i As Integer = 0 To 255
                palette.Entries(i) = Color.FromArgb(i, i, i)
            Next
            image.Palette = palette
        End Sub
    End Class

End Namespace

Namespace AForge.Imaging.Filters

    Public Interface IFilter
        Function Apply(ByVal image As Bitmap) As Bitmap
    End Interface

    Public Interface IInPlaceFilter
        Sub ApplyInPlace(ByVal image As Bitmap)
    End Interface

    ''' <summary>Grey levels of a bitmap, and the bitmap's raw bytes for in-place filters.</summary>
    Friend Class Pixels
        Public Width, Height, Stride, Bytes As Integer
        Public Data As Byte()
        Public Gray As Integer()
        Public Format As PixelFormat

        Public Sub New(ByVal image As Bitmap)
            Width = image.Width : Height = image.Height : Format = image.PixelFormat
            Bytes = If(Format = PixelFormat.Format8bppIndexed, 1, If(Format = PixelFormat.Format24bppRgb, 3, If(Format = PixelFormat.Format1bppIndexed, 0, 4)))
            Dim readFormat As PixelFormat = If(Bytes = 4, PixelFormat.Format32bppArgb, Format)
            Dim locked As BitmapData = image.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, readFormat)
            Stride = locked.Stride
            Data = New Byte(Stride * Height - 1) {}
            Marshal.Copy(locked.Scan0, Data, 0, Data.Length)
            image.UnlockBits(locked)
            Dim palette As Color() = If(Bytes <= 1, image.Palette.Entries, Nothing)
            Gray = New Integer(Width * Height - 1) {}
            For y As Integer = 0 To Height - 1
                For x As Integer = 0 To Width - 1
                    Dim p As Integer = y * Stride + x * Bytes
                    Dim c As Color
                    Select Case Bytes
                        Case 0 : c = palette((Data(y * Stride + x \ 8) >> (7 - x Mod 8)) And 1)
                        ' An 8-bit index is looked up in the palette here, whereas AForge takes an
                        ' 8bpp indexed byte as the grey level itself, so a non-grey palette gives
                        ' levels AForge would not.
                        Case 1 : c = palette(Data(p))
                        ' AForge's threshold and dithering filters reject 24- and 32-bit colour
                        ' with UnsupportedImageFormatException, but here colour is weighted into
                        ' grey: pure red gives 255 * 299 \ 1000 = 76.
                        Case Else : c = Color.FromArgb(Data(p + 2), Data(p + 1), Data(p))
                    End Select
                    Gray(y * Width + x) = (c.R * 299 + c.G * 587 + c.B * 114) \ 1000
                Next
            Next
        End Sub

        ''' <summary>Writes grey levels back into the bitmap in its own format.</summary>
        Public Sub Store(ByVal image As Bitmap, ByVal values As Integer())
            For y As Integer = 0 To Height - 1
                For x As Integer = 0 To Width - 1
                    Dim v As Integer = values(y * Width + x), p As Integer = y * Stride + x * Bytes
                    Select Case Bytes
                        Case 0
                            Dim mask As Byte = CByte(&H80 >> (x Mod 8))
                            Data(y * Stride + x \ 8) = If(v >= 128, Data(y * Stride + x \ 8) Or mask, Data(y * Stride + x \ 8) And Not mask)
                        Case 1 : Data(p) = CByte(v)
                        Case Else : Data(p) = CByte(v) : Data(p + 1) = CByte(v) : Data(p + 2) = CByte(v)
                    End Select
                Next
            Next
            Dim locked As BitmapData = image.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, If(Bytes = 4, PixelFormat.Format32bppArgb, Format))
            Marshal.Copy(Data, 0, locked.Scan0, Data.Length)
            image.UnlockBits(locked)
        End Sub

        ''' <summary>A new 1-bit bitmap, white where the flag is set, with the source's resolution.</summary>
        Public Shared Function Bilevel(ByVal source As Bitmap, ByVal white As Boolean()) As Bitmap
            Dim w As Integer = source.Width, h As Integer = source.Height
            Dim result As New Bitmap(w, h, PixelFormat.Format1bppIndexed)
            result.SetResolution(source.HorizontalResolution, source.VerticalResolution)
            Dim palette As ColorPalette = result.Palette
            palette.Entries(0) = Color.Black : palette.Entries(1) = Color.White
            result.Palette = palette
            Dim locked As BitmapData = result.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed)
            Dim data(locked.Stride * h - 1) As Byte
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    If white(y * w + x) Then data(y * locked.Stride + x \ 8) = data(y * locked.Stride + x \ 8) Or CByte(&H80 >> (x Mod 8))
                Next
            Next
            Marshal.Copy(data, 0, locked.Scan0, data.Length)
            result.UnlockBits(locked)
            Return result
        End Function

        Public Function Values(ByVal area As Rectangle) As IEnumerable(Of Integer)
            area.Intersect(New Rectangle(0, 0, Width, Height))
            Return Enumerable.Range(area.Y, area.Height).SelectMany(Function(y) Enumerable.Range(y * Width + area.X, area.Width).Select(Function(i) Gray(i)))
        End Function
    End Class

    ''' <summary>Binarization at a threshold that each subclass finds from the image.</summary>
    Public MustInherit Class ThresholdFinder
        Implements IFilter

        Public Function CalculateThreshold(ByVal image As Bitmap, ByVal rect As Rectangle) As Integer
            Return Find(New Pixels(image), rect)
        End Function

        Friend MustOverride Function Find(ByVal pixels As Pixels, ByVal rect As Rectangle) As Integer

        ''' <summary>Pixels at or above the threshold become white.</summary>
        Public Function Apply(ByVal image As Bitmap) As Bitmap Implements IFilter.Apply
            Dim p As New Pixels(image)
            Dim t As Integer = Find(p, New Rectangle(0, 0, p.Width, p.Height))
            Return Pixels.Bilevel(image, p.Gray.Select(Function(v) v >= t).ToArray())
        End Function

        Friend Shared Function Histogram(ByVal values As IEnumerable(Of Integer)) As Long()
            Dim counts(255) As Long
            For Each v As Integer In values
                counts(v) += 1
            Next
            Return counts
        End Function
    End Class

    ''' <summary>Iterates t = (mean below t + mean at or above t) / 2 from 128 until it settles.</summary>
    Public Class IterativeThreshold
        Inherits ThresholdFinder
        Public Property MinimumError As Integer = 0

        Friend Overrides Function Find(ByVal pixels As Pixels, ByVal rect As Rectangle) As Integer
            Dim h As Long() = Histogram(pixels.Values(rect))
            Dim t As Integer = 128
            For round As Integer = 1 To 256
                Dim mean = Function(a As Integer, b As Integer) As Double
                               Dim n As Long = 0, s As Long = 0
                               For v As Integer = a To b
                                   n += h(v) : s += h(v) * v
                               Next
                               Return If(n = 0, a, s / n)
                           End Function
                Dim nt As Integer = CInt((mean(0, t - 1) + mean(t, 255)) / 2)
                Dim changed As Boolean = Math.Abs(nt - t) > MinimumError
                t = nt
                If Not changed Then Exit For
            Next
            Return t
        End Function
    End Class

    ''' <summary>Otsu: the threshold that maximizes the variance between the two classes.</summary>
    Public Class OtsuThreshold
        Inherits ThresholdFinder

        Friend Overrides Function Find(ByVal pixels As Pixels, ByVal rect As Rectangle) As Integer
            Dim h As Long() = Histogram(pixels.Values(rect))
            Dim total As Long = h.Sum(), sum As Double = Enumerable.Range(0, 256).Sum(Function(v) CDbl(v) * h(v))
            Dim best As Integer = 0, bestVariance As Double = -1, n0 As Long = 0, s0 As Double = 0
            For t As Integer = 1 To 255
                n0 += h(t - 1) : s0 += (t - 1) * h(t - 1)
                Dim n1 As Long = total - n0
                If n0 = 0 OrElse n1 = 0 Then Continue For
                Dim m0 As Double = s0 / n0, m1 As Double = (sum - s0) / n1
                Dim variance As Double = CDbl(n0) * n1 * (m0 - m1) ^ 2
                If variance > bestVariance Then bestVariance = variance : best = t
            Next
            Return best
        End Function
    End Class

    ''' <summary>Simple image statistics: the mean of the grey levels weighted by the local gradient.</summary>
    Public Class SISThreshold
        Inherits ThresholdFinder

        Friend Overrides Function Find(ByVal pixels As Pixels, ByVal rect As Rectangle) As Integer
            rect.Intersect(New Rectangle(0, 0, pixels.Width, pixels.Height))
            Dim weights As Double = 0, total As Double = 0, g As Integer() = pixels.Gray, w As Integer = pixels.Width
            For y As Integer = rect.Top + 1 To rect.Bottom - 2
                For x As Integer = rect.Left + 1 To rect.Right - 2
                    Dim i As Integer = y * w + x
                    Dim e As Integer = Math.Max(Math.Abs(g(i + 1) - g(i - 1)), Math.Abs(g(i + w) - g(i - w)))
                    weights += e : total += e * g(i)
                Next
            Next
            Return If(weights = 0, 128, CInt(total / weights))
        End Function
    End Class

    ''' <summary>Sets pixels at or above ThresholdValue to white and the rest to black, in place.</summary>
    Public Class Threshold
        Implements IInPlaceFilter
        Public Property ThresholdValue As Integer = 128

        ''' <summary>
        ''' AForge's Threshold accepts only 8bpp grayscale and throws for other formats; this stub
        ''' accepts any format and writes 0 or 255 into all three channels of a colour image.
        ''' </summary>
        Public Sub ApplyInPlace(ByVal image As Bitmap) Implements IInPlaceFilter.ApplyInPlace
            Dim p As New Pixels(image)
            p.Store(image, p.Gray.Select(Function(v) If(v >= ThresholdValue, 255, 0)).ToArray())
        End Sub
    End Class

    Public Class Invert
        Implements IInPlaceFilter

        Public Sub ApplyInPlace(ByVal image As Bitmap) Implements IInPlaceFilter.ApplyInPlace
            Dim p As New Pixels(image)
            If p.Bytes = 1 Then
                ' Indexed pixels are inverted as values, whatever the palette says.
                p.Store(image, Enumerable.Range(0, p.Width * p.Height).Select(Function(i) 255 - p.Data((i \ p.Width) * p.Stride + i Mod p.Width)).ToArray())
            Else
                ' AForge's Invert turns each colour channel into 255 minus itself and keeps the
                ' hue, but here a 24- or 32-bit image comes out as its inverted grey level. A
                ' 1-bit image, which AForge rejects, is inverted through its palette.
                p.Store(image, p.Gray.Select(Function(v) 255 - v).ToArray())
            End If
        End Sub
    End Class

    ''' <summary>Bradley local thresholding: black where a pixel is darker than its window's mean by the limit.</summary>
    Public Class BradleyLocalThresholding
        Implements IFilter
        Public Property WindowSize As Integer = 41
        Public Property PixelBrightnessDifferenceLimit As Single = 0.15F

        Public Function Apply(ByVal image As Bitmap) As Bitmap Implements IFilter.Apply
            Dim p As New Pixels(image)
            Dim w As Integer = p.Width, h As Integer = p.Height, r As Integer = WindowSize \ 2
            Dim sums(w, h) As Long
            For y As Integer = 1 To h
                For x As Integer = 1 To w
                    sums(x, y) = p.Gray((y - 1) * w + x - 1) + sums(x - 1, y) + sums(x, y - 1) - sums(x - 1, y - 1)
                Next
            Next
            Dim white(w * h - 1) As Boolean
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim x1 As Integer = Math.Max(x - r, 0), y1 As Integer = Math.Max(y - r, 0), x2 As Integer = Math.Min(x + r + 1, w), y2 As Integer = Math.Min(y + r + 1, h)
                    Dim mean As Double = (sums(x2, y2) - sums(x1, y2) - sums(x2, y1) + sums(x1, y1)) / ((x2 - x1) * (y2 - y1))
                    white(y * w + x) = p.Gray(y * w + x) >= mean * (1 - PixelBrightnessDifferenceLimit)
                Next
            Next
            Return Pixels.Bilevel(image, white)
        End Function
    End Class

    Public Class BayerDithering
        Implements IFilter
        Private Shared ReadOnly Matrix As Integer(,) = {{0, 192, 48, 240}, {128, 64, 176, 112}, {32, 224, 16, 208}, {160, 96, 144, 80}}

        Public Function Apply(ByVal image As Bitmap) As Bitmap Implements IFilter.Apply
            Dim p As New Pixels(image)
            Return Pixels.Bilevel(image, p.Gray.Select(Function(v, i) v > Matrix((i \ p.Width) Mod 4, (i Mod p.Width) Mod 4)).ToArray())
        End Function
    End Class

    ''' <summary>Error diffusion to black and white with a subclass's weights (dx, dy, share).</summary>
    Public MustInherit Class ErrorDiffusionDithering
        Implements IFilter
        Protected MustOverride ReadOnly Property Weights As Double(,)

        Public Function Apply(ByVal image As Bitmap) As Bitmap Implements IFilter.Apply
            Dim p As New Pixels(image)
            Dim v As Double() = p.Gray.Select(Function(g) CDbl(g)).ToArray(), white(v.Length - 1) As Boolean
            For y As Integer = 0 To p.Height - 1
                For x As Integer = 0 To p.Width - 1
                    Dim i As Integer = y * p.Width + x
                    white(i) = v(i) >= 128
                    Dim err As Double = v(i) - If(white(i), 255, 0)
                    For k As Integer = 0 To Weights.GetLength(0) - 1
                        Dim nx As Integer = x + CInt(Weights(k, 0)), ny As Integer = y + CInt(Weights(k, 1))
                        If nx >= 0 AndAlso nx < p.Width AndAlso ny < p.Height Then v(ny * p.Width + nx) += err * Weights(k, 2)
                    Next
                Next
            Next
            Return Pixels.Bilevel(image, white)
        End Function
    End Class

    Public Class BurkesDithering
        Inherits ErrorDiffusionDithering
        Protected Overrides ReadOnly Property Weights As Double(,) = {{1, 0, 8 / 32}, {2, 0, 4 / 32}, {-2, 1, 2 / 32}, {-1, 1, 4 / 32}, {0, 1, 8 / 32}, {1, 1, 4 / 32}, {2, 1, 2 / 32}}
    End Class

    Public Class FloydSteinbergDithering
        Inherits ErrorDiffusionDithering
        Protected Overrides ReadOnly Property Weights As Double(,) = {{1, 0, 7 / 16}, {-1, 1, 3 / 16}, {0, 1, 5 / 16}, {1, 1, 1 / 16}}
    End Class

End Namespace
