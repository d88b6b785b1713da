' Writes test statistics into Syncfusion XlsIO worksheets, either as a single column of one
' group's figures or as a full condensed test report. PrintTestStatReportCol fills one column
' downward from a given cell using a fixed row layout. ExportCondensedTest builds a three-row
' summary block, then one item-analysis table per version, reading the shared oStats and oRDD
' state. Both methods write through the FillCellWithText and FillCellWithValue helpers. Both
' report exceptions through HandleError and return False instead of rethrowing.
Option Strict Off
Option Explicit On
Imports Syncfusion.XlsIO
Imports System.Drawing

Partial Public Class Excel30

    ''' <summary>
    ''' Writes one group's statistics from top to bottom in column iCurrentCol, starting with the
    ''' group name in bold on iCurrentRow. The values follow at fixed offsets, with blank spacer
    ''' rows between sections; for example, the mean lands at iCurrentRow + 7 and the standard error
    ''' of measurement at iCurrentRow + 27. iCurrentRow is passed ByVal, so the caller's row is
    ''' unchanged and several groups can be printed side by side from the same starting row.
    ''' </summary>
    Private Function PrintTestStatReportCol(ByRef oSheet As Syncfusion.XlsIO.IWorksheet, ByVal oGroup As RQSRdd100.clsRQSRDDGroup, ByVal oTestStats As RQS101U.clsRQSTestStats, ByVal iCurrentRow As Integer, ByVal iCurrentCol As Integer) As Boolean
        Try
            ' Print details of column
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oGroup.Name, ExcelHAlign.HAlignCenter)
            oSheet(iCurrentRow, iCurrentCol).CellStyle.Font.Bold = True
            ' The two row steps here leave one blank row under the group name before the first
            ' value.
            iCurrentRow = iCurrentRow + 1
            ' Total Students
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.NumGradedItems, , , ExcelHAlign.HAlignRight, Excel30.WholeNumberFormat)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.TotalPossiblePoints, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.HighScore, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.LowScore, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            ' Each doubled increment like this one leaves a blank spacer row between sections;
            ' removing one shifts every later value up a row.
            iCurrentRow = iCurrentRow + 1
            ' Mean
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Mean, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            ' Shows the mean as a percentage of total possible points; for example, a mean of 42
            ' out of 60 gives 70. When total possible points is zero or negative, the division is
            ' skipped and -999 is written instead.
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, If(oTestStats.TotalPossiblePoints > 0, oTestStats.Mean / oTestStats.TotalPossiblePoints * 100, -999), , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oGroup.Benchmark, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Range, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.StandardDeviation, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Variance, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test25Percentile, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Median, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test75Percentile, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.TestInterQuartileRange, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test1ConfidenceInterval, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test5ConfidenceInterval, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test95ConfidenceInterval, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test99ConfidenceInterval, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.KR20, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.KR21, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.CronbachAlpha, , , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.StandardErrorOfMeasurement, , , ExcelHAlign.HAlignRight)


            ' Reached only once every value has been written; any exception stops the column
            ' part-way and falls to the Catch.
            Return True
        Catch ex As Exception
            ' Failures go to HandleError with the assembly-qualified method name and a line number
            ' taken from the exception text, and the method returns False rather than rethrowing.
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Print the Test Stat Report.
    ''' This is used when generating a condensed report
    ''' </summary>
    ''' <returns></returns>
    Private Function ExportCondensedTest(ByRef oSheet As Syncfusion.XlsIO.IWorksheet) As Boolean

        Try
            ' A non-test report throws here, but the Catch below handles it, so the caller gets
            ' False and the formatted message goes to HandleError.
            If Not IsTest() Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleCondensedTest))
            End If

            ' The summary figures come from the Test statistics of the first entry in oStats; the
            ' version loop below also reads only oStats.First.
            Dim oTestStat As RQS101U.clsRQSTestStats = oStats.First.Test
            Dim iCurrentRow As Integer = 1
            Dim iCurrentCol As Integer
            Dim iMaxAnswers As Integer = 0
            Dim iMaxCols As Integer
            Dim iLastCorrectLabel As Integer
            ' Chr(0) serves as a sentinel meaning that no answer list has been printed yet.
            Dim sPreviousAnswerList As String = Chr(0)
            Dim bIncludeGrades As Boolean


            ' The guard above required IsTest to be True, so the filter below keeps questions with
            ' IncludeGrade; the IncludeTally branch applies only when this flag is False.
            bIncludeGrades = IsTest()
            'Calculate Max number of Answers
            For Each sQuestionID As Object In oRDD.Questions.Keys
                Dim oQuestion As RQSRdd100.clsRQSRDDQuestion = oRDD.Questions.Item(sQuestionID)
                If (bIncludeGrades = False OrElse oQuestion.IncludeGrade) _
                AndAlso (bIncludeGrades OrElse oQuestion.IncludeTally) Then
                    ' iMaxAnswers fixes the width of the response-frequency block for every
                    ' version, so the columns line up across tables even when questions have
                    ' different answer counts.
                    iMaxAnswers = Math.Max(oQuestion.Answers.Count, iMaxAnswers)
                End If
            Next
            'Fixed Max 8 Columns for comments
            PrintTitle(My.Resources.ReportTitleCondensedTest, iCurrentRow, oSheet, 8 + iMaxAnswers)
            ' The title above spans 8 + iMaxAnswers columns, matching the table width. That is
            ' three leading columns, the answers, the non-distractor column, three
            ' correct-response columns and the point-biserial column; with 4 answers this gives 12
            ' columns.
            oSheet.Name = My.Resources.ReportTitleCondensedTest
            ' The summary is three rows of three label/value pairs. The first label is in column 2
            ' with its value in 3; the second label is merged across 5-6 with its value in 7; the
            ' third label is merged across 9-10 with its value in 11.
            iCurrentCol = 2
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.TotalPossiblePoints & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.TotalPossiblePoints, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            oSheet(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 1).Merge()
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Median & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.Median, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            oSheet(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 1).Merge()
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.MaxScore & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.HighScore, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            iCurrentCol = 2
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.TotalStudents & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.NumTests, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight, Excel30.WholeNumberFormat)
            iCurrentCol = iCurrentCol + 2
            oSheet(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 1).Merge()
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.MeanScore & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.Mean, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            oSheet(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 1).Merge()
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.MinScore & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.LowScore, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight)
            iCurrentRow = iCurrentRow + 1
            iCurrentCol = 2
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.StandardDev & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 1
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.StandardDeviation, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            oSheet(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 1).Merge()
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.TestReliability & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            ' The Test Reliability figure is filled from KR20.
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.KR20, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            oSheet(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 1).Merge()
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.RangeOfScores & ":", ExcelHAlign.HAlignRight)
            iCurrentCol = iCurrentCol + 2
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStat.Range, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight)
            'Loop Through versions
            For Each sVersionID As Object In oStats.First.Keys
                ' VersionID is set on the question collection before any question of this version
                ' is read below.
                oRDD.Questions.VersionID = sVersionID
                ' Reset for each version so that each version's table starts with its own
                ' answer-label row.
                sPreviousAnswerList = Chr(0)
                iCurrentCol = 1
                ' Skips one blank row after the previous block; the two-row header then occupies
                ' this row and the next.
                iCurrentRow = iCurrentRow + 2
                PrintVersion(oSheet, sVersionID, iCurrentRow)
                oSheet(iCurrentRow, iCurrentCol, iCurrentRow + 1, iCurrentCol).Merge()
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Numb, ExcelHAlign.HAlignGeneral)
                iCurrentCol = iCurrentCol + 1
                oSheet(iCurrentRow, iCurrentCol, iCurrentRow + 1, iCurrentCol).Merge()
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Question, ExcelHAlign.HAlignGeneral)
                iCurrentCol = iCurrentCol + 1
                oSheet(iCurrentRow, iCurrentCol, iCurrentRow + 1, iCurrentCol).Merge()
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.CorrectAnswer, ExcelHAlign.HAlignGeneral)
                oSheet(iCurrentRow, iCurrentCol).CellStyle.WrapText = True
                iCurrentCol = iCurrentCol + 1
                ' With no answers, the merge would run from this column to the one before it, so
                ' the Response Frequency heading is skipped; the column still advances by
                ' iMaxAnswers, which is zero.
                If iMaxAnswers > 0 Then
                    oSheet(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + iMaxAnswers - 1).Merge()
                    FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.ResponseFrequency, ExcelHAlign.HAlignGeneral)
                End If
                Dim iAnswersFirstCol As Integer = iCurrentCol
                iCurrentCol = iCurrentCol + iMaxAnswers
                oSheet(iCurrentRow, iCurrentCol, iCurrentRow + 1, iCurrentCol).Merge()
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Nondistractor, ExcelHAlign.HAlignGeneral)
                oSheet(iCurrentRow, iCurrentCol).CellStyle.WrapText = True
                ' Remembered so this column can be widened after autofitting at the end; because
                ' iMaxAnswers is fixed, it is the same column for every version.
                iLastCorrectLabel = iCurrentCol
                iCurrentCol = iCurrentCol + 1
                ' The correct-responses heading spans three columns on the top row, with its
                ' Total, upper and lower subheadings on the second row, formatted with
                ' iPartitionFactor.
                oSheet(iCurrentRow, iCurrentCol, iCurrentRow, iCurrentCol + 2).Merge()
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.CorrectGroupresponses, ExcelHAlign.HAlignGeneral)
                FillCellWithText(oSheet, iCurrentRow + 1, iCurrentCol, My.Resources.TotalPer, ExcelHAlign.HAlignGeneral)
                FillCellWithText(oSheet, iCurrentRow + 1, iCurrentCol + 1, String.Format(My.Resources.UpperPartition, iPartitionFactor), ExcelHAlign.HAlignGeneral)
                FillCellWithText(oSheet, iCurrentRow + 1, iCurrentCol + 2, String.Format(My.Resources.LowerPartition, iPartitionFactor), ExcelHAlign.HAlignGeneral)

                iCurrentCol = iCurrentCol + 3
                oSheet(iCurrentRow, iCurrentCol, iCurrentRow + 1, iCurrentCol).Merge()
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.PointBiserial, ExcelHAlign.HAlignGeneral)
                oSheet(iCurrentRow, iCurrentCol).CellStyle.WrapText = True
                ' Alignment, medium borders and the header colour are applied to both header rows,
                ' from column 1 to the point-biserial column.
                oSheet(iCurrentRow, 1, iCurrentRow + 1, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet(iCurrentRow, 1, iCurrentRow + 1, iCurrentCol).VerticalAlignment = ExcelVAlign.VAlignCenter
                oSheet(iCurrentRow, 1, iCurrentRow + 1, iCurrentCol).BorderAround(ExcelLineStyle.Medium)
                oSheet(iCurrentRow, 1, iCurrentRow + 1, iCurrentCol).BorderInside(ExcelLineStyle.Medium)

                oSheet(iCurrentRow, 1, iCurrentRow + 1, iCurrentCol).CellStyle.Color = Me.HeaderBackgroundColor

                ' iMaxCols equals 8 + iMaxAnswers, the last table column, and it bounds the
                ' coloured answer-label rows.
                iMaxCols = iCurrentCol
                'Loop through questions
                Dim iFirstQuestion As Integer = iCurrentRow + 2
                ' iFirstQuestion is the row after the two header rows, where the border drawn
                ' after this loop begins.
                Dim iQuestionNumber As Integer = 0
                For Each sQuestionID As Object In oRDD.Questions.Keys
                    Dim oQuestion As RQSRdd100.clsRQSRDDQuestion = oRDD.Questions.Item(sQuestionID)
                    ' Statistics are looked up by the same question ID within this version's entry
                    ' of oStats.First.
                    Dim oQuestionStats As RQS101U.clsRQSQuestionStats = oStats.First.Item(sVersionID).Questions.Item(sQuestionID)
                    ' Questions without IncludeGrade are skipped entirely and use no row and no
                    ' number.
                    If oQuestion.IncludeGrade Then
                        Dim sNonDistractor = String.Empty
                        ' The first step lands on the header's second row, so a version's first
                        ' answer-label row shares that row under the Response Frequency heading.
                        ' For example, with the header on rows 10-11, the labels go in row 11 and
                        ' question 1 in row 12.
                        iCurrentRow = iCurrentRow + 1
                        ' A new label row is written only when the tab-joined answer values differ
                        ' from the last printed list, so a run of questions with the same answers
                        ' shares one label row.
                        If sPreviousAnswerList <> oQuestion.Answers.ValuesAsString(vbTab) Then
                            ' Answer labels start at column 4, the same as iAnswersFirstCol,
                            ' because the loop increments before writing.
                            iCurrentCol = 3
                            For Each sAnswerID As Object In oQuestion.Answers.Keys
                                iCurrentCol = iCurrentCol + 1
                                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oQuestion.Answers.Item(sAnswerID).Value, ExcelHAlign.HAlignCenter)
                            Next
                            ' Label rows are coloured like the header across the full table width.
                            oSheet(iCurrentRow, 1, iCurrentRow, iMaxCols).CellStyle.Color = Me.HeaderBackgroundColor
                            sPreviousAnswerList = oQuestion.Answers.ValuesAsString(vbTab)
                            iCurrentRow = iCurrentRow + 1

                        End If
                        iCurrentCol = 1
                        ' The number counts graded questions in this version, so label rows do
                        ' not affect it.
                        iQuestionNumber = iQuestionNumber + 1
                        FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, iQuestionNumber, ExcelHAlign.HAlignLeft, , ExcelHAlign.HAlignRight, Excel30.WholeNumberFormat)
                        iCurrentCol = iCurrentCol + 1
                        FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oQuestion.Name, ExcelHAlign.HAlignGeneral)
                        iCurrentCol = iCurrentCol + 1
                        FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, GetCorrectAnswer(oQuestion), ExcelHAlign.HAlignCenter, , ExcelHAlign.HAlignRight)
                        ' Answer percentages are written in key order from iAnswersFirstCol; a
                        ' question with fewer than iMaxAnswers answers leaves the remaining cells
                        ' blank.
                        iCurrentCol = iAnswersFirstCol
                        'Column Layout Variable because i don't know how many options
                        For Each sAnswerID As Object In oQuestion.Answers.Keys
                            Dim oAnswer As RQSRdd100.clsRQSRDDAnswer = oQuestion.Answers.Item(sAnswerID)
                            Dim oAnswerStats As RQS101U.clsRQSAnswerItemStats = oQuestionStats.Answers.Item(sAnswerID)
                            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oAnswerStats.Percent, , , ExcelHAlign.HAlignRight)
                            ' Correct answers are bold and never count as non-distractors. A wrong
                            ' answer chosen by a larger percentage than the correct response is
                            ' shown in red. A wrong answer that nobody chose is appended to the
                            ' non-distractor text; for example, unchosen B and D give BD, with no
                            ' separator.
                            If IsAnswerCorrect(oQuestion, oAnswer.Value) Then
                                oSheet(iCurrentRow, iCurrentCol).CellStyle.Font.Bold = True
                            ElseIf oQuestionStats.QuestionPercentCorrect < oAnswerStats.Percent Then
                                oSheet(iCurrentRow, iCurrentCol).CellStyle.Font.Color = ExcelKnownColors.Red
                            ElseIf oAnswerStats.Total = 0 Then
                                sNonDistractor = sNonDistractor & oAnswer.Value
                            End If
                            iCurrentCol = iCurrentCol + 1
                        Next
                        'non-distractor
                        iCurrentCol = iAnswersFirstCol + iMaxAnswers
                        ' The non-distractor column is placed at iAnswersFirstCol + iMaxAnswers,
                        ' not where the answer loop stopped, so it stays aligned for short answer
                        ' lists.
                        FillCellWithText(oSheet, iCurrentRow, iCurrentCol, sNonDistractor, ExcelHAlign.HAlignRight)
                        'Correct Responese: Overall
                        iCurrentCol = iCurrentCol + 1
                        FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oQuestionStats.QuestionPercentCorrect, , , ExcelHAlign.HAlignRight)
                        iCurrentCol = iCurrentCol + 1
                        FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oQuestionStats.QuestionPercentCorrectUpper27, , , ExcelHAlign.HAlignRight)
                        iCurrentCol = iCurrentCol + 1
                        FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oQuestionStats.QuestionPercentCorrectLower27, , , ExcelHAlign.HAlignRight)
                        'Point Serial
                        iCurrentCol = iCurrentCol + 1
                        FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oQuestionStats.QuestionPointBiserial, , , ExcelHAlign.HAlignRight)
                        ' Striping depends on the absolute sheet row, so even-numbered question
                        ' rows get AnswerListColor; label rows in between can shift which
                        ' questions are shaded.
                        If (iCurrentRow) Mod 2 = 0 Then
                            oSheet(iCurrentRow, 1, iCurrentRow, iCurrentCol).CellStyle.Color = Me.AnswerListColor
                        End If
                    End If
                Next
                'Boarder Version Report
                oSheet(iFirstQuestion, 1, iCurrentRow, iCurrentCol).BorderAround(ExcelLineStyle.Medium)
                ' Borders run from iFirstQuestion to the last row written, through the column left
                ' by the last graded question, which is the point-biserial column.
                oSheet(iFirstQuestion, 1, iCurrentRow, iCurrentCol).BorderInside(ExcelLineStyle.Thin)
            Next
            ' Autofit runs once after all versions are written; the widening below then scales the
            ' fitted width, so a fitted width of 8 becomes 10.
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(iLastCorrectLabel, oSheet.GetColumnWidth(iLastCorrectLabel) * 1.25)
            Return True
        Catch ex As Exception
            ' Also receives the non-test exception thrown at the start, so that case is reported
            ' and returns False like any other failure.
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function
End Class
