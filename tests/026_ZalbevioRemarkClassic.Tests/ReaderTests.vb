Imports System.Drawing
Imports System.Resources
Imports System.Threading

''' <summary>
''' The classic reader's jobs: set up a reader model for a template and scan a batch of sheets the
''' test prepares in the device stand-ins' hopper folder, with reject, stop, page images, the end
''' of a batch, device errors, and the Hemera OMR result the Datawin driver decodes.
''' </summary>
Public Class ReaderTests
    Implements IDisposable

    ''' <summary>
    ''' One ReadSheet event as received: the mark arrays, barcodes and image file names exactly as
    ''' the reader passed them.
    ''' </summary>
    Private Class SheetRead
        Public Number As Integer
        Public Front, Back As Short(,)
        Public Barcodes As String()
        Public FrontImage, BackImage As String
    End Class

    ''' <summary>
    ''' A folder unique to this instance; it is also the working folder during the test, and scanned
    ''' sheet files are filed into its accept and reject subfolders, which Pocket reads.
    ''' </summary>
    Private ReadOnly _Hopper As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly _StartFolder As String = Environment.CurrentDirectory
    Private ReadOnly _Sheets As New List(Of SheetRead)
    ''' <summary>
    ''' Set by the ReaderClosed handler; Scan clears it before Read and then waits on it as the
    ''' end-of-batch signal.
    ''' </summary>
    Private ReadOnly _Closed As New ManualResetEventSlim()
    ''' <summary>
    ''' Both start at 0 and sheets are numbered from 1, so no sheet is rejected or stopped unless a
    ''' test sets these.
    ''' </summary>
    Private _RejectSheet, _StopSheet As Integer
    ''' <summary>
    ''' WithEvents wires the Handles clauses below to whatever Reader is assigned here, so assigning
    ''' a new reader moves the handlers to it.
    ''' </summary>
    Private WithEvents _Reader As Reader

    Public Sub New()
        Directory.CreateDirectory(_Hopper)
        ' Environment variables are process-wide, so every reader built in the test sees this
        ' folder; one test points it at a missing folder to get device errors.
        Environment.SetEnvironmentVariable("SCANNER_HOPPER", _Hopper)
        ' The Hemera driver writes its device log to the current folder when a scan stops.
        Environment.CurrentDirectory = _Hopper
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = _StartFolder
        ' Deletion errors are swallowed so that cleanup cannot fail a test whose assertions have
        ' already passed.
        Try
            Directory.Delete(_Hopper, True)
        Catch
        End Try
    End Sub

    Private Sub OnPreprocessSheet(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef shouldReject As Boolean, ByRef shouldStop As Boolean) Handles _Reader.PreprocessSheet
        ' Passed back to the reader by reference; only the sheet whose number matches gets the
        ' flag.
        shouldReject = (sheetNumber = _RejectSheet)
        shouldStop = (sheetNumber = _StopSheet)
    End Sub

    Private Sub OnReadSheet(sheetNumber As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), frontImageFileName As String, backImageFileName As String) Handles _Reader.ReadSheet
        ' The lock is needed because ReadSheet can be raised from the reader's own tasks.
        SyncLock _Sheets
            _Sheets.Add(New SheetRead With {.Number = sheetNumber, .Front = frontMarkArray, .Back = backMarkArray, .Barcodes = barcodeArray, .FrontImage = frontImageFileName, .BackImage = backImageFileName})
        End SyncLock
    End Sub

    Private Sub OnReaderClosed() Handles _Reader.ReaderClosed
        _Closed.Set()
    End Sub

    ' The state a passed Template.Authenticate leaves, set from the test: a template of 4 mark
    ' columns with two barcode fields on its first page.
    Private Shared Function MakeTemplate(Optional duplex As Boolean = False, Optional pages As Integer = 1) As OfficeTemplate
        Dim t As Template = Authenticated(New Template() With {.Columns = 4, .Duplex = duplex})
        For i As Integer = 1 To pages
            t.Pages.Add(New Page())
        Next
        For b As Integer = 1 To 2
            ' Both fields share the same left and right edges, one spanning 100 to 150 down the
            ' page and the other 200 to 250.
            t.Pages(0).Fields.Add(New BarcodeField() With {.FieldName = "Barcode" & b, .Type = Template.BarcodeFieldType.Code128, .Left = 100, .Top = 100 * b, .Right = 300, .Bottom = 100 * b + 50})
        Next
        Return New OfficeTemplate(t)
    End Function

    ' A sheet of 3 rows of 5 mark levels on each given side, numbered by seed.
    Private Shared Function Marks(seed As Integer) As Integer(,)
        ' Upper bounds of 2 and 4 give 3 rows by 5 columns.
        Dim grid(2, 4) As Integer
        For r As Integer = 0 To 2
            ' The 15 moves one column to the right on each row; seed 1 puts it in columns 1, 2 and
            ' 3.
            grid(r, (r + seed) Mod 5) = 15
            ' The fifth column holds the seed and overwrites any 15 that lands there: seed 3
            ' leaves row 1 as 0 0 0 0 3, which the 4-column template reads as all zeros.
            grid(r, 4) = seed
        Next
        Return grid
    End Function

    ' The marks a reader of the 4-column template gives for a prepared grid.
    Private Shared Function Expected(grid As Integer(,)) As Short(,)
        ' Only columns 0 to 3 are kept, because the template has 4 columns and the seed column
        ' falls outside them.
        Dim result(2, 3) As Short
        For r As Integer = 0 To 2
            For c As Integer = 0 To 3
                result(r, c) = CShort(grid(r, c))
            Next
        Next
        Return result
    End Function

    Private Function PrepareSheet(name As String, seed As Integer, Optional back As Boolean = False, Optional barcodes As String() = Nothing, Optional imageFormat As Imaging.ImageFormat = Nothing) As String
        Dim text As New System.Text.StringBuilder()
        For Each side In If(back, {"front", "back"}, {"front"})
            text.AppendLine(side)
            ' The back uses seed + 10 so that the two sides differ, which Expected(Marks(n + 10))
            ' checks.
            Dim grid = Marks(If(side = "back", seed + 10, seed))
            For r As Integer = 0 To 2
                ' Each row is written as five space-separated numbers, such as 0 15 0 0 1 for row
                ' 0 of seed 1.
                text.AppendLine(String.Join(" ", Enumerable.Range(0, 5).Select(Function(c) grid(r, c))))
            Next
        Next
        For Each barcode In If(barcodes, {})
            text.AppendLine("barcode " & barcode)
        Next
        Dim imageFile As String = Nothing
        If imageFormat IsNot Nothing Then
            imageFile = Path.Combine(_Hopper, name & "-front.img")
            Using page As New Bitmap(85, 110)
                Using g As Graphics = Graphics.FromImage(page)
                    g.Clear(Color.White)
                    ' Drawing the sheet name makes each image's bytes differ, so a byte comparison
                    ' ties an image to its own sheet.
                    g.DrawString(name, SystemFonts.DefaultFont, Brushes.Black, 5, 5)
                End Using
                page.Save(imageFile, imageFormat)
            End Using
            ' Only the file name is written, because the image sits next to the sheet file in the
            ' hopper.
            text.AppendLine("image front " & Path.GetFileName(imageFile))
        End If
        File.WriteAllText(Path.Combine(_Hopper, name & ".sheet"), text.ToString())
        ' Returns Nothing when no format is given; that is how the first test's third sheet ends
        ' up with no image.
        Return imageFile
    End Function

    ' Sets up the reader for the template and scans the hopper; returns the sheet count Read
    ' reports once the reader has closed and the expected sheets have been read.
    Private Function Scan(model As Config.Model, Optional expectedSheets As Integer = 0, Optional configure As Action(Of Config) = Nothing, Optional template As OfficeTemplate = Nothing) As Integer
        _Reader = New Reader()
        _Reader.Config = New Config() With {.ReaderType = model, .Barcode = True, .Rejecter = True}
        ' Runs before InitializeTemplate so that settings such as Duplex reach both the reader and
        ' the default template built from them.
        configure?.Invoke(_Reader.Config)
        _Reader.InitializeTemplate(If(template, MakeTemplate(_Reader.Config.Duplex)))
        Assert.True(_Reader.IsInitialized())
        ' Cleared before Read so that a close signalled earlier cannot end the wait at once.
        _Closed.Reset()
        Dim sheetCount As Integer
        ' The reader fills sheetCount by reference with the number of sheets it counted.
        _Reader.Read(-1, sheetCount)
        ' The 20-second limit makes a reader that never closes fail the test instead of hanging
        ' the run.
        Assert.True(_Closed.Wait(20000), "The reader did not close at the end of the batch.")
        ' The Datawin driver raises ReadSheet on tasks of its own.
        SpinWait.SpinUntil(Function() _Sheets.Count >= expectedSheets, 10000)
        ' The result of SpinUntil is not checked; a shortfall shows up in the test's own
        ' assertions on _Sheets.
        Return sheetCount
    End Function

    Private Function Pocket(name As String) As String()
        Dim folder = Path.Combine(_Hopper, name)
        ' Returns an empty array when the pocket folder was never created, so a test can assert
        ' that a pocket is empty.
        Return If(Directory.Exists(folder), Directory.GetFiles(folder, "*.sheet").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray(), {})
    End Function

    Private Function Resource(name As String) As String
        ' Expected messages come from the same resource set in the Reader assembly, so the tests
        ' follow its texts.
        Return New ResourceManager("Zalbevio.Remark.Classic.Resources", GetType(Reader).Assembly).GetString(name)
    End Function

    <Fact>
    Public Sub SekonicScansBatchOfThreeSheetsIntoReadSheetEvents()
        Dim images As New List(Of String)
        For i As Integer = 1 To 3
            ' Sheets 001 to 003 get seeds 1 to 3 and two barcodes each; only the first two get
            ' TIFF images.
            images.Add(PrepareSheet("00" & i, i, barcodes:={"S" & i, "CODE-" & i}, imageFormat:=If(i < 3, Imaging.ImageFormat.Tiff, Nothing)))
        Next

        Dim count = Scan(Config.Model.SekonicSR3500Hybrid, 3, Sub(c)
                                                                c.Image = True
                                                                c.ImagingEnabled = True
                                                            End Sub)

        Assert.Equal(3, count)
        Assert.Equal({1, 2, 3}, _Sheets.Select(Function(s) s.Number))
        For i As Integer = 1 To 3
            Dim sheet = _Sheets(i - 1)
            Assert.Equal(Expected(Marks(i)), sheet.Front)
            ' Slot 0 stays Nothing, and the two barcodes read follow in order.
            Assert.Equal({Nothing, "S" & i, "CODE-" & i}, sheet.Barcodes)
        Next
        ' The image file the reader reports must hold exactly the bytes of the prepared image.
        Assert.Equal(File.ReadAllBytes(images(0)), File.ReadAllBytes(_Sheets(0).FrontImage))
        Assert.Equal(File.ReadAllBytes(images(1)), File.ReadAllBytes(_Sheets(1).FrontImage))
        ' The third sheet has no page image: the failed save is written to the event log and the
        ' batch goes on.
        Assert.False(File.Exists(_Sheets(2).FrontImage))
        ' All three sheets, the one without an image included, end up in the accept pocket.
        Assert.Equal({"001.sheet", "002.sheet", "003.sheet"}, Pocket("accept"))
    End Sub

    <Theory>
    <InlineData(Config.Model.SekonicSR8000Hybrid, True)>
    <InlineData(Config.Model.SekonicSR3500Hybrid, False)>
    Public Sub SekonicReadsBothSidesAndRejectsASheet(model As Config.Model, continuous As Boolean)
        For i As Integer = 1 To 3
            ' Each sheet n carries one barcode, Cn, and a back made with seed n + 10.
            PrepareSheet("00" & i, i, back:=True, barcodes:={"C" & i})
        Next
        ' A front of one row before a back of two: each side reads as the sheet's whole grid.
        File.WriteAllText(Path.Combine(_Hopper, "004.sheet"), String.Join(vbLf, "front", "15 0 0 0 0", "back", "0 15 0 0 0", "0 0 15 0 9", "barcode C4"))
        ' Sheet 2 is rejected in PreprocessSheet, so it never reaches ReadSheet.
        _RejectSheet = 2

        Scan(model, 3, Sub(c)
                           c.Continuous = continuous
                           c.Duplex = True
                           c.DuplexForm = True
                       End Sub)

        ' Sorted before comparing, so the order in which the events arrive does not matter.
        Assert.Equal({1, 3, 4}, _Sheets.Select(Function(s) s.Number).OrderBy(Function(n) n))
        For Each sheet In _Sheets.Where(Function(s) s.Number < 4)
            Assert.Equal(Expected(Marks(sheet.Number)), sheet.Front)
            Assert.Equal(Expected(Marks(sheet.Number + 10)), sheet.Back)
            Assert.Equal({Nothing, "C" & sheet.Number}, sheet.Barcodes)
        Next
        Dim fourth = _Sheets.Single(Function(s) s.Number = 4)
        ' The front's missing second row reads as zeros, and the 4-column template drops the
        ' back's 9 in the fifth column.
        Assert.Equal(New Short(,) {{15, 0, 0, 0}, {0, 0, 0, 0}}, fourth.Front)
        Assert.Equal(New Short(,) {{0, 15, 0, 0}, {0, 0, 15, 0}}, fourth.Back)
        ' The rejected sheet is filed into reject and the others into accept.
        Assert.Equal({"002.sheet"}, Pocket("reject"))
        Assert.Equal({"001.sheet", "003.sheet", "004.sheet"}, Pocket("accept"))
    End Sub

    <Fact>
    Public Sub PollingContinuousFeedStopsWhenTheHostAsks()
        For i As Integer = 1 To 3
            PrepareSheet("00" & i, i)
        Next
        _StopSheet = 2

        ' Only sheet 1 is expected in ReadSheet, so Scan stops waiting for events as soon as it
        ' arrives.
        Scan(Config.Model.SekonicSR6500Hybrid, 1, Sub(c) c.Continuous = True)

        ' The sheet that asked to stop is not read; the feed ends with the third still in the hopper.
        Assert.Equal({1}, _Sheets.Select(Function(s) s.Number))
        ' Sheet 2 lands in accept even though it was never passed to ReadSheet.
        Assert.Equal({"001.sheet", "002.sheet"}, Pocket("accept"))
        Assert.True(File.Exists(Path.Combine(_Hopper, "003.sheet")))
    End Sub

    <Fact>
    Public Sub SekonicStopsAtARejectedSheetThatAsksToStop()
        For i As Integer = 1 To 3
            PrepareSheet("00" & i, i)
        Next
        _RejectSheet = 2
        _StopSheet = 2

        Dim count = Scan(Config.Model.SekonicSR3500Hybrid, 1)

        ' The count includes the rejected sheet that stopped the feed: one read plus one rejected
        ' makes 2.
        Assert.Equal(2, count)
        Assert.Equal({1}, _Sheets.Select(Function(s) s.Number))
        Assert.Equal({"002.sheet"}, Pocket("reject"))
        Assert.True(File.Exists(Path.Combine(_Hopper, "003.sheet")))
    End Sub

    <Fact>
    Public Sub DatawinScansBatchWithPageImagesAndRejectsASheet()
        Dim images As New List(Of String)
        For i As Integer = 1 To 3
            images.Add(PrepareSheet("00" & i, i, barcodes:={"D" & i}, imageFormat:=Imaging.ImageFormat.Jpeg))
        Next
        _RejectSheet = 2
        ' Set one second back so that a file written at the very start still counts as written
        ' during the test despite timestamp resolution.
        Dim started = Date.Now.AddSeconds(-1)

        Scan(Config.Model.DatawinHermeraC, 2, Sub(c)
                                                  c.Image = True
                                                  c.ImagingEnabled = True
                                              End Sub)

        ' Sorted, because this model can raise ReadSheet from its own tasks.
        Assert.Equal({1, 3}, _Sheets.Select(Function(s) s.Number).OrderBy(Function(n) n))
        For Each sheet In _Sheets
            Assert.Equal(Expected(Marks(sheet.Number)), sheet.Front)
            ' Here the array keeps a slot for each of the template's two barcode fields after slot
            ' 0, with Nothing where the sheet has no second barcode.
            Assert.Equal({Nothing, "D" & sheet.Number, Nothing}, sheet.Barcodes)
            Assert.Equal(File.ReadAllBytes(images(sheet.Number - 1)), File.ReadAllBytes(sheet.FrontImage))
        Next
        Assert.Equal({"002.sheet"}, Pocket("reject"))
        ' The rejected sheet's page image, arriving after its marks, is not written to a temporary file.
        Assert.DoesNotContain(Directory.GetFiles(Path.GetTempPath(), "*.jpg").Where(Function(f) File.GetLastWriteTime(f) >= started), Function(f) File.ReadAllBytes(f).SequenceEqual(File.ReadAllBytes(images(1))))
    End Sub

    <Fact>
    Public Sub DatawinInitializeLeavesTheDeviceOpen()
        ' Assigned to the WithEvents field so that ReaderClosed would set _Closed if set-up closed
        ' the device.
        _Reader = New Reader() With {.Config = New Config() With {.ReaderType = Config.Model.DatawinHermeraC, .Image = True, .ImagingEnabled = True}}

        ' No Read follows, so only set-up itself could set _Closed.
        _Reader.InitializeTemplate(MakeTemplate(duplex:=True))

        ' Each set-up step succeeds, so none of them closes the device or reports the reader closed.
        Assert.True(_Reader.IsInitialized())
        Assert.False(_Closed.IsSet, "The reader was closed during a successful set-up.")
    End Sub

    <Theory>
    <InlineData(Config.Model.SekonicSR3500Hybrid, False)>
    <InlineData(Config.Model.SekonicSR8000Hybrid, True)>
    <InlineData(Config.Model.SekonicSR6500Hybrid, True)>
    <InlineData(Config.Model.DatawinHermeraC, False)>
    Public Sub EmptyHopperEndsTheBatch(model As Config.Model, continuous As Boolean)
        ' No sheets are prepared, and an expected count of 0 lets the wait for events return at
        ' once.
        Dim count = Scan(model, configure:=Sub(c) c.Continuous = continuous)

        Assert.Equal(0, count)
        Assert.Empty(_Sheets)
    End Sub

    <Fact>
    Public Sub DeviceErrorsAreReportedThroughTheResourceMessages()
        ' No hopper folder: no scanner attached.
        Environment.SetEnvironmentVariable("SCANNER_HOPPER", Path.Combine(_Hopper, "missing"))

        _Reader = New Reader() With {.Config = New Config() With {.ReaderType = Config.Model.SekonicSR3500Hybrid}}
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() _Reader.InitializeTemplate(MakeTemplate()))
        ' The message is the resource's function-call format filled with the failing function name
        ' and the error code, so a change to the resource text does not break the test.
        Assert.Contains(String.Format(Resource("ExceptionFunctionCallFailed"), "SkDv_OpenSingle", CStr(&H20200002)), ex.Message)
        Assert.False(_Reader.IsInitialized())

        ' A new reader of the other model reports its device error as the bare resource text.
        _Reader = New Reader() With {.Config = New Config() With {.ReaderType = Config.Model.DatawinHermeraC}}
        ex = Assert.ThrowsAny(Of Exception)(Sub() _Reader.InitializeTemplate(MakeTemplate()))
        Assert.Equal(Resource("ExceptionDatawinDeviceError"), ex.Message)

        ' A one-sided template of two pages is more than the Hemera takes.
        Environment.SetEnvironmentVariable("SCANNER_HOPPER", _Hopper)
        ' The same reader, now with a hopper, fails with the page-count message instead.
        ex = Assert.ThrowsAny(Of Exception)(Sub() _Reader.InitializeTemplate(MakeTemplate(pages:=2)))
        Assert.Equal(Resource("ExceptionDatawinTooManyPagesError"), ex.Message)
        ' A failed set-up leaves the reader uninitialised.
        Assert.False(_Reader.IsInitialized())
    End Sub

    <Fact>
    Public Sub HemeraOmrResultDecodesToThePreparedMarks()
        PrepareSheet("001", 7, barcodes:={"X1", "LONGER-CODE"})
        ' Drives the device wrapper directly, without Reader, in the order connect, enable OMR on
        ' the front camera, start, receive, stop, disconnect.
        Dim hemera As New MidaTia.ZalbevioWrapper()
        hemera.ConnectDevice()
        hemera.EnableOmrProcessingOnCamera(MidaTia.ZalbevioWrapper.Camera.Front)
        hemera.StartScan()

        Dim result = Assert.IsType(Of MidaTia.OmrResultData)(hemera.ReceiveDataFromScanner())

        Assert.Equal(MidaTia.ResultDataType.Omr, result.GetDataType())
        Assert.Equal(1, result.GetDocumentNumber())
        ' The raw result keeps all 5 columns of the sheet, seed column included, because no
        ' template trims it.
        Assert.Equal(5, result.GetMarkFieldColumns())
        Dim grid = Marks(7)
        ' The marks arrive flattened row by row as bytes: index i is row i \ 5, column i Mod 5, so
        ' index 14 is row 2's last column, where seed 7's 15 was overwritten by 7.
        Assert.Equal(Enumerable.Range(0, 15).Select(Function(i) CByte(grid(i \ 5, i Mod 5))), result.GetMarkFields())
        Assert.Equal({"X1", "LONGER-CODE"}, result.GetBarcodeMessages())
        ' The hopper held only one sheet, so the next receive signals the end of the batch by
        ' throwing.
        Assert.Throws(Of MidaTia.EndOfBatchException)(Function() hemera.ReceiveDataFromScanner())
        hemera.StopScan()
        hemera.DisconnectDevice()
    End Sub

End Class
