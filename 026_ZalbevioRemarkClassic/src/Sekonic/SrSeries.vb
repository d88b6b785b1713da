' Drives a sheet-feed mark scanner through the native SkDv and Omrapi wrappers, turning each
' scanned sheet into mark arrays, barcode strings and optional image files that are handed out
' through events. Initialize opens the device and pushes mark, image, barcode and printer settings
' built from the Reader's Config and the Template; Read must follow it and always ends by closing
' the device. In single-sheet mode Read scans one form at a time and ProcessSingleSheetData raises
' the events in order, then ejects or rejects the sheet. In continuous mode the driver calls
' ContinuousFeedCallback for each sheet to collect data and decide reject, stop and print; the
' result is parked in preprocessCache by sheet number until ProcessContinuousFeedData picks up the
' finished sheet and raises ReadSheet and AfterSheet. The shared state is deviceId (nonzero while
' open), the Reader's CancelScan flag, and NumberOfConfiguredBarcodes set during initialization.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Zalbevio.Remark.Classic.Sekonic.SkDvSr11000Prm
Imports Zalbevio.Remark.Classic.Sekonic.SkDvSrSeriesPrm
Imports Zalbevio.Remark.Template

Namespace Sekonic
''' <summary>
''' Not exposed to COM; callers reach it only through Reader inside this assembly.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class SrSeries
#Region "Declarations"

    ''' <summary>
    ''' Outcome of the last continuous feed, written only by ProcessContinuousFeedData from the
    ''' driver's feed result; single-sheet reads leave it unchanged.
    ''' </summary>
    Public Enum DeviceStatus
        Normal
        [Error]
        Cancel
        Empty
        Prompt
        Other
    End Enum

    ''' <summary>
    ''' Handle used by every native call; zero means closed, which Initialized, CloseReader and
    ''' ContinuousFeedCallback all test.
    ''' </summary>
    Private deviceId As Integer
    ''' <summary>
    ''' Created once and held in a ReadOnly field so the same delegate instance is passed to both
    ''' the register call and the polling call, and stays reachable from managed code for as long as
    ''' this object lives while native code may still invoke it.
    ''' </summary>
    Private ReadOnly continuousFeedCallBackDelegate As SkDvSr11000Api.FN_SK_DV_CONTFEED_CALLBACK = New SkDvSr11000Api.FN_SK_DV_CONTFEED_CALLBACK(AddressOf ContinuousFeedCallback)

    Private ReadOnly _Reader As Reader = Nothing
    Private ReadOnly _Template As Template = Nothing

    ''' <summary>
    ''' Sheet results that ContinuousFeedCallback stores and ProcessContinuousFeedData later reads
    ''' and removes; in the asynchronous path these run alongside the background task started in
    ''' Read, hence a concurrent dictionary. Initialize clears it so stale entries from an earlier
    ''' run cannot match new sheet numbers.
    ''' </summary>
    Private preprocessCache As Concurrent.ConcurrentDictionary(Of Integer, SrPreprocessStatus) = New Concurrent.ConcurrentDictionary(Of Integer, SrPreprocessStatus)

    ''' <summary>
    ''' The ByRef arguments let a handler replace the mark and barcode arrays and set reject or
    ''' stopScan; the replaced arrays are the ones later passed to ReadSheet in single-sheet mode or
    ''' stored in the cache in continuous mode.
    ''' </summary>
    Public Event PreprocessSheet(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef reject As Boolean, ByRef stopScan As Boolean)
    Public Event BeforeSheet()
    Public Event AfterSheet(ByRef stopScan As Boolean)
    Public Event ReadSheet(sheetNumber As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), frontImageFileName As String, backImageFileName As String)
    Public Event ReaderClosed()
    Public Event ReaderInitialized()
    Public Event BeforePrint(sheetNumber As Integer, ByRef shouldPrint As Boolean, ByRef printString As String)
    ''' <summary>
    ''' Continuous-mode counterpart of BeforePrint, raised inside the driver callback, so it also
    ''' receives the timing mark counts and data of the sheet being decided.
    ''' </summary>
    Public Event BeforePrintContinuous(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef shouldPrint As Boolean, ByRef printString As String)

    Public Property Status As DeviceStatus = DeviceStatus.Normal

    ''' <summary>
    ''' Zero means no barcode query is made for a sheet; InitializeBarcode sets it from the
    ''' template's barcode fields.
    ''' </summary>
    Private Property NumberOfConfiguredBarcodes As Integer

#End Region

#Region "Properties"

    ''' <summary>
    ''' True from the moment deviceId becomes nonzero until CloseReader resets it to 0.
    ''' </summary>
    Public ReadOnly Property Initialized As Boolean
        Get
            Return deviceId <> 0
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Only stores references; nothing touches the device until Initialize.
    ''' </summary>
    Public Sub New(baseReader As Reader, classicTemplate As Template)
        _Reader = baseReader
        _Template = classicTemplate

        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")
    End Sub

    ''' <summary>
    ''' The order matters: the device must be open and initialized before GetInfo, and deviceInfo
    ''' from GetInfo is what InitializeImage and InitializeBarcode use to decide whether imaging and
    ''' barcode units exist.
    ''' </summary>
    Public Sub Initialize()
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

        ' Reset preprocess cache
        preprocessCache.Clear()

        ' The open call is outside the Try below, so a failure here does not run CloseReader.
        Dim returnCode As Integer = SkDvSrBaseApi.SkDv_OpenSingle(deviceId)

        If returnCode <> 0 Then
            Reader.HandleAPIError(returnCode, "SkDv_OpenSingle", "Unable to connect to scanner.", False)
        End If

        ' Any exception from here on closes the device and is rethrown, so the caller never holds
        ' a half-configured open device.
        Try
            returnCode = SkDvSrBaseApi.SkDv_ReqInit(deviceId)
            If returnCode <> 0 Then
                Reader.HandleAPIError(returnCode, "SkDv_ReqInit", "Failed to initialize scanner.", False)
            End If

            Dim deviceInfo As New SK_DV_DEVICE_INFO
            returnCode = SkDvSrBaseApi.SkDv_GetInfo(deviceId, deviceInfo)
            If returnCode <> 0 Then
                Reader.HandleAPIError(returnCode, "SkDv_GetInfo", "Unable to retrieve scanner information.", False)
            End If

            InitializeOMR()
            InitializeImage(deviceInfo)
            InitializeBarcode(deviceInfo)
            InitializePrinter()

            ' Raised only after all four configuration steps have completed.
            RaiseEvent ReaderInitialized()
        Catch ex As Exception
            CloseReader()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the driver reports 0.
    ''' </summary>
    Public Function EjectSheet(Optional immediately As Boolean = False) As Boolean
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")
        ' SKDV_EJECT_MAIN is used when the scan is cancelled or an immediate eject is asked for, and
        ' SKDV_EJECT_MAIN_NEXT otherwise. RejectSheet uses the SELECT pair in the same way.
        Return SkDvSrBaseApi.SkDv_ReqEjectForm(deviceId, If((_Reader.CancelScan OrElse immediately), SKDV_EJECT_MAIN, SKDV_EJECT_MAIN_NEXT)) = 0
    End Function

    ''' <summary>
    ''' Same return rule as EjectSheet, using the SELECT codes when Config.Rejecter is on. Without a
    ''' rejecter the sheet goes through EjectSheet called with no argument, so there only CancelScan
    ''' can select the immediate code.
    ''' </summary>
    Public Function RejectSheet(Optional immediately As Boolean = False) As Boolean
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")
        If _Reader.Config.Rejecter Then
            Return SkDvSrBaseApi.SkDv_ReqEjectForm(deviceId, If((_Reader.CancelScan OrElse immediately), SKDV_EJECT_SELECT, SKDV_EJECT_SELECT_NEXT)) = 0
        Else
            Return EjectSheet()
        End If
    End Function

    ''' <summary>
    ''' Returns False without calling the driver when the printer is not active, otherwise True when
    ''' the driver reports 0.
    ''' </summary>
    Public Function PrintSheet(value As String) As Boolean
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")
        If _Reader.Config.PrinterActive Then
            Return SkDvSrOptionApi.SkDv_ReqPrintString(deviceId, value) = 0
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Handles one sheet already fed by SkDv_ReqScanForm in Read. BeforeSheet and, unless the sheet
    ''' is rejected, EjectSheet and AfterSheet run even for a sheet with no marks or barcodes.
    ''' </summary>
    Private Sub ProcessSingleSheetData(sheetNumber As Integer)
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

        RaiseEvent BeforeSheet()

        Dim returnCode As Integer
        Dim stopScan As Boolean
        ' Back-side work needs both the reader set to duplex and the form marked duplex; the same
        ' test is used for marks, images and device configuration.
        Dim duplex As Boolean = (_Reader.Config.Duplex AndAlso _Reader.Config.DuplexForm)

        'Mark data
        Dim markInfo As SK_DV_MARK_INFO() = New SK_DV_MARK_INFO(1) {}
        ' Evaluates to 7440; because VB array bounds are upper indexes, each buffer below holds
        ' 7441 bytes.
        Dim bufferSize As Integer = (7440 \ 2) * 2 'Avoids buffer overflow
        Dim frontMarkDataBuffer As Byte() = New Byte(bufferSize) {}
        Dim backMarkDataBuffer As Byte() = New Byte(bufferSize) {}
        ' Front marks count only when the call returns 0 and bufferSize is still positive
        ' afterwards.
        Dim hasFrontMarks As Boolean = (SkDvSrBaseApi.SkDv_ReqGetMarks(deviceId, SKDV_FRONT, markInfo(0), frontMarkDataBuffer(0), bufferSize) = 0 AndAlso bufferSize > 0)
        Dim hasBackMarks As Integer = 0
        If (duplex) Then
            ' CInt of True is -1, so any nonzero value means back marks were read; the tests below
            ' compare against 0 for that reason.
            hasBackMarks = CInt(SkDvSrBaseApi.SkDv_ReqGetMarks(deviceId, SKDV_BACK, markInfo(1), backMarkDataBuffer(0), bufferSize) = 0 AndAlso bufferSize > 0)
        End If

        'Barcode data
        Dim barcodeCount As Integer = 0
        ' The barcode count is only queried when InitializeBarcode configured at least one field;
        ' a failed query is logged and leaves the count at 0.
        If NumberOfConfiguredBarcodes > 0 Then
            returnCode = SkDvSrOptionApi.SkDv_ReqGetBcrDataCount(deviceId, barcodeCount)
            If returnCode <> 0 Then
                System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, "SkDv_ReqGetBcrDataCount", returnCode), EventLogEntryType.Warning)
            End If
        End If

        ' A sheet with no marks on either side and no barcodes skips every data event and goes
        ' straight to ejection and AfterSheet.
        If (hasFrontMarks OrElse hasBackMarks <> 0 OrElse barcodeCount > 0) Then
            ' Default 1×1 and single-element arrays are what handlers receive for a side or
            ' barcode list with no data.
            Dim frontMarks As Short(,) = New Short(0, 0) {}
            Dim backMarks As Short(,) = New Short(0, 0) {}
            Dim barcodes As String() = New String(0) {}

            'Convert to Form space
            If hasFrontMarks Then
                ' Converts the driver's flat mark buffer into a rows × columns array sized to the
                ' template's column count.
                frontMarks = Reader.ConvertDataToMultiDimensionalMarkArray(markInfo(0).iRows, markInfo(0).iColumns, _Template.Columns, frontMarkDataBuffer)
            End If

            If hasBackMarks <> 0 Then
                backMarks = Reader.ConvertDataToMultiDimensionalMarkArray(markInfo(1).iRows, markInfo(1).iColumns, _Template.Columns, backMarkDataBuffer)
            End If

            If (barcodeCount > 0) Then
                ' Non-inline read; the returned array is one longer than barcodeCount with index 0
                ' unused.
                barcodes = GetBarcodeArray(barcodeCount, False)
            End If

            ' Both reject and stopScan start False; only a PreprocessSheet handler can set them.
            ' Timing mark counts passed are the row counts, or 0 for a side that returned no
            ' marks.
            Dim reject As Boolean

            'Fire preprocess event
            RaiseEvent PreprocessSheet(sheetNumber, If(hasFrontMarks, markInfo(0).iRows, 0), If(hasBackMarks <> 0, markInfo(1).iRows, 0), frontMarks, backMarks, barcodes, reject, stopScan)

            ' Returning here skips EjectSheet and AfterSheet below. A stopScan set in the same
            ' PreprocessSheet call still ends the Read loop.
            If reject Then
                RejectSheet()
                If stopScan Then
                    _Reader.CancelScan = True
                End If
                Return
            End If

            ' Stays False unless a BeforePrint handler sets it.
            Dim print As Boolean
            Dim frontImageFileName As String = String.Empty
            Dim backImageFileName As String = String.Empty

            'Skip rest of processing if we are rejecting the current sheet
            If Not reject Then
                'Save image if needed
                If (_Reader.Config.Image AndAlso _Reader.Config.ImagingEnabled) Then
                    ' The form size query decides the image cutout; when it fails the fallbacks
                    ' below are used instead.
                    Dim imageSize As SIZE = New SIZE
                    returnCode = SkDvSr3500ImgApi.SkDv_GetFormSize(deviceId, imageSize)

                    ' Each image gets a unique name in the temp folder; nothing in this class
                    ' deletes these files after ReadSheet.
                    frontImageFileName = Path.Combine(Path.GetTempPath, Guid.NewGuid().ToString & ".tif")
                    Dim saveImageData As SK_DV_IMAGE_DATA_CONF = New SK_DV_IMAGE_DATA_CONF
                    saveImageData.iColorType = _Reader.Config.ColorDepth
                    saveImageData.iFace = SKDV_FRONT
                    saveImageData.iRotate = SKIM_IMAGE_ROTATE_0
                    saveImageData.iResolution = _Reader.Config.Resolution
                    saveImageData.rectCutout = New SkDvSrSeriesPrm.RECT()
                    ' Fallback bottom is CInt(1.2 × 2540.0) = 3048.
                    saveImageData.rectCutout.bottom = If(returnCode = 0, imageSize.cy, CInt(1.2 * 2540.0))
                    ' Fallback right grows with the template's columns: with 48 columns it is
                    ' 135.128 + 48 × 42.164 ≈ 2159.0, giving 2159.
                    saveImageData.rectCutout.right = CInt(If(returnCode = 0, imageSize.cx, 135.128000137831 + (_Template.Columns * 42.1640000430073)))

                    Dim saveImage As SK_DV_IMAGE_FILE_CONF = New SK_DV_IMAGE_FILE_CONF
                    saveImage.iEncoder = SKIM_ENCODE_TIFF
                    saveImage.iParam = SKIM_ENCODE_TIFF_PRM_LZW

                    ' A failed save is logged as a warning and the file name is still passed on in
                    ' ReadSheet.
                    returnCode = SkDvSr3500ImgApi.SkDv_SaveImageData(deviceId, saveImageData, saveImage, frontImageFileName)
                    If returnCode <> 1 Then
                        System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, "SkDv_SaveImageData:Front", returnCode), EventLogEntryType.Warning)
                    End If

                    'Save back image if needed
                    If duplex Then
                        ' The back image reuses the same cutout, color, resolution and encoder
                        ' settings; only the face changes.
                        saveImageData.iFace = SKDV_BACK

                        backImageFileName = Path.Combine(Path.GetTempPath, Guid.NewGuid().ToString & ".tif")

                        returnCode = SkDvSr3500ImgApi.SkDv_SaveImageData(deviceId, saveImageData, saveImage, backImageFileName)
                        If returnCode <> 1 Then
                            System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, "SkDv_SaveImageData:Back", returnCode), EventLogEntryType.Warning)
                        End If
                    End If
                End If

                ' Paths are empty strings when imaging is off or, for the back, when the sheet is
                ' not duplex.
                RaiseEvent ReadSheet(sheetNumber, frontMarks, backMarks, barcodes, frontImageFileName, backImageFileName)

                ' With the printer active something is always sent: the handler's string when it
                ' sets print, otherwise an empty string.
                If _Reader.Config.PrinterActive Then
                    Dim printStr As String = String.Empty
                    RaiseEvent BeforePrint(sheetNumber, print, printStr)

                    If print Then
                        PrintSheet(printStr)
                    Else
                        PrintSheet(String.Empty)
                    End If
                End If
            End If
        End If

        ' Uses MAIN_NEXT unless CancelScan is already set, in which case the immediate code is
        ' used.
        EjectSheet()

        ' The stopScan passed here already carries any value set in PreprocessSheet, so an
        ' AfterSheet handler can also clear it.
        RaiseEvent AfterSheet(stopScan)

        If stopScan Then
            _Reader.CancelScan = True
        End If
    End Sub

    ''' <summary>
    ''' Called by the driver once per sheet during continuous feed, either on its own after
    ''' registration or from SkDv_PollingPrintEject in Read. It reads marks and barcodes with the
    ''' immediate (_Now) calls, lets handlers choose reject, stop and print through printEject, and
    ''' caches the result for ProcessContinuousFeedData.
    ''' </summary>
    Private Sub ContinuousFeedCallback(sheetNumber As Integer, ByRef printEject As SK_DV_REQ_PRINT_EJECT, lpParameter As Integer)
        ' Every exception is caught below so none propagates out of the driver's callback.
        Try
            ' A callback arriving after CloseReader has reset the handle is ignored and printEject
            ' is left as the driver passed it.
            If (deviceId = 0) Then
                Return
            End If

            If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

            RaiseEvent BeforeSheet()

            Dim returnCode As Integer
            ' Start of the timing that is logged when the callback runs long.
            Dim startTime As Date = Now()
            Dim frontMarks As Short(,) = New Short(0, 0) {}
            Dim backMarks As Short(,) = New Short(0, 0) {}
            Dim barcodes As String() = New String(0) {}
            Dim retryBarcodes As Boolean
            Dim reject As Boolean
            Dim stopScan As Boolean
            Dim print As Boolean
            Dim printString As String = String.Empty

            'Mark data
            Dim markInfo As SK_DV_MARK_INFO() = New SK_DV_MARK_INFO(1) {}
            Dim bufferSize As Integer = (7440 \ 2) * 2 'Avoids buffer overflow
            Dim frontMarkDataBuffer As Byte() = New Byte(bufferSize) {}
            Dim backMarkDataBuffer As Byte() = New Byte(bufferSize) {}
            Dim duplex As Boolean = (_Reader.Config.Duplex AndAlso _Reader.Config.DuplexForm)
            ' Unlike the single-sheet path, a nonzero return from the immediate mark call counts
            ' as marks present, still requiring a positive bufferSize afterwards.
            Dim hasFrontMarks As Boolean = (0 <> SkDvSr11000Api.SkDv_GetContDataMarks_Now(deviceId, SKDV_FRONT, markInfo(0), frontMarkDataBuffer(0), bufferSize)) AndAlso (bufferSize > 0)
            ' AndAlso short-circuits, so the back face is never queried for simplex forms.
            Dim hasBackMarks As Boolean = (duplex) AndAlso (0 <> SkDvSr11000Api.SkDv_GetContDataMarks_Now(deviceId, SKDV_BACK, markInfo(1), backMarkDataBuffer(0), bufferSize)) AndAlso (bufferSize > 0)

            'Barcode data
            Dim barcodeCount As Integer = 0
            If NumberOfConfiguredBarcodes > 0 Then
                ' Here success is a return of 1; any other value is logged and barcodeCount may
                ' stay 0.
                returnCode = SkDvSr11000Api.SkDv_GetContDataBarcodesCount_Now(deviceId, barcodeCount)
                If returnCode <> 1 Then
                    System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, "SkDv_GetContDataBarcodesCount_Now", returnCode), EventLogEntryType.Warning)
                End If
            End If

            If (hasFrontMarks OrElse hasBackMarks OrElse (barcodeCount > 0)) Then

                'Fill barcodes for event
                If barcodeCount > 0 Then
                    ' Inline read inside the callback; any failed barcode sets retryBarcodes so
                    ' ProcessContinuousFeedData reads the list again with the standard call.
                    barcodes = GetBarcodeArray(barcodeCount, True, retryBarcodes)
                End If

                'Convert to Form space
                If hasFrontMarks Then
                    frontMarks = Reader.ConvertDataToMultiDimensionalMarkArray(markInfo(0).iRows, markInfo(0).iColumns, _Template.Columns, frontMarkDataBuffer)
                End If

                If hasBackMarks Then
                    backMarks = Reader.ConvertDataToMultiDimensionalMarkArray(markInfo(1).iRows, markInfo(1).iColumns, _Template.Columns, backMarkDataBuffer)
                End If

                'Fire preprocess event
                RaiseEvent PreprocessSheet(sheetNumber, If(hasFrontMarks, markInfo(0).iRows, 0), If(hasBackMarks, markInfo(1).iRows, 0), frontMarks, backMarks, barcodes, reject, stopScan)
                ' These fields are returned to the driver through the ByRef structure: stop and
                ' reject map to 1 or 0, and printing is off unless the block below turns it on.
                ' For a sheet with no data none of them is written.
                printEject.iStop = If(stopScan, 1, 0)
                printEject.iReject = If(reject, 1, 0)
                printEject.iPrint = 0

                ' Needs both Printer and PrinterActive; the single-sheet path checks only
                ' PrinterActive.
                If (_Reader.Config.Printer AndAlso _Reader.Config.PrinterActive) Then
                    'Fire BeforePrint event
                    RaiseEvent BeforePrintContinuous(sheetNumber, If(hasFrontMarks, markInfo(0).iRows, 0), If(hasBackMarks, markInfo(1).iRows, 0), frontMarks, backMarks, barcodes, print, printString)
                    ' Printing is requested only when a handler set print and supplied non-blank
                    ' text.
                    printEject.iPrint = If(print AndAlso Not String.IsNullOrWhiteSpace(printString), 1, 0)
                    If print Then
                        ' Pads with 42 spaces and takes exactly 42 characters, so "ABC" becomes
                        ' ABC followed by 39 spaces and a 50-character string keeps its first 42.
                        printEject.szString = (printString & Space(42)).ToCharArray(0, 42)
                    End If
                End If
            End If

            ' Measured with Now, so the value has only the clock's resolution; anything over 100
            ' ms is logged as a warning.
            Dim ellapsedTime As Double = Now().Subtract(startTime).TotalMilliseconds
            If ellapsedTime > 100.0 Then
                System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, "ContinuousFeedCallback took longer than 100 millseconds: " & ellapsedTime, EventLogEntryType.Warning)
            End If

            ' The indexer overwrites any earlier entry for the same sheet number. Sheets with no
            ' data are cached too, with default arrays and zero counts.
            preprocessCache(sheetNumber) = New SrPreprocessStatus(sheetNumber, frontMarks, backMarks, barcodes, retryBarcodes, hasFrontMarks, hasBackMarks, barcodeCount, reject, stopScan, print, printString, If(hasFrontMarks, markInfo(0).iRows, 0), If(hasBackMarks, markInfo(1).iRows, 0), ellapsedTime)
        Catch ex As Exception
            Reader.HandleException(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' One polling step of the continuous loop in Read; returns True to keep looping and False once
    ''' the driver reports the feed finished or an exception occurred. It only does work when
    ''' completed sheet data exists, matching it to the cached callback result by sheet number.
    ''' </summary>
    Private Function ProcessContinuousFeedData() As Boolean
        Dim stopScan As Boolean
        Try
            ' Checked first so a finished feed ends the loop without touching any sheet data.
            If (SkDvSr11000Api.SkDv_IsContFeedDataFinished(deviceId) <> 0) Then
                Return False
            End If

            'Keep reading sheets while sheet data is available
            If (SkDvSr11000Api.SkDv_ExistDoneData(deviceId) <> 0) Then
                If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

                Dim duplex = _Reader.Config.Duplex AndAlso _Reader.Config.DuplexForm
                Dim returnCode As Integer = SkDvSr11000Api.SkDv_PrepareContData(deviceId)
                If returnCode <> 0 Then
                    System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, "SkDv_PrepareContData", returnCode), EventLogEntryType.Warning)
                End If

                ' A non-positive number is only logged; it will normally find no cache entry
                ' below, so the sheet raises no events.
                Dim currentSheetNumber As Integer = SkDvSr11000Api.SkDv_GetContDataNumber(deviceId)
                If (currentSheetNumber <= 0) Then
                    System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, "SkDv_GetContDataNumber", returnCode), EventLogEntryType.Warning)
                End If

                ' Without a cached callback result the sheet raises no events, but the sheet and
                ' feed result checks below still run.
                If (preprocessCache.ContainsKey(currentSheetNumber)) Then
                    Dim preprocessStatus = preprocessCache(currentSheetNumber)

                    ' Rejected or stopping sheets were already handled by the driver through the
                    ' printEject flags, so they get no ReadSheet or AfterSheet here; their entry
                    ' is still removed below.
                    If Not preprocessStatus.ShouldReject AndAlso Not preprocessStatus.ShouldStop Then
                        If preprocessStatus.HasFrontMarks OrElse preprocessStatus.HasBackMarks OrElse preprocessStatus.BarcodeCount > 0 Then
                            'Barcodes (if needed)
                            If preprocessStatus.RetryBarcodes Then
                                ' Repeats the barcode read with the standard call when the inline
                                ' read in the callback failed for any index.
                                preprocessStatus.BarcodeArr = GetBarcodeArray(preprocessStatus.BarcodeCount, False)
                            End If

                            'Save image if needed
                            Dim frontImageFileName As String = String.Empty
                            Dim backImageFileName As String = String.Empty
                            If _Reader.Config.Image AndAlso _Reader.Config.ImagingEnabled Then
                                ' JPEG files in the temp folder with unique names, unlike the TIFF
                                ' files of the single-sheet path; a failed save is only logged.
                                frontImageFileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".jpg")
                                returnCode = SkDvSr11000Api.SkDv_SaveContJpegImage(deviceId, SKDV_FRONT, frontImageFileName)
                                If returnCode <> 1 Then
                                    System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, "SkDv_SaveContJpegImage:Front", returnCode), EventLogEntryType.Warning)
                                End If

                                'If image is duplex, get both front/back
                                If duplex Then
                                    backImageFileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".jpg")
                                    returnCode = SkDvSr11000Api.SkDv_SaveContJpegImage(deviceId, SKDV_BACK, backImageFileName)
                                    If returnCode <> 1 Then
                                        System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, "SkDv_SaveContJpegImage:Back", returnCode), EventLogEntryType.Warning)
                                    End If
                                End If
                            End If

                            ' Receives the arrays as stored by the callback, including any
                            ' replacements made by PreprocessSheet handlers.
                            RaiseEvent ReadSheet(currentSheetNumber, preprocessStatus.FrontMarkArr, preprocessStatus.BackMarkArr, preprocessStatus.BarcodeArr, frontImageFileName, backImageFileName)

                            ' stopScan is local and starts False, so only an AfterSheet handler
                            ' can stop the scan from here, by setting CancelScan.
                            RaiseEvent AfterSheet(stopScan)
                            If stopScan Then
                                _Reader.CancelScan = True
                            End If
                        End If
                    End If
                    ' Removing the entry keeps the cache from growing over a long run.
                    preprocessCache.TryRemove(currentSheetNumber, Nothing)
                End If

                'Check if more data left
                Dim sheetResultInfo As SK_SHEET_RESULT = New SK_SHEET_RESULT()
                ' A successful sheet result whose iFinish is not 1 means more sheets remain, so
                ' the feed result is not examined yet.
                If ((SkDvSr11000Api.SkDv_GetContDataSheetResult(deviceId, sheetResultInfo) = 1) AndAlso (sheetResultInfo.iFinish <> 1)) Then
                    Return True
                End If

                'If no more sheet data, exit the feeder
                Dim contFeedResult As SK_CONT_FEED_RESULT = New SK_CONT_FEED_RESULT()
                If SkDvSr11000Api.SkDv_GetContFeedResult(deviceId, contFeedResult) = 1 Then
                    'The empty flag is wrong (bad documentation), and always seems to be set on SR-8000 models.
                    If ((contFeedResult.DvStatus And SKDV_STS_DEVICE_STA_MASK) = SKDV_STS_DEVICE_ST_Q1) Then
                        Status = DeviceStatus.Empty
                    Else
                        ' Maps each known result code to a DeviceStatus; any unlisted code becomes
                        ' Other.
                        Select Case contFeedResult.iResult
                            Case SKDV_CFR_NORMAL : Status = DeviceStatus.Normal
                            Case SKDV_CFR_ERROR : Status = DeviceStatus.Error
                            Case SKDV_CFR_WINDOW_NG : Status = DeviceStatus.Prompt
                            Case SKDV_CFR_CANCEL : Status = DeviceStatus.Cancel
                            Case Else : Status = DeviceStatus.Other
                        End Select
                    End If

                    ' Returns False only when the driver also reports the feed data finished;
                    ' otherwise polling continues.
                    If (SkDvSr11000Api.SkDv_IsContFeedDataFinished(deviceId) <> 0) Then
                        Return False
                    End If

                End If

            End If

            'Keep looping
            Return True
        Catch ex As Exception
            Reader.HandleException(ex, True)
        End Try
        ' Reached only after an exception has been handled, which ends the caller's loop.
        Return False
    End Function

    ''' <summary>
    ''' Reads barcodeCount barcodes using the device's 1-based indexes. Continuous mode uses the
    ''' immediate call when inLine is True and the standard call otherwise; single-sheet mode uses
    ''' the option API. retry is set only in continuous mode when a read fails; callers that omit it
    ''' ignore the flag.
    ''' </summary>
    Private Function GetBarcodeArray(barcodeCount As Integer, inLine As Boolean, Optional ByRef retry As Boolean = False) As String()
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

        ' Upper bound barcodeCount gives barcodeCount + 1 slots, so with 2 barcodes result(1) and
        ' result(2) are filled and result(0) stays Nothing.
        Dim result As String() = New String(barcodeCount) {}
        Dim dataLength As Integer

        For barcodeIndex As Integer = 1 To barcodeCount
            'Allocate buffer array to avoid memory overflow
            dataLength = 288
            Dim barcodeDataBuffer As Byte() = New Byte(dataLength) {}
            Dim barcodeType As Byte
            Dim barcodeCallSucceeded As Boolean

            If (_Reader.Config.Continuous) Then
                'Get continuous mode barcode data
                If inLine Then
                    'Use in-line polling (immediate function call)
                    barcodeCallSucceeded = SkDvSr11000Api.SkDv_GetContDataBarcodesData_Now(deviceId, barcodeIndex, barcodeType, barcodeDataBuffer(0), dataLength) = 1
                Else
                    'Use standard polling
                    barcodeCallSucceeded = SkDvSr11000Api.SkDv_GetContDataBarcodesData(deviceId, barcodeIndex, barcodeType, barcodeDataBuffer(0), dataLength) = 1
                End If

                If barcodeCallSucceeded Then
                    ' Decodes the whole buffer as UTF-8 and keeps the first dataLength characters;
                    ' if dataLength is 10 after the call, only the first 10 characters are kept.
                    result(barcodeIndex) = Left(Encoding.UTF8.GetString(barcodeDataBuffer), dataLength)
                Else
                    retry = True
                End If
            Else
                'Get non-continuous mode barcode data
                barcodeCallSucceeded = SkDvSrOptionApi.SkDv_ReqGetBcrData(deviceId, barcodeIndex, barcodeType, barcodeDataBuffer(0), dataLength) = 1

                If CInt(barcodeCallSucceeded) = 0 Then
                    result(barcodeIndex) = Left(Encoding.UTF8.GetString(barcodeDataBuffer), dataLength)
                End If
            End If

            'Remove add'l start/stop characters from Codabar and Code39 barcodes (don't want *SCANNER123* to be captured as the actual barcode, just SCANNER123)
            If (barcodeType = 97 OrElse barcodeType = 98) AndAlso result(barcodeIndex) IsNot Nothing Then
                ' Trim removes every leading and trailing asterisk, so *ABC* becomes ABC and
                ' **AB** becomes AB; a value with an asterisk at only one end is kept as is.
                If result(barcodeIndex).StartsWith("*", StringComparison.InvariantCultureIgnoreCase) AndAlso result(barcodeIndex).EndsWith("*", StringComparison.InvariantCultureIgnoreCase) Then
                    result(barcodeIndex) = result(barcodeIndex).Trim("*"c)
                End If
            End If
        Next

        Return result
    End Function

#End Region

#Region "Initialize Methods"

    ''' <summary>
    ''' Reads the device's mark configuration and writes it back only when the column count or the
    ''' back-side reading flag differs from what the template and duplex settings require.
    ''' </summary>
    Private Sub InitializeOMR()
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

        Dim returnCode As Integer
        Dim markConfig As New SK_DV_MARK_CONF
        Dim updateConfig As Boolean

        'Get the current mark configuration settings
        returnCode = SkDvSrBaseApi.SkDv_GetMarkConf(deviceId, markConfig)
        If returnCode <> 0 Then
            Reader.HandleAPIError(returnCode, "SkDv_GetMarkConf", "Unable to retrieve the scanner's mark configuration.", False)
        End If

        'If we need to change the deviceControl, then set it here and update the configuration
        If markConfig.iColumns <> _Template.Columns Then
            markConfig.iColumns = _Template.Columns
            updateConfig = True
        End If

        Dim duplex As Boolean = (_Reader.Config.Duplex AndAlso _Reader.Config.DuplexForm)
        ' Back-side reading is 1 for duplex forms, 0 otherwise.
        If markConfig.iBackSideReading <> If(duplex, 1, 0) Then
            markConfig.iBackSideReading = If(duplex, 1, 0)
            updateConfig = True
        End If

        If updateConfig Then
            returnCode = SkDvSrBaseApi.SkDv_SetMarkConf(deviceId, markConfig)
            If returnCode <> 0 Then
                Reader.HandleAPIError(returnCode, "SkDv_SetMarkConf", "Unable to set the scanner's mark configuration.", False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The hybrid reader type uses the extended per-face image configuration; all other types use
    ''' the basic configuration and return early when the device reports no image option.
    ''' </summary>
    Private Sub InitializeImage(deviceInfo As SK_DV_DEVICE_INFO)
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

        Select Case _Reader.Config.ReaderType

            Case Config.Model.SekonicSR8000Hybrid

                Dim imageConfig = New SK_DV_IMAGE_CONF_EX()
                Dim returnCode As Integer = SkDvSr3500ImgApi.SkDv_GetImageConfEx(deviceId, imageConfig)
                If returnCode <> 0 Then
                    Reader.HandleAPIError(returnCode, "SkDv_GetImageConfEx", "Unable to retrieve the scanner's image configuration.", False)
                End If

                'Segmented - 0 is front, 1 is back of form.
                For faceIndex As Integer = 0 To 1
                    ' A face is enabled only when the device has an image option and both
                    ' ImagingEnabled and Image are on.
                    imageConfig.Face(faceIndex).iEnable = If(deviceInfo.Image1.dwOption > 0 _
                        AndAlso _Reader.Config.ImagingEnabled _
                        AndAlso _Reader.Config.Image, SKDV_ENABLE, SKDV_DISABLE)

                    'Ensure that the back of the form is disabled if we are only doing a single-sided form.
                    If imageConfig.Face(faceIndex).iEnable = SKDV_ENABLE AndAlso faceIndex = SKDV_BACK Then
                        ' The back face is turned off again unless both Duplex and DuplexForm are
                        ' set.
                        If Not (_Reader.Config.Duplex AndAlso _Reader.Config.DuplexForm) Then
                            imageConfig.Face(faceIndex).iEnable = SKDV_DISABLE
                        End If
                    End If

                    ' 0 for color depth, 1 for anything else.
                    imageConfig.Face(faceIndex).iColorType = If(_Reader.Config.ColorDepth = Config.ReaderColorDepth.Color, 0, 1)
                    imageConfig.Face(faceIndex).iEncoder = SKIM_ENCODE_JPEG
                    imageConfig.Face(faceIndex).iParam = 85
                    imageConfig.Face(faceIndex).iRotate = SKIM_IMAGE_ROTATE_0
                    imageConfig.Face(faceIndex).iResoMode = SKDV_RESO_MODE_300DPI
                    imageConfig.Face(faceIndex).iResolution = _Reader.Config.Resolution
                Next

                returnCode = SkDvSr3500ImgApi.SkDv_SetImageConfEx(deviceId, imageConfig)
                If returnCode <> 0 Then
                    Reader.HandleAPIError(returnCode, "SkDv_SetImageConfEx", "Unable to set the scanner's image configuration.", False)
                End If

            Case Else

                ' No image option means no image configuration call at all for these readers.
                If deviceInfo.Image1.dwOption <= 0 Then
                    'This scanner doesn't support imaging, exit out
                    Return
                End If

                'It appears that we have to call SkDv_GetImageConf so that the object allocates enough data. Weird but true.
                Dim imageConfig As New SK_DV_IMAGE_CONF()
                Dim returnCode As Integer = SkDvSr3500ImgApi.SkDv_GetImageConf(deviceId, imageConfig)
                If returnCode <> 0 Then
                    Reader.HandleAPIError(returnCode, "SkDv_GetImageConf", "Unable to retrieve the scanner's image configuration.", False)
                End If

                If _Reader.Config.ImagingEnabled AndAlso _Reader.Config.Image Then
                    ' Side value 1 is used for duplex forms and 2 for single-sided ones; 0 is
                    ' written when imaging is off.
                    imageConfig.iScanningSide = If(_Reader.Config.DuplexForm AndAlso _Reader.Config.Duplex, 1, 2)
                    ' Both light color slots get the same value, chosen by whether color depth is
                    ' Color.
                    imageConfig.iLightColor(0) = If(_Reader.Config.ColorDepth = Config.ReaderColorDepth.Color, SKDV_LIGHT_COLOR, SKDV_LIGHT_GRAYSCALE)
                    imageConfig.iLightColor(1) = If(_Reader.Config.ColorDepth = Config.ReaderColorDepth.Color, SKDV_LIGHT_COLOR, SKDV_LIGHT_GRAYSCALE)
                    ' Resolution is rounded down to the nearest supported step: 250 gives 200 DPI,
                    ' 120 gives 100 DPI and 600 gives 300 DPI.
                    Select Case _Reader.Config.Resolution
                        Case Is >= 300
                            imageConfig.iResoType = SKDV_RESO_TYPE_300DPI
                        Case Is >= 200
                            imageConfig.iResoType = SKDV_RESO_TYPE_200DPI
                        Case Is >= 150
                            imageConfig.iResoType = SKDV_RESO_TYPE_150DPI
                        Case Else
                            imageConfig.iResoType = SKDV_RESO_TYPE_100DPI
                    End Select
                Else
                    imageConfig.iScanningSide = 0
                End If

                returnCode = SkDvSr3500ImgApi.SkDv_SetImageConf(deviceId, imageConfig)
                If returnCode <> 0 Then
                    Reader.HandleAPIError(returnCode, "SkDv_SetImageConf", "Unable to set the scanner's image configuration.", False)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sets up barcode reading and records NumberOfConfiguredBarcodes, which later decides whether
    ''' each sheet's barcodes are queried. The hybrid reader type gets one scan area per usable
    ''' template barcode field; other types only switch the barcode unit on or off.
    ''' </summary>
    Private Sub InitializeBarcode(deviceInfo As SK_DV_DEVICE_INFO)
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

        ' Bit SKDV_OPT_UNIT_BCR in Main.dwOption must be set. If it is not,
        ' NumberOfConfiguredBarcodes keeps its previous value.
        If ((deviceInfo.Main.dwOption And SKDV_OPT_UNIT_BCR) <> SKDV_OPT_UNIT_BCR) Then
            'This scanner doesn't support barcode reading, exit out
            Return
        End If

        ' Upper limit on configured areas, and so on NumberOfConfiguredBarcodes.
        Dim barcodeLimit As Integer = SKDV_BCR_AREA_MAX
        ' From here on the count starts at 0, so every early return below leaves barcode reading
        ' off for sheets.
        _NumberOfConfiguredBarcodes = 0
        Select Case _Reader.Config.ReaderType
            Case Config.Model.SekonicSR8000Hybrid
                If (Not _Reader.Config.Barcode) Then
                    Return
                End If

                ' Returning early when barcodes are off or the template has no barcode fields also
                ' skips SkDv_SetBcrConfEx, leaving the device's barcode configuration as it was.
                Dim allBarcodeFields As List(Of Field) = _Template.Fields(Function(_Field) _Field.RecognitionType = Template.RecognitionType.Barcode)
                If (Not allBarcodeFields.Any()) Then
                    Return
                End If

                Dim barcodeConfig = New SK_DV_OPT_BCR_CONF_EX()
                Dim returnCode As Integer = SkDvSrOptionApi.SkDv_GetBcrConfEx(deviceId, barcodeConfig)
                If returnCode <> 0 Then
                    Reader.HandleAPIError(returnCode, "SkDv_GetBcrConfEx", "Unable to retrieve the scanner's barcode configuration.", False)
                End If

                Dim barcodeArea As Integer = 0
                Dim frontEnabled As Boolean = False
                Dim backEnabled As Boolean = False

                ' Area coordinates are capped to a length of 1000 in continuous mode and 2694
                ' otherwise, and to a width of 2100.
                Dim maxLength As Integer = If(_Reader.Config.Continuous, 1000, 2694)
                Dim maxWidth As Integer = 2100 'in 100ths of cms
                barcodeConfig.iColorType = 1

                For Each currentField In allBarcodeFields
                    Dim type As UInt32 = GetBarcodeType(CType(currentField, BarcodeField))
                    ' Fields with an unmapped type or a non-positive size get no scan area and are
                    ' not counted.
                    If (type = 0) OrElse currentField.Width <= 0 OrElse currentField.Height <= 0 Then
                        Continue For
                    End If

                    ' On a duplex template a field whose page ReturnIndex() is -1 is placed on the
                    ' back side; every other field counts as front.
                    If _Template.Duplex AndAlso currentField.Fields.Page.ReturnIndex() + 1 = 0 Then
                        backEnabled = True
                    Else
                        frontEnabled = True
                    End If

                    ' Area count so far, so after the first field it is 1 and after the third it
                    ' is 3.
                    barcodeConfig.iAreaNumber = barcodeArea + 1
                    barcodeConfig.Area(barcodeArea).dwEnableBcType = CInt(type)
                    barcodeConfig.Area(barcodeArea).iCheckDigit = 0
                    barcodeConfig.Area(barcodeArea).iOption = 0
                    ' Field positions are scaled by 2.54, so a Left of 100 becomes 254.
                    barcodeConfig.Area(barcodeArea).rectFrect.left = CInt(currentField.Left * 2.54)
                    barcodeConfig.Area(barcodeArea).rectFrect.top = CInt(currentField.Top * 2.54)
                    barcodeConfig.Area(barcodeArea).rectFrect.right = CInt(currentField.Right * 2.54)
                    barcodeConfig.Area(barcodeArea).rectFrect.bottom = CInt(currentField.Bottom * 2.54)

                    'Limit the grid to scan
                    barcodeConfig.Area(barcodeArea).rectFrect.left = Math.Min(barcodeConfig.Area(barcodeArea).rectFrect.left, maxWidth)
                    ' Each edge is clamped between 100 and its maximum: in continuous mode a top
                    ' of 1500 becomes 1000, and a left of 20 (scaled to 51) becomes 100.
                    barcodeConfig.Area(barcodeArea).rectFrect.top = Math.Min(barcodeConfig.Area(barcodeArea).rectFrect.top, maxLength)
                    barcodeConfig.Area(barcodeArea).rectFrect.right = Math.Min(barcodeConfig.Area(barcodeArea).rectFrect.right, maxWidth)
                    barcodeConfig.Area(barcodeArea).rectFrect.bottom = Math.Min(barcodeConfig.Area(barcodeArea).rectFrect.bottom, maxLength)
                    barcodeConfig.Area(barcodeArea).rectFrect.left = Math.Max(barcodeConfig.Area(barcodeArea).rectFrect.left, 100)
                    barcodeConfig.Area(barcodeArea).rectFrect.top = Math.Max(barcodeConfig.Area(barcodeArea).rectFrect.top, 100)
                    barcodeConfig.Area(barcodeArea).rectFrect.right = Math.Max(barcodeConfig.Area(barcodeArea).rectFrect.right, 100)
                    barcodeConfig.Area(barcodeArea).rectFrect.bottom = Math.Max(barcodeConfig.Area(barcodeArea).rectFrect.bottom, 100)

                    ' The loop stops once the limit is reached, so barcodeArea never indexes past
                    ' limit − 1.
                    _NumberOfConfiguredBarcodes += 1
                    If _NumberOfConfiguredBarcodes >= barcodeLimit Then Exit For

                    barcodeArea += 1
                Next

                ' Select Case True takes the first true case, so a template with fields on both
                ' sides gets SKDV_SIDE_BOTH.
                Select Case True
                    Case frontEnabled AndAlso backEnabled
                        barcodeConfig.iScanningSide = SKDV_SIDE_BOTH
                    Case frontEnabled
                        barcodeConfig.iScanningSide = SKDV_SIDE_FRONT
                    Case backEnabled
                        barcodeConfig.iScanningSide = SKDV_SIDE_BACK
                    Case Else
                        barcodeConfig.iScanningSide = SKDV_SIDE_NONE
                End Select

                returnCode = SkDvSrOptionApi.SkDv_SetBcrConfEx(deviceId, barcodeConfig)
                If returnCode <> 0 Then
                    Reader.HandleAPIError(returnCode, "SkDv_SetBcrConfEx", "Unable to set the scanner's barcode configuration.", False)
                End If
            Case Else
                'Get the current barcode unit.
                Dim returnCode As Integer = Omrapi.OMR_GetBarcodeReaderUnit()
                If returnCode = -1 Then
                    Reader.HandleAPIError("OMR_GetBarcodeReaderUnit", "Unable to retrieve the scanner's barcode configuration.", True)
                ElseIf returnCode >= 0 AndAlso returnCode <= 1 Then
                    'Set the barcode unit depending on: the configuration, whether or not there are fields defined, and whether or not the scanner supports it.
                    Dim countOfConfiguredBarcodes As Integer = _Template.Fields(Function(_Field) _Field.RecognitionType = Template.RecognitionType.Barcode).Count
                    ' The unit is turned on only when Config.Barcode is set and the template has
                    ' barcode fields; success here is a return of 1.
                    returnCode = Omrapi.OMR_SetBarcodeReaderUnit(If(_Reader.Config.Barcode AndAlso countOfConfiguredBarcodes > 0, 1, 0))
                    If returnCode <> 1 Then
                        Reader.HandleAPIError(returnCode, "OMR_SetBarcodeReaderUnit", "Unable to set the scanner's barcode configuration.", False)
                    End If

                    If _Reader.Config.Barcode Then
                        ' With barcodes off in Config the count stays 0 even when the template
                        ' defines barcode fields.
                        _NumberOfConfiguredBarcodes = countOfConfiguredBarcodes
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Maps a template barcode type to the driver's type value, each a single power of two; Code39
    ''' and Code39FullAscii share the same value, and any unmapped type gives 0, which makes
    ''' InitializeBarcode skip the field.
    ''' </summary>
    Private Shared Function GetBarcodeType(barcodeField As BarcodeField) As UInt32
        Select Case barcodeField.Type
            Case Template.BarcodeFieldType.Codabar
                Return 64
            Case Template.BarcodeFieldType.Code39
                Return 1
            Case Template.BarcodeFieldType.Code128
                Return 4
            Case Template.BarcodeFieldType.Interleaved2of5
                Return 2
            Case Template.BarcodeFieldType.UpcA
                Return 128
            Case Template.BarcodeFieldType.UpcE
                Return 16
            Case Template.BarcodeFieldType.EAN13
                Return 512
            Case Template.BarcodeFieldType.EAN8
                Return 256
            Case Template.BarcodeFieldType.Plesy
                Return 1024
            Case Template.BarcodeFieldType.Trioptic
                Return 2048
            Case Template.BarcodeFieldType.Code93
                Return 32
            Case Template.BarcodeFieldType.PDF417
                Return 16777216
            Case Template.BarcodeFieldType.Code39FullAscii
                Return 1
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Configures the printer only when both Printer and PrinterActive are set; otherwise the
    ''' device's printer settings are not touched.
    ''' </summary>
    Private Sub InitializePrinter()
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

        If _Reader.Config.Printer AndAlso _Reader.Config.PrinterActive Then
            Dim printerConfig As New SK_DV_OPT_PRN_CONF
            Dim returnCode As Integer = SkDvSrOptionApi.SkDv_GetPrinterConf(deviceId, printerConfig)
            If returnCode <> 0 Then
                Reader.HandleAPIError(returnCode, "SkDv_GetPrinterConf", "Unable to retrieve the scanner's printer configuration.", False)
            End If

            Dim printerIsActive As Boolean = _Reader.Config.Printer AndAlso _Reader.Config.PrinterActive
            printerConfig.iEnable = If(printerIsActive, SKDV_ENABLE, SKDV_DISABLE)
            If printerIsActive Then
                printerConfig.iStartPos = _Reader.Config.PrinterDistance
                ' Continuous scanning prints while feeding; single-sheet scanning prints after the
                ' feed.
                printerConfig.iPrintMode = If(_Reader.Config.Continuous, SKDV_PRINT_MODE_FEED_AND_PRINT, SKDV_PRINT_MODE_AFTER_FEED)
            End If
            returnCode = SkDvSrOptionApi.SkDv_SetPrinterConf(deviceId, printerConfig)
            If returnCode <> 0 Then
                Reader.HandleAPIError(returnCode, "SkDv_SetPrinterConf", "Unable to set the scanner's printer configuration.", False)
            End If
        End If
    End Sub

#End Region

#Region "Close Methods"

    ''' <summary>
    ''' Does nothing when already closed, so the several paths that call it (end of Read, the
    ''' background task, Initialize's failure handler) cannot close twice. ReaderClosed is raised
    ''' before deviceId is reset, so handlers still see Initialized as True.
    ''' </summary>
    Public Sub CloseReader()
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), CStr(deviceId))

        If deviceId <> 0 Then
            SkDvSrBaseApi.SkDv_Close(deviceId)
            RaiseEvent ReaderClosed()
            deviceId = 0
        End If
    End Sub

#End Region

#Region "Read Methods"

    ''' <summary>
    ''' Scans until the hopper is empty, CancelScan is set, or maxSheets is reached (a negative
    ''' value means no limit). sheetCount is ByRef and not reset, so a caller passing 2 with
    ''' maxSheets 3 gets one more sheet. The device is closed when reading ends, except on the
    ''' hybrid reader type, where Read returns at once and the background task closes it.
    ''' </summary>
    Public Sub Read(Optional maxSheets As Integer = -1, Optional ByRef sheetCount As Integer = 0)
        If _Reader.Tracing Then Reader.WriteTraceLog(New StackTrace(True), "")

        Dim returnCode As Integer
        If (_Reader.Config.Continuous) Then
            Try
                ' The execution mode value differs only for the hybrid reader type.
                Dim execMode As Integer = If(_Reader.Config.ReaderType = Config.Model.SekonicSR8000Hybrid, 3328, 0)

                'For SR-8000 models, we need to register the callback every time it is called - not just once when the device is initialized.
                If (_Reader.Config.ReaderType = Config.Model.SekonicSR8000Hybrid) Then
                    ' Success for registration is a return of 1, while starting the feed below
                    ' expects 0.
                    returnCode = SkDvSr11000Api.SkDv_RegistPrintEjectCallback(deviceId, continuousFeedCallBackDelegate, 0)

                    If returnCode <> 1 Then
                        Reader.HandleAPIError(returnCode, "SkDv_RegistPrintEjectCallback", "Failed to register callback function.", False)
                    End If

                    'Start continuous feed
                    returnCode = SkDvSr11000Api.SkDv_ReqContFeedSheet(deviceId, execMode, 1)
                    If returnCode <> 0 Then
                        Reader.HandleAPIError(returnCode, "SkDv_ReqContFeedSheet", "Unable to start continuous scanning (asynchronous).", False)
                    End If

                    ' The task is not awaited, so Read returns while sheets are still being
                    ' processed; ProcessContinuousFeedData handles its own exceptions and
                    ' returning False ends the loop, after which the device is closed.
                    System.Threading.Tasks.Task.Run(
                    Async Function() As System.Threading.Tasks.Task
                        'Process data until no more is left
                        While ProcessContinuousFeedData()
                        End While

                        'Close reader after continuous feed is complete
                        CloseReader()
                    End Function)

                Else
                    'Start continuous feed
                    returnCode = SkDvSr11000Api.SkDv_ReqContFeedSheet(deviceId, execMode, 1)
                    If returnCode <> 0 Then
                        Reader.HandleAPIError(returnCode, "SkDv_ReqContFeedSheet", "Unable to start continuous scanning (synchronous).", False)
                    End If

                    'Process data until no more is left
                    Do
                        ' Do…Loop While polls at least once; polling lets the driver run
                        ' ContinuousFeedCallback on this thread before the finished sheet is
                        ' processed.
                        SkDvSr11000Api.SkDv_PollingPrintEject(deviceId, continuousFeedCallBackDelegate, 0)
                    Loop While ProcessContinuousFeedData()

                    'Close reader after continuous feed is complete
                    CloseReader()
                End If

            Catch ex As Exception
                'In case of exception, wait for reader to respond before closing, to avoid crashes in the driver
                If deviceId <> 0 Then
                    Dim numAttempts As Integer = 0
                    While SkDvSr11000Api.SkDv_IsContFeedRunning(deviceId) <> 0 AndAlso numAttempts < 100
                        Threading.Thread.Sleep(100)
                        numAttempts += 1
                    End While

                    CloseReader()
                End If
                Throw
            End Try
        Else
            Try
                ' With maxSheets 3 the loop runs while sheetCount is 0, 1 or 2 and stops after the
                ' third sheet.
                While (Not _Reader.CancelScan AndAlso (sheetCount < maxSheets OrElse maxSheets < 0))
                    returnCode = SkDvSr3500ImgApi.SkDv_ReqScanForm(deviceId)
                    ' The empty test runs before the general error check, so an empty hopper ends
                    ' the loop instead of being reported.
                    If (returnCode And SKDV_STS_DEVICE_STA_MASK) = SKDV_STS_DEVICE_ST_Q1 Then   'Reader is empty.
                        Exit While
                    End If
                    If returnCode <> 0 Then
                        Reader.HandleAPIError(returnCode, "SkDv_ReqScanForm", "Unable to scan the next sheet.", False)
                    End If

                    ' Incremented before processing so sheet numbers passed to events start at 1.
                    sheetCount += 1
                    ProcessSingleSheetData(sheetCount)
                End While
            Catch
                ' Any exception rejects the current sheet immediately and is not rethrown; the
                ' device is still closed below.
                RejectSheet(True)
            End Try

            ' When exactly maxSheets sheets were read, a final immediate eject clears the sheet
            ' path.
            If (maxSheets > 0) AndAlso (sheetCount = maxSheets) Then
                EjectSheet(immediately:=True)
            End If

            ' Single-sheet reading always closes the device, so Initialize must be called again
            ' before the next Read.
            CloseReader()
        End If
    End Sub

#End Region

End Class
End Namespace
