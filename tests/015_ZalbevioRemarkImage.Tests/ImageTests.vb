Imports System.Drawing.Imaging

Public Class ImageTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder, which Dispose
    ''' deletes with everything in it.
    ''' </summary>
    Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), "imagetests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Folder, True)
    End Sub

    ''' <summary>An engine past its licence check: the test sets the flag a passed Authenticate leaves.</summary>
    Private Shared Function Engine() As ImageCollection
        Dim images As New ImageCollection()
        ' Sets the private _Authenticated field directly through reflection. This only works while
        ' the field keeps that name.
        GetType(ImageCollection).GetField("_Authenticated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(images, True)
        Return images
    End Function

    ''' <summary>Draws a white 24-bit PNG with filled rectangles of the given colours.</summary>
    Private Function Draw(name As String, width As Integer, height As Integer, ParamArray boxes As Tuple(Of Color, Rectangle)()) As String
        Dim file As String = Path.Combine(_Folder, name)
        ' The 24-bit format makes loaded pages start at bit depth 24, as
        ' PixelCountNeedsABlackAndWhitePage expects.
        Using bitmap As New Bitmap(width, height, PixelFormat.Format24bppRgb), g As Graphics = Graphics.FromImage(bitmap)
            g.Clear(Color.White)
            For Each item In boxes
                Using brush As New SolidBrush(item.Item1)
                    g.FillRectangle(brush, item.Item2)
                End Using
            Next
            bitmap.Save(file, ImageFormat.Png)
        End Using
        Return file
    End Function

    Private Shared Function Box(color As Color, x As Integer, y As Integer, w As Integer, h As Integer) As Tuple(Of Color, Rectangle)
        Return Tuple.Create(color, New Rectangle(x, y, w, h))
    End Function

    <Fact>
    Public Sub AuthenticateRefusesCredentialsAndKeepsTheEngineLocked()
        Using images As New ImageCollection()
            Assert.False(images.Authenticate("12345678", New String("A"c, 32)))
            Assert.False(images.Authenticated)
            ' After a refusal, AuthenticatedStatus holds some text.
            Assert.NotEmpty(images.AuthenticatedStatus)
            ' Load throws a plain Exception whose message mentions authentication.
            Dim ex = Assert.Throws(Of Exception)(Function() images.Load(Draw("a.png", 50, 50)))
            Assert.Contains("authenticated", ex.Message)
        End Using
        ' The credentials 053 passes have the wrong lengths and never reach the licence library.
        Assert.Throws(Of ArgumentException)(Function() New ImageCollection("YOUR_LICENSE_ID", "YOUR_LICENSE_KEY"))
    End Sub

    <Fact>
    Public Sub PagesSaveAsMultiPageTiffAndLoadBack()
        ' The three pages have black boxes of 20, 30 and 40 by 10 pixels, which is 200, 300 and
        ' 400 pixels.
        Dim files = {Draw("1.png", 200, 100, Box(Color.Black, 10, 10, 20, 10)),
                     Draw("2.png", 200, 100, Box(Color.Black, 10, 10, 30, 10)),
                     Draw("3.png", 200, 100, Box(Color.Black, 10, 10, 40, 10))}
        Dim tiff As String = Path.Combine(_Folder, "all.tif")
        Using images = Engine()
            Assert.True(images.Load(files))
            Dim dpi As Single = images.XDPI
            Assert.True(images.Save(tiff, ImageFileType.TIFG4))
            Assert.Equal(3, images.GetPageCount(tiff))
            ' PageCount is 3 after this load, so every page comes back.
            Assert.True(images.Load(tiff, 1))
            Assert.Equal(3, images.PageCount)
            Assert.Equal(ImageFileType.TIFG4, images.FileType)
            Assert.Equal(1, images.BitDepth)
            Assert.Equal(dpi, images.XDPI)
            ' 300 is the 30 by 10 box on the second page, so the count is taken on the page chosen
            ' by the 1 passed to Load.
            Assert.Equal(300, images.GetFilledPixelCount())
            ' Appending adds the pages to the file already there.
            Assert.True(images.Save(tiff, ImageFileType.TIFG4, True))
            ' Appending writes three more pages into the same file, giving six.
            Assert.Equal(6, images.GetPageCount(tiff))
        End Using
    End Sub

    <Fact>
    Public Sub APageKeepsItsResolutionSavedAsPngOrBmp()
        For Each type In {ImageFileType.PNG, ImageFileType.BMP}
            Dim file As String = Path.Combine(_Folder, "page." & type.ToString())
            Using images = Engine()
                Assert.True(images.Load(Draw("a.png", 50, 40)))
                ' The resolution is set to 100 DPI before SavePage, and reloading the file reads
                ' it back.
                images.XDPI = 100 : images.YDPI = 100
                Assert.True(images.SavePage(file, type))
                Assert.True(images.Load(file))
                Assert.Equal(New Single() {100, 100}, New Single() {images.XDPI, images.YDPI})
            End Using
        Next
    End Sub

    <Fact>
    Public Sub PagesSaveAsPdfAndRenderBack()
        Dim files = {Draw("1.png", 200, 100, Box(Color.Black, 20, 20, 50, 20)), Draw("2.png", 200, 100)}
        Dim pdf As String = Path.Combine(_Folder, "all.pdf")
        Using images = Engine()
            Assert.True(images.Load(files))
            ' The page is 200 pixels wide, so this is its width in inches at the source DPI.
            Dim inches As Double = 200 / images.XDPI
            Assert.True(images.Save(pdf, ImageFileType.PDFLZW))
            Assert.True(images.Load(pdf))
            Assert.Equal(2, images.PageCount)
            Assert.Equal(ImageFileType.PDFLZW, images.FileType)
            ' The page rendered at the default 200 DPI.
            Assert.Equal(CInt(Math.Floor(inches * 200)), images.Width)
            Assert.Equal(8, images.BitDepth)
            Assert.True(images.ConvertToBlackAndWhite(BinarizationType.OtsuThreshold))
            ' The scale factor 200 / XDPI equals inches, so the 50 by 20 box's 1000 pixels become
            ' about 1000 × inches². (inches / 2)² × 3.8 to 4.2 brackets that within 5%.
            Assert.InRange(images.GetFilledPixelCount(0, 0, images.Height, images.Width - 8), CInt(1000 * (inches / 2) ^ 2 * 3.8), CInt(1000 * (inches / 2) ^ 2 * 4.2))
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesAllPagesToAStream()
        Using images = Engine(), stream As New MemoryStream
            images.Load(Draw("1.png", 120, 80, Box(Color.Black, 5, 5, 10, 10)))
            Assert.True(images.Save(stream, ImageFileType.PNG))
            stream.Position = 0
            Using bitmap As New Bitmap(stream)
                ' Reading the stream back gives the drawn size of 120 by 80.
                Assert.Equal(New Size(120, 80), bitmap.Size)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ThresholdBinarizationMakesAOneBitPage()
        Using images = Engine()
            images.Load(Draw("g.png", 200, 100, Box(Color.FromArgb(90, 90, 90), 50, 20, 40, 30)))
            Assert.True(images.ConvertToBlackAndWhite(BinarizationType.OtsuThreshold))
            Assert.Equal(1, images.BitDepth)
            ' The grey box of 40 by 30 pixels turns black: 1200 pixels.
            Assert.Equal(1200, images.GetFilledPixelCount())
            ' The filter's one-pixel border crop.
            Assert.Equal(199, images.Width)
        End Using
    End Sub

    <Fact>
    Public Sub GrayscaleAveragingBinarizesColourPagesThroughBitDepth()
        Using images = Engine()
            images.Load(Draw("c.png", 200, 100, Box(Color.FromArgb(250, 250, 0), 10, 10, 40, 40), Box(Color.FromArgb(0, 0, 140), 100, 10, 30, 20)))
            images.DefaultBinarizationMethod = BinarizationType.Grayscale_Averaging
            images.BitDepth = 1
            Assert.Equal(1, images.BitDepth)
            ' Yellow sums to 500 and turns black; dark blue is black too.
            Assert.Equal(1600 + 600, images.GetFilledPixelCount())
        End Using
    End Sub

    <Fact>
    Public Sub DropOutRemovesTheColourBeforeBinarization()
        Using images = Engine()
            images.Load(Draw("d.png", 200, 100, Box(Color.Red, 10, 10, 40, 40), Box(Color.Black, 100, 10, 30, 20)))
            Assert.True(images.DropOut(DropOutColor.Red))
            images.BitDepth = 1
            ' The red box is removed before binarization, so only the black 30 by 20 box is left:
            ' 600 pixels.
            Assert.Equal(600, images.GetFilledPixelCount())
        End Using
    End Sub

    <Fact>
    Public Sub DeskewStraightensSkewedLines()
        Dim file As String = Path.Combine(_Folder, "skew.png")
        Using bitmap As New Bitmap(400, 300, PixelFormat.Format24bppRgb), g As Graphics = Graphics.FromImage(bitmap)
            g.Clear(Color.White)
            g.TranslateTransform(200, 150)
            g.RotateTransform(4)
            ' Six bars, at y = -100 to 100 in steps of 40, each 300 by 3 pixels, are drawn rotated
            ' by 4 degrees about the centre.
            For y As Integer = -100 To 100 Step 40
                g.FillRectangle(Brushes.Black, -150, y, 300, 3)
            Next
            bitmap.Save(file, ImageFormat.Png)
        End Using
        Using images = Engine()
            images.Load(file)
            images.BitDepth = 1
            ' Mono's 1-bit Bitmap.Clone garbles the last (width - 1) Mod 8 columns: only the lines' span is read.
            Dim rowsWithInk = Function() Enumerable.Range(0, images.Height).Count(Function(y) images.GetFilledPixelCount(y, 0, 1, 360) > 0)
            Dim before As Integer = rowsWithInk()
            images.Deskew()
            Assert.Equal(1, images.BitDepth)
            ' Once the bars are level, each one covers only a few rows, so the rows with ink fall
            ' to a third or fewer.
            Assert.InRange(rowsWithInk(), 1, before \ 3)
        End Using
    End Sub

    <Fact>
    Public Sub CropKeepsTheAreaAndCountsOnlyItsPixels()
        Using images = Engine()
            images.Load(Draw("k.png", 200, 100, Box(Color.Black, 10, 10, 20, 20), Box(Color.Black, 150, 50, 20, 20)))
            images.BitDepth = 1
            ' Two 20 by 20 boxes: 800 pixels.
            Assert.Equal(800, images.GetFilledPixelCount())
            ' The arguments are top, left, height and width, so this counts a 100 by 20 strip from
            ' the left edge. It covers columns 10 to 19 of the first box over 20 rows: 200 pixels.
            Assert.Equal(200, images.GetFilledPixelCount(0, 0, 100, 20))
            ' Cropping to 60 high and 100 wide keeps the first box (400 pixels) and cuts off the
            ' box at x = 150.
            Assert.True(images.Crop(0, 0, 60, 100))
            Assert.Equal(New Size(100, 60), New Size(images.Width, images.Height))
            Assert.Equal(400, images.GetFilledPixelCount())
        End Using
    End Sub

    <Fact>
    Public Sub PixelCountNeedsABlackAndWhitePage()
        Using images = Engine()
            images.Load(Draw("p.png", 50, 50))
            Assert.Equal(24, images.BitDepth)
            Dim ex = Assert.Throws(Of Exception)(Function() images.GetFilledPixelCount())
            Assert.Contains("black and white", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub CountingAFilesPagesKeepsTheLoadedPages()
        Using images = Engine()
            Assert.True(images.Load(Draw("open.png", 60, 40)))
            ' Counting another file's pages does not replace the loaded page, so its width stays
            ' 60.
            Assert.Equal(1, images.GetPageCount(Draw("other.png", 30, 20)))
            Assert.Equal(1, images.PageCount)
            Assert.Equal(60, images.Width)
        End Using
    End Sub

End Class
