' Writes visible grid rows to a delimited text file through XlsIO, one output row per grid row
' holding a respondent ID, a test version letter and a string of one-character answers. Save reads
' its settings late-bound from oIO (file name, append flag, delimiter, row range, column
' definitions, encoding) and reads cell text from oGrid. All work goes to a temporary file, which
' is copied over the target only after the sheet is saved, and is deleted in Finally. The error
' object stored by SetError is passed to every HandleError call and stays Nothing until SetError
' is called.
Option Explicit On
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark
Imports Syncfusion.XlsIO
Imports System.Text
''' <summary>
''' The three GUID constants identify the class and its interfaces to COM, so registered clients
''' depend on them staying fixed.
''' </summary>
<ComClass(TOTVS.ClassId, TOTVS.InterfaceId, TOTVS.EventsId)> _
Public Class TOTVS

    Public Const ClassId As String = "b7ba1f7b-a6a5-4b7d-ab74-4f4bb4fa693c"
    Public Const InterfaceId As String = "269169d6-560b-40bf-9c2b-cd0c4535c281"
    Public Const EventsId As String = "d80e8a22-c9e4-48d9-ab3a-0470b83f415f"

    Private oError As Object = Nothing
    ''' <summary>
    ''' Returns True only when every row is written and the target is overwritten. A validation
    ''' failure calls HandleError and exits with False before the copy, so the target file is left
    ''' untouched.
    ''' </summary>
    Public Function Save(ByRef oIO As Object, oGrid As Object) As Boolean
        Dim bReturn As Boolean
        Dim bExisting As Boolean
        Dim sTempFile As String = String.Empty
        Try
            Dim sFile As String = oIO.FileName.ToString()
            ' GetTempFileName creates an empty file. It serves as the source copy when appending
            ' and as the save target in both cases.
            sTempFile = System.IO.Path.GetTempFileName()
            ' Append is only consulted when the target exists. A missing file always yields a new
            ' workbook, even if Append is set.
            If System.IO.File.Exists(sFile) Then
                bExisting = oIO.Append
                If bExisting Then
                    'We ARE Appending, Make a copy of the original Spreadsheet for Appending
                    System.IO.File.Copy(sFile, sTempFile, True)
                End If
            End If
            Using xlsEngine As ExcelEngine = New ExcelEngine()
                Dim xlsWorkbook As IWorkbook = Nothing
                Dim xlsWorksheet As IWorksheet = Nothing
                Dim sDelimiter As String = oIO.Delimiter
                ' A blank or whitespace delimiter falls back to a semicolon for both opening and
                ' saving.
                If String.IsNullOrWhiteSpace(sDelimiter) Then
                    sDelimiter = ";"
                End If
                If Not bExisting Then
                    '********************************************************************************************
                    ' NOTE: Due to some Hoops that we need to jump through, We need to do this part a bit differently
                    '       than how we normally do it, so here goes...We can abandon the bother of doing it
                    '       in the standard method by NOT doing it for a new Spreadsheet of a TEXT File type,
                    '       AND always Doing it for an existing spreadsheet of type TEXT
                    '********************************************************************************************
                    'Here, We need to explicitly set the Spreadsheet of type TEXT
                    xlsWorkbook = xlsEngine.Excel.Workbooks.Create(New String() {"Text"})
                    xlsWorksheet = xlsWorkbook.Worksheets("Text")
                Else
                    ''Here, No need to specify the type of the Spreadhseet, as it has already been set for existing TEXT
                    xlsWorkbook = xlsEngine.Excel.Workbooks.Open(sTempFile, sDelimiter)
                    ' An opened file with no worksheets gets a new "Text" sheet, so writing always
                    ' has a target.
                    xlsWorksheet = If(xlsWorkbook.Worksheets.Count > 0, xlsWorkbook.Worksheets(0), xlsWorkbook.Worksheets.Create("Text"))
                End If
                xlsWorkbook.Version = ExcelVersion.Excel2016
                Dim xlsIOVariable As Object
                Dim sFieldValue As String = String.Empty
                ' Output starts after the last used row, so appended rows follow the existing
                ' ones. Each visible grid row increments the counter before it is written, and
                ' hidden rows consume no output row.
                Dim iCurrentRow As Integer = xlsWorksheet.UsedRange.LastRow
                For iRow As Integer = oIO.FirstRow To CInt(oIO.LastRow)
                    oGrid.Row = iRow
                    If Not oGrid.RowHidden Then
                        iCurrentRow += 1
                        Dim sRespondentID As String = String.Empty
                        Dim sAnswers As String = String.Empty
                        ' Stays "A" when no included column is flagged as the test version.
                        Dim sTestID As String = "A"
                        For iColumn As Integer = 1 To CInt(oIO.Columns.Count)
                            xlsIOVariable = oIO.Columns(iColumn)
                            If xlsIOVariable.FieldInclude Then
                                Dim oRC As Object = Nothing
                                ' GetText fills oRC by reference, and a Nothing result is treated
                                ' as an empty string.
                                oGrid.GetText(xlsIOVariable.GridColumn, iRow, oRC)
                                sFieldValue = If(oRC IsNot Nothing, oRC.ToString(), String.Empty)
                                ' Select Case True takes the first flag that matches. A column
                                ' flagged both as respondent ID and as graded therefore counts
                                ' only as the ID.
                                Select Case True
                                    Case xlsIOVariable.IsRespondentID
                                        ' Keeps the first non-blank ID. A blank earlier ID column
                                        ' lets a later one supply the value.
                                        If String.IsNullOrWhiteSpace(sRespondentID) Then
                                            sRespondentID = sFieldValue
                                        End If
                                    Case xlsIOVariable.IsTestVersionID
                                        ' Uses the trimmed length: blank becomes "A", and " B "
                                        ' becomes "B". Two or more characters abort the whole save
                                        ' with False.
                                        Select Case sFieldValue.Trim.Length
                                            Case 0
                                                sFieldValue = "A"
                                            Case 1
                                                sFieldValue = sFieldValue.Trim
                                            Case Else
                                                [Shared].HandleError(oError, String.Format(My.Resources.Resources.ExceptionTOTVSTooManyCharacters, iRow, xlsIOVariable.GridColumn))
                                                Exit Function
                                        End Select
                                        sTestID = sFieldValue
                                    ' Each graded column with a non-empty answer list contributes
                                    ' exactly one character. A blank becomes a space so positions
                                    ' hold: answers "A", "" and "C" give "A C".
                                    Case xlsIOVariable.GradeInclude AndAlso xlsIOVariable.AnswerList.Count > 0
                                        'Multi-Answer is specified to be one character per answer (as compared to one thousand as allowed in ATS)
                                        Select Case sFieldValue.Trim.Length
                                            Case 0
                                                sFieldValue = Space(1)
                                            Case 1
                                                sFieldValue = sFieldValue.Trim
                                            Case Else
                                                [Shared].HandleError(oError, String.Format(My.Resources.Resources.ExceptionTOTVSTooManyCharacters, iRow, xlsIOVariable.GridColumn))
                                                Exit Function
                                        End Select
                                        sAnswers &= sFieldValue
                                End Select
                            End If
                        Next iColumn
                        ' One row without a respondent ID aborts the entire export, and rows
                        ' already placed in the sheet are never saved.
                        If String.IsNullOrWhiteSpace(sRespondentID) Then
                            [Shared].HandleError(oError, String.Format(My.Resources.Resources.ExceptionTOTVSNoRespondentID, iRow))
                            Exit Function
                        End If
                        xlsWorksheet.SetText(iCurrentRow, 1, sRespondentID)
                        xlsWorksheet.SetText(iCurrentRow, 2, sTestID)
                        xlsWorksheet.SetText(iCurrentRow, 3, sAnswers)
                    End If
                Next iRow
                '-----------------------------------------------------------------------------------------
                ' Set the encoding
                '-----------------------------------------------------------------------------------------
                Dim encoder As Encoding = Encoding.Default
                Try
                    ' Codes 0 to 6 map to .NET encodings. Any other value leaves Encoding.Default,
                    ' and an exception while reading oIO.Encoding is ignored.
                    Select Case oIO.Encoding
                        Case 0
                            encoder = System.Text.Encoding.Default
                        Case 1
                            encoder = System.Text.Encoding.ASCII
                        Case 2
                            encoder = System.Text.Encoding.BigEndianUnicode
                        Case 3
                            encoder = System.Text.Encoding.Unicode
                        Case 4
                            encoder = System.Text.Encoding.UTF32
                        Case 5
                            encoder = System.Text.Encoding.UTF7
                        Case 6
                            encoder = System.Text.Encoding.UTF8
                    End Select
                Catch
                    ' ignore
                End Try
                ' When appending, the temp file held the original content, so the saved result
                ' holds the prior rows plus the new ones before it replaces the target.
                xlsWorksheet.SaveAs(sTempFile, sDelimiter, encoder)
                System.IO.File.Copy(sTempFile, sFile, True)
                bReturn = True
            End Using
        Catch ex As Exception
            ' Unexpected exceptions are reported with the caught line number, the
            ' assembly-qualified method name and code 9000. Save then returns False.
            [Shared].HandleError(oError, (New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True))).GetFrame(0).GetFileLineNumber(), ex, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
        Finally
            ' Cleanup errors are swallowed, so a failed delete never changes the result or
            ' replaces the original exception.
            Try
                If System.IO.File.Exists(sTempFile) Then
                    System.IO.File.Delete(sTempFile)
                End If
            Catch
            End Try
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Stores the caller's error object for later HandleError calls and always returns True.
    ''' </summary>
    Public Function SetError(ByRef oErr As Object) As Boolean
        oError = oErr
        Return True
    End Function
End Class
