' Builds two Excel worksheets for one test data set with Syncfusion XlsIO: a condensed
' item-analysis sheet and a per-subtest learning-objective summary. Each refuses to run unless
' IsTest is set. Each writes a title with PrintTitle, lays out merged header cells, then fills
' data rows from the OleDb connection, with a local row counter that moves down as each block is
' written. The condensed sheet joins whole-test statistics from TestStats (subtest 1) and
' per-question statistics from QuestionStats with the in-memory QuestionData list, while the
' objective sheet reads one joined row per subtest. Exceptions are caught, passed to HandleError
' with code 9000, and reported as False.
Option Strict On
Option Explicit On

Imports Syncfusion.XlsIO
Imports System.Data.OleDb

Partial Public Class Excel102


    ''' <summary>
    ''' Writes a three-row stats block, a two-row table header, then one row per non-subjective
    ''' question. Whenever a question's AnswerString differs from the previous one, an extra shaded
    ''' row of answer labels goes above it. Returns True on success, or False after HandleError.
    ''' </summary>
    Private Function ExportCondensedTest(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData), ByRef oConnection As System.Data.OleDb.OleDbConnection) As Boolean

        Try
            ' Throwing inside the Try sends a non-test data set through HandleError instead of
            ' letting it escape; the "#" in the resource text is replaced by the report title.
            If Not IsTest Then
                Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ReportTitleCondensedTest))
            End If
            Dim nRowIndex As Integer = 1
            Dim nColIndex As Integer = 1

            Dim maxFrequencys As Integer = 0
            Dim strAnswers As String = String.Empty
            ' Double quotes in the data set name are doubled because the name is spliced into a
            ' double-quoted literal in each query below, so a"b becomes a""b.
            Dim strDataSetName As String = Replace(DataSet, """", """""")

            '########## compute the max # of answers so we can span the response frequencys enough cells
            For Each oItem In oQuestions
                If Not oItem.IsSubjective Then
                    maxFrequencys = Math.Max(oItem.Answers.Count, maxFrequencys)
                End If
            Next
            ' The title spans 8 fixed columns plus the frequency columns, e.g. 13 when
            ' maxFrequencys is 5, which matches the last header column computed below. The stats
            ' block is written at whatever row nRowIndex holds after this call.
            PrintTitle(My.Resources.ReportTitleCondensedTest, nRowIndex, oSheet, 8 + maxFrequencys)
            oSheet.Name = My.Resources.ReportTitleCondensedTest
            'print the stats 
            oSheet(nRowIndex, 1, nRowIndex, 2).Merge()
            oSheet(nRowIndex, 1).Text = My.Resources.TotalPossiblePoints & ":"
            FillRowWithRow(nRowIndex, 3, oSheet, getRowFromQuery(oConnection, "Select [Total Possible Points] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1 "))

            oSheet(nRowIndex, 4, nRowIndex, 5).Merge()
            oSheet(nRowIndex, 4).Text = My.Resources.Median & ":"
            FillRowWithRow(nRowIndex, 6, oSheet, getRowFromQuery(oConnection, "Select [Median] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1"))

            oSheet(nRowIndex, 7, nRowIndex, 8).Merge()
            oSheet(nRowIndex, 7).Text = My.Resources.MaxScore & ":"
            FillRowWithRow(nRowIndex, 9, oSheet, getRowFromQuery(oConnection, "Select [Highscore] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1"))

            nRowIndex += 1 'newline
            oSheet(nRowIndex, 1, nRowIndex, 2).Merge()
            oSheet(nRowIndex, 1).Text = My.Resources.TotalStudents & ":"
            FillRowWithRow(nRowIndex, 3, oSheet, getRowFromQuery(oConnection, "Select [Number Tests] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1"))

            oSheet(nRowIndex, 4, nRowIndex, 5).Merge()
            oSheet(nRowIndex, 4).Text = My.Resources.MeanScore & ":"
            FillRowWithRow(nRowIndex, 6, oSheet, getRowFromQuery(oConnection, "Select [mean] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1"))

            oSheet(nRowIndex, 7, nRowIndex, 8).Merge()
            oSheet(nRowIndex, 7).Text = My.Resources.MinScore
            FillRowWithRow(nRowIndex, 9, oSheet, getRowFromQuery(oConnection, "Select [lowscore] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1"))

            nRowIndex += 1 'newline
            oSheet(nRowIndex, 1, nRowIndex, 2).Merge()
            oSheet(nRowIndex, 1).Text = My.Resources.StdD & ":"
            FillRowWithRow(nRowIndex, 3, oSheet, getRowFromQuery(oConnection, "Select [Standard Deviation] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1"))

            oSheet(nRowIndex, 4, nRowIndex, 5).Merge()
            oSheet(nRowIndex, 4).Text = My.Resources.TestReliability & ":"
            FillRowWithRow(nRowIndex, 6, oSheet, getRowFromQuery(oConnection, "Select [kr20] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1"))


            oSheet(nRowIndex, 7, nRowIndex, 8).Merge()
            oSheet(nRowIndex, 7).Text = My.Resources.RangeOfScores & ":"
            FillRowWithRow(nRowIndex, 9, oSheet, getRowFromQuery(oConnection, "Select [range] from TestStats where [data set] = """ & strDataSetName & """ and subtest = 1"))

            ' nRowIndex - 2 reaches back to the first stats row, so the borders and right
            ' alignment cover the whole 3 by 9 block.
            oSheet(nRowIndex - 2, 1, nRowIndex, 9).BorderAround(ExcelLineStyle.Medium)
            oSheet(nRowIndex - 2, 1, nRowIndex, 9).BorderInside(ExcelLineStyle.Medium)
            oSheet(nRowIndex - 2, 1, nRowIndex, 9).HorizontalAlignment = ExcelHAlign.HAlignRight

            ' Adding 2 leaves one blank row between the stats block and the question table.
            nRowIndex += 2 'space for the next table
            '#########  Print Header for the coming table
            oSheet(nRowIndex, nColIndex, nRowIndex + 1, nColIndex).Merge()
            oSheet(nRowIndex, nColIndex).Text = My.Resources.Numb
            nColIndex += 1
            oSheet(nRowIndex, nColIndex, nRowIndex + 1, nColIndex).Merge()
            oSheet(nRowIndex, nColIndex).Text = My.Resources.Question
            nColIndex += 1
            oSheet(nRowIndex, nColIndex, nRowIndex + 1, nColIndex).Merge()
            oSheet(nRowIndex, nColIndex).Text = My.Resources.CorrectAnswer
            oSheet(nRowIndex, nColIndex).CellStyle.WrapText = True

            nColIndex += 1

            oSheet(nRowIndex, nColIndex, nRowIndex, nColIndex + maxFrequencys - 1).Merge()
            oSheet(nRowIndex, nColIndex).Text = My.Resources.ResponceFrequency

            ' The frequency block starts at column 4, after the three fixed columns, and the
            ' non-distractor column follows right after it, e.g. column 9 when maxFrequencys is 5.
            Dim nAnswerFreqColStart As Integer = nColIndex
            nColIndex = nColIndex + maxFrequencys
            oSheet(nRowIndex, nColIndex, nRowIndex + 1, nColIndex).Merge()

            oSheet(nRowIndex, nColIndex).Text = My.Resources.Nondistractor
            oSheet(nRowIndex, nColIndex).CellStyle.WrapText = True


            ' Kept so this column can be made 25% wider at the end.
            Dim nByNonDistractorColIndex As Integer = nColIndex
            nColIndex += 1

            ' The group-responses header spans three columns with total, upper and lower
            ' sub-headers, the latter two formatted with PartitionFactor. Point biserial comes
            ' next, so the header ends at column 8 + maxFrequencys, e.g. 13 for five choices.
            oSheet(nRowIndex, nColIndex, nRowIndex, nColIndex + 2).Merge()
            oSheet(nRowIndex, nColIndex).Text = My.Resources.CorrectGroupresponses
            oSheet(nRowIndex + 1, nColIndex).Text = My.Resources.TotalPer
            oSheet(nRowIndex + 1, nColIndex + 1).Text = String.Format(My.Resources.UpperPartition, PartitionFactor)
            oSheet(nRowIndex + 1, nColIndex + 2).Text = String.Format(My.Resources.LowerPartition, PartitionFactor)

            nColIndex += 3
            oSheet(nRowIndex, nColIndex, nRowIndex + 1, nColIndex).Merge()
            oSheet(nRowIndex, nColIndex).Text = My.Resources.PointBiserial
            oSheet(nRowIndex, nColIndex).CellStyle.WrapText = True

            oSheet(nRowIndex, 1, nRowIndex + 1, nColIndex).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRowIndex, 1, nRowIndex + 1, nColIndex).BorderAround(ExcelLineStyle.Medium)
            oSheet(nRowIndex, 1, nRowIndex + 1, nColIndex).BorderInside(ExcelLineStyle.Medium)
            oSheet(nRowIndex, 1, nRowIndex + 1, nColIndex).CellStyle.Color = HeaderBackgroundColor
            '*********** Print the Questions and the study results
            Dim nHeaderColIndex As Integer = nColIndex
            ' Table borders start right under the two header rows.
            Dim nDataStartRowIndex As Integer = nRowIndex + 2
            ' Starts at 0 and counts only non-subjective questions, so subjective items leave no
            ' gaps in the numbering.
            Dim nQuestionNumber As Integer
            For Each oItem In oQuestions
                If Not oItem.IsSubjective Then

                    Dim nResponseCount As Integer = oItem.TotalResponses
                    Dim strNonDistractors As String = String.Empty
                    ' On the first question this lands on the header's second row. The first set
                    ' of answer labels therefore fills the open cells under the frequency header.
                    ' On later questions it moves past the previous data row.
                    nRowIndex = nRowIndex + 1
                    ' A label row is written only when the answer set changes, so consecutive
                    ' questions with the same choices share one label row. Labels start at column
                    ' 4 to line up with the frequency columns, and the question itself goes on the
                    ' following row.
                    If strAnswers <> oItem.AnswerString Then
                        nColIndex = 3 'skip the number,  the Question column , and the correct column
                        For Each oChoice In oItem.Answers
                            nColIndex += 1
                            oSheet(nRowIndex, nColIndex).Text = oChoice.Response
                        Next
                        oSheet(nRowIndex, 1, nRowIndex, nHeaderColIndex).CellStyle.Color = HeaderBackgroundColor
                        strAnswers = oItem.AnswerString
                        nRowIndex += 1
                    End If
                    nColIndex = 1
                    nQuestionNumber += 1
                    oSheet(nRowIndex, nColIndex).Number = nQuestionNumber
                    nColIndex += 1
                    oSheet(nRowIndex, nColIndex).Text = oItem.QuestionName()


                    nColIndex += 1
                    If oItem.CorrectAnswer IsNot Nothing Then
                        oSheet(nRowIndex, nColIndex).Text = oItem.CorrectAnswer
                    End If

                    ' Choice i goes to column nAnswerFreqColStart + i. A question with fewer
                    ' choices than maxFrequencys leaves the trailing frequency cells blank.
                    For nFreq As Integer = nAnswerFreqColStart To nAnswerFreqColStart + oItem.Answers.Count - 1
                        Dim oChoice As AnswerData = oItem.Answers.Item(nFreq - nAnswerFreqColStart)
                        oSheet(nRowIndex, nFreq).Number = oChoice.Percentile
                        oSheet(nRowIndex, nFreq).NumberFormat = My.Resources.NumberFormatDecimal
                        ' Only the first matching branch applies. A correct choice is bolded. A
                        ' wrong choice with a higher percentile than PercentCorrect is shown in
                        ' red. A wrong choice with zero frequency is appended to the
                        ' non-distractor text with no separator, e.g. "CD".
                        If oItem.CheckIfCorrectAnswer(oChoice.Response) Then
                            oSheet(nRowIndex, nFreq).CellStyle.Font.Bold = True
                        ElseIf oItem.PercentCorrect < oChoice.Percentile Then
                            oSheet(nRowIndex, nFreq).CellStyle.Font.Color = ExcelKnownColors.Red
                        ElseIf oChoice.Frequency = 0 Then
                            strNonDistractors &= oChoice.Response
                        End If
                    Next
                    ' Reset to the fixed non-distractor column because the loop above never
                    ' changes nColIndex and the number of choices varies per question.
                    nColIndex = nAnswerFreqColStart + maxFrequencys
                    oSheet(nRowIndex, nColIndex).Text = strNonDistractors
                    nColIndex += 1
                    oSheet(nRowIndex, nColIndex).Number = oItem.PercentCorrect
                    oSheet(nRowIndex, nColIndex).NumberFormat = My.Resources.NumberFormatDecimal
                    nColIndex += 1
                    ' The query returns upper, lower and point biserial in that order, filling
                    ' three adjacent columns. QuestionID is concatenated unquoted. Adding 2 then
                    ' leaves nColIndex on the point-biserial column, the table's last, which the
                    ' shading and final borders use.
                    FillRowWithRow(nRowIndex, nColIndex, oSheet, getRowFromQuery(oConnection, "SELECT q.[Question Percent Correct Upper27], q.[Question Percent Correct Lower27],q.[Question Point Biserial] from QuestionStats as q where q.[data set] = """ & strDataSetName & """ and q.[QUESTION ID] = " & oItem.QuestionID))
                    nColIndex += 2
                    ' Banding follows the worksheet row number, not the question number, so an
                    ' inserted label row shifts the alternation.
                    If nRowIndex Mod 2 = 0 Then
                        oSheet(nRowIndex, 1, nRowIndex, nColIndex).CellStyle.Color = AnswerListColor
                    End If
                End If
            Next
            ' The range ends at the last written row and at the column left by the last question.
            ' Thin inside borders set the data apart from the medium header borders.
            oSheet(nDataStartRowIndex, 1, nRowIndex, nColIndex).BorderAround(ExcelLineStyle.Medium)
            oSheet(nDataStartRowIndex, 1, nRowIndex, nColIndex).BorderInside(ExcelLineStyle.Thin)
            oSheet.AutofitColumn(2)
            ' Widens the non-distractor column by 25% over its current width, e.g. 8 becomes 10.
            oSheet.SetColumnWidth(nByNonDistractorColIndex, oSheet.GetColumnWidth(nByNonDistractorColIndex) * 1.25)
            ExportCondensedTest = True
        Catch ex As Exception
            ' The line number comes from a StackFrame created inside this Catch block. It is
            ' passed with the message, an assembly.method label and code 9000.
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            ExportCondensedTest = False
        End Try
    End Function

    ''' <summary>
    ''' Writes one row per subtest: name, grade, overall mean over total possible points with a
    ''' percentage and a data bar, then objective and subjective means over their possible points.
    ''' Returns False after HandleError on failure.
    ''' </summary>
    Private Function ExportLearningObjective(ByRef oSheet As IWorksheet, ByRef oConnection As System.Data.OleDb.OleDbConnection) As Boolean
        Try
            If Not IsTest Then
                Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ReportTitleClassLearningObj))
            End If
            Dim nRowIndex As Integer = 1
            Dim oTable As New DataTable()
            ' The data set is bound as an OleDb parameter here, not spliced into the text. OleDb
            ' matches ? placeholders by position, so "@DataSet" serves only as a label. A Nothing
            ' DataSet is sent as an empty string.
            Dim oAdapter As New OleDbDataAdapter("select s.[subtest name], t.[Grade], t.[mean], t.[total possible points], t.[mean objective], t.[possible objective points], t.[mean subjective], t.[possible subjective points] from subtests as s inner join teststats as t on s.Subtest = t.subtest where t.[data set] = ? ", oConnection)
            oAdapter.SelectCommand.Parameters.AddWithValue("@DataSet", If(DataSet, String.Empty))
            oAdapter.Fill(oTable)
            ' The title spans 13 columns, the full width of the table.
            PrintTitle(My.Resources.ReportTitleClassLearningObj, nRowIndex, oSheet, 13)
            oSheet.Name = My.Resources.ReportTitleClassLearningObj
            ' The first header row groups columns 2 to 7 as overall, 8 to 10 as objective and 11
            ' to 13 as subjective. The second row labels the columns under them.
            Dim nHeaderMergeRowIndex As Integer = nRowIndex
            oSheet(nRowIndex, 2, nRowIndex, 7).Merge()
            oSheet(nRowIndex, 2).Text = My.Resources.Overall & " " & My.Resources.IncludesBonusPoints
            oSheet(nRowIndex, 8, nRowIndex, 10).Merge()
            oSheet(nRowIndex, 8).Text = My.Resources.Objective
            oSheet(nRowIndex, 11, nRowIndex, 13).Merge()
            oSheet(nRowIndex, 11).Text = My.Resources.Subjective

            nRowIndex += 1
            oSheet(nRowIndex, 1).Text = My.Resources.LearnngObjective
            oSheet(nRowIndex, 2).Text = My.Resources.Grade
            oSheet(nRowIndex, 3, nRowIndex, 5).Merge()
            oSheet(nRowIndex, 3).Text = My.Resources.Total
            oSheet(nRowIndex, 6, nRowIndex, 7).Merge()
            oSheet(nRowIndex, 6).Text = My.Resources.Percent
            oSheet(nRowIndex, 8, nRowIndex, 10).Merge()
            oSheet(nRowIndex, 8).Text = My.Resources.Total
            oSheet(nRowIndex, 11, nRowIndex, 13).Merge()
            oSheet(nRowIndex, 11).Text = My.Resources.Total


            Dim nDataStart As Integer = nRowIndex + 1
            For Each oData As DataRow In oTable.Rows
                nRowIndex += 1
                ' Fields are read by ordinal in the SELECT order. A DBNull value makes CStr or
                ' CDbl throw, which sends control to the Catch and returns False.
                oSheet(nRowIndex, 1).Text = CStr(oData.Item(0))
                oSheet(nRowIndex, 2).Text = CStr(oData.Item(1))
                oSheet(nRowIndex, 3).Number = CDbl(oData.Item(2))
                oSheet(nRowIndex, 4).Text = "/"
                oSheet(nRowIndex, 5).Number = CDbl(oData.Item(3))
                ' The percentage is mean / total * 100, e.g. 42 / 50 gives 84. A total of zero or
                ' less gives 0 instead of a division by zero.
                oSheet(nRowIndex, 6).Number = If(CDbl(oData.Item(3)) > 0, CDbl(oData.Item(2)) / CDbl(oData.Item(3)) * 100, 0)
                ' Column 7 holds a formula that refers to column 6 of the same row, and
                ' PrintDataBar is applied to that cell. Column 7 is widened to 20 below.
                oSheet(nRowIndex, 7).Formula = GetExcelColumnChar(6) & nRowIndex
                PrintDataBar(oSheet, nRowIndex, 7)


                oSheet(nRowIndex, 8).Number = CDbl(oData.Item(4))
                oSheet(nRowIndex, 9).Text = "/"
                oSheet(nRowIndex, 10).Number = CDbl(oData.Item(5))

                oSheet(nRowIndex, 11).Number = CDbl(oData.Item(6))
                oSheet(nRowIndex, 12).Text = "/"
                oSheet(nRowIndex, 13).Number = CDbl(oData.Item(7))
                oSheet(nRowIndex, 1, nRowIndex, 13).BorderAround(ExcelLineStyle.Thin)
            Next
            ' Thin outlines frame the overall and objective groups from the first header row to
            ' the last data row. The thick border below wraps the whole table, and the decimal
            ' number format covers every cell in it.
            oSheet(nHeaderMergeRowIndex, 2, nRowIndex, 7).BorderAround(ExcelLineStyle.Thin)
            oSheet(nHeaderMergeRowIndex, 8, nRowIndex, 10).BorderAround(ExcelLineStyle.Thin)

            oSheet(nHeaderMergeRowIndex, 1, nRowIndex, 13).BorderAround(ExcelLineStyle.Thick)
            oSheet(nHeaderMergeRowIndex, 1, nRowIndex, 13).NumberFormat = My.Resources.NumberFormatDecimal

            ' Only the two header rows are shaded, centred and given inner borders.
            oSheet(nHeaderMergeRowIndex, 1, nHeaderMergeRowIndex + 1, 13).CellStyle.Color = HeaderBackgroundColor
            oSheet(nHeaderMergeRowIndex, 1, nHeaderMergeRowIndex + 1, 13).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nHeaderMergeRowIndex, 1, nHeaderMergeRowIndex + 1, 13).BorderInside(ExcelLineStyle.Thin)

            oSheet(nDataStart, 2, nRowIndex, 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
            ' Denominator columns are left-aligned against the "/" columns so each pair reads as a
            ' fraction, e.g. 42 / 50.
            oSheet(nDataStart, 5, nRowIndex, 5).HorizontalAlignment = ExcelHAlign.HAlignLeft
            oSheet(nDataStart, 10, nRowIndex, 10).HorizontalAlignment = ExcelHAlign.HAlignLeft
            oSheet(nDataStart, 13, nRowIndex, 13).HorizontalAlignment = ExcelHAlign.HAlignLeft

            oSheet.AutofitColumn(1)
            oSheet.SetColumnWidth(7, 20)
            ' Columns 4, 9 and 12 hold only "/" separators, so they are narrowed to width 1.
            oSheet.SetColumnWidth(4, 1)
            oSheet.SetColumnWidth(9, 1)
            oSheet.SetColumnWidth(12, 1)
            Return True
        Catch ex As Exception
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function
End Class
