Imports System.IO
Imports System.Reflection
Imports Syncfusion.XlsIO

<ComClass(Text12.ClassId, Text12.InterfaceId, Text12.EventsId)> _
Public Class Text12

  ''' <summary>
  ''' These GUIDs are the component's COM identity; changing any of them breaks clients that were
  ''' registered against the old values.
  ''' </summary>
  Public Const ClassId As String = "8DCD451F-C014-4892-B174-08961EFAABC5"
  Public Const InterfaceId As String = "DF108050-C638-42BA-B48C-DB4A572D98EF"
  Public Const EventsId As String = "B889090E-4535-44A2-9A76-9E310725C0EB"

  ''' <summary>
  ''' Late-bound host error object; it stays Nothing until SetError is called, and while it is
  ''' Nothing errors go to the event log instead.
  ''' </summary>
  Dim oError As Object = Nothing

  ''' <summary>
  ''' Returns True only after the sheet has been written to the temp file and copied over the
  ''' target. It returns False when the user cancels the append prompt, or after an exception has
  ''' been passed to HandleError.
  ''' </summary>
  Public Function Save(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
    Dim bResult As Boolean
    Dim sTempFileName As String = String.Empty
    Dim bAppendFile As Boolean
    Dim iLastFoundFieldColumnIndex As Integer
    Dim iAppendFieldColumnIndex As Integer
    Try
      Dim sFileName As String = oIO.FileName.ToString
      Dim sDelimiter As String
      Dim bSkipResize As Boolean = False
      ' Only the two tab file types give a tab delimiter; every other type, including unknown
      ' values, writes commas.
      Select Case CType(oIO.FileType, Excel12.GVCIOFileType)
        Case Excel12.GVCIOFileType.AsciiTab, Excel12.GVCIOFileType.SpreadsheetTab
          sDelimiter = vbTab
        Case Else
          sDelimiter = ","c
      End Select
      'store binary data of existing file in temp file
      sTempFileName = Path.GetTempFileName()
      ' Append is only honoured when the target exists; otherwise a new workbook is built whatever
      ' oIO.Append says.
      If File.Exists(sFileName) Then
        bAppendFile = oIO.Append
        If bAppendFile Then
          ' The workbook is opened from a copy, so the original file is untouched until the final
          ' copy at the end succeeds.
          File.Copy(sFileName, sTempFileName, True)
        End If
      End If
      Using oExcelEngine As New ExcelEngine()
        ' Maps the upper-cased field name to its 1-based sheet column. Names are matched
        ' case-insensitively, and for duplicates the first occurrence wins.
        Dim dFieldColumns As New Dictionary(Of String, Integer)
        Dim oWorkbook As IWorkbook = Nothing
        Dim oWorksheet As IWorksheet = Nothing
        Dim bSaveFieldNames As Boolean = CType(oIO.SaveHeaders, Boolean)
        '
        '
        If Not bAppendFile Then
          oWorkbook = oExcelEngine.Excel.Workbooks.Create(New String() {"Text"})
          oWorksheet = oWorkbook.Worksheets("Text")
          oWorkbook.Version = ExcelVersion.Excel2016
          For iColumn As Integer = 1 To oIO.Columns.Count
            ' The index advances for excluded fields too, so sheet columns mirror oIO.Columns
            ' positions. With fields A, B (excluded), C, the header gets A in column 1 and C in
            ' column 3, and column 2 is left empty.
            iLastFoundFieldColumnIndex += 1
            If bSaveFieldNames AndAlso oIO.Columns(iColumn).FieldInclude Then
              oWorksheet.SetText(1, iLastFoundFieldColumnIndex, oIO.Columns(iColumn).FieldName)
            End If
            If Not dFieldColumns.ContainsKey(oIO.Columns(iColumn).FieldName.ToString.ToUpper) Then
              dFieldColumns.Add(oIO.Columns(iColumn).FieldName.ToString.ToUpper, iLastFoundFieldColumnIndex)
            End If
          Next
        Else
          Dim lExcludedColumns As New List(Of String)
          'open the temp file
          oWorkbook = oExcelEngine.Excel.Workbooks.Open(sTempFileName, sDelimiter)
          oWorksheet = If(oWorkbook.Worksheets.Count > 0, oWorkbook.Worksheets(0), oWorkbook.Worksheets.Create("Text"))
          oWorkbook.Version = ExcelVersion.Excel2016
          ' Retrieve the field columns in case they have been moved, or if some have been excluded (excluded feature was added in version 1.36 of document control
          ' For fields that are excluded from the export, we just leave the field in the location where it currently exists in the file
          With oWorksheet.UsedRange
            ' The first row of the used range is taken as the header row.
            For iColumn As Integer = .Column To .LastColumn
              If oWorksheet.Contains(.Row, iColumn) Then
                Dim sheaderText As String = oWorksheet.GetValueRowCol(.Row, iColumn).ToUpper
                If Not dFieldColumns.ContainsKey(sheaderText) Then
                  dFieldColumns.Add(sheaderText, iColumn)
                End If
              End If
            Next
          End With
          ' Add new columns from export to the list of fields already included in the file. 
          ' We need to make sure to detect deleted columns, inserted columns, or replaced columns so that we don't include replaced data in a deleted or inserted column
          ' To do this we check to see if the names of the fields we are exporting match the names of the fields in the file.
          ' Once we find a column where the names don't match, we have to abort because we can't verify that the file matches the export
          ' This is made more difficult because some of the fields may be marked as excluded. 
          ' If the grid comes before the excluded field, we know that the field columns move on the grid,
          ' and there could be columns that we don't even need to check.

          For columnIndex As Integer = 1 To oIO.Columns.Count

            If Not (oIO.Columns(columnIndex).FieldInclude) Then
              ' If we don't include a field, then we don't need to check it, we will just skip it
              Continue For
            End If
            If dFieldColumns.ContainsKey(oIO.Columns(columnIndex).FieldName.ToString.ToUpper) Then
              ' Most common, the column already exists in the exported file, continue processing
              Continue For
            Else
              'This is not a column that exists in the file, so this column must have been moved.
              'Process the column if it is either the last column in the export, or if our column is less than the
              'first found header column
              'we are assuming that we don't want to add a new column.

              'Add this header column as a missing column
              lExcludedColumns.Add(oIO.Columns(columnIndex).FieldName.ToString)

            End If
          Next

          ' lExcludedColumns holds included fields whose names are not in the file header. A count
          ' equal to IncludeCount means no field matched, for example 3 of 3. The file is then
          ' treated as headerless: a header row is inserted above the existing data and fields are
          ' mapped by position.
          If lExcludedColumns.Count = oIO.Columns.IncludeCount Then
            'Column count matches, add new headers and set up for append

            If bSaveFieldNames Then
              'insert new row for field names
              oWorksheet.InsertRow(1)
            End If
            For iColumn As Integer = 1 To oIO.Columns.Count
              iAppendFieldColumnIndex += 1
              If bSaveFieldNames AndAlso oIO.Columns(iColumn).FieldInclude Then
                oWorksheet.SetText(1, iAppendFieldColumnIndex, oIO.Columns(iColumn).FieldName)
              End If
              If Not dFieldColumns.ContainsKey(oIO.Columns(iColumn).FieldName.ToString.ToUpper) Then
                dFieldColumns.Add(oIO.Columns(iColumn).FieldName.ToString.ToUpper, iAppendFieldColumnIndex)
              End If
            Next

            'add the column headers from the export to the existing file
          ElseIf lExcludedColumns.Count > 0 AndAlso oIO.Resize = 1 Then
            ' In this case we have found some columns that are there that don't match our document control file
            ' We can't appen to this file due ot incompatible column/field IO Control. Display an error message
            ' We will let the user overwrite the file by cancelling. Exporting a selective table on a file that was
            ' not originally exported as the same table would cause corruption.
            Dim response As MsgBoxResult
            ' Reached when only some included fields are missing and Resize is 1. Cancel returns
            ' False before anything is written to the target. OK appends only the fields found in
            ' dFieldColumns; the unmatched ones are skipped in the row loop.
            response = MsgBox(String.Format(My.Resources.Resources.ExceptionMissingFields, vbCrLf + vbCrLf, Join(lExcludedColumns.ToArray, ", "), vbCrLf + vbCrLf), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Resources.ExceptionMissingFieldsTitle)
            If response = MsgBoxResult.Cancel Then
              Return False
            End If

            ' If the user decides to overwrite the file then set AddHeaders to false so that we don't include the same header values as the one
            ' that we are saving
            bSaveFieldNames = False
          Else

            'Column count doesn't match, no append.  This is due to using the same integration for different tables 
            'without resizing the file at some point
            bSkipResize = True

          End If
        End If
        '
        ' are we truncating?
        '
        Dim sNewValue As String = String.Empty
        Dim lImageParts As New List(Of String)

        ' Taken after the optional header insert, this is the first sheet row this save writes to.
        ' It is used below to limit column clearing to the new rows.
        Dim iUsedStartingRow As Integer = oWorksheet.UsedRange.LastRow + 1

        Dim iLastSavedRow As Integer = oWorksheet.UsedRange.LastRow
        '
        Dim iFieldColumnIndex As Integer
        ' Hidden grid rows are skipped and do not use up a sheet row, so written rows stay
        ' contiguous.
        For iRow As Integer = oIO.FirstRow To oIO.LastRow
          oGrid.Row = iRow
          If Not oGrid.RowHidden Then
            iLastSavedRow += 1
            For iColumn As Integer = 1 To oIO.Columns.Count
              Dim oColumn As Object = oIO.Columns(iColumn)
              ' Fields without a sheet column in dFieldColumns are never written.
              If oColumn.FieldInclude AndAlso dFieldColumns.ContainsKey(oColumn.FieldName.ToString.ToUpper) Then
                Dim oValue As Object = Nothing
                oGrid.GetText(oColumn.GridColumn, iRow, oValue)
                sNewValue = If(oValue IsNot Nothing, oValue.ToString, String.Empty)
                iFieldColumnIndex = dFieldColumns(oColumn.FieldName.ToString.ToUpper)
                ' Whitespace-only values become blank cells rather than text.
                If Not String.IsNullOrWhiteSpace(sNewValue) Then
                  If oColumn.IsImage Then
                    ' Image values are split on Chr(11) and only the first part is written. For
                    ' example, "a.png" & Chr(11) & "3" is written as "a.png".
                    lImageParts = sNewValue.Split(Chr(11)).ToList
                    If lImageParts.Count >= 2 Then
                      Dim iIndex As Integer = CType(Val(lImageParts(1)), Integer)
                    End If
                    If lImageParts.Count >= 1 Then
                      sNewValue = lImageParts(0)
                    End If
                  End If
                  oWorksheet.SetText(iLastSavedRow, iFieldColumnIndex, sNewValue)
                Else
                  oWorksheet.SetBlank(iLastSavedRow, iFieldColumnIndex)
                End If
              End If
            Next
          End If
        Next


        ' Only clean out additional columns if we added them
        If Not bSkipResize Then

          ' If we are saving headers and if we had to add a new line
          ' Then we are going to replace the first row which was empty when we opened,
          ' And we added names in the first row.  So we need to decrement the first row we are going to save
          ' to, and since we wrote headers we can skip the headers on the next write.
          If bSaveFieldNames And iUsedStartingRow = 2 Then
            ' Row 1 is now included in the range cleared below. Turning header clearing off keeps
            ' row 1 from being cleared and shifted left twice.
            iUsedStartingRow = 1
            bSaveFieldNames = False
          End If

          'the following truncates any columns that are not in the grid
          ' Iterate backwards; this makes sure that if there are multiple columns to clean up,
          ' we clean from the right leftwards. Each time we clean a column, the next column becomes visible to the loop iteration
          ' and so we make sure we clean it on the next iteration, etc, until everything we care about is clean.
          ' The user could temporarily "add" columns that are way off to the right and we were resizing every leftover column each time we closed the grid.
          For iColumn As Integer = oIO.Columns.Count To 1 Step -1
            With oIO.Columns(iColumn)
              ' Only excluded fields are cleared. The field's position in oIO.Columns is used as
              ' its sheet column.
              If Not (.FieldInclude) Then
                'we know this column was included originally  
                If iColumn <= oWorksheet.UsedRange.LastColumn Then
                  'below handles a null problem when we leave Save Header off turned off and we set resize anyway
                  If bSaveFieldNames Then
                    'clear out old column
                    oWorksheet(1, iColumn, 1, iColumn).Clear(ExcelMoveDirection.MoveLeft)
                  End If
                  ' MoveLeft shifts cells to the right of the column one place left, but only in
                  ' these rows. Rows from earlier saves above iUsedStartingRow keep their layout.
                  oWorksheet(iUsedStartingRow, iColumn, oWorksheet.UsedRange.LastRow, iColumn).Clear(ExcelMoveDirection.MoveLeft)
                End If
              End If
            End With
          Next

        End If
        '
        ' set code page
        '
        Dim oEncoding As System.Text.Encoding = System.Text.Encoding.Default
        Try
          ' Codes outside 0 to 6 keep Encoding.Default. A failure reading oIO.Encoding also leaves
          ' Default in place.
          Select Case oIO.Encoding
            Case 0
              oEncoding = System.Text.Encoding.Default
            Case 1
              oEncoding = System.Text.Encoding.ASCII
            Case 2
              oEncoding = System.Text.Encoding.BigEndianUnicode
            Case 3
              oEncoding = System.Text.Encoding.Unicode
            Case 4
              oEncoding = System.Text.Encoding.UTF32
            Case 5
              oEncoding = System.Text.Encoding.UTF7
            Case 6
              oEncoding = System.Text.Encoding.UTF8
          End Select
        Catch ex As Exception
        End Try
        '
        oWorksheet.SaveAs(sTempFileName, sDelimiter, oEncoding)
        ' The target is overwritten only after SaveAs has succeeded.
        File.Copy(sTempFileName, sFileName, True)
        bResult = True
      End Using

    Catch ex As Exception
      ' Error number 9000. bResult is still False here, so Save reports failure.
      HandleError(New Diagnostics.StackTrace(New Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, [Assembly].GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
    Finally
      ' Runs on success, cancel and error alike; a failed delete is ignored.
      If File.Exists(sTempFileName) Then
        Try
          File.Delete(sTempFileName)
        Catch
          'not much we can do here
        End Try
      End If
    End Try
    Return bResult
  End Function

  ''' <summary>
  ''' Counts candidate delimiters outside quotes in the first iMaxDetectRows lines and returns the
  ''' most frequent one. It falls back to a comma when no candidate is found or an exception occurs.
  ''' </summary>
  Private Function DetectDelimter(ByVal sFileName As String, ByVal iMaxDetectRows As Integer) As String
    Dim sDelimiter As String = ","
    Try
      'allowed dectection delimiters , \t ; : |
      Dim lDelimeters As List(Of Char) = New Char() {",", ControlChars.Tab, ";", ":", "|"}.ToList
      Dim lDelimiterCounts As List(Of Integer) = Enumerable.Repeat(0, lDelimeters.Count).ToList
      Dim iCurrentRow As Integer = 0
      Dim bIsWithinQuotes As Boolean = False
      Dim bIsFirstCharacterInRow As Boolean = True
      Dim current As Integer
      Dim foundDelimeter As Integer
      '

      Using oReader As StreamReader = New StreamReader(sFileName)
        Do While (iCurrentRow < iMaxDetectRows)
          current = oReader.Read()
          If current = -1 Then
            Exit Do
          End If

          ' Only LF ends a row. CRLF files work because CR is neither a quote nor a candidate
          ' delimiter.
          If current = 10 Then
            'newline
            If bIsWithinQuotes Then
              'ignore anything inside quotes including newlines
            Else
              iCurrentRow += 1
              bIsFirstCharacterInRow = True
              Continue Do
            End If
          Else
            'see if it is a quote '"'
            If current = 34 Then
              'toggle bIsWithinQuotes
              If bIsWithinQuotes Then
                ' A doubled quote inside quoted text is consumed as a literal, and the text stays
                ' quoted.
                If oReader.Peek() <> 34 Then
                  bIsWithinQuotes = False
                Else
                  'lookahead if next char is a quote, two quotes '"'
                  ' in quotes does not escape a quote, it is a literal
                  oReader.Read()
                End If
              ElseIf bIsFirstCharacterInRow Then
                'only a quote at the beginning begins quoted text.
                bIsWithinQuotes = True
              End If
            Else
              'not in quotes
              If Not bIsWithinQuotes Then
                'increment delimeters
                foundDelimeter = lDelimeters.IndexOf(ChrW(current))
                If foundDelimeter >= 0 Then
                  lDelimiterCounts(foundDelimeter) += 1
                  ' After a delimiter the next character counts as the start of a field. A quote
                  ' therefore opens quoted text only at the start of a row or right after a
                  ' delimiter.
                  bIsFirstCharacterInRow = True
                  Continue Do
                End If
                'else not a delimeter
              End If
              'else within quotes
            End If
          End If

          If bIsFirstCharacterInRow Then
            bIsFirstCharacterInRow = False
          End If

        Loop
      End Using

      'get the highest value
      Dim iMaxCount As Integer = lDelimiterCounts.Max
      ' IndexOf returns the first maximum, so ties go to the earlier candidate in list order.
      ' Counts {4,0,2,0,0} give ","; counts {0,3,3,0,0} give a tab; all zeros give ",".
      sDelimiter = If(iMaxCount = 0, ",", lDelimeters.Item(lDelimiterCounts.IndexOf(iMaxCount)).ToString)
    Catch ex As Exception
      ' assume comma
      sDelimiter = ","
    End Try
    '
    Return sDelimiter
  End Function

  Public Function Open(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
    Dim bResult As Boolean
    Dim sFileName As String

    Dim sDelimiter As String
    Try

      sFileName = If(oIO.FileName IsNot Nothing, oIO.FileName.ToString, String.Empty)
      If File.Exists(sFileName) Then
        ' Only the first 3 lines are sampled.
        sDelimiter = DetectDelimter(sFileName, 3)

        Using oExcelEngine As New ExcelEngine()
          oExcelEngine.Excel.DefaultVersion = ExcelVersion.Excel2016
          Dim oWorkbook As IWorkbook = oExcelEngine.Excel.Workbooks.Open(sFileName, sDelimiter)
          If oWorkbook.Worksheets.Count > 0 Then
            Dim oWorksheet As IWorksheet = oWorkbook.Worksheets(0)
            With oWorksheet.UsedRange
              Dim numRows = .LastRow - .Row + 1
              Dim numColumns = .LastColumn - .Column + 1
              If numRows > 0 AndAlso numColumns > 0 Then
                If oGrid.MaxRows < numRows Then
                  ' Grows MaxRows to the next multiple of 500 above numRows. 1234 becomes 1500,
                  ' and exactly 1000 also becomes 1500. MaxRows is never reduced.
                  oGrid.MaxRows = CType(numRows + (500 - (numRows Mod 500)), Integer)
                End If
                'column counting complexity
                Dim dImportFieldColumns As New Dictionary(Of String, Integer)
                ' Maps the name to its index in oIO.Columns. Names found in the file header are
                ' removed below, leaving only the included fields that are missing from the file.
                Dim dFieldColumns As New Dictionary(Of String, Integer)
                Dim sFieldName As String
                For iColumn As Integer = 1 To oIO.Columns.Count
                  If oIO.Columns(iColumn).FieldInclude Then
                    If Not dImportFieldColumns.ContainsKey(oIO.Columns(iColumn).FieldName.ToString.ToUpper) Then
                      dImportFieldColumns.Add(oIO.Columns(iColumn).FieldName.ToString.ToUpper, oIO.Columns(iColumn).GridColumn)
                    End If
                    If Not dFieldColumns.ContainsKey(oIO.Columns(iColumn).FieldName.ToString.ToUpper) Then
                      dFieldColumns.Add(oIO.Columns(iColumn).FieldName.ToString.ToUpper, iColumn)
                    End If
                  End If
                Next
                For iColumn As Integer = .Column To .LastColumn
                  If oWorksheet.Contains(.Row, iColumn) Then
                    sFieldName = oWorksheet.GetValueRowCol(.Row, iColumn).ToUpper
                    If dImportFieldColumns.ContainsKey(sFieldName) Then
                      dFieldColumns.Remove(sFieldName)
                    End If
                  End If
                Next
                ' Equal counts mean no header cell matched a field. The file is then copied by
                ' position, and its first row is loaded as data rather than skipped.
                If dFieldColumns.Count = dImportFieldColumns.Count Then
                  'file data as columns map directly from left to right to the grid order from left to right
                  'fastest operation
                  Dim iGridColumnCount As Integer = oIO.Columns.IncludeCount
                  'iterate by column
                  For iColumn As Integer = .Column To .LastColumn
                    ' Sheet columns beyond the number of included fields are dropped.
                    If iColumn > iGridColumnCount Then
                      'path does not account for columns in the spreadsheet that are past all valid columns
                      Exit For
                    End If
                    For iRow As Integer = .Row To .LastRow
                      If oWorksheet.Contains(iRow, iColumn) Then
                        oGrid.SetText(iColumn, iRow, oWorksheet.GetValueRowCol(iRow, iColumn))
                      End If
                    Next
                  Next
                Else
                  Dim iFromColumn As Integer
                  For iColumn As Integer = .Column To .LastColumn
                    If oWorksheet.Contains(.Row, iColumn) Then
                      sFieldName = oWorksheet.GetValueRowCol(.Row, iColumn).ToUpper
                      If dImportFieldColumns.ContainsKey(sFieldName) Then
                        iFromColumn = dImportFieldColumns(sFieldName)
                        'with the from column, iterate by row
                        'sometimes this will be faster than by column even if some data is not available
                        'better to have the first columns optimized, even if data exists in grid we need
                        For iRow As Integer = .Row + 1 To .LastRow
                          If oWorksheet.Contains(iRow, iColumn) Then
                            ' The header row is skipped, so sheet row r lands in grid row r - 1.
                            oGrid.SetText(iFromColumn, iRow - 1, oWorksheet.GetValueRowCol(iRow, iColumn))
                          End If
                        Next
                      End If
                    End If
                  Next
                  'gather missing columns
                  If dFieldColumns.Count > 0 Then
                    Dim lMissingImportFieldColumns As New List(Of String)
                    For Each iColumn As Integer In dFieldColumns.Values
                      If oIO.Columns(iColumn).FieldInclude AndAlso Not oIO.Columns(iColumn).IsImage Then 'image content is tricky since 1 field is split between 2 columns
                        lMissingImportFieldColumns.Add(oIO.Columns(iColumn).FieldName)
                      End If
                    Next
                    ' Missing fields are reported as error 7604, but the matched data stays loaded
                    ' and Open still returns True.
                    If lMissingImportFieldColumns.Count > 0 Then
                      'no double bars at the end of the error
                      HandleError(New Diagnostics.StackTrace(New Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, String.Format(My.Resources.Resources.ExceptionFieldsNotFound, Join(lMissingImportFieldColumns.ToArray, ", ")), [Assembly].GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 7604)
                    End If
                  End If
                End If
                bResult = True
              Else
                HandleError(New Diagnostics.StackTrace(New Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, String.Format(My.Resources.Resources.ExceptionDataNotFound, sFileName), [Assembly].GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
              End If
            End With
          Else
            HandleError(New Diagnostics.StackTrace(New Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, String.Format(My.Resources.Resources.ExceptionSheetNotFound, sFileName), [Assembly].GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
          End If
        End Using
      Else
        HandleError(New Diagnostics.StackTrace(New Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, String.Format(My.Resources.Resources.ExceptionFileNotFound, sFileName), [Assembly].GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
      End If
    Catch ex As Exception
      HandleError(New Diagnostics.StackTrace(New Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, [Assembly].GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
    End Try
    Return bResult
  End Function

  ''' <summary>
  ''' Once set, HandleError raises errors through this object instead of writing to the event log.
  ''' </summary>
  Public Function SetError(ByRef oErr As Object) As Boolean
    Try
      oError = oErr
      Return True
    Catch
      Throw
    End Try
  End Function

#Region " Methods "

  ''' <summary>
  ''' If raising or logging fails, the message is written to the event log where possible and the
  ''' exception is rethrown to the caller. It then escapes the caller's Catch block.
  ''' </summary>
  Private Sub HandleError(ByVal iLineNumber As Integer, ByVal sMessage As String, ByVal sLocation As String, ByVal iErrorNumber As Integer)
    Try
      If oError IsNot Nothing Then
        oError.RaiseError(iErrorNumber, 1, sMessage, String.Format(My.Resources.Resources.ExceptionLocation, sLocation, iLineNumber), My.Application.Info.Title, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, False)
      Else
        ' The event source is the product name; the line number and location are added to the
        ' message.
        EventLog.WriteEntry(My.Application.Info.ProductName, String.Format(My.Resources.Resources.ExceptionMessage, vbCrLf + vbCrLf, CStr(iErrorNumber), sMessage, vbCrLf + vbCrLf + sLocation, vbCrLf & iLineNumber), EventLogEntryType.Error, iErrorNumber)
      End If
    Catch ex As Exception
      Try
        EventLog.WriteEntry(My.Application.Info.ProductName, sMessage, EventLogEntryType.Error, iErrorNumber)
      Catch
      End Try
      Throw
    End Try
  End Sub

#End Region

End Class
