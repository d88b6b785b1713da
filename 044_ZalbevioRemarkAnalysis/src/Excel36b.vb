' Builds two Excel worksheets for a graded test with Syncfusion XlsIO: a condensed per-question
' item analysis and a learning-objective summary with one row per group. Both stop through the
' Catch when IsTest() is false. Both read statistics from oStats and question or group definitions
' from oRDD, and they write through the shared FillCellWithText/FillCellWithValue helpers while a
' currentRow counter moves down the sheet. For each version key in oStats.First() they set
' oRDD.Questions.VersionID before reading questions, so question lookups follow that version. Any
' exception goes to HandleError and the function returns False instead of True.
Option Strict Off
Option Explicit On

Imports Syncfusion.XlsIO

Partial Public Class Excel36

    '-----------------------------
    'Method: ExportCondensedTest
    '-----------------------------
    Private Function ExportCondensedTest(ByRef oSheet As IWorksheet) As Boolean

        ' Holds the Nondistractor column, which is 4 + maxAnswers. It is set again for every
        ' version with the same value, and after the version loop it is widened by 25%.
        Dim autoWidthColumn As Integer = 0
        ' Declared outside the version loop, so question numbers keep counting across versions. If
        ' version A shows 3 graded questions, version B starts at 4.
        Dim iQuestionNumber As Integer = 0

        Try

            ' The throw sits inside the Try, so the message reaches the caller through HandleError
            ' and a False result rather than as an exception.
            If IsTest() = False Then Throw New Exception(String.Format(My.Resources.Resources.ExceptionCannotGenerateTestReport, My.Resources.Resources.ReportTitleCondensedTest))

            ' Whole-test totals come from the first entry of oStats, which ExportLearningObjective
            ' indexes by group.
            Dim oTestStats As RQSStats107.clsRQSTestStats = oStats.First().Test 'get entire test

            Dim currentRow As Integer = 1

            'calc the maximum number of answers that will be displayed in the report
            Dim maxAnswers As Integer = 0
            ' This is always True here because the guard above has already thrown otherwise. The
            ' filter below therefore reduces to IncludeGrade, and the IncludeTally branch never
            ' decides anything in this method.
            Dim bIsTest As Boolean = IsTest()
            For Each sQuestionID As String In oRDD.Questions.Keys
                Dim oQuestion As Zalbevio.Remark.Analysis.Definition.Interop.Question = oRDD.Questions(sQuestionID)
                'if in test mode, only include question if grade is used
                '(otherwise this is a survey, so include if tally is used instead)
                If (bIsTest = False OrElse oQuestion.IncludeGrade) Then
                    ' This check always passes while bIsTest is True. With graded questions having
                    ' 4, 5 and 2 answers, maxAnswers becomes 5 and the title spans 8 + 5 = 13
                    ' columns. The 8 are the Numb/Question/Correct columns, Nondistractor, the
                    ' three group columns and Point Biserial.
                    If bIsTest = True OrElse oQuestion.IncludeTally Then
                        maxAnswers = Math.Max(oQuestion.Answers.Count, maxAnswers)
                    End If
                End If
            Next

            'title of report
            PrintTitle(My.Resources.Resources.ReportTitleCondensedTest, currentRow, oSheet, 8 + maxAnswers, 1)

            ' The worksheet tab gets the same text as the report title.
            oSheet.Name = My.Resources.Resources.ReportTitleCondensedTest

            'put in general title info
            FillCellWithText(oSheet, currentRow, 2, My.Resources.Resources.TotalPossiblePoints & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            ' The summary block has three label/value pairs per row, at columns 2/3, merged 5-6/7
            ' and merged 9-10/11, and it fills three rows.
            FillCellWithValue(oSheet, currentRow, 3, (oTestStats).TotalPossiblePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            oSheet.Range(currentRow, 5, currentRow, 6).Merge()
            FillCellWithText(oSheet, currentRow, 5, My.Resources.Resources.Median & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, currentRow, 7, (oTestStats).Median, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            oSheet.Range(currentRow, 9, currentRow, 10).Merge()
            FillCellWithText(oSheet, currentRow, 9, My.Resources.Resources.MaxScore & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, currentRow, 11, oTestStats.HighScore, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            currentRow += 1
            FillCellWithText(oSheet, currentRow, 2, My.Resources.Resources.TotalStudents & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            ' Of the summary values, only the student count gets WholeNumberFormat; the other
            ' values pass Nothing as the format.
            FillCellWithValue(oSheet, currentRow, 3, (oTestStats).NumTests, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)

            oSheet.Range(currentRow, 5, currentRow, 6).Merge()
            FillCellWithText(oSheet, currentRow, 5, My.Resources.Resources.MeanScore & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, currentRow, 7, (oTestStats).Mean, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

            oSheet.Range(currentRow, 9, currentRow, 10).Merge()
            FillCellWithText(oSheet, currentRow, 9, My.Resources.Resources.MinScore & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, currentRow, 11, oTestStats.LowScore, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            currentRow += 1
            FillCellWithText(oSheet, currentRow, 2, My.Resources.Resources.StandardDev & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, currentRow, 3, (oTestStats).StandardDeviation, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

            oSheet.Range(currentRow, 5, currentRow, 6).Merge()
            FillCellWithText(oSheet, currentRow, 5, My.Resources.Resources.TestReliability & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, currentRow, 7, (oTestStats).KR20, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

            oSheet.Range(currentRow, 9, currentRow, 10).Merge()
            FillCellWithText(oSheet, currentRow, 9, My.Resources.Resources.RangeOfScores & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, currentRow, 11, (oTestStats).Range, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

            'by versionID
            For Each oStatsVers As Object In oStats.First().Keys
                ' This must come before the question loop below, because oRDD.Questions enumerates
                ' and returns questions for the VersionID set here.
                oRDD.Questions.VersionID = CType(oStatsVers, String)

                Dim currentColumn As Integer = 1

                ' Leaves one blank row between the summary, or the previous version's table, and
                ' this version's header.
                currentRow += 2
                PrintVersion(oSheet, oStatsVers, currentRow, 1) 'Print the Version Name

                'these columns have two rows associated with them
                oSheet.Range(currentRow, currentColumn, currentRow + 1, currentColumn).Merge()
                FillCellWithText(oSheet, currentRow, currentColumn, My.Resources.Resources.Numb, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                currentColumn += 1

                oSheet.Range(currentRow, currentColumn, currentRow + 1, currentColumn).Merge()
                FillCellWithText(oSheet, currentRow, currentColumn, My.Resources.Resources.Question, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                currentColumn += 1

                oSheet.Range(currentRow, currentColumn, currentRow + 1, currentColumn).Merge()
                FillCellWithText(oSheet, currentRow, currentColumn, My.Resources.Resources.CorrectAnswer, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, currentColumn).CellStyle.WrapText = True
                currentColumn += 1

                'choices or truefalse
                If maxAnswers > 0 Then
                    ' The merge is skipped when maxAnswers is 0, because the end column would then
                    ' fall left of the start column.
                    oSheet.Range(currentRow, currentColumn, currentRow, currentColumn + maxAnswers - 1).Merge()
                    FillCellWithText(oSheet, currentRow, currentColumn, My.Resources.Resources.ResponseFrequency, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                End If
                ' This is always column 4, since three fixed columns come before it. With
                ' maxAnswers 5, responses use columns 4-8, Nondistractor 9, the group columns
                ' 10-12 and Point Biserial 13.
                Dim answersFrom As Integer = currentColumn
                ' All later header columns shift right by the widest answer count, so every
                ' question row lines up with the same header.
                currentColumn += maxAnswers

                oSheet.Range(currentRow, currentColumn, currentRow + 1, currentColumn).Merge()
                FillCellWithText(oSheet, currentRow, currentColumn, My.Resources.Resources.Nondistractor, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, currentColumn).CellStyle.WrapText = True
                autoWidthColumn = currentColumn
                currentColumn += 1

                oSheet.Range(currentRow, currentColumn, currentRow, currentColumn + 2).Merge()
                FillCellWithText(oSheet, currentRow, currentColumn, My.Resources.Resources.CorrectGroupresponses, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, currentRow + 1, currentColumn, My.Resources.Resources.TotalPer, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                ' The partition factor fills the placeholder in both subheading labels.
                FillCellWithText(oSheet, currentRow + 1, currentColumn + 1, String.Format(My.Resources.Resources.UpperPartition, iPartitionFactor), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, currentRow + 1, currentColumn + 2, String.Format(My.Resources.Resources.LowerPartition, iPartitionFactor), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                currentColumn += 3
                oSheet.Range(currentRow, currentColumn, currentRow + 1, currentColumn).Merge()
                FillCellWithText(oSheet, currentRow, currentColumn, My.Resources.Resources.PointBiserial, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, currentColumn).CellStyle.WrapText = True

                ' Alignment, borders and colour are applied after every header cell is written, so
                ' they cover columns 1 through Point Biserial over both header rows.
                oSheet.Range(currentRow, 1, currentRow + 1, currentColumn).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet.Range(currentRow, 1, currentRow + 1, currentColumn).VerticalAlignment = ExcelVAlign.VAlignCenter
                oSheet.Range(currentRow, 1, currentRow + 1, currentColumn).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(currentRow, 1, currentRow + 1, currentColumn).BorderInside(ExcelLineStyle.Medium)
                oSheet.Range(currentRow, 1, currentRow + 1, currentColumn).CellStyle.Color = HeaderBackgroundColor

                ' The right edge is used to colour the answer-label rows, and answersTopRow marks
                ' where the data border starts.
                Dim answersRightColumn As Integer = currentColumn
                Dim answersTopRow As Integer = currentRow + 2

                ' Declared inside the version loop, so each version starts fresh. The null
                ' character makes the first graded question differ from it and get an answer-label
                ' row.
                Dim sLastCorrect As String = ControlChars.NullChar

                'put each question in separate row
                For Each sQuestionID As String In oRDD.Questions.Keys
                    Dim oQuestion As Zalbevio.Remark.Analysis.Definition.Interop.Question = oRDD.Questions(sQuestionID)
                    Dim oQuestionStats As RQSStats107.clsRQSQuestionStats
                    oQuestionStats = oStats.First()(CType(oStatsVers, String)).Questions(sQuestionID)

                    'only include question if grade is used
                    If oQuestion.IncludeGrade Then
                        Dim sNotClassAnswers As String = String.Empty 'what answer(s) are the nondistractors

                        currentRow += 1

                        'put in answer header if unique correct answer
                        If sLastCorrect <> oQuestion.Answers.ValuesAsString("" & ControlChars.Tab & "", False) Then
                            ' Starts at 3 and increments before each write, so the labels land in
                            ' columns 4 onward, matching answersFrom.
                            currentColumn = 3
                            For Each sAnswerID As String In oQuestion.Answers.Keys
                                currentColumn += 1
                                FillCellWithText(oSheet, currentRow, currentColumn, oQuestion.Answers(sAnswerID).Value, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop) 'for answer row
                            Next

                            ' The label row is coloured across the full table width so it reads as
                            ' a sub-header.
                            oSheet.Range(currentRow, 1, currentRow, answersRightColumn).CellStyle.Color = HeaderBackgroundColor

                            ' Remembered so later questions with the same answer set reuse this
                            ' label row.
                            sLastCorrect = oQuestion.Answers.ValuesAsString("" & ControlChars.Tab & "", False)
                            currentRow += 1
                        End If

                        currentColumn = 1
                        ' Numbers count only the graded questions shown, so skipped questions do
                        ' not use up a number.
                        iQuestionNumber += 1
                        FillCellWithValue(oSheet, currentRow, currentColumn, iQuestionNumber, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        currentColumn += 1
                        FillCellWithText(oSheet, currentRow, currentColumn, oQuestion.Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                        currentColumn += 1
                        FillCellWithValue(oSheet, currentRow, currentColumn, GetCorrectAnswer(oQuestion), ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        ' Response percentages start at the first answer column, under the labels
                        ' written above.
                        currentColumn = answersFrom

                        'put in distractor percentages
                        For Each sAnswerID As String In oQuestion.Answers.Keys
                            Dim oAnswer As Zalbevio.Remark.Analysis.Definition.Interop.Answer = oQuestion.Answers(sAnswerID)
                            Dim oAnswerItem As RQSStats107.clsRQSAnswerItemStats = oQuestionStats.Answers(sAnswerID)
                            FillCellWithValue(oSheet, currentRow, currentColumn, oAnswerItem.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                            ' Only one branch applies per answer. A correct answer is bold.
                            ' Otherwise an answer chosen more often than the question's percent
                            ' correct is red, for example correct 30% and B 45%. Otherwise an
                            ' answer nobody chose is added to the nondistractor text, so a correct
                            ' answer with no responses is never listed there.
                            If IsAnswerCorrect(oQuestion, oAnswer.Value) = True Then
                                oSheet.Range(currentRow, currentColumn).CellStyle.Font.Bold = True 'if correct answer, bold it
                            ElseIf oQuestionStats.QuestionPercentCorrect < oAnswerItem.Percent Then
                                oSheet.Range(currentRow, currentColumn).CellStyle.Font.Color = ExcelKnownColors.Red
                            ElseIf oAnswerItem.Total = 0 Then
                                ' Values are joined with no separator, so unchosen C and D give
                                ' "CD".
                                sNotClassAnswers = sNotClassAnswers & oAnswer.Value
                            End If
                            currentColumn += 1
                        Next

                        ' Jumps to the fixed Nondistractor column whatever this question's answer
                        ' count is. A 2-answer question with maxAnswers 5 leaves columns 6-8
                        ' blank.
                        currentColumn = answersFrom + maxAnswers
                        FillCellWithText(oSheet, currentRow, currentColumn, sNotClassAnswers, ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)

                        currentColumn += 1
                        ' The whole-group, upper-group and lower-group percent correct fill the
                        ' three columns under the merged group heading, followed by the point
                        ' biserial.
                        FillCellWithValue(oSheet, currentRow, currentColumn, oQuestionStats.QuestionPercentCorrect, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        currentColumn += 1
                        FillCellWithValue(oSheet, currentRow, currentColumn, oQuestionStats.QuestionPercentCorrectUpper27, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        currentColumn += 1
                        FillCellWithValue(oSheet, currentRow, currentColumn, oQuestionStats.QuestionPercentCorrectLower27, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        currentColumn += 1
                        FillCellWithValue(oSheet, currentRow, currentColumn, oQuestionStats.QuestionPointBiserial, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        ' Banding follows the sheet row's parity, not the question index. Inserted
                        ' label rows can therefore shift which questions are shaded.
                        If (currentRow Mod 2) = 0 Then
                            oSheet.Range(currentRow, 1, currentRow, currentColumn).CellStyle.Color = AnswerListColor
                        End If
                    End If
                Next
                ' Borders start below the header and end at the last row written for this version.
                ' The outer edge is medium and the interior grid thin.
                oSheet.Range(answersTopRow, 1, currentRow, currentColumn).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(answersTopRow, 1, currentRow, currentColumn).BorderInside(ExcelLineStyle.Thin)

            Next

            ' Autofit runs once after all versions so widths fit every table. The Nondistractor
            ' column is then widened by 1.25 times its fitted width, which is the same column in
            ' every version.
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(autoWidthColumn, oSheet.GetColumnWidth(autoWidthColumn) * 1.25)

            Return True

        Catch ex As Exception

            ' The error is reported with code 9000 and the assembly-qualified method name, and the
            ' caller then receives False.
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)

            Return False

        End Try

    End Function

    '----------------------------------
    'Method: ExportLearningObjective
    '----------------------------------
    Private Function ExportLearningObjective(ByRef oSheet As IWorksheet) As Boolean

        Try

            ' Same guard as the condensed report: the throw is caught below and reported through
            ' HandleError.
            If IsTest() = False Then Throw New Exception(String.Format(My.Resources.Resources.ExceptionCannotGenerateTestReport, My.Resources.Resources.ReportTitleClassLearningObj))

            Dim currentRow As Integer = 1

            'title of report
            PrintTitle(My.Resources.Resources.ReportTitleClassLearningObj, currentRow, oSheet, 13, 1)

            oSheet.Name = My.Resources.Resources.ReportTitleClassLearningObj

            'by versionID
            For Each oStatsVers As Object In oStats.First().Keys
                oRDD.Questions.VersionID = CType(oStatsVers, String)

                PrintVersion(oSheet, oStatsVers, currentRow, 1) 'Print the Version Name

                ' Marks the top of the two-row header. The borders and header styling after the
                ' group loop use it.
                Dim firstDataRow As Integer = currentRow

                ' Column layout: 1 is the group name, 2 the grade, 3-5 mean/possible, and 6-7 the
                ' percent. Objective mean/possible is in 8-10 and subjective in 11-13.
                oSheet.Range(currentRow, 2, currentRow, 7).Merge()
                FillCellWithText(oSheet, currentRow, 2, My.Resources.Resources.Overall & " " & My.Resources.Resources.IncludesBonusPoints, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, 8, currentRow, 10).Merge()
                FillCellWithText(oSheet, currentRow, 8, My.Resources.Resources.Objective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, 11, currentRow, 13).Merge()
                FillCellWithText(oSheet, currentRow, 11, My.Resources.Resources.Subjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                ' The second header row holds the subheadings under each merged group.
                currentRow += 1
                FillCellWithText(oSheet, currentRow, 1, My.Resources.Resources.LearnngObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, currentRow, 2, My.Resources.Resources.Grade, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, 3, currentRow, 5).Merge()
                FillCellWithText(oSheet, currentRow, 3, My.Resources.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, 6, currentRow, 7).Merge()
                FillCellWithText(oSheet, currentRow, 6, My.Resources.Resources.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, 8, currentRow, 10).Merge()
                FillCellWithText(oSheet, currentRow, 8, My.Resources.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet.Range(currentRow, 11, currentRow, 13).Merge()
                FillCellWithText(oSheet, currentRow, 11, My.Resources.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                'by group
                For Each sGroup As Object In oStats.Keys
                    ' Stats are indexed first by group and then by version, giving one row per
                    ' group for this version.
                    Dim oStatsRow As RQSStats107.clsRQSTestStats = oStats(CType(sGroup, String))(CType(oStatsVers, String)).Test
                    ' A benchmark bar counts only when the group's Benchmark is neither
                    ' RQSInvalidValue nor RQSClassAverage.
                    Dim groupBarExists As Boolean = (oRDD.Groups(sGroup).Benchmark <> RQSInvalidValue AndAlso oRDD.Groups(sGroup).Benchmark <> RQSClassAverage)

                    currentRow += 1
                    FillCellWithText(oSheet, currentRow, 1, (oRDD.Groups(sGroup)).Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop) 'group name
                    FillCellWithText(oSheet, currentRow, 2, (oStatsRow).Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, currentRow, 3, (oStatsRow).Mean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithText(oSheet, currentRow, 4, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, currentRow, 5, (oStatsRow).TotalPossiblePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    ' The percent is written twice: column 6 shows the number, and column 7
                    ' carries the data bar.
                    FillCellWithValue(oSheet, currentRow, 6, (oStatsRow).Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, currentRow, 7, (oStatsRow).Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    ' The bar is green when a benchmark exists and the percent is above it, and
                    ' red when a benchmark exists and the percent is at or below it. Otherwise it
                    ' uses TitleBackgroundColor. With a benchmark of 70, 72 gives green and 70
                    ' gives red.
                    PrintDataBar(oSheet, currentRow, 7).BarColor = If(groupBarExists = True AndAlso oStatsRow.Percent > oRDD.Groups(sGroup).Benchmark, BarGreenColor, If(groupBarExists = True, BarRedColor, TitleBackgroundColor))
                    ' If no objective points for group then display data invalid else show values
                    If (oStatsRow).PossibleObjectivePoints <= 0 Then
                        oSheet.Range(currentRow, 8, currentRow, 10).Merge()
                        FillCellWithText(oSheet, currentRow, 8, My.Resources.Resources.DataInvalidChar, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    Else
                        FillCellWithValue(oSheet, currentRow, 8, (oStatsRow).MeanObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        FillCellWithText(oSheet, currentRow, 9, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, currentRow, 10, (oStatsRow).PossibleObjectivePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    End If
                    ' If no subjective points for group then display data invalid else show values
                    If (oStatsRow).PossibleSubjectivePoints <= 0 Then
                        oSheet.Range(currentRow, 11, currentRow, 13).Merge()
                        FillCellWithText(oSheet, currentRow, 11, My.Resources.Resources.DataInvalidChar, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    Else
                        FillCellWithValue(oSheet, currentRow, 11, (oStatsRow).MeanSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        FillCellWithText(oSheet, currentRow, 12, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, currentRow, 13, (oStatsRow).PossibleSubjectivePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    End If
                    ' Each group row is boxed on its own, so rows stay separated without an inside
                    ' grid.
                    oSheet.Range(currentRow, 1, currentRow, 13).BorderAround(ExcelLineStyle.Thin)
                Next sGroup

                ' Thin boxes mark the overall and objective column groups. The thick outer box is
                ' drawn after them, so the table's perimeter ends thick.
                oSheet.Range(firstDataRow, 2, currentRow, 7).BorderAround(ExcelLineStyle.Thin)
                oSheet.Range(firstDataRow, 8, currentRow, 10).BorderAround(ExcelLineStyle.Thin)
                oSheet.Range(firstDataRow, 1, currentRow, 13).BorderAround(ExcelLineStyle.Thick)
                ' Only the two header rows get the header colour, centring and inside grid.
                oSheet.Range(firstDataRow, 1, firstDataRow + 1, 13).CellStyle.Color = HeaderBackgroundColor
                oSheet.Range(firstDataRow, 1, firstDataRow + 1, 13).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet.Range(firstDataRow, 1, firstDataRow + 1, 13).BorderInside(ExcelLineStyle.Thin)

                ' Leaves a two-row gap before the next version's table.
                currentRow += 2
            Next

            ' Only the name column is autofitted. Column 7 gets a fixed width for the data bar,
            ' and the "/" columns 4, 9 and 12 are narrowed to 1.
            oSheet.AutofitColumn(1)
            oSheet.SetColumnWidth(7, 20) 'make data bar within file
            oSheet.SetColumnWidth(4, 1)
            oSheet.SetColumnWidth(9, 1)
            oSheet.SetColumnWidth(12, 1)

            Return True

        Catch ex As Exception

            ' Same reporting as the condensed report: code 9000, the method name, then False.
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)

            Return False

        End Try

    End Function

End Class
