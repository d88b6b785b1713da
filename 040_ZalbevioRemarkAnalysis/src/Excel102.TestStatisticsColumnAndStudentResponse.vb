' Fills two kinds of Excel worksheet cells through Syncfusion XlsIO from OLE DB queries keyed by
' the shared DataSet value. One function writes a single column of test statistics for one
' subtest, walking down a fixed sequence of rows. The other builds a student-by-question response
' grid with per-question means, then appends total, percent and grade columns. Both functions
' build SQL text through the two quoting helpers, read single values through GetObjectFromQuery or
' getSanitaryData, and on any exception report through HandleError and return False instead of
' throwing.
Imports Syncfusion.XlsIO
Imports Zalbevio.Remark.AnswerKey11
Imports System.Data.OleDb

Partial Public Class Excel102

    ''' <summary>
    ''' Turns a value into a double-quoted SQL string literal by doubling every embedded double
    ''' quote, so ab"c becomes "ab""c" and the quote cannot end the literal early.
    ''' </summary>
    Private Shared Function SqlText(ByVal sValue As String) As String
        Return """" & Convert.ToString(sValue).Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Turns a name into a bracketed column identifier, so Q1 becomes [Q1]; any name holding [ or ]
    ''' is refused with an ArgumentException, because such a character could close the bracket
    ''' early.
    ''' </summary>
    Private Shared Function SqlColumn(ByVal sName As String) As String
        If Convert.ToString(sName).IndexOfAny(New Char() {"["c, "]"c}) >= 0 Then
            Throw New ArgumentException(sName)
        End If
        Return "[" & sName & "]"
    End Function


    ''' <summary>
    ''' Writes one subtest's statistics into column iCurrentCol, starting with the bold subtest name
    ''' at iCurrentRow and moving down one row per value. The order of the row increments fixes the
    ''' row each value lands in, so adding, removing or reordering a statistic shifts every row
    ''' below it. Returns True on success, or False after HandleError.
    ''' </summary>
    Private Function PrintTestStatReportCol(ByRef oSheet As IWorksheet, _
                                          ByRef oConnection As OleDbConnection, _
                                          ByVal iCurrentRow As Integer, _
                                          ByVal iCurrentCol As Integer, _
                                          ByVal iSubtest As Integer) As Boolean
        Try
            Dim sQuery As String
            Dim oRange As IRange
            Dim iFirstDataRow As Integer

            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "Select [Subtest Name] from subtests where subtest = " & iSubtest
            oRange.Text = GetObjectFromQuery(oConnection, sQuery) 'Subtest Name
            oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Font.Bold = True

            'Skip Maximum Score
            iCurrentRow += 1

            ' Each value below is read by its own query against TestStats, filtered on the current
            ' DataSet and the subtest number.
            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "select [Number Graded Items] from TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Number of Items

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Total Possible Points] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Total Possible Points

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [highscore] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Highest Score

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [lowscore] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Lowest Score

            'Skip central tendancy category
            iCurrentRow += 1

            iCurrentRow += 1
            ' The scan for zero values at the end of the method starts here, so the item count,
            ' total possible points, high score and low score above it keep a real 0.
            iFirstDataRow = iCurrentRow
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [mean] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'MEAN

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            ' The percentage is computed in the query: a mean of 15 with 20 total possible points
            ' gives 15 / 20 * 100 = 75.
            sQuery = "select mean / [total possible points]*100 from TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = getSanitaryData(oConnection, sQuery) 'RAW MEAN

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "Select [Subtest Benchmark] from subtests where subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Subtest Benchmark
            ' A benchmark stored as -999 or -998 is shown as the invalid-data mark, right-aligned,
            ' in place of the number.
            Select Case oSheet.Item(iCurrentRow, iCurrentCol).Number
                Case -999, -998
                    oSheet.Item(iCurrentRow, iCurrentCol).Text = My.Resources.Resources.DataInvalidChar
                    oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            End Select

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [range] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'RANGE

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [standard deviation] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'STD.DEV

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [variance] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'VARIANCE

            'Skip norm benchmark catagory
            iCurrentRow += 1
            ' Two increments here: one skips a category row, the other moves onto the first data
            ' row of the new group. The same pattern is used for each later group.
            iCurrentRow += 1

            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Test 25 Percentile] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) '25th Percentile

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [median] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'MEDIAN

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Test 75 Percentile] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) '75th Percentile

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Test Inter-Quartile Range] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'INTER-QUARTILE RANGE

            'Skip Confidence Level catagory
            iCurrentRow += 1
            iCurrentRow += 1

            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Test 1 Confidence Interval] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) '1% Confidence Limit

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Test 5 Confidence Interval] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) '5% Confidence Limit

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Test 95 Confidence Interval] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) '95% Confidence Limit

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Test 99 Confidence Interval] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) '99% Confidence Limit

            'Skip Miscellaneous Statistics Category
            iCurrentRow += 1
            iCurrentRow += 1

            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [kr20] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Kuder-Richardson 20

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [kr21] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Kuder-Richardson 21

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Cronbach Alpha] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Alpha Coefficient

            iCurrentRow += 1
            oRange = oSheet.Item(iCurrentRow, iCurrentCol)
            sQuery = "SELECT [Standard Error of Measurement] FROM TestStats where [data set] = " & SqlText(DataSet) & " and subtest = " & iSubtest
            oRange.Number = GetObjectFromQuery(oConnection, sQuery) 'Standard Error of Measurment

            Dim oFind() As IRange

            ' Every cell from the mean down to the standard error of measurement whose number is
            ' exactly 0, including the benchmark row, is cleared and replaced with the
            ' right-aligned invalid-data mark.
            oFind = oSheet(iFirstDataRow, iCurrentCol, iCurrentRow, iCurrentCol).FindAll(0.0, ExcelFindType.Number)

            If Not oFind Is Nothing Then
                For Each TestRange As IRange In oFind
                    TestRange.Clear()
                    TestRange.Text = My.Resources.Resources.DataInvalidChar
                    TestRange.HorizontalAlignment = ExcelHAlign.HAlignRight
                Next
            End If

            Return True

        Catch ex As Exception
            ' The error report carries this frame's file line number, the assembly-qualified
            ' method name and code 9000, and the function returns False so the caller can
            ' continue.
            Call HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the student response sheet. Column 1 holds the labels: students, the answer key, one
    ''' row per respondent, then Mean. Each question then takes its own column from column 2,
    ''' followed by Total, Percent and Grade. Only runs for tests; otherwise it throws inside its
    ''' own Try, so the caller gets False after HandleError.
    ''' </summary>
    Private Function ExportStudentResponse(ByRef oSheet As IWorksheet, _
                                           ByRef oQuestions As List(Of QuestionData), _
                                           ByRef oConnection As OleDbConnection) As Boolean
        Try
            If Not IsTest Then
                Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ReportTitleStudentResponse))
            End If

            Dim DataTable As DataTable
            Dim DataRow As DataRow
            Dim RecordIDs As New List(Of Integer)
            Dim iCurrentRow As Integer = 1
            Dim iCurrentCol As Integer = 1
            Dim iTitleRow As Integer
            Dim iRightCol As Integer

            ' The title spans the question count plus 4 columns: the label column plus Total,
            ' Percent and Grade. For 10 questions that is 14 columns.
            Call PrintTitle(My.Resources.ReportTitleStudentResponse, iCurrentRow, oSheet, (oQuestions.Count) + 4)

            oSheet.Name = My.Resources.ReportTitleStudentResponse

            ' iTitleRow is remembered so that each question column and the Total/Percent/Grade
            ' headers can return to it.
            iTitleRow = iCurrentRow
            oSheet.Item(iCurrentRow, iCurrentCol).Text = My.Resources.Students & ":"
            iCurrentRow += 1
            oSheet.Item(iCurrentRow, iCurrentCol).Text = My.Resources.AnswerKey
            oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Color = HeaderBackgroundColor

            ' Pairs are ordered by RecordID, and RecordIDs keeps that order, which fixes the row
            ' of every student in every question column.
            Dim oDataAdapter As New OleDbDataAdapter("select distinct [Respondent ID], [RecordID] from RespondentStats where [data set] = " & SqlText(DataSet) & " order by  [RecordID]", oConnection)
            DataTable = New DataTable
            oDataAdapter.Fill(DataTable)

            For Each DataRow In DataTable.Rows
                ' The row advances before the null check. A record without a Respondent ID leaves
                ' a blank name cell, and its RecordID is still added to the answer list.
                iCurrentRow += 1
                If Not TypeOf (DataRow.Item(0)) Is DBNull Then
                    oSheet.Item(iCurrentRow, iCurrentCol).Text = DataRow.Item(0)
                End If
                RecordIDs.Add(DataRow.Item(1))
            Next

            iCurrentRow += 1
            oSheet.Item(iCurrentRow, iCurrentCol).Text = My.Resources.Mean
            oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Color = HeaderBackgroundColor

            ' Each question starts fresh counters and returns to the title row, moving one column
            ' right, so the columns appear in the order of oQuestions.
            For Each HeaderTopic In oQuestions
                Dim Total As Double = 0
                Dim StudentCount As Integer = 0
                Dim CorrectCount As Integer = 0
                Dim IncorrectCount As Integer = 0
                Dim InvalidCount As Integer = 0

                iCurrentRow = iTitleRow
                iCurrentCol += 1
                oSheet.Item(iCurrentRow, iCurrentCol).Text = HeaderTopic.QuestionName
                oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Rotation = 150
                oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Font.Underline = ExcelUnderline.Single

                iCurrentRow += 1
                ' The answer-key cell holds the maximum score for a subjective question, the
                ' correct answer text for an objective one, and stays empty when neither applies.
                If HeaderTopic.IsSubjective Then
                    oSheet.Item(iCurrentRow, iCurrentCol).Number = HeaderTopic.SubjectiveMaxScore
                ElseIf HeaderTopic.CorrectAnswer IsNot Nothing Then
                    oSheet.Item(iCurrentRow, iCurrentCol).Text = HeaderTopic.CorrectAnswer
                End If
                oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Color = HeaderBackgroundColor
                oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

                ' Counts consecutive tables TextData1, TextData2 and so on that have at least one
                ' row, stopping at the first one with a count of 0. If TextData1 and TextData2
                ' have rows and TextData3 has none, the loop ends at 3 and the decrement leaves i
                ' = 2.
                Dim i As Integer = 1
                Do While CInt(getSanitaryData(oConnection, "select count(*) from TextData" & i)) > 0
                    i += 1
                Loop
                i -= 1

                For Each StudentID In RecordIDs
                    iCurrentRow += 1

                    Dim j As Integer
                    ' Picks the first table whose column for this question holds any non-null
                    ' value, since count(column) skips nulls. When no table matches, the For
                    ' leaves j at i + 1, which is why the next test is j <= i: with i = 2 and no
                    ' match, j = 3 and the response becomes Nothing.
                    For j = 1 To i
                        If CInt(getSanitaryData(oConnection, "select count(" & SqlColumn(HeaderTopic.QuestionName) & ") from TextData" & j)) <> 0 Then
                            Exit For
                        End If
                    Next

                    Dim Response
                    If j <= i Then
                        Response = GetObjectFromQuery(oConnection, "select " & SqlColumn(HeaderTopic.QuestionName) & " from textdata" & j & " where [data set] = " & SqlText(DataSet) & " and [RecordID] = " & StudentID)
                    Else
                        Response = Nothing
                    End If

                    ' A missing or null response leaves the cell blank and is not counted in
                    ' StudentCount, so it does not lower the question mean.
                    If Response IsNot Nothing AndAlso Not TypeOf (Response) Is DBNull Then
                        If HeaderTopic.IsSubjective Then
                            If HeaderTopic.IsNumeric Then
                                ' Val reads the leading numeric part of the response; non-numeric
                                ' subjective answers are scored through the question's
                                ' NumericEquivalent. In both cases the total adds back the number
                                ' written to the cell.
                                oSheet.Item(iCurrentRow, iCurrentCol).Number = Val(Response)
                                oSheet.Item(iCurrentRow, iCurrentCol).NumberFormat = My.Resources.NumberFormatDecimal
                            Else
                                oSheet.Item(iCurrentRow, iCurrentCol).Number = HeaderTopic.NumericEquivalent(CType(Response, String))
                                oSheet.Item(iCurrentRow, iCurrentCol).NumberFormat = My.Resources.NumberFormatDecimal
                            End If
                            Total += oSheet.Item(iCurrentRow, iCurrentCol).Number
                        Else
                            oSheet.Item(iCurrentRow, iCurrentCol).Text = Response
                            ' Objective answers are colored by outcome: green for correct, which
                            ' also adds 1 to Total; red for a valid but wrong answer; yellow for
                            ' anything that is not a valid answer.
                            If HeaderTopic.CheckIfCorrectAnswer(Response) Then
                                oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Color = GreenColor
                                Total += 1
                                CorrectCount = CorrectCount + 1
                            ElseIf HeaderTopic.CheckIfValidAnswer(Response) Then
                                oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Color = RedColor
                                IncorrectCount = IncorrectCount + 1
                            Else
                                oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Color = YellowColor
                                InvalidCount = InvalidCount + 1
                            End If
                        End If
                        oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

                        StudentCount += 1
                    End If
                Next

                'crucial this order is maintained!
                HeaderTopic.NumberCorrect = CorrectCount
                HeaderTopic.NumberIncorrect = IncorrectCount
                HeaderTopic.NumberInvalid = InvalidCount

                iCurrentRow += 1
                If StudentCount > 0 Then
                    ' Subjective questions show the average score, and objective ones the
                    ' percentage correct. Scores 2, 3 and 4 give a mean of 3, while 3 correct out
                    ' of 4 responses gives 3 / 4 * 100 = 75. With no responses at all, the
                    ' invalid-data mark is shown.
                    oSheet.Item(iCurrentRow, iCurrentCol).Number = Total / StudentCount * (If(HeaderTopic.IsSubjective, 1, 100))
                Else
                    oSheet.Item(iCurrentRow, iCurrentCol).Text = My.Resources.Resources.DataInvalidChar
                End If
                oSheet.Item(iCurrentRow, iCurrentCol).NumberFormat = My.Resources.NumberFormatDecimal
                oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Color = HeaderBackgroundColor
            Next
            ' iRightCol marks the Total column; Percent and Grade follow it, so later ranges span
            ' iRightCol to iRightCol + 2.
            iCurrentCol += 1
            iRightCol = iCurrentCol
            iCurrentRow = iTitleRow
            oSheet.Item(iCurrentRow, iCurrentCol).Text = My.Resources.Total
            oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Rotation = 150
            oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
            iCurrentCol += 1
            oSheet.Item(iCurrentRow, iCurrentCol).Text = My.Resources.Percent
            oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Rotation = 150
            oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
            iCurrentCol += 1
            oSheet.Item(iCurrentRow, iCurrentCol).Text = My.Resources.Grade
            oSheet.Item(iCurrentRow, iCurrentCol).CellStyle.Rotation = 150
            oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

            iCurrentRow += 1
            iCurrentCol = iRightCol
            ' The answer-key row gets the total possible points for subtest 1 only, and the three
            ' cells of this row share the decimal format and header color.
            oSheet.Item(iCurrentRow, iCurrentCol).Number = GetObjectFromQuery(oConnection, "select [total possible points] from teststats where [data set] = " & SqlText(DataSet) & " and subtest = 1")
            oSheet.Item(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Item(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 2).NumberFormat = My.Resources.NumberFormatDecimal
            oSheet.Item(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 2).CellStyle.Color = HeaderBackgroundColor

            ' Both this query and the student list are ordered by RecordID, so the nth row here is
            ' written beside the nth student row.
            Dim oRespondentDataAdapter As New OleDbDataAdapter("select [Total Score], [Percent Score], [Grade] from respondentstats where [data set] = " & SqlText(DataSet) & " and subtest = 1 ORDER BY [RecordID]", oConnection)
            DataTable = New DataTable
            oRespondentDataAdapter.Fill(DataTable)
            For Each DataRow In DataTable.Rows
                iCurrentRow += 1
                FillRowWithRow(iCurrentRow, iRightCol, oSheet, DataRow)
                oSheet.Item(iCurrentRow, iRightCol, iCurrentRow, iRightCol + 2).CellStyle.Color = HeaderBackgroundColor
                oSheet.Item(iCurrentRow, iRightCol, iCurrentRow, iRightCol + 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
            Next
            iCurrentCol = iRightCol
            iCurrentRow += 1
            ' After the respondent rows, one more row takes the test mean, that mean as a
            ' percentage of total possible points, and the grade for subtest 1. When
            ' respondentstats has as many rows as there are students, this is the Mean row.
            FillRowWithRow(iCurrentRow, iCurrentCol, oSheet, getRowFromQuery(oConnection, "select [mean], [mean]/[total possible points]*100, [grade] from  teststats where [data set] = " & SqlText(DataSet) & " and subtest = 1"))
            iCurrentCol = iRightCol + 2
            oSheet.Item(iCurrentRow, iRightCol, iCurrentRow, iCurrentCol).NumberFormat = My.Resources.NumberFormatDecimal
            oSheet.Item(iCurrentRow, iRightCol, iCurrentRow, iCurrentCol).CellStyle.Color = HeaderBackgroundColor
            oSheet.Item(iCurrentRow, iRightCol, iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter


            ' The border box runs from the title row in column 1 to the last row written and the
            ' Grade column.
            oSheet.Item(iTitleRow, 1, iCurrentRow, iCurrentCol).BorderAround(ExcelLineStyle.Medium)
            oSheet.Item(iTitleRow, 1, iCurrentRow, iCurrentCol).BorderInside(ExcelLineStyle.Thin)

            iCurrentCol = 1

            ' Column widths and row heights are fitted to their content once every cell has been
            ' written.
            oSheet.UsedRange.AutofitColumns()
            oSheet.UsedRange.AutofitRows()
            For i As Integer = 2 To iCurrentCol
                oSheet.SetColumnWidth(i, 5)
            Next

            ' Freezing at row 1, column 2 keeps column 1 with the student names in view while the
            ' question columns scroll.
            oSheet.Item(1, 2).FreezePanes()

            Return True
        Catch ex As Exception
            Call HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

End Class
