' Reader exposes a single COM-visible scanner object and hands each call to one of two device
' drivers, SrSeries or Hemera, chosen by Config.ReaderType. Callers must run InitializeTemplate
' before Read, because Read first checks IsInitialized, which needs both the stored template and
' an initialized driver for the current model. The drivers raise sheet, print and lifecycle
' events; private handlers raise them again on this class, so ByRef arrays and flags set by
' clients flow back to the driver. Errors go through HandleException, which logs to the event log
' or a temp file, writes a trace entry and by default rethrows.
Imports System.IO

Imports Zalbevio.Remark.Classic.Sekonic
Imports Zalbevio.Remark.TemplateInterop

<ComClass(Reader.ClassId, Reader.InterfaceId, Reader.EventsId)> _
Public Class Reader

    ''' <summary>
    ''' The three constants feed the ComClass attribute as the class, interface and event-interface
    ''' identifiers that COM clients bind to.
    ''' </summary>
    Public Const ClassId As String = "4d0c1772-9469-4e17-a175-11fb0bc063a9"
    Public Const InterfaceId As String = "c842d9a9-460d-4b19-80a9-6bf8b4279718"
    Public Const EventsId As String = "7d8353d4-6c81-4513-b77b-e7cea0a4b549"

    Private _Template As Template = Nothing
    ''' <summary>
    ''' Every dispatch reads Config.ReaderType again, so changing the model after InitializeTemplate
    ''' makes IsInitialized and Read look at the other driver field.
    ''' </summary>
    Private _Config As Config = New Config()

    Public Property Config As Config
        Get
            Return _Config
        End Get
        Set(value As Config)
            _Config = value
        End Set
    End Property

    Public Property CancelScan As Boolean

    ''' <summary>
    ''' The auto-property's backing field _Tracing is what the methods test before writing a trace
    ''' entry for each call.
    ''' </summary>
    Public Property Tracing As Boolean


#Region "API Functions"

    ''' <summary>
    ''' Overload for failures that have no numeric code; it reports the code as 0.
    ''' </summary>
    Friend Shared Sub HandleAPIError(functionName As String, Optional description As String = "", Optional logOnly As Boolean = False)
        HandleAPIError(0, functionName, description, logOnly)
    End Sub
    Friend Shared Sub HandleAPIError(errorCode As Integer, functionName As String, Optional description As String = "", Optional logOnly As Boolean = False)
        ' A non-empty description is followed by a blank line and then the formatted resource
        ' message with the function name and code; an empty description leaves only the formatted
        ' message.
        Dim str = ((If(description.Length > 0, description & vbCrLf & vbCrLf, String.Empty)) & String.Format(System.Globalization.CultureInfo.InvariantCulture, My.Resources.ExceptionFunctionCallFailed, functionName, CStr(errorCode)))
        Dim ex = New Exception(str)

        ' The trace entry is written before the event-log attempt, so the error is recorded even
        ' if that write fails.
        WriteTraceLog(New System.Diagnostics.StackTrace(True), ex.ToString())

        Try
            ' Any failure writing to the event log is swallowed here.
            System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, ex.ToString(), EventLogEntryType.Error)
        Catch
            ' The trace entry above already records the error.
        End Try

        ' With logOnly set, the error is recorded but control returns to the caller.
        If Not logOnly Then
            Throw ex
        End If
    End Sub

#End Region

#Region "Marking"

    ''' <summary>
    ''' Reads a row-major byte buffer with numDataCols values per row into a numRows by
    ''' numTemplateCols Short array, skipping data columns past the template width while still
    ''' advancing the read index. Example: 2 rows, 3 data columns, 2 template columns and buffer
    ''' a,b,c,d,e,f give row 0 = a,b and row 1 = d,e, with c and f dropped. If the template is wider
    ''' than the data, the extra cells stay 0. The buffer must hold at least numRows * numDataCols
    ''' bytes.
    ''' </summary>
    Friend Shared Function ConvertDataToMultiDimensionalMarkArray(numRows As Integer, numDataCols As Integer, numTemplateCols As Integer, ByRef unidimensionalMarkArray As Byte()) As Short(,)
        Dim markArray = New Short(numRows - 1, numTemplateCols - 1) {}
        Dim count = 0

        For r = 0 To numRows - 1
            For c = 0 To numDataCols - 1
                If c < numTemplateCols Then
                    markArray(r, c) = unidimensionalMarkArray(count)
                End If
                count += 1
            Next
        Next

        Return markArray
    End Function

#End Region

#Region "Error Handling"
    ''' <summary>
    ''' Appends one tab-separated line per call to a daily file in the temp folder, named from the
    ''' assembly name and the UTC date, while the time column uses local time. Frame 0 of the given
    ''' trace is the method that built the StackTrace, so callers pass a new one to log themselves.
    ''' Line and column read as 0 when no symbols are available. Any I/O failure is swallowed so
    ''' that tracing never interrupts the caller.
    ''' </summary>
    Friend Shared Sub WriteTraceLog(stackTrace As StackTrace, Optional data As String = "")
        If stackTrace Is Nothing Then
            Throw New ArgumentNullException("stackTrace")
        End If
        Dim dumpFile As FileInfo = New FileInfo(Path.Combine(Path.GetTempPath, Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName) & Format(DateTime.UtcNow, "-yyyy-MM-dd") & "-trace.log"))
        ' Checked before AppendText, which creates the file, so the header row goes only into a
        ' new file.
        Dim fileExists = dumpFile.Exists
        Try
            Using writer As StreamWriter = dumpFile.AppendText()
                If Not fileExists Then
                    writer.WriteLine("Time" & vbTab & "File" & vbTab & "Class" & vbTab & "Method" & vbTab & "Line" & vbTab & "Column" & vbTab & "Data")
                End If

                If stackTrace.FrameCount > 0 Then
                    If String.IsNullOrWhiteSpace(data) Then
                        data = String.Empty
                    End If
                    ' CR LF pairs are replaced first so that each pair becomes one space rather
                    ' than two, which keeps every entry on a single line.
                    data = Replace(data, vbCrLf, " ")
                    data = Replace(data, ControlChars.Cr, " ")
                    data = Replace(data, ControlChars.Lf, " ")

                    Dim frame As StackFrame = stackTrace.GetFrame(0)
                    Dim method As System.Reflection.MethodBase = frame.GetMethod()
                    writer.WriteLine(Date.Now.ToString(Globalization.CultureInfo.InvariantCulture) & vbTab & method.Module.Name & vbTab & method.ReflectedType.Name & vbTab & method.Name & vbTab & frame.GetFileLineNumber & vbTab & frame.GetFileColumnNumber & vbTab & data)
                End If
            End Using
        Catch
            ' Do nothing.
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Requires a stored template and a driver for the configured model whose Initialized flag is
    ''' true; an unknown model gives False.
    ''' </summary>
    Public Function IsInitialized() As Boolean
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            If _Template Is Nothing Then
                Return False
            End If

            Select Case Config.ReaderType
                Case Config.Model.SekonicSR3500Hybrid, Config.Model.SekonicSR6500Hybrid, Config.Model.SekonicSR8000Hybrid
                    Return _Sekonic IsNot Nothing AndAlso _Sekonic.Initialized
                Case Config.Model.DatawinHermeraC
                    Return _Datawin IsNot Nothing AndAlso _Datawin.Initialized
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            ' HandleException rethrows by default, so the caller still receives the exception
            ' after it is logged.
            HandleException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' _Template is set before the driver is built, so it stays set even if driver initialization
    ''' throws. Assigning a WithEvents field moves the Handles wiring from any previous driver to
    ''' the new one.
    ''' </summary>
    Public Sub InitializeTemplate(template As OfficeTemplate)
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            If template Is Nothing Then
                Throw New ArgumentNullException("template")
            End If
            _Template = template.Base

            Select Case Config.ReaderType
                Case Config.Model.SekonicSR3500Hybrid, Config.Model.SekonicSR6500Hybrid, Config.Model.SekonicSR8000Hybrid
                    _Sekonic = New Sekonic.SrSeries(Me, _Template)
                    _Sekonic.Initialize()
                Case Config.Model.DatawinHermeraC
                    _Datawin = New Datawin.Hemera(Me, _Template)
                    _Datawin.Initialize()
                Case Else
                    ' Models without a driver end up as a logged NotImplementedException that
                    ' reaches the caller.
                    Throw New NotImplementedException()
            End Select
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' maxSheets is passed to the driver unchanged; sheetCount is filled only by the SrSeries path,
    ''' and the Hemera path leaves it as passed.
    ''' </summary>
    Public Sub Read(Optional maxSheets As Integer = -1, Optional ByRef sheetCount As Integer = 0)
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            If Not IsInitialized() Then
                Throw New InvalidOperationException
            End If

            Select Case Config.ReaderType
                Case Config.Model.SekonicSR3500Hybrid, Config.Model.SekonicSR6500Hybrid, Config.Model.SekonicSR8000Hybrid
                    _Sekonic.Read(maxSheets, sheetCount)
                Case Config.Model.DatawinHermeraC
                    _Datawin.Read(maxSheets)
                Case Else
                    Throw New InvalidOperationException
            End Select
        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub

#Region "Events"
    ''' <summary>
    ''' ByRef parameters let client handlers replace arrays and set the reject and stop flags; the
    ''' relaying handlers pass their own ByRef arguments, so those changes reach the driver.
    ''' </summary>
    Public Event PreprocessSheet(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef shouldReject As Boolean, ByRef shouldStop As Boolean)
    Public Event BeforeSheet()
    Public Event AfterSheet(ByRef stopScan As Boolean)
    Public Event ReadSheet(sheetNumber As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), frontImageFileName As String, backImageFileName As String)
    Public Event ReaderClosed()

    Public Event ReaderInitialized()

    Public Event BeforePrint(sheetNumber As Integer, ByRef shouldPrint As Boolean, ByRef printString1 As String, ByRef printString2 As String, ByRef printString3 As String)


    Public Event BeforePrintContinuous(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef shouldPrint As Boolean, ByRef printString1 As String, ByRef printString2 As String, ByRef printString3 As String)

    ''' <summary>
    ''' Both driver fields are bound through Handles clauses to the same relaying handlers below.
    ''' </summary>
    Private WithEvents _Sekonic As SrSeries = Nothing
    Private WithEvents _Datawin As Datawin.Hemera = Nothing

#End Region


    ''' <summary>
    ''' The driver supplies one print string, which fills the first of the three client strings. The
    ''' other two are String.Empty literals, so any values a client writes into them are discarded.
    ''' </summary>
    Private Sub BeforePrintContinuousHandler(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef shouldPrint As Boolean, ByRef printString As String) Handles _Sekonic.BeforePrintContinuous, _Datawin.BeforePrintContinuous
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            RaiseEvent BeforePrintContinuous(sheetNumber, frontTimingMarks, backTimingMarks, frontMarkArray, backMarkArray, barcodeArray, shouldPrint, printString, String.Empty, String.Empty)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub BeforePrintHandler(sheetNumber As Integer, ByRef shouldPrint As Boolean, ByRef printString As String) Handles _Sekonic.BeforePrint, _Datawin.BeforePrint
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            RaiseEvent BeforePrint(sheetNumber, shouldPrint, printString, String.Empty, String.Empty)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub PreprocessSheetHandler(sheetNumber As Integer, frontTimingMarks As Integer, backTimingMarks As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), ByRef reject As Boolean, ByRef stopScan As Boolean) Handles _Sekonic.PreprocessSheet, _Datawin.PreprocessSheet
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            RaiseEvent PreprocessSheet(sheetNumber, frontTimingMarks, backTimingMarks, frontMarkArray, backMarkArray, barcodeArray, reject, stopScan)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ReadSheetHandler(sheetNumber As Integer, ByRef frontMarkArray As Short(,), ByRef backMarkArray As Short(,), ByRef barcodeArray As String(), frontImageFileName As String, backImageFileName As String) Handles _Sekonic.ReadSheet, _Datawin.ReadSheet
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            RaiseEvent ReadSheet(sheetNumber, frontMarkArray, backMarkArray, barcodeArray, frontImageFileName, backImageFileName)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other relays, this one writes no trace entry.
    ''' </summary>
    Private Sub ReaderClosedHandler() Handles _Sekonic.ReaderClosed, _Datawin.ReaderClosed
        Try
            RaiseEvent ReaderClosed()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub ReaderInitializedHandler() Handles _Sekonic.ReaderInitialized, _Datawin.ReaderInitialized
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If
        Try
            RaiseEvent ReaderInitialized()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' stopScan is ByRef, so a client's request to stop is returned to the driver.
    ''' </summary>
    Private Sub AfterSheetHandler(ByRef stopScan As Boolean) Handles _Sekonic.AfterSheet, _Datawin.AfterSheet
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            RaiseEvent AfterSheet(stopScan)
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    Private Sub BeforeSheetHandler() Handles _Sekonic.BeforeSheet, _Datawin.BeforeSheet
        If _Tracing Then
            WriteTraceLog(New StackTrace(True))
        End If

        Try
            RaiseEvent BeforeSheet()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

#Region "Error Handling"
    ''' <summary>
    ''' Logs as a warning to the event log. If that fails, the full exception text goes to a temp
    ''' error file whose name is stamped down to ten-thousandths of a second. If that also fails,
    ''' the original exception is thrown at once and no trace entry is written. Otherwise a trace
    ''' entry follows, and the exception is thrown again unless rethrow is False.
    ''' </summary>
    Friend Shared Sub HandleException(ex As Exception, Optional rethrow As Boolean = True)
        Try
            System.Diagnostics.EventLog.WriteEntry(My.Application.Info.AssemblyName, ex.ToString(), EventLogEntryType.Warning)
        Catch e As Exception
            Try
                Dim dumpFile As FileInfo = New FileInfo(Path.Combine(Path.GetTempPath, Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName) & Format(DateTime.UtcNow, "-yyyy-MM-dd-HH-mm-ss-ffff") & "-error.log"))
                Using writer As StreamWriter = New StreamWriter(dumpFile.OpenWrite)
                    writer.Write(ex.ToString())
                End Using
            Catch
                Throw ex
            End Try
        End Try

        WriteTraceLog(New StackTrace(True), ex.ToString())

        If rethrow Then
            Throw ex
        End If
    End Sub
#End Region

End Class
