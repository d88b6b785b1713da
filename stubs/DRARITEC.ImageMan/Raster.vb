' Part of the DRARITEC ImageMan stand-in: the pixel store behind ImImage. Pixels are palette
' indexes for 1- and 8-bit images and ARGB values for 24- and 32-bit ones. Conversion to and from
' System.Drawing bitmaps goes through LockBits in the bitmap's own format.
Imports System.Runtime.InteropServices

Namespace DRARITEC.ImageMan

    Friend Class Raster
        Public Width, Height, Bits As Integer
        Public Pixels As Integer()
        Public Palette As Color()

        Public Sub New(ByVal width As Integer, ByVal height As Integer, ByVal bits As Integer, ByVal palette As Color())
            Me.Width = width : Me.Height = height : Me.Bits = bits
            Pixels = New Integer(width * height - 1) {}
            Me.Palette = If(bits <= 8, If(palette IsNot Nothing, CType(palette.Clone(), Color()), GrayPalette(bits)), Nothing)
        End Sub

        Public Function Copy() As Raster
            Dim r As New Raster(Width, Height, Bits, Palette)
            Array.Copy(Pixels, r.Pixels, Pixels.Length)
            Return r
        End Function

        Public Shared Function GrayPalette(ByVal bits As Integer) As Color()
            Dim n As Integer = 1 << bits
            Return Enumerable.Range(0, n).Select(Function(i) Color.FromArgb(i * 255 \ (n - 1), i * 255 \ (n - 1), i * 255 \ (n - 1))).ToArray()
        End Function

        Public Shared Function BitsOf(ByVal format As PixelFormat) As Integer
            Select Case format
                Case PixelFormat.Format1bppIndexed : Return 1
                Case PixelFormat.Format4bppIndexed, PixelFormat.Format8bppIndexed : Return 8
                Case PixelFormat.Format24bppRgb, PixelFormat.Format32bppRgb, PixelFormat.Format48bppRgb, PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565, PixelFormat.Format16bppGrayScale : Return 24
                Case Else : Return 32
            End Select
        End Function

        Public Shared Function FormatOf(ByVal bits As Integer) As PixelFormat
            Select Case bits
                Case 1 : Return PixelFormat.Format1bppIndexed
                Case 8 : Return PixelFormat.Format8bppIndexed
                Case 24 : Return PixelFormat.Format24bppRgb
                Case Else : Return PixelFormat.Format32bppArgb
            End Select
        End Function

        Public Shared Function Luma(ByVal argb As Integer) As Integer
            Return (((argb >> 16) And 255) * 299 + ((argb >> 8) And 255) * 587 + (argb And 255) * 114) \ 1000
        End Function

        ''' <summary>The ARGB colour of pixel i.</summary>
        Public Function Argb(ByVal i As Integer) As Integer
            If Bits <= 8 Then Return Palette(Math.Min(Pixels(i), Palette.Length - 1)).ToArgb
            Return Pixels(i)
        End Function

        Public Function IsDark(ByVal i As Integer) As Boolean
            Return Luma(Argb(i)) < 128
        End Function

        ''' <summary>The palette index nearest to an ARGB colour.</summary>
        Public Function Nearest(ByVal argb As Integer) As Integer
            Dim best As Integer = 0, bestDistance As Integer = Integer.MaxValue
            Dim c As Color = Color.FromArgb(argb)
            For i As Integer = 0 To Palette.Length - 1
                Dim d As Integer = (CInt(Palette(i).R) - c.R) ^ 2 + (CInt(Palette(i).G) - c.G) ^ 2 + (CInt(Palette(i).B) - c.B) ^ 2
                If d < bestDistance Then best = i : bestDistance = d
            Next
            Return best
        End Function

        ''' <summary>The value that stands for an ARGB colour in this raster (an index or the colour).</summary>
        Public Function ValueOf(ByVal argb As Integer) As Integer
            Return If(Bits <= 8, Nearest(argb), argb)
        End Function

        Public Shared Function FromBitmap(ByVal bitmap As Bitmap) As Raster
            Dim format As PixelFormat = bitmap.PixelFormat
            Dim bits As Integer = 0
            Select Case format
                Case PixelFormat.Format1bppIndexed : bits = 1
                Case PixelFormat.Format8bppIndexed : bits = 8
                Case PixelFormat.Format24bppRgb : bits = 24
                Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppRgb, PixelFormat.Format32bppPArgb : bits = 32
            End Select
            If bits = 0 Then
                ' Other formats are drawn onto a 32-bit bitmap first.
                Using b32 As New Bitmap(bitmap.Width, bitmap.Height, PixelFormat.Format32bppArgb)
                    Using g As Graphics = Graphics.FromImage(b32)
                        g.DrawImage(bitmap, 0, 0, bitmap.Width, bitmap.Height)
                    End Using
                    Return FromBitmap(b32)
                End Using
            End If
            Dim r As New Raster(bitmap.Width, bitmap.Height, bits, If(bits <= 8, bitmap.Palette.Entries, Nothing))
            If bits <= 8 AndAlso r.Palette.Length = 0 Then r.Palette = GrayPalette(bits)
            Dim white As Integer = If(bits = 1 AndAlso r.Palette.Length > 1 AndAlso Luma(r.Palette(0).ToArgb) > Luma(r.Palette(1).ToArgb), 0, 1)
            Dim data As BitmapData = bitmap.LockBits(New Rectangle(0, 0, r.Width, r.Height), ImageLockMode.ReadOnly, format)
            Dim bytes(data.Stride * r.Height - 1) As Byte
            Marshal.Copy(data.Scan0, bytes, 0, bytes.Length)
            bitmap.UnlockBits(data)
            For y As Integer = 0 To r.Height - 1
                Dim row As Integer = y * data.Stride
                For x As Integer = 0 To r.Width - 1
                    Dim v As Integer
                    Select Case bits
                        ' libgdiplus gives some 1-bit clones a stride a byte short; those last pixels read as white.
                        Case 1 : v = If(x \ 8 < data.Stride, (bytes(row + x \ 8) >> (7 - x Mod 8)) And 1, white)
                        Case 8 : v = bytes(row + x)
                        Case 24 : v = &HFF000000 Or (CInt(bytes(row + x * 3 + 2)) << 16) Or (CInt(bytes(row + x * 3 + 1)) << 8) Or bytes(row + x * 3)
                        Case Else : v = BitConverter.ToInt32(bytes, row + x * 4) Or If(format = PixelFormat.Format32bppRgb, &HFF000000, 0)
                    End Select
                    r.Pixels(y * r.Width + x) = v
                Next
            Next
            Return r
        End Function

        Public Function ToBitmap() As Bitmap
            Dim format As PixelFormat = FormatOf(Bits)
            Dim bitmap As New Bitmap(Width, Height, format)
            If Bits <= 8 Then
                Dim p As ColorPalette = bitmap.Palette
                For i As Integer = 0 To Math.Min(p.Entries.Length, Palette.Length) - 1
                    p.Entries(i) = Palette(i)
                Next
                bitmap.Palette = p
            End If
            Dim data As BitmapData = bitmap.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, format)
            Dim bytes(data.Stride * Height - 1) As Byte
            For y As Integer = 0 To Height - 1
                Dim row As Integer = y * data.Stride
                For x As Integer = 0 To Width - 1
                    Dim v As Integer = Pixels(y * Width + x)
                    Select Case Bits
                        Case 1 : If v <> 0 Then bytes(row + x \ 8) = bytes(row + x \ 8) Or CByte(&H80 >> (x Mod 8))
                        Case 8 : bytes(row + x) = CByte(v And 255)
                        Case 24
                            bytes(row + x * 3) = CByte(v And 255) : bytes(row + x * 3 + 1) = CByte((v >> 8) And 255) : bytes(row + x * 3 + 2) = CByte((v >> 16) And 255)
                        Case Else : Array.Copy(BitConverter.GetBytes(v), 0, bytes, row + x * 4, 4)
                    End Select
                Next
            Next
            Marshal.Copy(bytes, 0, data.Scan0, bytes.Length)
            bitmap.UnlockBits(data)
            Return bitmap
        End Function

        ''' <summary>A copy of an area, clipped to the raster.</summary>
        Public Function Crop(ByVal area As Rectangle) As Raster
            area.Intersect(New Rectangle(0, 0, Width, Height))
            Dim r As New Raster(Math.Max(area.Width, 1), Math.Max(area.Height, 1), Bits, Palette)
            For y As Integer = 0 To area.Height - 1
                Array.Copy(Pixels, (area.Y + y) * Width + area.X, r.Pixels, y * r.Width, area.Width)
            Next
            Return r
        End Function
    End Class

End Namespace
