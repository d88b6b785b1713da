' Moves rows between a data grid and delimited text files by building a Syncfusion XlsIO worksheet
' in memory, and is exposed to COM. Save writes the grid's visible rows into a temp file. When
' appending, it starts from a copy of the target and lines up fields by the header names already
' in it. It then copies the result over the target. Open reads a file's used range into the grid,
' matching the first row against the included field names or falling back to position. Errors go
' through [Shared].HandleError with the sink stored by SetError, so SetError must run first for
' errors to reach the caller's object.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Syncfusion.XlsIO
Imports System.IO

''' <summary>
''' These three GUID constants fix the COM class, interface and events identities, so changing them
''' breaks registration for existing COM clients.
''' </summary>
<ComClass(Text.ClassId, Text.InterfaceId, Text.EventsId)> _
Public Class Text
    Public Const ClassId As String = "cf7e5bfe-9d60-4fd5-8830-917085fcab2e"
    Public Const InterfaceId As String = "e7ca7850-335c-4be6-9057-242dccd8eef4"
    Public Const EventsId As String = "f0d52b27-a942-4a6b-9c10-053e03da7f0a"


    ''' <summary>
    ''' Holds the error sink handed to every [Shared].HandleError call; it stays Nothing until
    ''' SetError is called.
    ''' </summary>
    Dim oError As Object = Nothing

    ''' <summary>
    ''' Returns True only once the temp file has been saved and copied over the target. oIO and
    ''' oGrid are late-bound, so every member access on them is resolved at run time.
    ''' </summary>
    Public Function Save(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
        Dim bSaved As Boolean = False
        Dim sTempFile As String = String.Empty
        Dim bAppend As Boolean
        Try
            Dim sFilename As String = oIO.FileName.ToString
            Dim sTextDelimitter As String
            Dim bFilelocked As Boolean = False
            Dim eTextFileType As Excel.GVCIOFileType = oIO.FileType
            ' Only the two tab types get a tab; every other file type is written comma-delimited,
            ' since Save does no delimiter detection.
            If eTextFileType = Excel.GVCIOFileType.AsciiTab OrElse eTextFileType = Excel.GVCIOFileType.SpreadsheetTab Then
                sTextDelimitter = vbTab
            Else
                sTextDelimitter = ","
            End If
            ' GetTempFileName creates an empty file. All output is saved there first, so the
            ' target is replaced only after a successful SaveAs, and the Finally block removes the
            ' temp file.
            sTempFile = IO.Path.GetTempFileName
            ' get current datashape if exists
            If IO.File.Exists(sFilename) Then
                ' Append is only consulted when the target exists; otherwise bAppend keeps its
                ' default False and a new sheet is built.
                bAppend = oIO.Append
                If bAppend Then
                    IO.File.Copy(sFilename, sTempFile, True)
                End If
            End If
            Using oExcelEngine As New ExcelEngine()
                Dim iColCount As Integer
                ' Maps upper-cased field names to worksheet columns, so matching ignores case. For
                ' duplicate names the first column added wins.
                Dim oColumns As New Dictionary(Of String, Integer)
                Dim excelWorkBook As IWorkbook = Nothing
                Dim excelWorkSheet As IWorksheet = Nothing
                Dim bSaveHeaders As Boolean = oIO.SaveHeaders
                If Not bAppend Then
                    excelWorkBook = oExcelEngine.Excel.Workbooks.Create({"Text"})
                    excelWorkSheet = excelWorkBook.Worksheets("Text")
                    excelWorkBook.Version = ExcelVersion.Excel2016
                    Dim iNewCol As Integer
                    ' iNewCol advances for every column, included or not, so sheet column N always
                    ' matches oIO column N. The excluded columns are removed later by the
                    ' right-to-left clearing loop.
                    For iColCount = 1 To oIO.Columns.Count
                        iNewCol += 1
                        ' When headers are off, Nothing converts to False, so no header text is
                        ' written, but the name-to-column mapping is still built.
                        Dim bSaveColumn As Boolean = If(bSaveHeaders, oIO.Columns(iColCount).FieldInclude, Nothing)
                        If bSaveColumn Then
                            excelWorkSheet.SetText(1, iNewCol, oIO.Columns(iColCount).FieldName)
                        End If
                        If Not oColumns.ContainsKey(oIO.Columns(iColCount).FieldName.ToString.ToUpper) Then
                            oColumns.Add(oIO.Columns(iColCount).FieldName.ToString.ToUpper, iNewCol)
                        End If
                    Next
                Else
                    Dim lsMissingFields As New List(Of String)
                    ' The copy of the existing file is parsed with the delimiter chosen from
                    ' FileType.
                    excelWorkBook = oExcelEngine.Excel.Workbooks.Open(sTempFile, sTextDelimitter)
                    excelWorkSheet = If(excelWorkBook.Worksheets.Count > 0, excelWorkBook.Worksheets(0), excelWorkBook.Worksheets.Create("Text"))
                    excelWorkBook.Version = ExcelVersion.Excel2016
                    ' Treats the first used row of the existing file as its header and maps each
                    ' non-empty upper-cased cell to its column.
                    With excelWorkSheet.UsedRange
                        For iCol As Integer = .Column To .LastColumn
                            If excelWorkSheet.Contains(.Row, iCol) Then
                                Dim sFieldName As String = CType(excelWorkSheet, Syncfusion.Calculate.ICalcData).GetValueRowCol(.Row, iCol).ToUpper
                                If Not oColumns.ContainsKey(sFieldName) Then oColumns.Add(sFieldName, iCol)
                            End If
                        Next
                    End With
                    ' Collects included fields whose names do not appear in that existing header
                    ' row.
                    For iColCount = 1 To oIO.Columns.Count
                        If oIO.Columns(iColCount).FieldInclude AndAlso Not oColumns.ContainsKey(oIO.Columns(iColCount).FieldName.ToString.ToUpper) Then
                            lsMissingFields.Add(oIO.Columns(iColCount).FieldName.ToString)
                        End If
                    Next
                    ' When the missing count reaches IncludeCount, the file is handled as
                    ' headerless. A row is inserted at the top for headers, and fields are mapped
                    ' by position as for a new file. For example, included fields NAME and CITY
                    ' against an existing header "A,B" gives 2 missing, so this branch runs.
                    If lsMissingFields.Count = oIO.Columns.IncludeCount Then
                        If bSaveHeaders Then excelWorkSheet.InsertRow(1)
                        Dim iNewCol As Integer
                        For iColCount = 1 To oIO.Columns.Count
                            iNewCol += 1
                            Dim bSaveColumn As Boolean = If(bSaveHeaders, oIO.Columns(iColCount).FieldInclude, Nothing)
                            If bSaveColumn Then
                                excelWorkSheet.SetText(1, iNewCol, oIO.Columns(iColCount).FieldName)
                            End If
                            If Not oColumns.ContainsKey(oIO.Columns(iColCount).FieldName.ToString.ToUpper) Then
                                oColumns.Add(oIO.Columns(iColCount).FieldName.ToString.ToUpper, iNewCol)
                            End If
                        Next
                    ElseIf lsMissingFields.Count > 0 AndAlso oIO.Resize = 1 Then
                        Dim res As MsgBoxResult = MsgBox(String.Format(My.Resources.Resources.ExceptionMissingFields, vbCrLf & vbCrLf, Join(lsMissingFields.ToArray, ", "), vbCrLf & vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, My.Resources.Resources.ExceptionMissingFieldsTitle)
                        If res = MsgBoxResult.Cancel Then Return False
                        ' Setting bFilelocked keeps the existing column layout intact, so data is
                        ' written only into columns whose headers matched and no columns are
                        ' cleared afterwards.
                        bFilelocked = True
                    Else
                        bFilelocked = True
                    End If
                End If
                Dim sValue As String = String.Empty
                Dim oValue As Object
                Dim lsImageText As New List(Of String)
                Dim iImageWidth As Integer
                ' iRow marks the first row after the existing content. iStartAppend is
                ' pre-incremented per written row, so with 5 used rows the first grid row lands on
                ' sheet row 6.
                Dim iRow As Integer = excelWorkSheet.UsedRange.LastRow + 1
                Dim iStartAppend As Integer = excelWorkSheet.UsedRange.LastRow
                Dim iField As Integer
                ' Setting oGrid.Row selects the row that RowHidden reports on. Hidden rows are
                ' skipped without using up a sheet row.
                For iRowCount As Integer = oIO.FirstRow To oIO.LastRow
                    oGrid.Row = iRowCount
                    If Not oGrid.RowHidden Then
                        iStartAppend += 1
                        For iField = 1 To oIO.Columns.Count
                            Dim oField = oIO.Columns(iField)
                            If oField.FieldInclude AndAlso oColumns.ContainsKey(oField.FieldName.ToString.ToUpper) Then
                                ' oValue is reset before each GetText call, so a value from the
                                ' previous cell cannot carry over if the call leaves it unset.
                                oValue = Nothing
                                oGrid.GetText(oField.GridColumn, iRowCount, oValue)
                                sValue = If(oValue IsNot Nothing, oValue.ToString, String.Empty)
                                Dim iCol As Integer = oColumns(oField.FieldName.ToString.ToUpper)

                                ' Empty or whitespace-only values blank the cell instead of
                                ' writing text.
                                If Not String.IsNullOrWhiteSpace(sValue) Then
                                    If CBool(oField.IsImage) Then
                                        ' Image cell text is split on vertical tab, and only the
                                        ' first part is written to the sheet.
                                        lsImageText = sValue.Split(CChar(vbVerticalTab)).ToList
                                        If lsImageText.Count >= 2 Then iImageWidth = Val(lsImageText(1))
                                        If lsImageText.Count >= 1 Then sValue = lsImageText(0)
                                    End If
                                    excelWorkSheet.SetText(iStartAppend, iCol, sValue)
                                Else
                                    excelWorkSheet.SetBlank(iStartAppend, iCol)
                                End If
                            End If
                        Next
                    End If
                Next
                ' Column removal runs only for a new file or a headerless append, where the sheet
                ' columns follow oIO column order.
                If Not bFilelocked Then
                    ' if no headers on append action then reset
                    If bSaveHeaders And iRow = 2 Then
                        iRow = 1
                        bSaveHeaders = False
                    End If
                    ' Runs right to left because each Clear shifts later columns left. For
                    ' example, when excluding columns 2 and 4, clearing column 2 first would move
                    ' the old column 4 into column 3.
                    For iCol As Integer = oIO.Columns.Count To 1 Step -1
                        If Not oIO.Columns(iCol).FieldInclude AndAlso iCol <= excelWorkSheet.UsedRange.LastColumn Then
                            If bSaveHeaders Then excelWorkSheet(1, iCol, 1, iCol).Clear(ExcelMoveDirection.MoveLeft)
                            excelWorkSheet(iRow, iCol, excelWorkSheet.UsedRange.LastRow, iCol).Clear(ExcelMoveDirection.MoveLeft)
                        End If
                    Next
                End If
                [Shared].DeleteUnusedColumns(excelWorkSheet)
                Dim ei As System.Text.Encoding = System.Text.Encoding.Default
                Try
                    ' Encoding codes 0 to 6 select a .NET encoding. Any other code, or a failure
                    ' reading oIO.Encoding (which the empty Catch swallows), leaves the system
                    ' default.
                    Select Case oIO.Encoding
                        Case 0
                            ei = System.Text.Encoding.Default
                        Case 1
                            ei = System.Text.Encoding.ASCII
                        Case 2
                            ei = System.Text.Encoding.BigEndianUnicode
                        Case 3
                            ei = System.Text.Encoding.Unicode
                        Case 4
                            ei = System.Text.Encoding.UTF32
                        Case 5
                            ei = System.Text.Encoding.UTF7
                        Case 6
                            ei = System.Text.Encoding.UTF8
                    End Select
                Catch
                End Try
                excelWorkSheet.SaveAs(sTempFile, sTextDelimitter, ei)
                ' Overwrites the target only after the full sheet has been saved to the temp file.
                System.IO.File.Copy(sTempFile, sFilename, True)
                bSaved = True
            End Using
        Catch ex As Exception
            ' Any failure is reported with code 9000 plus the current line and method name, and
            ' Save then returns False.
            [Shared].HandleError(oError, (New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True))).GetFrame(0).GetFileLineNumber, ex, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
        Finally
            Try
                ' A failure to delete the temp file is ignored so it cannot hide the result.
                If IO.File.Exists(sTempFile) Then IO.File.Delete(sTempFile)
            Catch
            End Try
        End Try
        Return bSaved
    End Function

    ''' <summary>
    ''' Counts each candidate delimiter outside quoted fields over the first iMaxDetectRows lines
    ''' and returns the most frequent one. Ties go to the earliest candidate in the list, and no
    ''' hits or any exception give ",".
    ''' </summary>
    Private Function DetectDelimter(ByVal sFileName As String, ByVal iMaxDetectRows As Integer) As String
        Try
            ' List order decides ties, because IndexOf returns the first position holding the
            ' maximum count.
            Dim possibleDelimters = New List(Of Char) From {","c, vbTab, ";"c, ":"c, "|"c}
            Dim stat = New List(Of Integer)(possibleDelimters.Count)
            stat.AddRange(System.Linq.Enumerable.Repeat(0, possibleDelimters.Count))
            Dim row = 0
            Dim quote = False
            Dim firstLetter = True
            Dim pointer As Integer
            Dim index As Integer
            Dim max As Integer

            Using reader As StreamReader = New StreamReader(sFileName)
                While row < iMaxDetectRows
                    pointer = reader.Read()
                    If pointer = -1 Then
                        Exit While
                    End If

                    ' Only a line feed outside quotes ends a row, so quoted multi-line fields
                    ' count as one row. A carriage return is treated as an ordinary character.
                    If pointer = 10 Then
                        If Not quote Then
                            row += 1
                            firstLetter = True
                            Continue While
                        End If
                    ElseIf pointer = 34 Then ' handling quotes
                        If quote Then
                            If reader.Peek() <> 34 Then
                                quote = False
                            Else
                                reader.Read()
                            End If
                        Else
                            If firstLetter Then quote = True
                        End If
                    ElseIf Not quote Then
                        ' A candidate outside quotes is counted and starts a new field, so a quote
                        ' right after it can open quoting.
                        index = possibleDelimters.IndexOf(ChrW(pointer))
                        If index >= 0 Then
                            stat(index) += 1
                            firstLetter = True
                            Continue While
                        End If
                    End If

                    If firstLetter Then firstLetter = False
                End While
            End Using

            ' For example, "a;b;c" then "1;2,3" gives 4 semicolons against 1 comma, so ";" is
            ' returned.
            max = stat.Max()
            If max = 0 Then Return ","
            Return possibleDelimters(stat.IndexOf(max)).ToString
        Catch ex As Exception
            Return ","
        End Try
    End Function

    ''' <summary>
    ''' Returns True only after data has been loaded. Every other path reports an error and falls
    ''' through to the default False.
    ''' </summary>
    Public Function Open(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
        Try
            ' A Nothing file name becomes an empty string, which fails File.Exists and is reported
            ' as file not found.
            Dim sFilename As String = If(oIO.FileName IsNot Nothing, oIO.FileName.ToString, String.Empty)
            If System.IO.File.Exists(sFilename) Then
                Dim sDelimitter As String = String.Empty
                Dim eTextFileType As Excel.GVCIOFileType = oIO.FileType
                Select Case eTextFileType
                    Case Excel.GVCIOFileType.AsciiTab, Excel.GVCIOFileType.SpreadsheetTab
                        sDelimitter = vbTab
                    Case Excel.GVCIOFileType.AsciiComma, Excel.GVCIOFileType.SpreadsheetComma
                        sDelimitter = ","
                    Case Else
                        ' File types other than the tab and comma ones sniff the delimiter from
                        ' the first 3 lines.
                        sDelimitter = DetectDelimter(sFilename, 3)
                End Select

                Using oExcelEngine As New ExcelEngine()
                    oExcelEngine.Excel.DefaultVersion = ExcelVersion.Excel2016
                    Dim excelWorkBook As IWorkbook = oExcelEngine.Excel.Workbooks.Open(sFilename, sDelimitter)
                    If excelWorkBook.Worksheets.Count > 0 Then
                        Dim excelWorkSheet As IWorksheet = excelWorkBook.Worksheets(0)
                        Dim excelWorkSheetRange As IRange = excelWorkSheet.UsedRange
                        Dim iRowCount As Integer = excelWorkSheetRange.LastRow - excelWorkSheetRange.Row + 1
                        Dim iColCount As Integer = excelWorkSheetRange.LastColumn - excelWorkSheetRange.Column + 1
                        If iRowCount > 0 AndAlso iColCount > 0 Then
                            ' The grid is only grown, never shrunk, up to the next multiple of 500
                            ' above the row count. For example, 1234 rows gives 1500 and 1000 rows
                            ' also gives 1500.
                            If oGrid.MaxRows < iRowCount Then oGrid.MaxRows = iRowCount + 500 - (iRowCount Mod 500)
                            ' FieldPos maps each included upper-cased name to its grid column, and
                            ' lsFieldsNotFound maps it to its oIO column index. Both keep the
                            ' first entry for a duplicate name.
                            Dim FieldPos As New Dictionary(Of String, Integer)
                            Dim lsFieldsNotFound As New Dictionary(Of String, Integer)
                            Dim sFirstRowValue As String
                            Dim iGridColumn As Integer
                            For iCol As Integer = 1 To oIO.Columns.Count
                                If oIO.Columns(iCol).FieldInclude Then
                                    If Not FieldPos.ContainsKey(oIO.Columns(iCol).FieldName.ToString.ToUpper) Then
                                        FieldPos.Add(oIO.Columns(iCol).FieldName.ToString.ToUpper, oIO.Columns(iCol).GridColumn)
                                    End If
                                    If Not lsFieldsNotFound.ContainsKey(oIO.Columns(iCol).FieldName.ToString.ToUpper) Then
                                        lsFieldsNotFound.Add(oIO.Columns(iCol).FieldName.ToString.ToUpper, iCol)
                                    End If
                                End If
                            Next

                            ' Every header cell that names an included field is removed from the
                            ' not-found set.
                            For iCol As Integer = excelWorkSheetRange.Column To excelWorkSheetRange.LastColumn
                                If excelWorkSheet.Contains(excelWorkSheetRange.Row, iCol) Then
                                    sFirstRowValue = CType(excelWorkSheet, Syncfusion.Calculate.ICalcData).GetValueRowCol(excelWorkSheetRange.Row, iCol).ToUpper
                                    If FieldPos.ContainsKey(sFirstRowValue) Then lsFieldsNotFound.Remove(sFirstRowValue)
                                End If
                            Next

                            ' When no header matches, data is loaded by position: sheet cell (row,
                            ' column) goes to the grid at the same row and column, with the first
                            ' row kept as data. Sheet columns beyond IncludeCount are dropped.
                            If lsFieldsNotFound.Count = FieldPos.Count Then
                                Dim iIncludeCols As Integer = oIO.Columns.IncludeCount
                                For iCol As Integer = excelWorkSheetRange.Column To excelWorkSheetRange.LastColumn
                                    If iCol > iIncludeCols Then Exit For
                                    For iRow As Integer = excelWorkSheetRange.Row To excelWorkSheetRange.LastRow
                                        If excelWorkSheet.Contains(iRow, iCol) Then
                                            oGrid.SetText(iCol, iRow, CType(excelWorkSheet, Syncfusion.Calculate.ICalcData).GetValueRowCol(iRow, iCol))
                                        End If
                                    Next
                                Next
                            Else
                                ' In header mode, each matched header column is copied into its
                                ' field's GridColumn. Grid row is sheet row minus 1, so data under
                                ' a header on row 1 starts at grid row 1.
                                For iCol As Integer = excelWorkSheetRange.Column To excelWorkSheetRange.LastColumn
                                    If excelWorkSheet.Contains(excelWorkSheetRange.Row, iCol) Then
                                        sFirstRowValue = CType(excelWorkSheet, Syncfusion.Calculate.ICalcData).GetValueRowCol(excelWorkSheetRange.Row, iCol).ToUpper
                                        If FieldPos.ContainsKey(sFirstRowValue) Then
                                            iGridColumn = FieldPos(sFirstRowValue)
                                            For iRow As Integer = excelWorkSheetRange.Row + 1 To excelWorkSheetRange.LastRow
                                                If excelWorkSheet.Contains(iRow, iCol) Then
                                                    oGrid.SetText(iGridColumn, iRow - 1, CType(excelWorkSheet, Syncfusion.Calculate.ICalcData).GetValueRowCol(iRow, iCol))
                                                End If
                                            Next
                                        End If
                                    End If
                                Next

                                ' Unmatched included fields are reported with code 7604, except
                                ' image columns. The load still counts as successful.
                                If lsFieldsNotFound.Count > 0 Then
                                    Dim lsFieldsNotFoundNames As New List(Of String)
                                    For Each iField As Integer In lsFieldsNotFound.Values
                                        If oIO.Columns(iField).FieldInclude AndAlso Not oIO.Columns(iField).IsImage Then lsFieldsNotFoundNames.Add(oIO.Columns(iField).FieldName)
                                    Next
                                    If lsFieldsNotFoundNames.Count > 0 Then [Shared].HandleError(oError, (New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True))).GetFrame(0).GetFileLineNumber, String.Format(My.Resources.Resources.ExceptionFieldsNotFound, Join(lsFieldsNotFoundNames.ToArray, ", ")), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 7604)
                                End If
                            End If
                            Return True
                        Else
                            ' An empty used range is reported as data not found.
                            [Shared].HandleError(oError, (New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True))).GetFrame(0).GetFileLineNumber, String.Format(My.Resources.Resources.ExceptionDataNotFound, sFilename), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
                        End If
                    Else
                        [Shared].HandleError(oError, (New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True))).GetFrame(0).GetFileLineNumber, String.Format(My.Resources.Resources.ExceptionSheetNotFound, sFilename), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
                    End If
                End Using
            Else
                [Shared].HandleError(oError, (New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True))).GetFrame(0).GetFileLineNumber, String.Format(My.Resources.Resources.ExceptionFileNotFound, sFilename), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            End If
        Catch ex As Exception
            [Shared].HandleError(oError, (New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True))).GetFrame(0).GetFileLineNumber, ex, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
        End Try
    End Function

    ''' <summary>
    ''' Stores the error sink used by all later error reports and always returns True.
    ''' </summary>
    Public Function SetError(ByRef oErr As Object) As Boolean
        oError = oErr
        Return True
    End Function


End Class
