Imports System.Threading
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Classic
Imports Zalbevio.Remark.TemplateInterop

''' <summary>
''' 026 (with 055 for the Datawin Hemera): set up a classic OMR reader model for a template and scan
''' a batch of prepared sheets, printing per sheet the marks, barcodes and image files the reader's
''' events carry; reject a sheet; stop a scan. The batch folder holds the device stand-ins' sheet
''' files (see stubs/SkDvSrSeries); it is copied into a new hopper folder first, as sheets are put
''' in a scanner's hopper, and the pockets the sheets went to are listed at the end. The template
''' is read after Template.Authenticate on --serial/--code, the suite's licence check.
''' Models: SekonicSR3500Hybrid, SekonicSR6500Hybrid, SekonicSR8000Hybrid, DatawinHermeraC.
''' Options: continuous (continuous feed), images (save page images), print (print on each sheet).
''' </summary>
Module ScannerCommands

    Private WithEvents _Reader As Reader
    Private ReadOnly _Closed As New ManualResetEventSlim()
    Private _LastEvent As Date
    Private _RejectSheet, _StopSheet As Integer

    Sub Register()
        ' scanner-scan <model> <template.omr> <batch folder> [options]
        Add("scanner-scan", Function(a) Scan(a, a.Skip(3), 0, 0))
        ' scanner-reject <model> <template.omr> <batch folder> <sheet number> [options]
        Add("scanner-reject", Function(a) Scan(a, a.Skip(4), CInt(a(3)), 0))
        ' scanner-stop <model> <template.omr> <batch folder> <sheet number> [options]: the scan
        ' stops at that sheet, the rest stay in the hopper.
        Add("scanner-stop", Function(a) Scan(a, a.Skip(4), 0, CInt(a(3))))
    End Sub

    Private Function Scan(a As String(), options As IEnumerable(Of String), rejectSheet As Integer, stopSheet As Integer) As Integer
        Dim model = CType([Enum].Parse(GetType(Config.Model), a(0), True), Config.Model)
        Dim t As New Template(Program.Serial, Program.Code)
        If Not t.Authenticated Then
            Console.WriteLine("Template not authenticated: " & If(t.AuthenticationStatus = "", "a serial number of 8 and a code of 32 characters are needed.", t.AuthenticationStatus))
            Return 1
        End If
        t.Read(a(1))

        Dim hopper = Path.Combine(Path.GetTempPath(), "hopper-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(hopper)
        For Each f In Directory.GetFiles(a(2))
            File.Copy(f, Path.Combine(hopper, Path.GetFileName(f)))
        Next
        Environment.SetEnvironmentVariable("SCANNER_HOPPER", hopper)
        ' The Datawin driver writes its device log into the current folder when a scan stops.
        Environment.CurrentDirectory = hopper

        _RejectSheet = rejectSheet
        _StopSheet = stopSheet
        Dim has = Function(o As String) options.Contains(o, StringComparer.OrdinalIgnoreCase)
        _Reader = New Reader()
        _Reader.Config = New Config() With {.ReaderType = model, .Barcode = True, .Rejecter = True, .Duplex = True, .DuplexForm = t.Duplex,
            .Continuous = has("continuous"), .Image = has("images"), .ImagingEnabled = has("images"), .Printer = has("print"), .PrinterActive = has("print")}
        _Reader.InitializeTemplate(New OfficeTemplate(t))
        Console.WriteLine("{0} set up for {1} ({2} mark columns); hopper {3}", model, Path.GetFileName(a(1)), t.Columns, hopper)

        _Closed.Reset()
        Dim sheetCount As Integer
        _Reader.Read(-1, sheetCount)
        _Closed.Wait(60000)
        ' The Datawin driver raises ReadSheet on tasks of its own: wait until the events stop.
        _LastEvent = Now
        While Now.Subtract(_LastEvent).TotalMilliseconds < 500
            Thread.Sleep(50)
        End While

        For Each pocket In {"accept", "reject"}
            Dim folder = Path.Combine(hopper, pocket)
            Console.WriteLine("{0} pocket: {1}", pocket, If(Directory.Exists(folder), String.Join(" ", Directory.GetFiles(folder, "*.sheet").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f)), ""))
        Next
        Console.WriteLine("left in the hopper: " & String.Join(" ", Directory.GetFiles(hopper, "*.sheet").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f)))
        Return 0
    End Function

    Private Function MarkText(marks As Short(,)) As String
        If marks Is Nothing Then Return "-"
        Return String.Join(" / ", Enumerable.Range(0, marks.GetLength(0)).Select(Function(r) String.Join(" ", Enumerable.Range(0, marks.GetLength(1)).Select(Function(c) marks(r, c)))))
    End Function

    Private Sub OnPreprocessSheet(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef shouldReject As Boolean, ByRef shouldStop As Boolean) Handles _Reader.PreprocessSheet
        _LastEvent = Now
        shouldReject = (sheetNumber = _RejectSheet)
        shouldStop = (sheetNumber = _StopSheet)
        If shouldReject Then Console.WriteLine("Sheet {0}: rejected", sheetNumber)
        If shouldStop Then Console.WriteLine("Sheet {0}: stop the scan", sheetNumber)
    End Sub

    Private Sub OnReadSheet(sheetNumber As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), frontImageFileName As String, backImageFileName As String) Handles _Reader.ReadSheet
        _LastEvent = Now
        Console.WriteLine("Sheet {0}: front marks {1}; back marks {2}; barcodes {3}; images front={4} back={5}", sheetNumber, MarkText(frontMarkArray), MarkText(backMarkArray),
                          String.Join(", ", barcodeArray.Skip(1).Select(Function(b) If(b, "-"))), frontImageFileName, backImageFileName)
    End Sub

    Private Sub OnBeforePrint(sheetNumber As Integer, ByRef shouldPrint As Boolean, ByRef printString1 As String, ByRef printString2 As String, ByRef printString3 As String) Handles _Reader.BeforePrint
        shouldPrint = True
        printString1 = "Sheet " & sheetNumber
    End Sub

    Private Sub OnBeforePrintContinuous(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef shouldPrint As Boolean, ByRef printString1 As String, ByRef printString2 As String, ByRef printString3 As String) Handles _Reader.BeforePrintContinuous
        shouldPrint = True
        printString1 = "Sheet " & sheetNumber
    End Sub

    Private Sub OnReaderClosed() Handles _Reader.ReaderClosed
        _LastEvent = Now
        _Closed.Set()
    End Sub

End Module
