' Runs continuous-feed mark reading on a scanner through a device wrapper and passes each sheet's
' data to event handlers. Initialize connects the device, turns on mark reading and optional image
' download for each camera the template needs, and sends the template pages. Read then starts the
' scan and polls the device on a background task. Results arrive one at a time per document
' number, camera and data type, and are merged in a concurrent dictionary until the sheet is
' complete. Once a sheet's marks are in, PreprocessSheet decides where it is sorted; once its
' images are in too, ReadSheet and AfterSheet are raised on another task.
Namespace Datawin
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class Hemera

#Region "events"
    ''' <summary>
    ''' Handlers can set reject to route the sheet to the reject hopper, and stopScan to set the
    ''' reader's CancelScan flag, which ends the receive loop.
    ''' </summary>
    Public Event PreprocessSheet(ByVal sheetNumber As Integer, ByVal frontTimingMarks As Integer, ByVal backTimingMarks As Integer, ByRef frontMarkArray(,) As Int16, ByRef backMarkArray(,) As Int16, ByRef barcodeArray() As String, ByRef reject As Boolean, ByRef stopScan As Boolean)
    Public Event BeforeSheet()
    Public Event AfterSheet(ByRef stopScan As Boolean)
    Public Event ReadSheet(ByVal sheetNumber As Integer, ByRef frontMarkArray(,) As Int16, ByRef backMarkArray(,) As Int16, ByRef barcodeArray() As String, ByVal frontImageFileName As String, ByVal backImageFileName As String)
    Public Event ReaderClosed()
    Public Event ReaderInitialized()
    Public Event BeforePrint(ByVal sheetNumber As Integer, ByRef shouldPrint As Boolean, ByRef printString As String)
    Public Event BeforePrintContinuous(ByVal sheetNumber As Integer, ByVal frontTimingMarks As Integer, ByVal backTimingMarks As Integer, ByRef frontMarkArray(,) As Int16, ByRef backMarkArray(,) As Int16, ByRef barcodeArray() As String, ByRef shouldPrint As Boolean, ByRef printString As String)
#End Region


    Private ReadOnly _Reader As Reader = Nothing
    Private ReadOnly _Template As Template = Nothing
    Private ReadOnly _Hemera As MidaTia.ZalbevioWrapper = Nothing
    ''' <summary>
    ''' Set once in the constructor and passed to every new SheetData, so a template change after
    ''' construction is not seen.
    ''' </summary>
    Private ReadOnly _NumberOfConfiguredBarcodes As Integer
    ''' <summary>
    ''' Holds sheets whose data is only partly received, keyed by document number. It is concurrent
    ''' because the ReadSheet tasks remove entries while the receive loop adds and reads them.
    ''' </summary>
    Private dataCache As New Concurrent.ConcurrentDictionary(Of Integer, SheetData)

    Public Sub New(ByVal baseReader As Reader, ByVal classicTemplate As Template)
        If baseReader.Tracing = True Then
            Reader.WriteTraceLog(New StackTrace(True), "")
        End If
        ' constructor
        _Reader = baseReader
        _Template = classicTemplate
        _Hemera = New MidaTia.ZalbevioWrapper
        ' Counts the template fields whose recognition type is Barcode.
        _NumberOfConfiguredBarcodes = _Template.Fields(Function(_Field As Field) _Field.RecognitionType = Template.RecognitionType.Barcode).Count
    End Sub

    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' Stores the limit given to Read; -1 is its default.
    ''' </summary>
    Private _MaxSheets As Integer = -1

    Public ReadOnly Property Initialized() As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property

    Public Sub Initialize()
        Try
            If _Reader.Tracing = True Then
                Reader.WriteTraceLog(New StackTrace(True), "")
            End If
            ' Drops partial sheets left from an earlier run, so old document numbers cannot merge
            ' with new data.
            dataCache.Clear()
            Try
                _Hemera.ConnectDevice()
            Catch ex As MidaTia.DeviceException
                Throw New Exception(My.Resources.ExceptionDatawinDeviceError, ex)
            Catch ex As System.DllNotFoundException
                Throw New Exception(My.Resources.ExceptionDatawinDllNotFound, ex)
            End Try
            ' The inner catch turns a DeviceException into a message exception. The outer catch
            ' closes the reader on any failure and rethrows, so the error reaches the outer
            ' handler at the end with the device disconnected.
            Try
                Try
                    _Hemera.EnableOmrProcessingOnCamera(MidaTia.ZalbevioWrapper.Camera.Front)
                Catch ex As MidaTia.DeviceException
                    Throw New Exception(String.Format(My.Application.UICulture, My.Resources.ExceptionDatawinDeviceOMRError, MidaTia.ZalbevioWrapper.Camera.Front.ToString), ex)
                End Try
            Catch
                CloseReader()
                Throw
            End Try
            If _Reader.Config.ImagingEnabled AndAlso _Reader.Config.Image Then
                Try
                    Try
                        _Hemera.EnableImageDownloadOnCamera(MidaTia.ZalbevioWrapper.Camera.Front)
                    Catch ex As MidaTia.DeviceException
                        Throw New Exception(String.Format(My.Application.UICulture, My.Resources.ExceptionDatawinDeviceImageError, MidaTia.ZalbevioWrapper.Camera.Front.ToString), ex)
                    End Try
                Catch
                    ' Unlike the other failure paths, this disconnects directly, so ReaderClosed
                    ' is not raised.
                    _Hemera.DisconnectDevice()
                    Throw
                End Try
            End If
            If Me._Template.Duplex Then
                Try
                    Try
                        _Hemera.EnableOmrProcessingOnCamera(MidaTia.ZalbevioWrapper.Camera.Back)
                    Catch ex As MidaTia.DeviceException
                        Throw New Exception(String.Format(My.Application.UICulture, My.Resources.ExceptionDatawinDeviceOMRError, MidaTia.ZalbevioWrapper.Camera.Back.ToString), ex)
                    End Try
                Catch
                    CloseReader()
                    Throw
                End Try
                If _Reader.Config.ImagingEnabled AndAlso _Reader.Config.Image Then
                    Try
                        Try
                            _Hemera.EnableImageDownloadOnCamera(MidaTia.ZalbevioWrapper.Camera.Back)
                        Catch ex As MidaTia.DeviceException
                            Throw New Exception(String.Format(My.Application.UICulture, My.Resources.ExceptionDatawinDeviceImageError, MidaTia.ZalbevioWrapper.Camera.Back.ToString), ex)
                        End Try
                    Catch
                        CloseReader()
                        Throw
                    End Try
                End If
            End If
            Try
                Try
                    ' Verify we have a proper number of pages
                    If _Template.Pages.Count > 2 OrElse (Not _Template.Duplex AndAlso _Template.Pages.Count > 1) Then
                        Throw New Exception(My.Resources.ExceptionDatawinTooManyPagesError)
                    End If
                    For Each templatePage As Page In _Template.Pages.Values
                        ' Each page goes to the front or back camera according to IsFront.
                        _Hemera.SendPageToCamera(If(templatePage.IsFront, MidaTia.ZalbevioWrapper.Camera.Front, MidaTia.ZalbevioWrapper.Camera.Back), templatePage)
                    Next
                Catch ex As MidaTia.DeviceException
                    Throw New Exception(My.Resources.ExceptionDatawinTemplateError, ex)
                End Try
            Catch
                CloseReader()
                Throw
            End Try
            ' Reached only if every step above succeeded; any failure leaves the flag False and
            ' reaches HandleException with True.
            _IsInitialized = True
            RaiseEvent ReaderInitialized()
        Catch ex As Exception
            Reader.HandleException(ex, True)
        End Try
    End Sub

    Public Sub EjectSheet(ByVal documentId As Integer)
        If _Reader.Tracing = True Then
            Reader.WriteTraceLog(New StackTrace(True), "")
        End If
        _Hemera.PaperTrackSort(documentId, Hopper.Accept)
    End Sub

    Public Sub RejectSheet(ByVal documentId As Integer)
        If _Reader.Tracing = True Then
            Reader.WriteTraceLog(New StackTrace(True), "")
        End If
        ' With the rejecter turned off, a rejected sheet still goes to the accept hopper, but its
        ' cached images and entry are cleaned up all the same.
        _Hemera.PaperTrackSort(documentId, If(_Reader.Config.Rejecter, Hopper.Reject, Hopper.Accept))
        If dataCache.ContainsKey(documentId) Then
            Dim sd As SheetData = dataCache(documentId)
            Try
                ' Deletes any image files already written for this sheet. A delete failure is
                ' handled as non-fatal, and the cache entry is still removed.
                If IO.File.Exists(sd.FrontImageFileName) Then
                    IO.File.Delete(sd.FrontImageFileName)
                End If
                If IO.File.Exists(sd.BackImageFileName) Then
                    IO.File.Delete(sd.BackImageFileName)
                End If
            Catch ex As Exception
                Reader.HandleException(ex, False)
            End Try
            dataCache.TryRemove(documentId, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns soon after starting the background task; the scan goes on until the device reports
    ''' the end of the batch, an error occurs, or CancelScan is set.
    ''' </summary>
    Public Sub Read(Optional ByVal maxSheets As Integer = -1)
        If _Reader.Tracing = True Then
            Reader.WriteTraceLog(New StackTrace(True), "")
        End If
        _MaxSheets = maxSheets
        ' A DeviceException from StartScan is rethrown wrapped, out of Read. Other exceptions
        ' close the reader and are passed to HandleException with True.
        Try
            _Hemera.StartScan()
        Catch ex As MidaTia.DeviceException
            Throw New Exception(My.Resources.ExceptionDatawinStartScanError, ex)
        Catch ex As Exception
            CloseReader()
            Reader.HandleException(ex, True)
        End Try

        ' Use a task to receive and process data.
        Task.Run(Sub()
                     ' Timeouts return True, so the loop keeps polling. The scan is stopped and
                     ' the reader closed only after the loop ends, whether by end of batch, error
                     ' or cancel.
                     While ProcessContinuousFeedData()
                         If _Reader.CancelScan = True Then
                             Exit While
                         End If
                     End While
                     _Hemera.StopScan()
                     CloseReader()
                 End Sub)
    End Sub

    ''' <summary>
    ''' Retrieves data from the scanner and raises the appropriate events. Returns true
    ''' if this function should be called again, or false if it has received the last data from the scanner.
    ''' </summary>
    Private Function ProcessContinuousFeedData() As Boolean
        If _Reader.Tracing = True Then
            Reader.WriteTraceLog(New StackTrace(True), "")
        End If
        Try
            '---  definitions for objects in this call
            Dim _sd As SheetData = Nothing
            Dim abortProcessing As Boolean = False
            Dim sheetNumber As Integer

            Dim resultData As MidaTia.ResultData = Nothing

            Try
                ' A timeout means no data yet and asks to be called again; end of batch ends the
                ' loop. A DeviceException is wrapped and caught below, which also ends the loop.
                resultData = _Hemera.ReceiveDataFromScanner(_Reader.Config.TimeOut)
            Catch ex As TimeoutException
                If _Reader.Tracing = True Then
                    Reader.WriteTraceLog(New StackTrace(True), "timeoutEx")
                End If
                Return True
            Catch ex As MidaTia.EndOfBatchException
                If _Reader.Tracing = True Then
                    Reader.WriteTraceLog(New StackTrace(True), "endOfBatchException")
                End If
                Return False
            Catch ex As MidaTia.DeviceException
                Throw New Exception(My.Resources.ExceptionDatawinDataError, ex)
            End Try

            Dim datatype As MidaTia.ResultDataType = resultData.GetDataType
            sheetNumber = resultData.GetDocumentNumber
            Dim camera As MidaTia.ZalbevioWrapper.Camera = resultData.GetCamera
            ' Reuses the record built from earlier results for this document, or starts a new one
            ' sized for duplex, imaging and the barcode count.
            If dataCache.ContainsKey(sheetNumber) Then
                _sd = dataCache(sheetNumber)
            Else
                _sd = New SheetData(sheetNumber, _Template.Duplex, _Reader.Config.ImagingEnabled AndAlso _Reader.Config.Image, _NumberOfConfiguredBarcodes)
            End If

            Select Case datatype
                Case MidaTia.ResultDataType.Omr
                    Dim omrResultData As MidaTia.OmrResultData = resultData

                    Dim data() As Byte = omrResultData.GetMarkFields()
                    Dim barcodes() As String = omrResultData.GetBarcodeMessages()

                    Dim columns As Integer = omrResultData.GetMarkFieldColumns()
                    ' The mark bytes are a flat grid, so rows equal bytes divided by columns. For
                    ' example, 120 bytes with 6 columns gives 20 rows, which is also stored as
                    ' that side's timing mark count.
                    Dim rows As Double = data.Length / columns

                    ' Reshapes the flat bytes into a rows by columns Short array, using the
                    ' template's column count as well.
                    Dim multiDimensionalArray As Short(,) = Reader.ConvertDataToMultiDimensionalMarkArray(CInt(rows), columns, _Template.Columns, data)

                    Select Case camera
                        Case MidaTia.ZalbevioWrapper.Camera.Front
                            _sd.FrontMarkArr = multiDimensionalArray
                            _sd.FrontBarcodeArr = barcodes
                            _sd.FrontTimingMarksCount = CInt(rows)
                        Case MidaTia.ZalbevioWrapper.Camera.Back
                            _sd.BackMarkArr = multiDimensionalArray
                            _sd.BackBarcodeArr = barcodes
                            _sd.BackTimingMarksCount = CInt(rows)
                    End Select

                    If _sd.IsReadyForPreprocessing Then
                        Dim shouldReject As Boolean
                        RaiseEvent BeforeSheet()
                        ' Fired only once the record reports it is ready for preprocessing; after
                        ' that it is marked preprocessed and its reject choice is kept for the
                        ' images that follow.
                        RaiseEvent PreprocessSheet(_sd.SheetNumber, _sd.FrontTimingMarksCount, _sd.BackTimingMarksCount, _sd.FrontMarkArr, _sd.BackMarkArr, _sd.GetBarcodeArr, shouldReject, abortProcessing)
                        _sd.IsPreprocessComplete = True
                        _sd.WasRejected = shouldReject

                        If abortProcessing Then
                            _Reader.CancelScan = True
                        End If

                        If shouldReject Then
                            ' RejectSheet removes the cache entry. The caching step below keeps
                            ' the rejected state while the sheet's images are still to arrive.
                            RejectSheet(_sd.SheetNumber)
                        Else
                            ' The sheet is sorted as soon as its marks are known, before its
                            ' images arrive.
                            EjectSheet(_sd.SheetNumber)
                        End If
                    End If

                Case MidaTia.ResultDataType.Image
                    ' For a rejected sheet no image is written. A placeholder name is stored
                    ' instead, so that side still counts as received and the record can complete.
                    If Not _sd.WasRejected Then
                        Dim idata As MidaTia.ImageResultData = resultData
                        ' A new GUID gives each image its own file in the temp folder.
                        Dim imgfilename As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString & ".jpg")
                        Dim bytes() As Byte = idata.GetImageData
                        IO.File.WriteAllBytes(imgfilename, bytes)
                        Select Case camera
                            Case MidaTia.ZalbevioWrapper.Camera.Front
                                _sd.FrontImageFileName = imgfilename
                            Case MidaTia.ZalbevioWrapper.Camera.Back
                                _sd.BackImageFileName = imgfilename
                        End Select
                    Else
                        Select Case camera
                            Case MidaTia.ZalbevioWrapper.Camera.Front
                                _sd.FrontImageFileName = "WasRejected"
                            Case MidaTia.ZalbevioWrapper.Camera.Back
                                _sd.BackImageFileName = "WasRejected"
                        End Select
                    End If
            End Select

            ' Complete sheets leave the cache: rejected ones are just dropped, while accepted ones
            ' are handed to a separate task so that slow handlers do not hold up polling.
            If _sd.IsReadyForProcessing Then
                If Not _sd.WasRejected Then

                    ' The lambda captures this call's own _sd, sheetNumber and abortProcessing, so
                    ' each task works on its own sheet. A stop asked for in AfterSheet sets
                    ' CancelScan, and the loop sees it after its next call.
                    Task.Run(Sub()
                                 RaiseEvent ReadSheet(_sd.SheetNumber, _sd.FrontMarkArr, _sd.BackMarkArr, _sd.GetBarcodeArr, _sd.FrontImageFileName, _sd.BackImageFileName)
                                 RaiseEvent AfterSheet(abortProcessing)
                                 If abortProcessing = True Then
                                     _Reader.CancelScan = True
                                 End If
                                 If dataCache.ContainsKey(sheetNumber) Then
                                     dataCache.TryRemove(sheetNumber, Nothing)
                                 End If
                             End Sub)

                Else
                    If dataCache.ContainsKey(sheetNumber) Then dataCache.TryRemove(sheetNumber, Nothing)
                End If
            Else
                ' Stores or re-stores an incomplete record, so the next result for this document
                ' finds it. This also restores a rejected sheet that RejectSheet removed.
                dataCache.Item(sheetNumber) = _sd
            End If
            Return True
        Catch ex As Exception
            ' Any other error is reported as non-fatal and ends the loop, which then stops the
            ' scan and closes the reader.
            Reader.HandleException(ex, False)
            Return False
        End Try
    End Function

    Public Sub CloseReader()
        If _Reader.Tracing = True Then
            Reader.WriteTraceLog(New StackTrace(True), "")
        End If
        ' The flag is cleared before disconnecting, so Initialized reads False even if
        ' DisconnectDevice throws.
        _IsInitialized = False
        _Hemera.DisconnectDevice()
        RaiseEvent ReaderClosed()
    End Sub

    ''' <summary>
    ''' Hopper numbers sent to PaperTrackSort: 1 for accept and 3 for reject.
    ''' </summary>
    Private Enum Hopper As Integer
        Accept = 1
        Reject = 3
    End Enum

End Class
End Namespace
