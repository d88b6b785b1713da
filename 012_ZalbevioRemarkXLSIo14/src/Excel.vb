' Moves tabular data between a late-bound grid control and Excel workbooks through Syncfusion
' XlsIO, and is exposed to COM clients. Save and Open take a late-bound IO descriptor and the
' grid. The descriptor supplies the file, sheet, file type and a column list with field names,
' grid columns, types and include flags. Sheet columns are matched to field names by the header
' text in the first row of the sheet's used range, compared without regard to case. Each query
' opens its own ExcelEngine and releases it before returning, and Save calls GetSheets on a
' temporary copy before it opens its own engine. Every error report passes the object last given
' to SetError, which is Nothing until SetError runs.
Imports System.IO
Imports System.Reflection
Imports Syncfusion.XlsIO

''' <summary>
''' The three GUID constants given to ComClass set the COM class, interface and event interface
''' identities, so changing any of them changes what COM clients bind to.
''' </summary>
<ComClass(Excel.ClassId, Excel.InterfaceId, Excel.EventsId)> Public Class Excel

    Public Const ClassId As String = "b87c7b4c-5fff-4ba7-bf3b-3121c617b7b1"

    Public Const InterfaceId As String = "d99d5c38-784c-4540-b503-4fdd156fa2a8"

    Public Const EventsId As String = "8251af95-16cd-43b6-8221-2fca32fb6fbb"

    ''' <summary>
    ''' Error-reporting object stored by SetError and passed to every HandleError call in this
    ''' class.
    ''' </summary>
    Private oError As Object = Nothing

    ''' <summary>
    ''' Field type codes read from each IO column's FieldType through CType. Save picks the cell
    ''' writer from them, and TText, TMemo and any unlisted code are written as plain text.
    ''' </summary>
    Friend Enum GVCIOFieldType
        TAuto = 0
        TBoolean = 1
        TInteger = 2
        TLong = 3
        TFloat = 4
        TText = 5
        TMemo = 6
        TDate = 7
        TBinary = 8
    End Enum

    ''' <summary>
    ''' File type codes read from oIO.FileType. In Save only the five Excel members set a workbook
    ''' version, and any other code leaves the version untouched.
    ''' </summary>
    Friend Enum GVCIOFileType

        'ASCII 
        AsciiComma = 3
        AsciiTab = 4

        'Spreadsheet 
        SpreadsheetComma = 10
        SpreadsheetTab = 11

        'Excel 
        Excel97_2003 = 23
        Excel2007 = 48
        Excel2010 = 60
        Excel2013 = 61
        Excel2016 = 63
    End Enum

    ''' <summary>
    ''' Writes data from GridViewControl to Excel
    ''' </summary>
    ''' <param name="oIO">IO</param>
    ''' <param name="oGrid">GridView Control</param>
    ''' <returns>True/False</returns>
    Public Function Save(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
        ' Save edits a temporary copy and copies it over the target only after every row is
        ' written, so a failure midway leaves the original file unchanged.
        Dim bSuccess As Boolean = False
        Dim oIOColumn As Object
        Dim sCell As String
        Dim sFileName As String = String.Empty
        Dim iFrameCount As Integer
        Dim iFrameIndex As Integer
        Dim iColumn As Integer
        Dim iColumnIndex As Integer
        Dim bAppendToSheet As Boolean
        Dim aCellValues As List(Of String)
        Dim iRowIndex As Integer
        Dim oImage As System.Drawing.Bitmap = Nothing
        Dim sValue As Object
        Dim sTempImageFile As String

        Try
            ' oIO is late-bound, so TableName, FileName, Append, FileType, Columns, Resize,
            ' FirstRow and LastRow resolve at run time, and a missing member raises an exception
            ' that the outer Catch reports.
            Dim sSheetName As String = oIO.TableName
            Dim sFullPath As String = oIO.FileName

            If String.IsNullOrWhiteSpace(sFullPath) Then
                Throw New ArgumentNullException(sFullPath)
            End If

            ' With no sheet name, the target's base name is used, so a target of Sales.xlsx writes
            ' to a sheet named Sales.
            If String.IsNullOrWhiteSpace(sSheetName) Then
                sSheetName = System.IO.Path.GetFileNameWithoutExtension(sFullPath)
            End If

            ' GetTempFileName creates an empty working file. The outer Finally deletes it on every
            ' path, including the early returns inside the Using block.
            sFileName = System.IO.Path.GetTempFileName

            Dim aWorkSheets As List(Of String) = Nothing
            ' Append mode is used only when oIO.Append is set and the sheet already exists,
            ' matched without regard to case. Otherwise the rows go to a freshly built sheet under
            ' a new header row.
            If File.Exists(sFullPath) Then
                File.Copy(sFullPath, sFileName, True)
                aWorkSheets = GetSheets(sFileName).ToList()
                bAppendToSheet = oIO.Append AndAlso aWorkSheets.Contains(sSheetName, StringComparer.OrdinalIgnoreCase)
            End If

            Using xlsEngine As ExcelEngine = New ExcelEngine()
                Dim oTargetHeaders As New Dictionary(Of String, Integer)
                Dim oWorkbook As IWorkbook = Nothing
                Dim oWorksheet As IWorksheet = Nothing
                Dim oRange As IRange = Nothing

                If Not bAppendToSheet Then
                    If File.Exists(sFullPath) Then
                        'add sheet:                         
                        If aWorkSheets IsNot Nothing AndAlso aWorkSheets.Contains(sSheetName, StringComparer.OrdinalIgnoreCase) Then
                            If aWorkSheets.Count > 1 Then
                                oWorkbook = xlsEngine.Excel.Workbooks.Open(sFileName)
                                oWorkbook.Worksheets.Remove(sSheetName)
                                oWorksheet = oWorkbook.Worksheets.Create(sSheetName)
                            Else
                                oWorkbook = xlsEngine.Excel.Workbooks.Create(New String() {sSheetName})
                                oWorksheet = oWorkbook.Worksheets(sSheetName)
                            End If
                        Else
                            ' The sheet is not in the file, so the copy is opened and the sheet is
                            ' added to it.
                            oWorkbook = xlsEngine.Excel.Workbooks.Open(sFileName)
                            oWorksheet = oWorkbook.Worksheets.Create(sSheetName)
                        End If
                    Else
                        oWorkbook = xlsEngine.Excel.Workbooks.Create(New String() {sSheetName})
                        oWorksheet = oWorkbook.Worksheets(sSheetName)
                    End If

                    ' The version is set after the workbook is opened or created, so the requested
                    ' file type replaces whatever version the copy carried.
                    Select Case CType(oIO.FileType, GVCIOFileType)
                        Case GVCIOFileType.Excel97_2003
                            oWorkbook.Version = ExcelVersion.Excel97to2003
                        Case GVCIOFileType.Excel2007
                            oWorkbook.Version = ExcelVersion.Excel2007
                        Case GVCIOFileType.Excel2010
                            oWorkbook.Version = ExcelVersion.Excel2010
                        Case GVCIOFileType.Excel2013
                            oWorkbook.Version = ExcelVersion.Excel2013
                        Case GVCIOFileType.Excel2016
                            oWorkbook.Version = ExcelVersion.Excel2016
                        Case 62
                    End Select

                    ' Each included column takes the next sheet column, starting at 1, and its
                    ' upper-cased field name maps to that column. A repeated field name still gets
                    ' its own header cell, but data goes only to the first column with that name.
                    For index As Integer = 1 To oIO.Columns.Count
                        With oIO.Columns(index)
                            If .FieldInclude Then
                                iColumn += 1
                                oWorksheet.SetText(1, iColumn, oIO.Columns(index).FieldName)
                                If Not oTargetHeaders.ContainsKey(oIO.Columns(index).FieldName.ToString.ToUpper) Then
                                    oTargetHeaders.Add(oIO.Columns(index).FieldName.ToString.ToUpper, iColumn)
                                End If
                            End If
                        End With
                    Next

                    ' The used range now covers the header row, so its LastRow seeds the data row
                    ' counter below and data starts on the next row.
                    oRange = oWorksheet.UsedRange
                Else
                    Dim oSourceHeaders As New List(Of String)
                    oWorkbook = xlsEngine.Excel.Workbooks.Open(sFileName)
                    oWorksheet = oWorkbook.Worksheets(sSheetName)

                    ' Same version mapping as in the new-sheet branch, applied here to the
                    ' appended workbook.
                    Select Case CType(oIO.FileType, GVCIOFileType)
                        Case GVCIOFileType.Excel97_2003
                            oWorkbook.Version = ExcelVersion.Excel97to2003
                        Case GVCIOFileType.Excel2007
                            oWorkbook.Version = ExcelVersion.Excel2007
                        Case GVCIOFileType.Excel2010
                            oWorkbook.Version = ExcelVersion.Excel2010
                        Case GVCIOFileType.Excel2013
                            oWorkbook.Version = ExcelVersion.Excel2013
                        Case GVCIOFileType.Excel2016
                            oWorkbook.Version = ExcelVersion.Excel2016
                        Case 62
                    End Select

                    ' Existing headers are read from the first row of the used range and
                    ' upper-cased. Empty header cells are skipped, and when two columns share a
                    ' header the first one wins.
                    oRange = oWorksheet.UsedRange
                    For iColumnIndex = oRange.Column To oRange.LastColumn
                        If oWorksheet.Contains(oRange.Row, iColumnIndex) Then
                            sCell = oWorksheet.GetValueRowCol(oRange.Row, iColumnIndex).ToUpper
                            If Not oTargetHeaders.ContainsKey(sCell) Then
                                oTargetHeaders.Add(sCell, iColumnIndex)
                            End If
                        End If
                    Next

                    ' Collects the included fields that have no matching sheet header; nothing is
                    ' written for them in append mode.
                    For index As Integer = 1 To oIO.Columns.Count

                        If oIO.Columns(index).FieldInclude AndAlso
                            Not oTargetHeaders.ContainsKey(oIO.Columns(index).FieldName.ToString.ToUpper) Then
                            oSourceHeaders.Add(oIO.Columns(index).FieldName.ToString)
                        End If
                    Next

                    ' If the unmatched count equals IncludeCount (for example 3 of 3), nothing
                    ' could be written. The save then reports code 9000 and stops before the
                    ' target is touched.
                    If oSourceHeaders.Count = oIO.Columns.IncludeCount Then
                        HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), My.Resources.ExceptionNoTargetFields, Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
                        Return False
                    ElseIf oSourceHeaders.Count > 0 AndAlso oIO.Resize = 1 Then
                        Dim sMsg As String = String.Format(My.Resources.ExceptionMissingFields, ControlChars.NewLine + ControlChars.NewLine, Join(oSourceHeaders.ToArray(), ", "), ControlChars.NewLine + ControlChars.NewLine)
                        Dim iResp As MsgBoxResult = MsgBox(sMsg, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, My.Resources.ExceptionMissingFieldsTitle)

                        If iResp = MsgBoxResult.Cancel Then
                            Return False
                        End If
                    End If
                End If

                sCell = String.Empty
                aCellValues = New List(Of String)
                ' iRowIndex starts at the last used row and is incremented before each written
                ' row, so data lands directly below existing content. For example, a sheet used
                ' through row 40 gets its first new row at 41.
                iRowIndex = oRange.LastRow
                sTempImageFile = String.Empty

                ' Each grid row from FirstRow to LastRow is visited by setting the grid's current
                ' Row. Hidden rows are skipped and do not use up a sheet row.
                For index As Integer = oIO.FirstRow To oIO.LastRow
                    oGrid.Row = index

                    If Not oGrid.RowHidden Then
                        iRowIndex += 1

                        For i As Integer = 1 To oIO.Columns.Count
                            oIOColumn = oIO.Columns(i)

                            ' Only included fields that have a mapped sheet column are written, so
                            ' unmatched fields in append mode are dropped here.
                            If oIOColumn.FieldInclude AndAlso
                                oTargetHeaders.ContainsKey(oIOColumn.FieldName.ToString.ToUpper) Then

                                sValue = Nothing
                                ' GetText fills sValue by reference. Nothing becomes an empty
                                ' string, which then produces a blank cell below.
                                oGrid.GetText(oIOColumn.GridColumn, index, sValue)
                                sCell = If(sValue Is Nothing, String.Empty, sValue.ToString)

                                iColumnIndex = oTargetHeaders(oIOColumn.FieldName.ToString.ToUpper)
                                If Not String.IsNullOrWhiteSpace(sCell) Then
                                    iFrameIndex = 0

                                    ' An image cell may hold a path, a vertical tab and a 1-based
                                    ' frame number. For example, scan.tif followed by a tab and 3
                                    ' gives the path scan.tif and frame index 2. Without a frame
                                    ' part the index stays 0.
                                    If oIOColumn.IsImage Then
                                        aCellValues = sCell.Split(ControlChars.VerticalTab).ToList()

                                        If aCellValues.Count >= 2 Then iFrameIndex = CInt(Val(aCellValues(1))) - 1
                                        If aCellValues.Count >= 1 Then sCell = aCellValues(0)
                                    End If

                                    Select Case CType(oIOColumn.FieldType, GVCIOFieldType)
                                        Case GVCIOFieldType.TBoolean 'boolean
                                            ' CBoolean converts the text, so text it does not
                                            ' recognise becomes False.
                                            oWorksheet.SetBoolean(iRowIndex, iColumnIndex, CBoolean(sCell))
                                        Case GVCIOFieldType.TAuto, GVCIOFieldType.TDate
                                            ' Auto and date values go through SetValue rather than
                                            ' SetText, which leaves the reading of the text to
                                            ' XlsIO.
                                            oWorksheet.SetValue(iRowIndex, iColumnIndex, sCell)
                                        Case GVCIOFieldType.TInteger, GVCIOFieldType.TLong, GVCIOFieldType.TFloat
                                            ' Val reads only the leading number. For example,
                                            ' 12.5kg writes 12.5, text with no leading number
                                            ' writes 0, and the decimal separator is always a
                                            ' period.
                                            oWorksheet.SetNumber(iRowIndex, iColumnIndex, Val(sCell))
                                        Case GVCIOFieldType.TBinary 'image
                                            ' A binary cell becomes a picture only when its text
                                            ' names an existing file; otherwise the text is
                                            ' written as it is.
                                            If File.Exists(sCell) Then
                                                Try
                                                    ' Each picture is staged through its own temporary
                                                    ' PNG, which the Finally below removes whether or
                                                    ' not embedding worked.
                                                    sTempImageFile = System.IO.Path.GetTempFileName
                                                    ' The decoded bitmap is cached across cells, keyed
                                                    ' by the path in its Tag. Cells naming the same file
                                                    ' reuse it and its frame count, and a different path
                                                    ' disposes the old bitmap first.
                                                    If oImage Is Nothing OrElse Not String.Equals(oImage.Tag.ToString, sCell) Then
                                                        If oImage IsNot Nothing Then
                                                            oImage.Dispose()
                                                            oImage = Nothing
                                                        End If
                                                        oImage = New System.Drawing.Bitmap(sCell)
                                                        oImage.Tag = sCell
                                                        iFrameCount = oImage.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
                                                    End If

                                                    'select the desired frame
                                                    If (iFrameIndex < iFrameCount) AndAlso (iFrameCount > 1) Then
                                                        ' The frame is switched only for a multi-frame image
                                                        ' with the index in range. Otherwise the bitmap
                                                        ' keeps its currently active frame.
                                                        oImage.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, iFrameIndex)
                                                    End If

                                                    oImage.Save(sTempImageFile, System.Drawing.Imaging.ImageFormat.Png)

                                                    'make sure the row is big enough to show the image
                                                    Dim iHeight As Integer = oWorksheet.GetColumnWidthInPixels(iColumnIndex) * (oImage.Height / oImage.Width)
                                                    ' The height keeps the image's aspect ratio at the
                                                    ' column's width. For example, a 64-pixel column and
                                                    ' a 200x100 image need 32 pixels. The row is only
                                                    ' grown, never shrunk, so the tallest image in a row
                                                    ' decides its height.
                                                    If iHeight > oWorksheet.GetRowHeightInPixels(iRowIndex) Then
                                                        oWorksheet.SetRowHeightInPixels(iRowIndex, iHeight)
                                                    End If

                                                    ' The picture is then stretched to exactly the
                                                    ' cell's width and height and set to resize along
                                                    ' with the cell.
                                                    Dim oPicture As IPictureShape = oWorksheet.Pictures.AddPicture(iRowIndex, iColumnIndex, sTempImageFile)
                                                    oPicture.Width = oWorksheet.GetColumnWidthInPixels(iColumnIndex)
                                                    oPicture.Height = oWorksheet.GetRowHeightInPixels(iRowIndex)
                                                    oPicture.IsSizeWithCell = True
                                                Catch ex As Exception
                                                    ' Any failure while loading, converting or embedding
                                                    ' the image falls back to writing the path as text.
                                                    oWorksheet.SetText(iRowIndex, iColumnIndex, sCell)
                                                Finally
                                                    Try
                                                        If File.Exists(sTempImageFile) Then File.Delete(sTempImageFile)
                                                    Catch ex As Exception
                                                    End Try
                                                End Try
                                            Else
                                                oWorksheet.SetText(iRowIndex, iColumnIndex, sCell)
                                            End If
                                        Case Else 'default to string
                                            oWorksheet.SetText(iRowIndex, iColumnIndex, sCell)
                                    End Select
                                Else
                                    ' Empty or whitespace values are written as explicit blanks.
                                    oWorksheet.SetBlank(iRowIndex, iColumnIndex)
                                End If
                            End If
                        Next
                    End If
                Next

                ' The workbook is saved to the temporary copy first, and only then is the copy
                ' written over the target.
                oWorkbook.SaveAs(sFileName)
                File.Copy(sFileName, sFullPath, True)
                bSuccess = True
            End Using
        Catch ex As Exception
            ' Any exception is reported with code 9000, and Save returns False because bSuccess is
            ' set only after the final copy.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex, Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
        Finally
            Try
                ' Cleanup failures are swallowed so they cannot replace the result already
                ' decided.
                If File.Exists(sFileName) Then File.Delete(sFileName)
            Catch ex As Exception
            End Try
            Try
                ' The last cached bitmap is disposed at the end.
                If oImage IsNot Nothing Then oImage.Dispose()
            Catch ex As Exception
            End Try
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Loads data from Excel file to GridViewControl
    ''' </summary>
    ''' <param name="oIO">IO</param>
    ''' <param name="oGrid">GridView Control</param>
    ''' <returns>True/False</returns>
    Public Function Open(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
        ' Open returns True only when at least one IO field found a sheet header. Every failure
        ' path reports through HandleError and ends with the function's default False.
        Try
            ' Null names become empty strings, so a missing file name leads to the file-not-found
            ' report rather than an exception.
            Dim sSheetName As String = If(oIO.TableName Is Nothing, String.Empty, oIO.TableName.ToString)
            Dim sFullPath As String = If(oIO.FileName Is Nothing, String.Empty, oIO.FileName.ToString)

            If File.Exists(sFullPath) Then
                Using xlsEngine As ExcelEngine = New ExcelEngine()
                    Dim iSheetIndex As Integer
                    Dim oFields As New Dictionary(Of String, Integer)
                    Dim iFieldIndex As Integer
                    Dim oTargets As New Dictionary(Of String, Integer)
                    Dim sCell As String
                    Dim oSourceHeaders As New List(Of String)

                    xlsEngine.Excel.DefaultVersion = ExcelVersion.Excel2013
                    Dim oWorkbook As IWorkbook = xlsEngine.Excel.Workbooks.Open(sFullPath, CType(6, ExcelOpenType))

                    ' When no name matches, the search leaves iSheetIndex equal to
                    ' TabSheets.Count, and the range check below turns that into the
                    ' sheet-not-found report. For example, 3 sheets and no match end the loop at
                    ' 3.
                    iSheetIndex = -1
                    For iSheetIndex = 0 To oWorkbook.TabSheets.Count - 1
                        If String.Equals(oWorkbook.TabSheets(iSheetIndex).Name, sSheetName, StringComparison.OrdinalIgnoreCase) Then
                            Exit For
                        End If
                    Next

                    If iSheetIndex >= 0 AndAlso iSheetIndex < oWorkbook.TabSheets.Count Then
                        oWorkbook.ActiveSheetIndex = iSheetIndex

                        Dim oWorksheet As IWorksheet = oWorkbook.ActiveSheet
                        Dim oRange As IRange = oWorksheet.UsedRange
                        ' The counts come from the bounds of the used range, so rows 1 to 120 give
                        ' 120, header included.
                        Dim iRowCount As Integer = oRange.LastRow - oRange.Row + 1
                        Dim iColumnCount As Integer = oRange.LastColumn - oRange.Column + 1

                        If iRowCount > 0 AndAlso iColumnCount > 0 Then
                            ' MaxRows is only ever raised, to the next multiple of 500 above the
                            ' row count. For example, 1234 rows give 1734 - 234 = 1500, and
                            ' exactly 1000 rows give 1500.
                            If oGrid.MaxRows < iRowCount Then
                                oGrid.MaxRows = (iRowCount + 500) - (iRowCount Mod 500)
                            End If

                            ' oFields maps each upper-cased field name to its grid column.
                            ' oTargets maps the same names to IO column indexes and serves as the
                            ' set of fields still without a header. For duplicate names the first
                            ' column is kept.
                            For iColumnIndex As Integer = 1 To oIO.Columns.Count
                                If Not oFields.ContainsKey(oIO.Columns(iColumnIndex).FieldName.ToString.ToUpper) Then
                                    oFields.Add(oIO.Columns(iColumnIndex).FieldName.ToString.ToUpper, oIO.Columns(iColumnIndex).GridColumn)
                                End If

                                If Not oTargets.ContainsKey(oIO.Columns(iColumnIndex).FieldName.ToString.ToUpper) Then
                                    oTargets.Add(oIO.Columns(iColumnIndex).FieldName.ToString.ToUpper, iColumnIndex)
                                End If
                            Next

                            ' Each matched column is read below its header, and sheet row r goes
                            ' to grid row r - 1, so with headers on row 1 sheet row 2 fills grid
                            ' row 1. Empty sheet cells are skipped and leave the grid cell as it
                            ' was.
                            For iColumnIndex As Integer = oRange.Column To oRange.LastColumn
                                If oWorksheet.Contains(oRange.Row, iColumnIndex) Then
                                    sCell = oWorksheet.GetValueRowCol(oRange.Row, iColumnIndex).ToUpper
                                Else
                                    sCell = String.Empty
                                End If

                                If oFields.ContainsKey(sCell) Then
                                    iFieldIndex = oFields(sCell)

                                    For rowIndex As Integer = oRange.Row + 1 To oRange.LastRow
                                        If oWorksheet.Contains(rowIndex, iColumnIndex) Then
                                            oGrid.SetText(iFieldIndex, rowIndex - 1, oWorksheet.GetValueRowCol(rowIndex, iColumnIndex))
                                        End If
                                    Next

                                    ' Removing the name marks the field as matched. A later column
                                    ' with the same header writes into the same grid column again.
                                    oTargets.Remove(sCell)
                                End If
                            Next

                            ' Unmatched fields are reported with code 7604, except image columns,
                            ' and the data already loaded stays in the grid.
                            If 0 < oTargets.Count Then
                                For Each iColumnIndex As Integer In oTargets.Values
                                    If Not oIO.Columns(iColumnIndex).IsImage Then
                                        oSourceHeaders.Add(oIO.Columns(iColumnIndex).FieldName)
                                    End If
                                Next

                                If oSourceHeaders.Count > 0 Then
                                    HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFieldsNotFound, Join(oSourceHeaders.ToArray(), ", ")), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 7604)
                                End If
                            End If

                            ' Both dictionaries start with the same names, so this is True once
                            ' any field has matched. For example, 5 fields with 2 unmatched give 2
                            ' < 5. Unmatched image fields count here even though they are not
                            ' reported.
                            Return (oTargets.Count < oFields.Count)
                        Else
                            ' Reached when the computed row or column count is zero or less.
                            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionDataNotFound, sSheetName), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
                        End If
                    Else
                        HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionSheetNotFound, sSheetName), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
                    End If
                End Using
            Else
                HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFileNotFound, sFullPath), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
            End If
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex, Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
        End Try
    End Function

    ''' <summary>
    ''' Convert string into bool using a certain default
    ''' </summary>
    ''' <param name="sValue">String</param>
    ''' <returns>Boolean</returns>
    Friend Shared Function CBoolean(ByVal sValue As String) As Boolean
        ' CBool handles True/False text and numeric text, where any nonzero number is True. Only
        ' when CBool throws is the text checked against the fixed list, so Yes or Y give True and
        ' anything else, such as No, gives False. Blank input and any other failure give False.
        Try
            If String.IsNullOrWhiteSpace(sValue) Then Return False

            'try default conversion
            Try
                Return CBool(sValue)
            Catch
                Select Case sValue.Trim.ToUpper
                    Case "TRUE", "T", "YES", "Y", "1", "-1"
                        Return True
                    Case Else
                End Select
            End Try
        Catch ex As Exception
        End Try

        Return False
    End Function

    Public Function IsValidSheetName(ByVal sSheetName As String) As Boolean
        IsValidSheetName = False

        Try
            Using xlsEngine As ExcelEngine = New ExcelEngine()
                Dim oWorksheet As IWorksheet

                ' The name is tested by building a throwaway one-sheet workbook with it and
                ' fetching that sheet back. If the library rejects the name it throws, and this
                ' Catch turns that into False.
                Try
                    oWorksheet = xlsEngine.Excel.Workbooks.Create(New String() {sSheetName}).Worksheets(sSheetName)
                    IsValidSheetName = (oWorksheet IsNot Nothing)
                Catch
                    IsValidSheetName = False
                End Try
            End Using
        Catch ex As Exception
            ' Only failures outside that probe, such as creating the engine, reach this report.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex, Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    Public Function GetColumnValues(ByVal sFileName As String, ByVal sSheetName As String, ByVal sColumnName As String, Optional ByVal iMaxValues As Integer = 0) As String()
        Dim sValues As New List(Of String)

        Try
            ' Reads the single column through GetColumnsValues and takes row 0 of the result,
            ' which holds that column's data rows in sheet order.
            Dim sResult(,) As String = GetColumnsValues(sFileName, sSheetName, {sColumnName})

            ' On a failed lookup GetColumnsValues returns its 1-by-1 default, which also passes
            ' this check, so the result is then a single Nothing entry.
            If sResult.GetUpperBound(0) >= 0 AndAlso sResult.GetUpperBound(1) >= 0 Then
                For i As Integer = sResult.GetLowerBound(1) To sResult.GetUpperBound(1)
                    sValues.Add(sResult(0, i))
                Next

                ' Distinct keeps the first occurrences in sheet order, and empty cells collapse
                ' into one Nothing entry. An iMaxValues of 0 or less means no limit; for example,
                ' 7 distinct values with a limit of 5 keep the first 5.
                sValues = sValues.Distinct().ToList()
                If iMaxValues > 0 AndAlso sValues.Count > iMaxValues Then
                    sValues = sValues.Take(iMaxValues).ToList()
                End If
            End If
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex, Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
        End Try

        Return sValues.ToArray()
    End Function

    Public Function GetColumnsValues(ByVal sFileName As String, ByVal sSheetName As String, ByVal sColumnNamesArr() As String) As String(,)
        ' The result is indexed by requested column and then data row. The 1-by-1 default is
        ' returned when the file or sheet is missing, or when an exception occurs before the array
        ' is resized.
        Dim oResult(0, 0) As String

        Try
            If File.Exists(sFileName) Then
                Using xlsEngine As ExcelEngine = New ExcelEngine()
                    Dim oWorkbook As IWorkbook = xlsEngine.Excel.Workbooks.Open(sFileName)
                    Dim iSheetIndex As Integer = Math.Min(0, oWorkbook.TabSheets.Count - 1)

                    ' As in Open, when no name matches, the loop leaves iSheetIndex at
                    ' TabSheets.Count, which leads to the sheet-not-found report.
                    For iSheetIndex = 0 To oWorkbook.TabSheets.Count - 1
                        If String.Equals(oWorkbook.TabSheets(iSheetIndex).Name, sSheetName, StringComparison.OrdinalIgnoreCase) Then
                            Exit For
                        End If
                    Next

                    If iSheetIndex >= 0 AndAlso iSheetIndex < oWorkbook.TabSheets.Count Then
                        oWorkbook.ActiveSheetIndex = iSheetIndex

                        Dim oWorksheet As IWorksheet = oWorkbook.ActiveSheet
                        Dim oRange As IRange = oWorksheet.UsedRange
                        Dim iRowCount As Integer = oRange.LastRow - oRange.Row + 1
                        Dim iColumnCount As Integer = oRange.LastColumn - oRange.Column + 1

                        ' A header row plus at least one data row is required; otherwise the
                        ' 1-by-1 default is returned without a report.
                        If iRowCount > 1 AndAlso iColumnCount > 0 Then
                            ' Headers map to sheet columns without regard to case, and the first
                            ' column with a given header wins. Empty header cells are skipped.
                            Dim aColumns As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

                            For iColumnIndex As Integer = oRange.Column To oRange.LastColumn
                                If oWorksheet.Contains(oRange.Row, iColumnIndex) AndAlso
                                        Not aColumns.ContainsKey(oWorksheet.GetValueRowCol(oRange.Row, iColumnIndex)) Then
                                    aColumns.Add(oWorksheet.GetValueRowCol(oRange.Row, iColumnIndex), iColumnIndex)
                                End If
                            Next

                            ' The second dimension has one slot per data row. For example, a used
                            ' range of rows 1 to 5 gives an upper bound of 3, which is four rows
                            ' below the header.
                            ReDim oResult(sColumnNamesArr.Length - 1, iRowCount - 2)

                            Dim iCol As Integer = 0

                            ' Columns come out in the order requested. A name with no header
                            ' throws, the outer Catch reports it, and the already resized array is
                            ' returned with the earlier columns filled and the rest left as
                            ' Nothing.
                            For Each sColumnName As String In sColumnNamesArr
                                If Not aColumns.ContainsKey(sColumnName) Then
                                    Throw New ArgumentException(sColumnName)

                                Else
                                    Dim iColumnIndex As Integer = aColumns(sColumnName)
                                    Dim iRow As Integer = 0

                                    For iRowIndex As Integer = oRange.Row + 1 To oRange.LastRow
                                        ' iRow advances even for empty cells, so row positions
                                        ' stay aligned across columns and empty cells stay
                                        ' Nothing.
                                        If oWorksheet.Contains(iRowIndex, iColumnIndex) Then
                                            oResult(iCol, iRow) = oWorksheet.GetValueRowCol(iRowIndex, iColumnIndex)
                                        End If

                                        iRow += 1
                                    Next

                                    iCol += 1
                                End If
                            Next
                        End If
                    Else
                        HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionSheetNotFound, sSheetName), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
                    End If
                End Using
            Else
                HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFileNotFound, sFileName), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
            End If
        Catch ex As Exception
            ' The report carries the exception's full text, with code 9000.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.ToString(), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
        End Try

        Return oResult
    End Function

    Public Function GetColumns(ByVal sFileName As String, ByVal sSheetName As String) As String()
        ' This Split result is returned unchanged when the file or sheet is missing, the used
        ' range is empty, or an exception occurs.
        Dim oColumns() As String = Split(String.Empty, " ")

        Try
            If File.Exists(sFileName) Then
                Using xlsEngine As ExcelEngine = New ExcelEngine()
                    Dim oWorkbook As IWorkbook = xlsEngine.Excel.Workbooks.Open(sFileName)
                    Dim iSheetIndex As Integer = Math.Min(0, oWorkbook.TabSheets.Count - 1)

                    For iSheetIndex = 0 To oWorkbook.TabSheets.Count - 1
                        If String.Equals(oWorkbook.TabSheets(iSheetIndex).Name, sSheetName, StringComparison.OrdinalIgnoreCase) Then
                            Exit For
                        End If
                    Next

                    If iSheetIndex >= 0 AndAlso iSheetIndex < oWorkbook.TabSheets.Count Then
                        oWorkbook.ActiveSheetIndex = iSheetIndex

                        Dim oWorksheet As IWorksheet = oWorkbook.ActiveSheet
                        Dim oRange As IRange = oWorksheet.UsedRange
                        Dim iRowCount As Integer = oRange.LastRow - oRange.Row + 1
                        Dim iColumnCount As Integer = oRange.LastColumn - oRange.Column + 1

                        If iRowCount > 0 AndAlso iColumnCount > 0 Then
                            Dim aColumns As New List(Of String)

                            ' Header texts come from the first used row in sheet order. Empty
                            ' header cells are left out, so an array position need not match a
                            ' sheet column.
                            For iColumnIndex As Integer = oRange.Column To oRange.LastColumn
                                If oWorksheet.Contains(oRange.Row, iColumnIndex) Then
                                    aColumns.Add(oWorksheet.GetValueRowCol(oRange.Row, iColumnIndex))
                                End If
                            Next

                            oColumns = aColumns.ToArray
                        End If
                    Else
                        HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionSheetNotFound, sSheetName), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
                    End If
                End Using
            Else
                HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFileNotFound, sFileName), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
            End If
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex, Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
        End Try

        Return oColumns
    End Function

    Public Function GetSheets(ByVal sFileName As String) As String()
        ' Returns the tab names in tab order. Save calls this on its temporary copy to choose
        ' between appending, replacing and adding a sheet.
        Dim oSheets() As String = Split(String.Empty, " ")

        Try
            If File.Exists(sFileName) Then
                Using xlsEngine As ExcelEngine = New ExcelEngine()
                    Dim oWorkbook As IWorkbook = xlsEngine.Excel.Workbooks.Open(sFileName)
                    Dim aSheets As New List(Of String)

                    For index As Integer = 0 To oWorkbook.TabSheets.Count - 1
                        aSheets.Add(oWorkbook.TabSheets(index).Name)
                    Next

                    oSheets = aSheets.ToArray
                End Using
            Else
                HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFileNotFound, sFileName), Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
            End If
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex, Assembly.GetExecutingAssembly.GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000)
        End Try

        Return oSheets
    End Function

    Public Function SetError(ByRef oErr As Object) As Boolean
        ' Keeps the passed reference so every later HandleError call receives it, and always
        ' returns True.
        oError = oErr
        Return True
    End Function
End Class
