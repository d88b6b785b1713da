' Stand-in for DRARITEC ImageMan's image commands (DRARITEC.ImageMan.Commands): bit-depth change
' with dithering, scale, merge, rotate, deskew, despeckle, crop, border cleaning, invert and
' thumbnail. Only the members the suite calls; each Process returns a new ImImage and leaves its
' argument as it was.
Namespace DRARITEC.ImageMan.Commands

    Public Enum DitherOptions
        None
        Bayer
        Burkes
        FloydSteinberg
    End Enum

    Public Enum PaletteOptions
        InputPalette
    End Enum

    Public Enum ScaleOptions
        Smooth
    End Enum

    Public Enum MergeOperations
        Copy
    End Enum

    Public MustInherit Class ImCommand
        Public MustOverride Function Process(ByVal image As ImImage) As ImImage

        Friend Shared Function Result(ByVal data As Raster, ByVal source As ImImage) As ImImage
            Return New ImImage(data, source.Resolution) With {.Tag = source.Tag}
        End Function

        ''' <summary>The lightest value of a raster (its white), as an index or a colour.</summary>
        Friend Shared Function Lightest(ByVal r As Raster) As Integer
            If r.Bits > 8 Then Return Color.White.ToArgb
            Dim best As Integer = 0
            For i As Integer = 1 To r.Palette.Length - 1
                If Raster.Luma(r.Palette(i).ToArgb) > Raster.Luma(r.Palette(best).ToArgb) Then best = i
            Next
            Return best
        End Function

        ''' <summary>Rotates clockwise by the angle in degrees (nearest neighbour), into the bounding box or the same size.</summary>
        Friend Shared Function Rotate(ByVal r As Raster, ByVal degrees As Double, ByVal background As Integer, ByVal keepSize As Boolean) As Raster
            Dim a As Double = degrees * Math.PI / 180, c As Double = Math.Cos(a), s As Double = Math.Sin(a)
            Dim w As Integer = r.Width, h As Integer = r.Height
            If Not keepSize Then
                w = CInt(Math.Round(Math.Abs(r.Width * c) + Math.Abs(r.Height * s)))
                h = CInt(Math.Round(Math.Abs(r.Width * s) + Math.Abs(r.Height * c)))
            End If
            Dim o As New Raster(w, h, r.Bits, r.Palette)
            Dim cx As Double = (r.Width - 1) / 2, cy As Double = (r.Height - 1) / 2, ox As Double = (w - 1) / 2, oy As Double = (h - 1) / 2
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim dx As Double = x - ox, dy As Double = y - oy
                    Dim sx As Integer = CInt(Math.Round(cx + dx * c + dy * s)), sy As Integer = CInt(Math.Round(cy - dx * s + dy * c))
                    o.Pixels(y * w + x) = If(sx >= 0 AndAlso sy >= 0 AndAlso sx < r.Width AndAlso sy < r.Height, r.Pixels(sy * r.Width + sx), background)
                Next
            Next
            Return o
        End Function

        ''' <summary>Resizes; indexed images by nearest neighbour, colour ones smoothly through GDI+.</summary>
        Friend Shared Function Resize(ByVal r As Raster, ByVal width As Integer, ByVal height As Integer) As Raster
            width = Math.Max(width, 1) : height = Math.Max(height, 1)
            If r.Bits > 8 Then
                Using source As Bitmap = r.ToBitmap(), target As New Bitmap(width, height, Raster.FormatOf(r.Bits))
                    Using g As Graphics = Graphics.FromImage(target)
                        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                        g.DrawImage(source, New Rectangle(0, 0, width, height))
                    End Using
                    Return Raster.FromBitmap(target)
                End Using
            End If
            Dim o As New Raster(width, height, r.Bits, r.Palette)
            For y As Integer = 0 To height - 1
                Dim sy As Integer = Math.Min(CInt(Math.Floor((y + 0.5) * r.Height / height)), r.Height - 1)
                For x As Integer = 0 To width - 1
                    o.Pixels(y * width + x) = r.Pixels(sy * r.Width + Math.Min(CInt(Math.Floor((x + 0.5) * r.Width / width)), r.Width - 1))
                Next
            Next
            Return o
        End Function
    End Class

    ''' <summary>Changes the bit depth (1, 8, 24 or 32), dithering where colours are lost.</summary>
    Public Class ModifyBitDepthCommand
        Inherits ImCommand

        Public Property BitDepth As Integer = 8
        Public Property DitherOption As DitherOptions = DitherOptions.None
        Public Property PaletteOption As PaletteOptions = PaletteOptions.InputPalette

        ''' <summary>Sets the target bit depth from a pixel format.</summary>
        Public Property PixelFormat As PixelFormat
            Get
                Return Raster.FormatOf(BitDepth)
            End Get
            Set(ByVal value As PixelFormat)
                BitDepth = Raster.BitsOf(value)
            End Set
        End Property

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Dim bits As Integer = Raster.BitsOf(Raster.FormatOf(BitDepth))
            Return Result(Convert(image.Data, bits, DitherOption), image)
        End Function

        Friend Shared Function Convert(ByVal r As Raster, ByVal bits As Integer, ByVal dither As DitherOptions) As Raster
            If bits = r.Bits Then Return r.Copy()
            Dim n As Integer = r.Pixels.Length
            If bits > 8 Then
                Dim o As New Raster(r.Width, r.Height, bits, Nothing)
                For i As Integer = 0 To n - 1
                    o.Pixels(i) = r.Argb(i) Or If(bits = 24, &HFF000000, 0)
                Next
                Return o
            End If
            If bits = 1 Then
                Dim luma(n - 1) As Double
                For i As Integer = 0 To n - 1
                    luma(i) = Raster.Luma(r.Argb(i))
                Next
                Dim white As Boolean() = Quantize(luma, r.Width, r.Height, 1, dither).Select(Function(v) v >= 128).ToArray()
                Dim o As New Raster(r.Width, r.Height, 1, {Color.Black, Color.White})
                For i As Integer = 0 To n - 1
                    o.Pixels(i) = If(white(i), 1, 0)
                Next
                Return o
            End If
            ' To 8 bits: a 1-bit image keeps its two entries.
            If r.Bits < 8 Then
                Dim o As Raster = r.Copy()
                o.Bits = 8
                Return o
            End If
            ' Grey images get the 256-level grey ramp.
            If r.Pixels.All(Function(p) ((p >> 16) And 255) = ((p >> 8) And 255) AndAlso ((p >> 8) And 255) = (p And 255)) Then
                Dim o As New Raster(r.Width, r.Height, 8, Raster.GrayPalette(8))
                For i As Integer = 0 To n - 1
                    o.Pixels(i) = r.Pixels(i) And 255
                Next
                Return o
            End If
            Dim colors As New Dictionary(Of Integer, Integer)
            For i As Integer = 0 To n - 1
                Dim v As Integer = r.Pixels(i) Or &HFF000000
                If Not colors.ContainsKey(v) Then colors(v) = colors.Count
                If colors.Count > 256 Then Exit For
            Next
            If colors.Count <= 256 Then
                ' Few enough colours: an exact palette, darkest first so black is index 0.
                Dim keys As Integer() = colors.Keys.OrderBy(Function(k) Raster.Luma(k)).ToArray()
                Dim o As New Raster(r.Width, r.Height, 8, keys.Select(Function(k) Color.FromArgb(k)).ToArray())
                For i As Integer = 0 To keys.Length - 1
                    colors(keys(i)) = i
                Next
                For i As Integer = 0 To n - 1
                    o.Pixels(i) = colors(r.Pixels(i) Or &HFF000000)
                Next
                Return o
            End If
            ' Otherwise a 6x6x6 colour cube, each channel dithered on its own.
            Dim channels(2)() As Double
            For c As Integer = 0 To 2
                Dim shift As Integer = 16 - 8 * c
                channels(c) = Quantize(r.Pixels.Select(Function(p) CDbl((p >> shift) And 255)).ToArray(), r.Width, r.Height, 5, dither)
            Next
            Dim cube As New List(Of Color)
            For rr As Integer = 0 To 5 : For gg As Integer = 0 To 5 : For bb As Integer = 0 To 5
                        cube.Add(Color.FromArgb(rr * 51, gg * 51, bb * 51))
                    Next : Next : Next
            Dim q As New Raster(r.Width, r.Height, 8, cube.ToArray())
            For i As Integer = 0 To n - 1
                q.Pixels(i) = CInt(channels(0)(i) / 51) * 36 + CInt(channels(1)(i) / 51) * 6 + CInt(channels(2)(i) / 51)
            Next
            Return q
        End Function

        ''' <summary>Quantizes 0-255 values to steps+1 evenly spaced levels with the dither given.</summary>
        Private Shared Function Quantize(ByVal values As Double(), ByVal w As Integer, ByVal h As Integer, ByVal steps As Integer, ByVal dither As DitherOptions) As Double()
            Dim size As Double = 255 / steps
            Dim v As Double() = CType(values.Clone(), Double())
            Dim bayer As Integer(,) = {{0, 8, 2, 10}, {12, 4, 14, 6}, {3, 11, 1, 9}, {15, 7, 13, 5}}
            Dim kernel As Double(,)
            If dither = DitherOptions.Burkes Then
                kernel = {{1, 0, 8 / 32}, {2, 0, 4 / 32}, {-2, 1, 2 / 32}, {-1, 1, 4 / 32}, {0, 1, 8 / 32}, {1, 1, 4 / 32}, {2, 1, 2 / 32}}
            Else
                kernel = {{1, 0, 7 / 16}, {-1, 1, 3 / 16}, {0, 1, 5 / 16}, {1, 1, 1 / 16}}
            End If
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim i As Integer = y * w + x
                    Dim old As Double = Math.Max(0, Math.Min(255, v(i)))
                    Dim level As Double
                    If dither = DitherOptions.Bayer Then
                        level = Math.Floor(old / size + (bayer(y Mod 4, x Mod 4) + 0.5) / 16) * size
                    Else
                        level = Math.Round(old / size) * size
                    End If
                    level = Math.Max(0, Math.Min(255, level))
                    v(i) = level
                    If dither = DitherOptions.Burkes OrElse dither = DitherOptions.FloydSteinberg Then
                        Dim err As Double = old - level
                        For k As Integer = 0 To kernel.GetLength(0) - 1
                            Dim nx As Integer = x + CInt(kernel(k, 0)), ny As Integer = y + CInt(kernel(k, 1))
                            If nx >= 0 AndAlso nx < w AndAlso ny < h Then v(ny * w + nx) += err * kernel(k, 2)
                        Next
                    End If
                Next
            Next
            Return v
        End Function
    End Class

    Public Class ScaleCommand
        Inherits ImCommand
        Public Property Width As Integer
        Public Property Height As Integer
        ''' <summary>Keep the aspect ratio inside Width x Height.</summary>
        Public Property BestFit As Boolean
        Public Property ScaleOption As ScaleOptions

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Dim w As Integer = Width, h As Integer = Height
            If BestFit Then
                Dim f As Double = Math.Min(Width / image.Width, Height / image.Height)
                w = CInt(image.Width * f) : h = CInt(image.Height * f)
            End If
            Return Result(Resize(image.Data, w, h), image)
        End Function
    End Class

    Public Class ThumbNailCommand
        Inherits ImCommand
        Public Property Size As Size

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Return New ScaleCommand With {.Width = Size.Width, .Height = Size.Height, .BestFit = True}.Process(image)
        End Function
    End Class

    ''' <summary>Copies OverlayImage onto the processed image at (xOffset, yOffset).</summary>
    Public Class MergeCommand
        Inherits ImCommand
        Public Property OverlayImage As ImImage
        Public Property MergeOperation As MergeOperations
        Public Property xOffset As Integer
        Public Property yOffset As Integer

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Dim o As Raster = image.Data.Copy(), s As Raster = OverlayImage.Data
            Dim cache As New Dictionary(Of Integer, Integer)
            For y As Integer = 0 To s.Height - 1
                For x As Integer = 0 To s.Width - 1
                    Dim tx As Integer = x + xOffset, ty As Integer = y + yOffset
                    If tx < 0 OrElse ty < 0 OrElse tx >= o.Width OrElse ty >= o.Height Then Continue For
                    Dim argb As Integer = s.Argb(y * s.Width + x)
                    If Not cache.ContainsKey(argb) Then cache(argb) = o.ValueOf(argb)
                    o.Pixels(ty * o.Width + tx) = cache(argb)
                Next
            Next
            Return Result(o, image)
        End Function
    End Class

    Public Class RotateCommand
        Inherits ImCommand
        ''' <summary>Clockwise, in degrees.</summary>
        Public Property Angle As Double
        Public Property BackgroundColor As Color = Color.White

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Dim turned As ImImage = Result(Rotate(image.Data, Angle, image.Data.ValueOf(BackgroundColor.ToArgb), False), image)
            If CInt(Angle) Mod 180 = 90 AndAlso Angle = Math.Floor(Angle) Then turned.Resolution = New Resolution(image.Resolution.Y, image.Resolution.X, ResolutionUnits.DotsPerInch)
            Return turned
        End Function
    End Class

    ''' <summary>Finds the skew of the text lines (up to 15 degrees) from the dark pixels and turns it back.</summary>
    Public Class DeskewCommand
        Inherits ImCommand
        Public Property BackgroundColor As Color = Color.White

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Dim r As Raster = image.Data
            Dim angle As Double = FindSkew(r)
            If Math.Abs(angle) < 0.05 Then Return Result(r.Copy(), image)
            Return Result(Rotate(r, -angle, r.ValueOf(BackgroundColor.ToArgb), True), image)
        End Function

        ''' <summary>The clockwise skew in degrees: the angle at which the dark pixels fall into the sharpest rows.</summary>
        Friend Shared Function FindSkew(ByVal r As Raster) As Double
            Dim xs As New List(Of Integer), ys As New List(Of Integer)
            Dim stepSize As Integer = 1
            Dim dark As Integer = Enumerable.Range(0, r.Pixels.Length).Count(Function(i) r.IsDark(i))
            If dark > 200000 Then stepSize = CInt(Math.Ceiling(Math.Sqrt(dark / 200000)))
            For y As Integer = 0 To r.Height - 1 Step stepSize
                For x As Integer = 0 To r.Width - 1 Step stepSize
                    If r.IsDark(y * r.Width + x) Then xs.Add(x) : ys.Add(y)
                Next
            Next
            If xs.Count = 0 Then Return 0
            Dim score = Function(deg As Double) As Double
                            Dim t As Double = Math.Tan(deg * Math.PI / 180)
                            Dim rows As New Dictionary(Of Integer, Integer)
                            For i As Integer = 0 To xs.Count - 1
                                Dim row As Integer = CInt(Math.Round(ys(i) - xs(i) * t))
                                Dim count As Integer = 0
                                rows.TryGetValue(row, count)
                                rows(row) = count + 1
                            Next
                            Return rows.Values.Sum(Function(v) CDbl(v) * v)
                        End Function
            Dim best As Double = 0, bestScore As Double = score(0)
            For Each pass As Double() In {New Double() {-15, 15, 0.5}, New Double() {-0.5, 0.5, 0.05}}
                Dim centre As Double = If(pass(2) < 0.5, best, 0)
                For a As Double = centre + pass(0) To centre + pass(1) + 0.0001 Step pass(2)
                    Dim s As Double = score(a)
                    If s > bestScore Then bestScore = s : best = a
                Next
            Next
            Return Math.Round(best, 2)
        End Function
    End Class

    ''' <summary>Removes dark specks whose size is at most MaximumSpeckSize pixels across.</summary>
    Public Class DespeckleCommand
        Inherits ImCommand
        Public Property MaximumSpeckSize As Integer = 3

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Dim o As Raster = image.Data.Copy()
            Dim white As Integer = Lightest(o)
            Dim seen(o.Pixels.Length - 1) As Boolean
            For start As Integer = 0 To o.Pixels.Length - 1
                If seen(start) OrElse Not o.IsDark(start) Then Continue For
                Dim blob As List(Of Integer) = Component(o, start, seen, Function(i) True)
                Dim xs = blob.Select(Function(i) i Mod o.Width), ys = blob.Select(Function(i) i \ o.Width)
                If xs.Max() - xs.Min() < MaximumSpeckSize AndAlso ys.Max() - ys.Min() < MaximumSpeckSize Then
                    For Each i As Integer In blob
                        o.Pixels(i) = white
                    Next
                End If
            Next
            Return Result(o, image)
        End Function

        ''' <summary>The 8-connected dark pixels reached from start that pass the filter.</summary>
        Friend Shared Function Component(ByVal r As Raster, ByVal start As Integer, ByVal seen As Boolean(), ByVal allowed As Func(Of Integer, Boolean)) As List(Of Integer)
            Dim blob As New List(Of Integer), stack As New Stack(Of Integer)
            stack.Push(start) : seen(start) = True
            While stack.Count > 0
                Dim i As Integer = stack.Pop()
                blob.Add(i)
                Dim x As Integer = i Mod r.Width, y As Integer = i \ r.Width
                For dy As Integer = -1 To 1
                    For dx As Integer = -1 To 1
                        Dim nx As Integer = x + dx, ny As Integer = y + dy
                        If nx < 0 OrElse ny < 0 OrElse nx >= r.Width OrElse ny >= r.Height Then Continue For
                        Dim j As Integer = ny * r.Width + nx
                        If Not seen(j) AndAlso r.IsDark(j) AndAlso allowed(j) Then seen(j) = True : stack.Push(j)
                    Next
                Next
            End While
            Return blob
        End Function
    End Class

    ''' <summary>Whitens the dark areas joined to the page edge inside a border band of a twentieth of the page.</summary>
    Public Class CleanBorderCommand
        Inherits ImCommand
        Public ReadOnly Property Cleaned As Boolean

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Dim o As Raster = image.Data.Copy()
            Dim bw As Integer = Math.Max(o.Width \ 20, 1), bh As Integer = Math.Max(o.Height \ 20, 1)
            Dim inBand = Function(i As Integer) As Boolean
                             Dim x As Integer = i Mod o.Width, y As Integer = i \ o.Width
                             Return x < bw OrElse y < bh OrElse x >= o.Width - bw OrElse y >= o.Height - bh
                         End Function
            Dim seen(o.Pixels.Length - 1) As Boolean, white As Integer = Lightest(o)
            _Cleaned = False
            For i As Integer = 0 To o.Pixels.Length - 1
                Dim x As Integer = i Mod o.Width, y As Integer = i \ o.Width
                If (x = 0 OrElse y = 0 OrElse x = o.Width - 1 OrElse y = o.Height - 1) AndAlso Not seen(i) AndAlso o.IsDark(i) Then
                    For Each j As Integer In DespeckleCommand.Component(o, i, seen, inBand)
                        o.Pixels(j) = white
                        _Cleaned = True
                    Next
                End If
            Next
            Return Result(o, image)
        End Function
    End Class

    Public Class InvertColorsCommand
        Inherits ImCommand

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Dim o As Raster = image.Data.Copy()
            If o.Bits <= 8 Then
                o.Palette = o.Palette.Select(Function(c) Color.FromArgb(c.A, 255 - c.R, 255 - c.G, 255 - c.B)).ToArray()
            Else
                For i As Integer = 0 To o.Pixels.Length - 1
                    o.Pixels(i) = o.Pixels(i) Xor &HFFFFFF
                Next
            End If
            Return Result(o, image)
        End Function
    End Class

    Public Class CropCommand
        Inherits ImCommand
        Public Property SourceArea As Rectangle

        Public Overrides Function Process(ByVal image As ImImage) As ImImage
            Return Result(image.Data.Crop(SourceArea), image)
        End Function
    End Class

End Namespace
