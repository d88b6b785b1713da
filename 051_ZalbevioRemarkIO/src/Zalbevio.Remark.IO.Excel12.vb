Imports System.IO
Imports System.Runtime.InteropServices
Imports Syncfusion.XlsIO

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

''' <summary>
''' Exposed to COM under the fixed GUIDs below. Methods report failures through HandleError and
''' return a default value rather than raising, unless reporting itself fails.
''' </summary>
<ComClass(Excel12.ClassId, Excel12.InterfaceId, Excel12.EventsId)>
Public Class Excel12

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "D92D12BC-CACF-4E12-97B3-EBB25951A491"
    Public Const InterfaceId As String = "0E119E67-BE06-44E9-8246-73992D99B7E5"
    Public Const EventsId As String = "810B77D9-FC1D-4B1B-B37F-F1E4F95C3B06"
#End Region

    ''' <summary>
    ''' Error object to trap errors, exceptions using RaiseError
    ''' </summary>
    Private oError As Object = Nothing


#Region "Enums"

    ''' <summary>
    ''' Coop file types
    ''' </summary>
    Friend Enum GVCIOFileType

        ''' <summary>
        ''' Comma-separated value (.csv) file
        ''' </summary>
        AsciiComma = 3

        ''' <summary>
        ''' Tab-separated value (.txt) file
        ''' </summary>
        AsciiTab = 4

        ''' <summary>
        ''' SpreadsheetGear .csv or Excel Xml file
        ''' </summary>
        SpreadsheetComma = 10

        ''' <summary>
        ''' SpreadsheetGear text file
        ''' </summary>
        SpreadsheetTab = 11

        ''' <summary>
        ''' Excel97-2003 Xml file
        ''' </summary>
        Excel97_2003 = 23

        ''' <summary>
        ''' Excel Xml file
        ''' </summary>
        Excel2007 = 48

        ''' <summary>
        ''' Excel Xml file
        ''' </summary>
        Excel2010 = 60

        ''' <summary>
        ''' Excel Xml file
        ''' </summary>
        Excel2013 = 61

        ''' <summary>
        ''' Excel Xml file
        ''' </summary>
        Excel2016 = 63

    End Enum

    ''' <summary>
    ''' Column field types
    ''' </summary>
    Friend Enum GVCIOFieldType

        ''' <summary>
        ''' Any - Format of this type is guessed at and converted to a supported type. E.g.: True converts to boolean
        ''' </summary>
        TAuto = 0

        ''' <summary>
        ''' Boolean - True/False characters converted to boolean.
        ''' </summary>
        TBoolean = 1

        ''' <summary>
        ''' Integer - Valid integer characters (numeric) are converted to integer. 
        ''' </summary>
        TInteger = 2

        ''' <summary>
        ''' Long - Valid long characters (numeric) are converted to long 
        ''' </summary>
        TLong = 3

        ''' <summary>
        ''' Float - Valid float characters (numeric) are converted to float
        ''' </summary>
        TFloat = 4

        ''' <summary>
        ''' Text - Value is assumed to be character data  
        ''' </summary>
        TText = 5

        ''' <summary>
        ''' Memo -  Value is assumed to be character data
        ''' </summary>
        TMemo = 6

        ''' <summary>
        ''' Date - Date / time characters are converted to ODBC time format
        ''' </summary>
        TDate = 7

        ''' <summary>
        ''' Binary - Binary Data file name
        ''' </summary>
        TBinary = 8

    End Enum

#End Region

#Region "Methods"

#Region "Save"
    ''' <summary>
    ''' Save data to file. 
    ''' </summary>
    ''' <param name="oIO">An object that contains the names of the columns to save from the oGrid.</param>
    ''' <param name="oGrid">An object (recordset) to save to file.</param>
    ''' <returns>Return true if save was successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Save(ByRef oIO As Object, ByVal oGrid As Object) As Boolean

        Dim bRetVal As Boolean = False
        Dim iPage As Integer
        Dim bAppend As Boolean
        Dim iActiveRow As Integer
        Dim sWorkingFileName As String = String.Empty
        ' One bitmap is cached across all image cells and disposed in the Finally.
        Dim oImage As System.Drawing.Bitmap = Nothing

        '
        ' Handle the case there recordset and oIO are in different sort order
        '
        '           to avoid this, we build a map from the destination column indexes to the target column indexes
        '
        Try
            Dim sTableName As String = oIO.TableName.ToString
            Dim sFullFileName As String = oIO.FileName.ToString

            ' Build list of Destination Worksheet Names Once:
            Dim l_DestinationSheetNamesList As List(Of String) = Nothing

            ' For SaveAs to work, we need to save to a temporary file and then copy the file over:
            sWorkingFileName = System.IO.Path.GetTempFileName()

            ' When the target does not exist, the sheet list stays Nothing and bAppend stays
            ' False, so an append request on a missing file creates a new workbook.
            If File.Exists(sFullFileName) Then
                ' Before we overwrite the file, make a copy to push data to that we won't clashes for active files (TEMPFILES replaces the original file and COM opens the temp file with read/write access so we can't write to the original)
                File.Copy(sFullFileName, sWorkingFileName, True)

                ' The list holds the sheet names of the working copy.
                l_DestinationSheetNamesList = GetSheets(sWorkingFileName).ToList

                ' Append needs both the request and an existing sheet of that name, compared
                ' ignoring case. Otherwise the sheet is written fresh with its own header row.
                bAppend = oIO.Append AndAlso l_DestinationSheetNamesList.Contains(sTableName, StringComparer.OrdinalIgnoreCase)

            End If

            Using l_ExcelEngine As New ExcelEngine

                ' Setup dictionary to map from our grid columns to the destination worksheet columns (we can match based on names regardless the order)
                Dim destinationFieldNameToColumnIndexDictionary As New Dictionary(Of String, Integer)

                ' Get our book / worksheet:
                Dim workbook As IWorkbook = Nothing
                Dim worksheet As IWorksheet = Nothing
                Dim l_DestinationUsedRange As IRange = Nothing

                If Not bAppend Then
                    ' Does the file exist? If so, open it to push a new worksheet, makeing sure we maintain existing worksheets:
                    If File.Exists(sFullFileName) Then

                        ' We always create a new sheet, deleting any prior sheet of the same name (we don't care about appending in this case)

                        If l_DestinationSheetNamesList IsNot Nothing AndAlso l_DestinationSheetNamesList.Contains(sTableName, StringComparer.OrdinalIgnoreCase) Then
                            ' Does our destination table / worksheet already exist in this file? If it's not the ONLY sheet in the old file then delete it and add it back to replace it with our new worksheet data
                            If l_DestinationSheetNamesList.Count > 1 Then
                                ' Open the file with our changes from the temp (working) file to replace within this file:
                                workbook = l_ExcelEngine.Excel.Workbooks.Open(sWorkingFileName)
                                workbook.Worksheets.Remove(sTableName)
                                worksheet = workbook.Worksheets.Create(sTableName)
                            Else
                                ' Only one sheet that matches our destination sheet. Delete it and add it back to replace it with our new worksheet data
                                workbook = l_ExcelEngine.Excel.Workbooks.Create(New String() {sTableName})
                                worksheet = workbook.Worksheets(sTableName)
                            End If
                        Else
                            ' Open the file with our changes from the temp (working) file to replace within this file:
                            workbook = l_ExcelEngine.Excel.Workbooks.Open(sWorkingFileName)
                            ' The name is not in the file yet, so a sheet is added and every
                            ' existing sheet is kept.
                            worksheet = workbook.Worksheets.Create(sTableName)
                        End If

                    Else

                        workbook = l_ExcelEngine.Excel.Workbooks.Create(New String() {sTableName})
                        worksheet = workbook.Worksheets(sTableName)

                    End If

                    ' Version is set after the workbook is created or opened, so SaveAs writes
                    ' the chosen format; other file types keep the engine's default. This
                    ' Select is repeated in the append branch, and both must stay in step.
                    Select Case CType(oIO.FileType, GVCIOFileType)
                        Case GVCIOFileType.Excel97_2003
                            workbook.Version = ExcelVersion.Excel97to2003
                        Case GVCIOFileType.Excel2007
                            workbook.Version = ExcelVersion.Excel2007
                        Case GVCIOFileType.Excel2010
                            workbook.Version = ExcelVersion.Excel2010
                        Case GVCIOFileType.Excel2013
                            workbook.Version = ExcelVersion.Excel2013
                        Case GVCIOFileType.Excel2016
                            workbook.Version = ExcelVersion.Excel2016
                        Case Else
                            ' Use default
                    End Select

                    ' Build column map 
                    Dim i_DestinationWorksheetColumn As Integer = 0
                    ' The header goes in row 1, with one worksheet column per included grid
                    ' column, numbered consecutively. With grid columns A, B and C and B
                    ' excluded, A goes to column 1 and C to column 2.
                    For i_iOGridColumn As Integer = 1 To oIO.Columns.Count
                        If oIO.Columns(i_iOGridColumn).FieldInclude Then
                            i_DestinationWorksheetColumn = i_DestinationWorksheetColumn + 1 ' Actual Column offset in destination worksheet (may be skipping grid columns that are hidden or not included in the saveas process)
                            worksheet.SetText(1, i_DestinationWorksheetColumn, oIO.Columns(i_iOGridColumn).FieldName)
                            ' Names are matched in upper case. A repeated name, ignoring case,
                            ' gets its own header cell, but its values are written to the
                            ' first column of that name.
                            If Not destinationFieldNameToColumnIndexDictionary.ContainsKey(oIO.Columns(i_iOGridColumn).FieldName.ToString.ToUpper) Then
                                destinationFieldNameToColumnIndexDictionary.Add(oIO.Columns(i_iOGridColumn).FieldName.ToString.ToUpper, i_DestinationWorksheetColumn)
                            End If
                        End If
                    Next i_iOGridColumn

                    ' The header row is now the whole used range, so LastRow is 1 and data
                    ' starts on row 2.
                    l_DestinationUsedRange = worksheet.UsedRange
                Else
                    ' We are setting the file to be appended to. It is an error if the file doesn't exist at this point
                    Dim l_AppendList As New List(Of String)()
                    workbook = l_ExcelEngine.Excel.Workbooks.Open(sWorkingFileName) ' Open our working file to append to it now!
                    worksheet = workbook.Worksheets(sTableName)
                    Dim strColumnName As String
                    Select Case CType(oIO.FileType, GVCIOFileType)
                        Case GVCIOFileType.Excel97_2003
                            workbook.Version = ExcelVersion.Excel97to2003
                        Case GVCIOFileType.Excel2007
                            workbook.Version = ExcelVersion.Excel2007
                        Case GVCIOFileType.Excel2010
                            workbook.Version = ExcelVersion.Excel2010
                        Case GVCIOFileType.Excel2013
                            workbook.Version = ExcelVersion.Excel2013
                        Case GVCIOFileType.Excel2016
                            workbook.Version = ExcelVersion.Excel2016
                        Case Else
                            ' Use default
                    End Select

                    l_DestinationUsedRange = worksheet.UsedRange

                    ' Try to rebuild the column map in case the file already exists with different column names or has different number of columns
                    For l_DestinationColumnIndex As Integer = l_DestinationUsedRange.Column To l_DestinationUsedRange.LastColumn
                        If worksheet.Contains(l_DestinationUsedRange.Row, l_DestinationColumnIndex) Then
                            strColumnName = worksheet.GetValueRowCol(l_DestinationUsedRange.Row, l_DestinationColumnIndex).ToUpper

                            If Not destinationFieldNameToColumnIndexDictionary.ContainsKey(strColumnName) Then
                                destinationFieldNameToColumnIndexDictionary.Add(strColumnName, l_DestinationColumnIndex)
                            End If
                        End If
                    Next l_DestinationColumnIndex

                    ' Validate that there are no missing columns and confirm we wish to add a partial record set to the file:
                    For i_iOGridColumn As Integer = 1 To oIO.Columns.Count
                        ' Included grid columns with no matching sheet header are collected
                        ' here. The write loop skips them because they are not in the map.
                        If oIO.Columns(i_iOGridColumn).FieldInclude AndAlso destinationFieldNameToColumnIndexDictionary.ContainsKey(oIO.Columns(i_iOGridColumn).FieldName.ToString.ToUpper) = False Then
                            l_AppendList.Add(oIO.Columns(i_iOGridColumn).FieldName.ToString)
                        End If

                    Next i_iOGridColumn

                    ' When every included column is missing from the sheet, nothing would be
                    ' written, so this is reported as error 9000 and False is returned. The
                    ' outer Finally still deletes the working copy. If IncludeCount is 0, the
                    ' list is empty too and this branch is taken.
                    If l_AppendList.Count = oIO.Columns.IncludeCount Then
                        ' No target fields match!!!
                        Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), My.Resources.ExceptionNoTargetFields, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
                        Return False
                    End If

                    ' Warn the user that we're missing columns and ask if they wish to continue with their load
                    If l_AppendList.Count > 0 AndAlso oIO.Resize = 1 Then
                        Dim mbRes As Microsoft.VisualBasic.MsgBoxResult
                        mbRes = MsgBox(String.Format(My.Resources.ExceptionMissingFields, vbNewLine & vbNewLine, Join(l_AppendList.ToArray, ", "), vbNewLine & vbNewLine), MsgBoxStyle.Question + MsgBoxStyle.OkCancel, My.Resources.ExceptionMissingFieldsTitle)
                        If mbRes = MsgBoxResult.Cancel Then
                            Return False
                        End If
                    End If

                End If

                ' write the file
                Dim iActiveRecord As Object
                Dim oValue As Object
                Dim sValue As String = String.Empty
                Dim picturenames As New List(Of String)
                ' New rows go after the last used row. Hidden grid rows are skipped without
                ' using a sheet row, so the written rows stay contiguous.
                Dim iDestinationExcelRow As Integer = l_DestinationUsedRange.LastRow
                Dim sTempImageFileName As String = String.Empty
                Dim rowHeight As Integer
                Dim frameCount As Integer
                Dim iTargetColumn As Integer

                ' loop through the grid recordset object and fill the worksheet:
                For iActiveRow = CType(oIO.FirstRow, Integer) To CType(oIO.LastRow, Integer)

                    ' RowHidden is read after the grid's Row is set to iActiveRow; keep this
                    ' order.
                    oGrid.Row = iActiveRow

                    If Not oGrid.RowHidden Then
                        ' Is a visible record of our grid
                        ' increment our row
                        iDestinationExcelRow = iDestinationExcelRow + 1

                        ' Loop through our grid columns:
                        For i_iOGridColumn As Integer = 1 To oIO.Columns.Count
                            iActiveRecord = oIO.Columns(i_iOGridColumn)

                            If iActiveRecord.FieldInclude AndAlso destinationFieldNameToColumnIndexDictionary.ContainsKey(iActiveRecord.FieldName.ToString.ToUpper) Then

                                oValue = Nothing

                                ' Add column value to the list - use our map to find the target column
                                ' Get the value from the grid column of this field:
                                Call oGrid.GetText(iActiveRecord.GridColumn, iActiveRow, oValue)

                                ' Get the target field value:
                                sValue = If(oValue Is Nothing, String.Empty, oValue.ToString)

                                iTargetColumn = destinationFieldNameToColumnIndexDictionary(iActiveRecord.FieldName.ToString.ToUpper)   ' Actual column in worksheet here may be different than i_iOGridColumn and iActiveRecord.GridColumn 

                                ' Empty or whitespace-only values blank the cell instead of
                                ' writing text, for every field type, images included.
                                If Not String.IsNullOrWhiteSpace(sValue) Then

                                    iPage = 0

                                    ' An image value is a path, optionally followed by a
                                    ' vertical tab and a 1-based page number, which becomes a
                                    ' 0-based frame index. For example, a path followed by a
                                    ' vertical tab and 3 gives iPage 2; only the first two
                                    ' parts are used. This split runs for any IsImage column,
                                    ' so an image column of another field type is written as
                                    ' the path alone.
                                    If iActiveRecord.IsImage Then
                                        ' Check to see if this cell contains a page number:
                                        picturenames = sValue.Split(vbVerticalTab).ToList()
                                        If picturenames.Count >= 2 Then
                                            ' Val reads the leading number and gives 0 for text
                                            ' that does not start with one, so a missing or
                                            ' non-numeric page gives -1.
                                            iPage = CType(Val(picturenames(1)), Integer) - 1
                                        End If
                                        ' Verify our image portion of the original is the actual image name
                                        If picturenames.Count >= 1 Then
                                            sValue = picturenames(0)
                                        End If
                                    End If

                                    Select Case CType(iActiveRecord.FieldType, GVCIOFieldType)

                                        ' Some of the storage types are always left justified, some default based on value, but we do the best we can here:
                                        Case GVCIOFieldType.TBoolean
                                            ' CBoolean never throws; text it does not recognise
                                            ' is written as False.
                                            worksheet.SetBoolean(iDestinationExcelRow, iTargetColumn, CBoolean(sValue)) ' Left Justified
                                        Case GVCIOFieldType.TAuto, GVCIOFieldType.TDate
                                            ' SetValue leaves the type of the text to XlsIO,
                                            ' unlike the typed setters around it.
                                            worksheet.SetValue(iDestinationExcelRow, iTargetColumn, sValue) ' Default Justified
                                        Case GVCIOFieldType.TInteger, GVCIOFieldType.TLong, GVCIOFieldType.TFloat
                                            ' Val reads the leading number with a period as the
                                            ' decimal separator whatever the culture, and gives
                                            ' 0 for non-numeric text: "12abc" is 12, "abc" is 0
                                            ' and "1,5" is 1.
                                            worksheet.SetNumber(iDestinationExcelRow, iTargetColumn, Val(sValue)) ' Right Justified
                                        Case GVCIOFieldType.TBinary
                                            ' A path that does not exist, or an image that fails
                                            ' to load or place, is written as plain text, so one
                                            ' bad picture does not fail the save.
                                            If File.Exists(sValue) Then
                                                Try
                                                    ' Add Image to worksheet
                                                    sTempImageFileName = System.IO.Path.GetTempFileName()

                                                    ' The loaded bitmap is reused while consecutive
                                                    ' image cells name the same path, compared
                                                    ' case-sensitively. frameCount is only refreshed
                                                    ' when a new file is loaded.
                                                    If oImage Is Nothing OrElse Not String.Equals(oImage.Tag.ToString, sValue) Then
                                                        If oImage IsNot Nothing Then
                                                            oImage.Dispose()
                                                            oImage = Nothing
                                                        End If
                                                        oImage = New System.Drawing.Bitmap(sValue)
                                                        oImage.Tag = sValue
                                                        frameCount = oImage.GetFrameCount(FrameDimension.Page)
                                                    End If

                                                    ' A page past the last frame, or a single-frame
                                                    ' image, keeps whichever frame the cached bitmap
                                                    ' last had selected.
                                                    If iPage < frameCount AndAlso frameCount > 1 Then
                                                        oImage.SelectActiveFrame(FrameDimension.Page, iPage)
                                                    End If

                                                    oImage.Save(sTempImageFileName, System.Drawing.Imaging.ImageFormat.Png)

                                                    ' Record and try to resize our row to the height of our image (we might try a new strategy later to keep a bigger image while keeping the column width reasonable)
                                                    rowHeight = CType(worksheet.GetColumnWidthInPixels(iTargetColumn) * (oImage.Height / oImage.Width), Integer)
                                                    ' Rows only grow, so the tallest picture in a row
                                                    ' sets its height.
                                                    If rowHeight > worksheet.GetRowHeightInPixels(iDestinationExcelRow) Then
                                                        worksheet.SetRowHeightInPixels(iDestinationExcelRow, rowHeight)
                                                    End If

                                                    ' The picture is stretched to fill the cell exactly,
                                                    ' and IsSizeWithCell lets it follow later cell
                                                    ' resizing.
                                                    Dim pic As IPictureShape = worksheet.Pictures.AddPicture(iDestinationExcelRow, iTargetColumn, sTempImageFileName)
                                                    pic.Width = worksheet.GetColumnWidthInPixels(iTargetColumn) ' In pixels
                                                    pic.Height = worksheet.GetRowHeightInPixels(iDestinationExcelRow) ' In pixels
                                                    pic.IsSizeWithCell = True
                                                Catch ex As Exception
                                                    ' Fallback - dump the path to the image file if we can't see it
                                                    worksheet.SetText(iDestinationExcelRow, iTargetColumn, sValue)
                                                Finally
                                                    Try
                                                        If File.Exists(sTempImageFileName) Then
                                                            File.Delete(sTempImageFileName)
                                                        End If
                                                    Catch
                                                    End Try
                                                End Try
                                            Else
                                                ' Bad path. Dump value
                                                worksheet.SetText(iDestinationExcelRow, iTargetColumn, sValue)
                                            End If
                                        Case Else
                                            ' including GVCIOFieldType.TMemo, GVCIOFieldType.TText, ...
                                            worksheet.SetText(iDestinationExcelRow, iTargetColumn, sValue) ' Left Justified...
                                    End Select
                                Else
                                    worksheet.SetBlank(iDestinationExcelRow, iTargetColumn)
                                End If
                            End If

                        Next i_iOGridColumn

                    End If
                Next iActiveRow
                ' The workbook is saved to the working copy first and only then copied over
                ' the target. A failure anywhere before the copy, including a locked target,
                ' leaves the original file as it was and returns False.
                workbook.SaveAs(sWorkingFileName)
                File.Copy(sWorkingFileName, sFullFileName, True)
                ' True only once the copy over the target has succeeded.
                bRetVal = True

            End Using

        Catch ex As Exception
            Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
        Finally
            ' Runs on every exit, including the early Return False paths, so the working copy
            ' is removed unless deleting it fails.
            Try
                If File.Exists(sWorkingFileName) Then
                    File.Delete(sWorkingFileName)
                End If
            Catch
            End Try
            Try
                If oImage IsNot Nothing Then
                    oImage.Dispose()
                End If
            Catch
            End Try
        End Try

        Return bRetVal

    End Function
#End Region

#Region "Open"
    ''' <summary>
    ''' Open data from a file.
    ''' </summary>
    ''' <param name="oIO">The recordset object for the gridcontrol.</param>
    ''' <param name="oGrid">An object that contains the names of the columns to open.</param>
    ''' <returns>Returns true if file was opened successfully, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Open(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
        Dim bRetVal As Boolean

        Try
            '
            ' Check the file exists
            '
            Dim sSheetName As String = If(oIO.TableName IsNot Nothing, oIO.TableName.ToString, String.Empty)
            Dim sFullFileName As String = If(oIO.FileName IsNot Nothing, oIO.FileName.ToString(), String.Empty)

            If File.Exists(sFullFileName) Then
                Using l_ExcelEngine As New ExcelEngine
                    l_ExcelEngine.Excel.DefaultVersion = ExcelVersion.Excel2013
                    Dim workbook As IWorkbook = l_ExcelEngine.Excel.Workbooks.Open(sFullFileName, Syncfusion.XlsIO.ExcelOpenType.Automatic)

                    ' Setup dictionary to map from our destination worksheet column names to columns as we read in ignoring order:
                    Dim worksheet As IWorksheet = Nothing
                    Dim iSheetIndex As Integer = -1
                    Dim i As Integer = 0
                    ' The sheet is found by name ignoring case, and the first match wins.
                    ' Unlike GetColumns and GetColumnsValues there is no fallback to the first
                    ' sheet, so a missing sheet is reported as not found.
                    For i = 0 To workbook.TabSheets.Count - 1
                        If String.Equals(workbook.TabSheets(i).Name, sSheetName, StringComparison.OrdinalIgnoreCase) Then
                            iSheetIndex = i
                            Exit For
                        End If
                    Next i
                    If iSheetIndex >= 0 Then
                        workbook.ActiveSheetIndex = iSheetIndex
                        worksheet = workbook.ActiveSheet

                        Dim usedRange As IRange = worksheet.UsedRange
                        ' The row count includes the header row.
                        Dim numberOfRows As Integer = usedRange.LastRow - usedRange.Row + 1
                        Dim numberOfColumns As Integer = usedRange.LastColumn - usedRange.Column + 1

                        If numberOfRows > 0 AndAlso numberOfColumns > 0 Then

                            ' We don't auto-size rows for speed, reset to max:
                            If oGrid.MaxRows < numberOfRows Then
                                ' MaxRows grows to the next multiple of 500 above numberOfRows
                                ' and never shrinks: 1234 rows give 1500, and exactly 1500
                                ' gives 2000.
                                oGrid.MaxRows = numberOfRows + 500 - (numberOfRows Mod 500)
                            End If

                            ' Build dictionary to match grid columns by upper-case field name
                            Dim destinationFieldNamesToColumnIndexDictionary As New Dictionary(Of String, Integer)
                            ' This maps each name to its 1-based position in oIO.Columns, so
                            ' missing fields can be looked up for IsImage and FieldName.
                            ' Matched names are removed as columns are found.
                            Dim notFoundFieldsDictionary As New Dictionary(Of String, Integer)

                            ' Build dictionary to map from our origin file column names to columns so we can track which ones we look for and which ones we've found
                            For i_iOGridColumn As Integer = 1 To oIO.Columns.Count
                                ' Keyed by upper-case field name to the grid's own column.
                                ' Every oIO column is mapped whether or not it is included,
                                ' and a repeated name keeps its first entry.
                                If Not destinationFieldNamesToColumnIndexDictionary.ContainsKey(oIO.Columns(i_iOGridColumn).FieldName.ToString.ToUpper) Then
                                    destinationFieldNamesToColumnIndexDictionary.Add(oIO.Columns(i_iOGridColumn).FieldName.ToString.ToUpper, oIO.Columns(i_iOGridColumn).GridColumn)
                                End If
                                If Not notFoundFieldsDictionary.ContainsKey(oIO.Columns(i_iOGridColumn).FieldName.ToString.ToUpper) Then
                                    notFoundFieldsDictionary.Add(oIO.Columns(i_iOGridColumn).FieldName.ToString.ToUpper, i_iOGridColumn)
                                End If
                            Next

                            ' Loop through all columns:
                            Dim strColumnName As String
                            Dim GridColumn As Integer
                            For iOriginColumnIdx As Integer = usedRange.Column To usedRange.LastColumn
                                If worksheet.Contains(usedRange.Row, iOriginColumnIdx) Then
                                    strColumnName = worksheet.GetValueRowCol(usedRange.Row, iOriginColumnIdx).ToUpper
                                Else
                                    strColumnName = String.Empty
                                End If
                                ' Sheet headers that match no field are skipped. If the sheet
                                ' has the same header twice, both columns load into the same
                                ' grid column and the later one wins; the second Remove finds
                                ' nothing and does nothing.
                                If destinationFieldNamesToColumnIndexDictionary.ContainsKey(strColumnName) Then
                                    GridColumn = destinationFieldNamesToColumnIndexDictionary(strColumnName)

                                    ' load the data
                                    For iOriginRowIdx As Integer = usedRange.Row + 1 To usedRange.LastRow
                                        If worksheet.Contains(iOriginRowIdx, iOriginColumnIdx) Then
                                            ' The grid row counts from the header row, so the
                                            ' first sheet row below the header lands in
                                            ' grid row 1. Absent cells are skipped, leaving
                                            ' whatever the grid cell held before.
                                            Call oGrid.SetText(GridColumn, iOriginRowIdx - usedRange.Row, worksheet.GetValueRowCol(iOriginRowIdx, iOriginColumnIdx))
                                        End If
                                    Next iOriginRowIdx

                                    notFoundFieldsDictionary.Remove(strColumnName)
                                End If
                            Next iOriginColumnIdx

                            If notFoundFieldsDictionary.Count > 0 Then
                                Dim l_MissingFieldsList As New List(Of String)
                                For Each l_idx As Integer In notFoundFieldsDictionary.Values
                                    ' Missing image columns are left out of the report but
                                    ' still count as not found below.
                                    If Not oIO.Columns(l_idx).IsImage Then
                                        l_MissingFieldsList.Add(oIO.Columns(l_idx).FieldName)
                                    End If
                                Next l_idx

                                If l_MissingFieldsList.Count > 0 Then
                                    ' Missing fields are reported with 7604, but loading goes
                                    ' on and can still return True.
                                    Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFieldsNotFound, Join(l_MissingFieldsList.ToArray, ", ")), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 7604)
                                End If

                            End If

                            ' True when at least one field matched: with 5 fields and 2
                            ' missing, 2 < 5. Both dictionaries hold the same distinct
                            ' upper-case names, so with no fields at all this is 0 < 0 and
                            ' False.
                            bRetVal = notFoundFieldsDictionary.Count < destinationFieldNamesToColumnIndexDictionary.Count

                        Else
                            Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionDataNotFound, sSheetName), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
                        End If
                    Else
                        Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionSheetNotFound, sSheetName), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
                    End If
                End Using
            Else
                Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFileNotFound, sFullFileName), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            End If

        Catch ex As Exception
            Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)

        End Try

        Return bRetVal

    End Function
#End Region

#Region "IsValidSheetName"
    ''' <summary>
    ''' Test a sheet name for validity
    ''' </summary>
    ''' <param name="sSheetName">A string containing a sheet name</param>
    ''' <returns>A value that indicates whether the sheet name is valid or invalid.</returns>
    ''' <remarks></remarks>
    Public Function IsValidSheetName(ByVal sSheetName As String) As Boolean
        Dim bRetVal As Boolean

        Try
            Using l_ExcelEngine As New ExcelEngine
                Try
                    ' A name counts as valid when XlsIO accepts it for a new one-sheet
                    ' workbook. Any error in creating or finding the sheet returns False
                    ' without being reported.
                    Dim workbook As IWorkbook = l_ExcelEngine.Excel.Workbooks.Create(New String() {sSheetName})
                    bRetVal = Not workbook.Worksheets(sSheetName) Is Nothing

                Catch
                    ' Could not access worksheet so name must be bad
                    bRetVal = False

                End Try
            End Using

        Catch ex As Exception
            Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            bRetVal = False
        End Try

        Return bRetVal
    End Function

#End Region

#End Region

#Region "Functions"

#Region "GetColumnValues"
    ''' <summary>
    ''' Get column values from single column in a worksheet. 
    ''' </summary>
    ''' <param name="sFileName">A string that contains a file name.</param>
    ''' <param name="sSheetName">A string that contains a worksheet name.</param>
    ''' <param name="sColumnName">A string that contains a column name.</param>
    ''' <param name="iMaxValues">A value that contains the maximum number of distinct return values needed. Pass 0 for all.</param>
    ''' <returns>
    ''' Returns a string array of distinct column values. (0 base)
    ''' </returns>
    ''' <remarks></remarks>
    Public Function GetColumnValues(sFileName As String, ByVal sSheetName As String, ByVal sColumnName As String, Optional iMaxValues As Integer = 0) As String()
        Dim sColumnValuesList As New List(Of String)

        Try
            ' The single column comes back as row 0 of the array; absent cells come back as
            ' Nothing.
            Dim dataArray As String(,) = GetColumnsValues(sFileName, sSheetName, New String() {sColumnName})

            If dataArray.GetUpperBound(0) >= 0 AndAlso dataArray.GetUpperBound(1) >= 0 Then

                For indexColumn As Integer = dataArray.GetLowerBound(1) To dataArray.GetUpperBound(1)
                    sColumnValuesList.Add(dataArray(0, indexColumn))
                Next

                ' Distinct is case-sensitive and keeps first occurrences, so values stay in
                ' sheet order. Absent cells leave one Nothing entry.
                sColumnValuesList = sColumnValuesList.Distinct().ToList()

                ' The limit applies after Distinct, so 0 or a negative number returns every
                ' distinct value.
                If iMaxValues > 0 AndAlso sColumnValuesList.Count > iMaxValues Then
                    sColumnValuesList = sColumnValuesList.Take(iMaxValues).ToList()

                End If

            End If

        Catch ex As Exception
            Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
        End Try

        Return sColumnValuesList.ToArray

    End Function

#End Region

#Region "GetColumnsValues"
    ''' <summary>
    ''' Get column values from column name strings in an array from a worksheet.
    ''' </summary>
    ''' <param name="sFileName">A string that contains a file name.</param>
    ''' <param name="sSheetName">A string that contains a worksheet name.</param>
    ''' <param name="sColumnNamesArr">A string array that contains column names.</param>
    ''' <returns>Returns a 2-dimensional string array. (0 base)</returns>
    ''' <remarks>This is not useful unless the columns sColumnNamesArr contain same number of rows.
    ''' </remarks>
    Public Function GetColumnsValues(sFileName As String, ByVal sSheetName As String, ByVal sColumnNamesArr() As String) As String(,)
        ' This 1 x 1 array holding Nothing is returned for a missing file, a sheet with only a
        ' header, or an error before the ReDim.
        Dim retArr(0, 0) As String

        Try
            If File.Exists(sFileName) Then
                Using l_ExcelEngine As New ExcelEngine
                    Dim workbook As IWorkbook = l_ExcelEngine.Excel.Workbooks.Open(sFileName)

                    ' The index is 0 when the workbook has any sheet and -1 when it has none,
                    ' so a name that is not found falls back to the first sheet.
                    Dim iSheetIndex As Integer = Math.Min(0, workbook.TabSheets.Count - 1)
                    Dim i As Integer = 0
                    For i = 0 To workbook.TabSheets.Count - 1
                        If String.Equals(workbook.TabSheets(i).Name, sSheetName, StringComparison.OrdinalIgnoreCase) Then
                            iSheetIndex = i
                            Exit For
                        End If
                    Next i

                    If iSheetIndex >= 0 Then

                        workbook.ActiveSheetIndex = iSheetIndex
                        Dim worksheet As IWorksheet = workbook.ActiveSheet

                        Dim usedRange As IRange = worksheet.UsedRange
                        Dim numberOfRows As Integer = usedRange.LastRow - usedRange.Row + 1
                        Dim numberOfColumns As Integer = usedRange.LastColumn - usedRange.Column + 1

                        ' Needs a header plus at least one data row.
                        If numberOfRows > 1 AndAlso numberOfColumns > 0 Then

                            Const RowOffset = 1

                            ' Header lookup ignores case; a repeated header keeps its leftmost
                            ' column.
                            Dim dictColumnsToIdx As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

                            For i_Column As Integer = usedRange.Column To usedRange.LastColumn
                                If worksheet.Contains(usedRange.Row, i_Column) Then
                                    If Not dictColumnsToIdx.ContainsKey(CType(worksheet.GetValueRowCol(usedRange.Row, i_Column), String)) Then
                                        dictColumnsToIdx.Add(CType(worksheet.GetValueRowCol(usedRange.Row, i_Column), String), i_Column)
                                    End If
                                End If
                            Next

                            ' We have all the columns indexes now. Build the array to return:
                            ReDim retArr(sColumnNamesArr.Length - 1, numberOfRows - 2)

                            Dim iArr As Integer = 0

                            For Each strCl As String In sColumnNamesArr
                                If Not dictColumnsToIdx.ContainsKey(strCl) Then

                                    ' An unknown name ends the call. The exception is reported
                                    ' with ex.ToString, and the partly filled array is
                                    ' returned.
                                    Throw New ArgumentException(strCl)
                                Else
                                    Dim i_SheetColumnIdx As Integer = dictColumnsToIdx(strCl)
                                    Dim jArr As Integer = 0

                                    For i_Row As Integer = usedRange.Row + RowOffset To usedRange.LastRow
                                        If worksheet.Contains(i_Row, i_SheetColumnIdx) Then
                                            retArr(iArr, jArr) = CType(worksheet.GetValueRowCol(i_Row, i_SheetColumnIdx), String)
                                        End If
                                        ' jArr advances for absent cells too, so the same
                                        ' index is the same sheet row in every returned
                                        ' column.
                                        jArr += 1
                                    Next
                                End If

                                iArr += 1
                            Next

                        End If
                    End If
                End Using
            Else

                Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFileNotFound, sFileName), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)

            End If
        Catch ex As Exception
            Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)

        End Try

        Return retArr

    End Function
#End Region

#Region "GetColumns"
    ''' <summary>
    ''' Get column names from a worksheet. 
    ''' </summary>
    ''' <param name="sFileName">String that indicates the full file name.</param>
    ''' <param name="sSheetName">A string that contains a worksheet name.</param>
    ''' <returns>Returns a string array containing the column names in a file or worksheet, if there are any.</returns>
    ''' <remarks>Column names will be returned only if the first used row of each column contains data.</remarks>
    Public Function GetColumns(ByVal sFileName As String, ByVal sSheetName As String) As String()
        Dim ColumnsArr() As String = Split(String.Empty)

        Try
            If File.Exists(sFileName) Then
                Using l_ExcelEngine As New ExcelEngine
                    Dim workbook As IWorkbook = l_ExcelEngine.Excel.Workbooks.Open(sFileName)
                    ' Same first-sheet fallback as GetColumnsValues.
                    Dim iSheetIndex As Integer = Math.Min(0, workbook.TabSheets.Count - 1)
                    Dim i As Integer = 0
                    For i = 0 To workbook.TabSheets.Count - 1
                        If String.Equals(workbook.TabSheets(i).Name, sSheetName, StringComparison.OrdinalIgnoreCase) Then
                            iSheetIndex = i
                            Exit For
                        End If
                    Next i
                    If iSheetIndex >= 0 Then
                        workbook.ActiveSheetIndex = iSheetIndex
                        Dim worksheet As IWorksheet = workbook.ActiveSheet
                        Dim usedRange As IRange = worksheet.UsedRange
                        Dim numberOfRows As Integer = usedRange.LastRow - usedRange.Row + 1
                        Dim numberOfColumns As Integer = usedRange.LastColumn - usedRange.Column + 1
                        If numberOfRows > 0 AndAlso numberOfColumns > 0 Then
                            Dim l_sColumnsList As New List(Of String)
                            For i_Column As Integer = usedRange.Column To usedRange.LastColumn
                                ' Absent header cells are skipped, so after a gap an index in
                                ' the result no longer matches the column offset in the sheet.
                                ' Repeated names are all kept.
                                If worksheet.Contains(usedRange.Row, i_Column) Then
                                    l_sColumnsList.Add(CType(worksheet.GetValueRowCol(usedRange.Row, i_Column), String))
                                End If
                            Next
                            ColumnsArr = l_sColumnsList.ToArray
                        End If
                    End If
                End Using
            Else
                Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFileNotFound, sFileName), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            End If

        Catch ex As Exception
            Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
        End Try

        Return ColumnsArr
    End Function
#End Region

#Region "GetSheets"
    ''' <summary>
    ''' Get sheet names from a file. 
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <returns>Returns a string array containing all the sheet names in the file.</returns>
    ''' <remarks></remarks>
    Public Function GetSheets(ByVal sFileName As String) As String()
        Dim SheetsArr() As String = Split(String.Empty)

        Try
            If File.Exists(sFileName) Then
                Using l_ExcelEngine As New ExcelEngine
                    Dim workbook As IWorkbook = l_ExcelEngine.Excel.Workbooks.Open(sFileName)
                    Dim l_sSheetsList As New List(Of String)
                    ' Names are returned in tab order.
                    For i As Integer = 0 To workbook.TabSheets.Count - 1
                        l_sSheetsList.Add(workbook.TabSheets(i).Name)
                    Next
                    SheetsArr = l_sSheetsList.ToArray
                End Using
            Else

                Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), String.Format(My.Resources.ExceptionFileNotFound, sFileName), System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            End If
        Catch ex As Exception
            Call HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
        End Try

        Return SheetsArr
    End Function
#End Region

#End Region

#Region "SetError"
    ''' <summary>
    ''' Set the error object for reporting errors via .RaiseError() or writing to the Application Log on critical failures
    ''' </summary>
    ''' <param name="oErr">Reference to the HMIError object.</param>
    ''' <returns>Returns true if the error object is set, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function SetError(ByRef oErr As Object) As Boolean

        Try
            ' Passing Nothing sends later errors back to the event log.
            oError = oErr
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "HandleError"
    ''' <summary>
    ''' Handle errors by throwing an exception or appending to the Applictaion EventLog.
    ''' When a HMIError object has been passed to this object then async thrown exceptions can be reported
    ''' to the user via the HMI Error object's .RaiseError() method, or the error can be written to the Application Log.
    ''' </summary>
    ''' <param name="iLineNumber">Line number</param>
    ''' <param name="sMessage">Error message</param>
    ''' <param name="sLocation">Error Location</param>
    ''' <param name="iErrorNumber">Error number</param>
    ''' <remarks></remarks>
    Private Sub HandleError(iLineNumber As Integer, ByVal sMessage As String, ByVal sLocation As String, ByVal iErrorNumber As Integer)

        Try

            ' This is built before choosing a target, so a format failure here goes to the
            ' Catch and is logged with the bare message.
            Dim sErrMsg As String = String.Format(My.Resources.ExceptionMessage, vbNewLine & vbNewLine, CStr(iErrorNumber), sMessage, vbNewLine & vbNewLine & sLocation, vbNewLine & iLineNumber)

            If oError IsNot Nothing Then
                ' If this is a hosted component, let the container deal with the error (online status is checked by the container):
                Call oError.RaiseError(iErrorNumber, 1, sMessage, String.Format(My.Resources.ExceptionLocation, sLocation, iLineNumber), My.Application.Info.Title, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, False)
            Else
                ' Writing under an unregistered event source needs rights to register it. The
                ' event ID must fit 0 to 65535, which 7604 and 9000 do.
                EventLog.WriteEntry(My.Application.Info.ProductName, sErrMsg, EventLogEntryType.Error, iErrorNumber)
            End If

        Catch ex As Exception
            Try
                ' A second attempt with the raw message. If it also fails, that is ignored and
                ' the original exception is rethrown.
                EventLog.WriteEntry(My.Application.Info.ProductName, sMessage, EventLogEntryType.Error, iErrorNumber)
            Catch
            End Try
            ' Rethrows after trying the event log. Every caller calls this from inside its own
            ' Catch, so Save, Open and the Get functions can still throw when reporting fails,
            ' even though they normally report and return.
            Throw
        End Try

    End Sub

#End Region

#Region "CBoolean Helper"
    ''' <summary>
    ''' Convert a string to a Boolean based on the string value.
    ''' </summary>
    ''' <param name="sValue">Contains a string containing a value to convert.</param>
    ''' <returns>Returns Boolean value.</returns>
    ''' <remarks>Returns False if the string contains empty text, or any letters or words that are not TRUE.
    ''' Returns True if the string contains the letters or words TRUE, T, YES, Y, -1, or 1.</remarks>
    Friend Shared Function CBoolean(ByVal sValue As String) As Boolean

        Try
            If String.IsNullOrWhiteSpace(sValue) Then
                CBoolean = False

            Else
                Try
                    ' CType accepts True or False in any case and any numeric text, where
                    ' nonzero is True: "2" gives True and "0" gives False. Only other text
                    ' reaches the list below.
                    CBoolean = CType(sValue, Boolean)

                Catch
                    Dim strTemp As String

                    strTemp = sValue.Trim.ToUpper()
                    Select Case strTemp
                        Case "TRUE", "T", "YES", "Y", "1", "-1"
                            CBoolean = True
                        Case Else
                            CBoolean = False
                    End Select

                End Try

            End If

        Catch
            ' Any failure gives False, so this never throws.
            CBoolean = False

        End Try

    End Function
#End Region

End Class
