' Builds three report worksheets from the shared statistics in oStats and the report definition in
' oRDD: a per-version learning-objective summary, a side-by-side student achievement sheet
' compared against each objective's benchmark, and a per-version detailed item analysis. Every
' function writes cells through FillCellWithText, FillCellWithValue and PrintDataBar. Each returns
' True when done; any exception goes to HandleError and the function returns False. The two
' version-based sheets set oRDD.Questions.VersionID before printing a version, so question lookups
' match the version being drawn.
Imports Syncfusion.XlsIO

Partial Public Class Excel30
#Region "Variables"

#End Region

#Region "Properties"

#End Region

#Region "Subroutines"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Although named as a column, iCol holds the current row here. Columns are fixed: 1 is the
    ''' objective name, 2–7 are overall, 8–10 objective and 11–13 subjective. Each version gets two
    ''' header rows, then one row per objective.
    ''' </summary>
    Private Function ExportLearningObjective(ByRef oSheet As IWorksheet) As Boolean
        Try
            Dim iCol As Integer
            Dim sTitle As String
            Dim MergeStartRow As Integer

            ' Only test data can produce this sheet. The exception is caught below, so the caller
            ' receives False rather than an exception.
            If Not IsTest() Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleClassLearningObj))
            End If
            iCol = 1
            sTitle = My.Resources.ReportTitleClassLearningObj
            PrintTitle(sTitle, iCol, oSheet, 13)

            oSheet.Name = My.Resources.ReportTitleClassLearningObj

            ' The version keys of the first objective drive the lookups for every objective in the
            ' inner loop.
            For Each oVersionID In oStats.First.Keys
                oRDD.Questions.VersionID = CStr(oVersionID)
                PrintVersion(oSheet, oVersionID, iCol)

                ' Remembers the first header row so the block borders and header colouring below
                ' cover this version's rows only.
                MergeStartRow = iCol

                'Merge Overall
                oSheet(iCol, 2, iCol, 7).Merge()
                FillCellWithText(oSheet, iCol, 2, My.Resources.Overall & " " & My.Resources.IncludesBonusPoints, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                'Merge Objective
                oSheet(iCol, 8, iCol, 10).Merge()
                FillCellWithText(oSheet, iCol, 8, My.Resources.Objective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                'Merge Subjective
                oSheet(iCol, 11, iCol, 13).Merge()
                FillCellWithText(oSheet, iCol, 11, My.Resources.Subjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                iCol += 1

                ' Second header row: sub-headings under the merged groups of the first header row.
                FillCellWithText(oSheet, iCol, 1, My.Resources.LearnngObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iCol, 2, My.Resources.Grade, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet(iCol, 3, iCol, 5).Merge()
                FillCellWithText(oSheet, iCol, 3, My.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet(iCol, 6, iCol, 7).Merge()
                FillCellWithText(oSheet, iCol, 6, My.Resources.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet(iCol, 8, iCol, 10).Merge()
                FillCellWithText(oSheet, iCol, 8, My.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                oSheet(iCol, 11, iCol, 13).Merge()
                FillCellWithText(oSheet, iCol, 11, My.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                For Each sObjectiveKey As String In oStats.Keys
                    ' Statistics for this objective restricted to the current version.
                    Dim oTestCell As RQS101U.clsRQSTestStats = oStats(sObjectiveKey).Item(CStr(oVersionID)).Test
                    ' A benchmark equal to either sentinel means there is nothing to compare
                    ' against, and the bar then takes the neutral title colour.
                    Dim bHasBenchmark As Boolean = oRDD.Groups(sObjectiveKey).Benchmark <> RQSRdd100.clsRQSRDDGroup.EXCLUDE_GROUP_SCORE AndAlso _
                                                   oRDD.Groups(sObjectiveKey).Benchmark <> RQSRdd100.clsRQSRDDGroup.NO_GROUP_SCORE
                    iCol += 1

                    FillCellWithText(oSheet, iCol, 1, oRDD.Groups(sObjectiveKey).Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    FillCellWithText(oSheet, iCol, 2, oTestCell.Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    ' Columns 3–5 read as mean / possible, for example 7.5 / 10. Column 4 holds
                    ' only the slash.
                    FillCellWithValue(oSheet, iCol, 3, oTestCell.Mean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithText(oSheet, iCol, 4, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, iCol, 5, oTestCell.TotalPossiblePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    ' The percent is written twice. Column 6 keeps the plain number, and column 7
                    ' carries the data bar that is widened to 20 at the end.
                    FillCellWithValue(oSheet, iCol, 6, oTestCell.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, iCol, 7, oTestCell.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    With PrintDataBar(oSheet, iCol, 7)
                        ' Only a percent strictly above the benchmark turns green. With a
                        ' benchmark of 70, a percent of 70 gives a red bar.
                        .BarColor = If(bHasBenchmark, If(oTestCell.Percent > oRDD.Groups(sObjectiveKey).Benchmark, BarGreenColor, BarRedColor), TitleBackgroundColor)
                    End With


                    ' With zero or negative possible objective points there is no objective score
                    ' to show, so the three cells are merged into one placeholder character.
                    If oTestCell.PossibleObjectivePoints <= 0 Then
                        oSheet(iCol, 8, iCol, 10).Merge()
                        FillCellWithText(oSheet, iCol, 8, My.Resources.DataInvalidChar, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    Else
                        FillCellWithValue(oSheet, iCol, 8, oTestCell.MeanObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        FillCellWithText(oSheet, iCol, 9, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, iCol, 10, oTestCell.PossibleObjectivePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    End If

                    ' Same rule for the subjective part, applied to columns 11–13.
                    If oTestCell.PossibleSubjectivePoints <= 0 Then
                        oSheet(iCol, 11, iCol, 13).Merge()
                        FillCellWithText(oSheet, iCol, 11, My.Resources.DataInvalidChar, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    Else
                        FillCellWithValue(oSheet, iCol, 11, oTestCell.MeanSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        FillCellWithText(oSheet, iCol, 12, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, iCol, 13, oTestCell.PossibleSubjectivePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    End If

                    oSheet(iCol, 1, iCol, 13).BorderAround(ExcelLineStyle.Thin)
                Next

                ' Outline borders for the overall and objective column groups of this version. The
                ' thick border on the next line also encloses the subjective group.
                oSheet(MergeStartRow, 2, iCol, 7).BorderAround(ExcelLineStyle.Thin)
                oSheet(MergeStartRow, 8, iCol, 10).BorderAround(ExcelLineStyle.Thin)

                oSheet(MergeStartRow, 1, iCol, 13).BorderAround(ExcelLineStyle.Thick)
                ' MergeStartRow and the row after it are the two header rows written above.
                oSheet(MergeStartRow, 1, MergeStartRow + 1, 13).CellStyle.Color = HeaderBackgroundColor
                oSheet(MergeStartRow, 1, MergeStartRow + 1, 13).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet(MergeStartRow, 1, MergeStartRow + 1, 13).BorderInside(ExcelLineStyle.Thin)

                'Two Rows between versions
                iCol += 2
            Next

            ' Column 1 is fitted to the objective names. Width 1 narrows the slash-only columns 4,
            ' 9 and 12.
            oSheet.AutofitColumn(1)
            oSheet.SetColumnWidth(7, 20)
            oSheet.SetColumnWidth(4, 1) 'Hide ratio column
            oSheet.SetColumnWidth(9, 1)
            oSheet.SetColumnWidth(12, 1)

            Return True
        Catch ex As Exception
            ' The reflected assembly and method name identify where the error came from, together
            ' with the line number parsed from the stack text.
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Objectives are placed side by side, each block taking three columns (percent, bar, gap).
    ''' iCol starts at 0, and only the first block writes column 1, which holds the row labels and
    ''' respondent IDs. Each block restarts at iSaveRow, so the blocks share rows.
    ''' </summary>
    Private Function ExportStudentAchievement(ByRef oSheet As IWorksheet) As Boolean
        Try
            Dim iRow As Integer
            Dim iCol As Integer
            Dim iSaveRow As Integer
            Dim sTitle As String

            If Not IsTest() Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleStudentAchievement))
            End If
            iRow = 1
            sTitle = My.Resources.ReportTitleStudentAchievement
            PrintTitle(sTitle, iRow, oSheet, 1)

            oSheet.Name = My.Resources.ReportTitleStudentAchievement

            iSaveRow = iRow

            For Each sObjectiveKey As String In oStats.Keys
                ' These are overall statistics with no version selection, unlike the
                ' learning-objective sheet.
                Dim oTestCell As RQS101U.clsRQSTestStats = oStats(sObjectiveKey).Test
                Dim oRDDGroup As RQSRdd100.clsRQSRDDGroup = oRDD.Groups(sObjectiveKey)

                ' Objectives with no possible points are skipped without consuming columns, so the
                ' next block starts where this one would have started.
                If oTestCell.TotalPossiblePoints <= 0 Then Continue For

                ' EXCLUDE_GROUP_SCORE suppresses all benchmark output. NO_GROUP_SCORE still shows
                ' a benchmark, but uses the group's own mean percent as the target.
                Dim bHasNationalBenchmark As Boolean = oRDDGroup.Benchmark <> RQSRdd100.clsRQSRDDGroup.EXCLUDE_GROUP_SCORE
                Dim bHasBenchmark As Boolean = bHasNationalBenchmark AndAlso oRDDGroup.Benchmark <> RQSRdd100.clsRQSRDDGroup.NO_GROUP_SCORE
                ' Example: with NO_GROUP_SCORE and a group percent of 72, the target is 72. A
                ' respondent at 80 then shows a gap of 8 in green.
                Dim dTargetValue As Double = If(oRDDGroup.Benchmark = RQSRdd100.clsRQSRDDGroup.NO_GROUP_SCORE, oTestCell.Percent, oRDDGroup.Benchmark)

                iRow = iSaveRow
                FillCellWithText(oSheet, iRow, iCol + 2, oRDDGroup.Name, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                If bHasNationalBenchmark Then
                    FillCellWithText(oSheet, iRow, iCol + 3, My.Resources.Benchmark & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                    ' Percents are on a 0–100 scale, so the target is divided by 100 before the
                    ' percent number format is applied.
                    FillCellWithValue(oSheet, iRow, iCol + 4, dTargetValue / 100, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, PercentNumberFormat)
                End If

                iRow += 1

                If iCol = 0 Then
                    FillCellWithText(oSheet, iRow, iCol + 1, My.Resources.Students, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                End If

                oSheet(iRow, iCol + 2, iRow, iCol + 3).Merge()
                FillCellWithText(oSheet, iRow, iCol + 2, My.Resources.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iRow, iCol + 4, My.Resources.AchievementGap, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                ' Layout for the column headings  --------
                oSheet(iRow, iCol + 1, iRow, iCol + 4).BorderAround(ExcelLineStyle.Medium)
                oSheet(iRow, iCol + 1, iRow, iCol + 4).CellStyle.Color = HeaderBackgroundColor
                oSheet(iRow, iCol + 1, iRow, iCol + 4).HorizontalAlignment = ExcelHAlign.HAlignCenter

                ' Only the first block writes IDs. Later blocks line up with those IDs only if
                ' every objective lists the same respondents in the same order.
                For Each sRespondentKey As String In oStats(sObjectiveKey).Respondents.Keys
                    iRow += 1
                    Dim oRespondentCell As RQS101U.clsRQSRespondentStats = oStats(sObjectiveKey).Respondents(sRespondentKey)

                    If iCol = 0 Then
                        FillCellWithText(oSheet, iRow, 1, oRespondentCell.RespondentIDs.ValuesAsString(sIDDelimiter), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    End If
                    FillCellWithValue(oSheet, iRow, iCol + 2, oRespondentCell.PercentScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, iRow, iCol + 3, oRespondentCell.PercentScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    With PrintDataBar(oSheet, iRow, iCol + 3)
                        ' Respondent rows compare with >= and use the national flag. A score equal
                        ' to the target is therefore green.
                        .BarColor = If(bHasNationalBenchmark, If(oRespondentCell.PercentScore - dTargetValue >= 0, BarGreenColor, BarRedColor), TitleBackgroundColor)
                    End With
                    ' Without a benchmark the gap cell receives the EXCLUDE_GROUP_SCORE sentinel
                    ' value instead of a difference.
                    FillCellWithValue(oSheet, iRow, iCol + 4, If(bHasNationalBenchmark, oRespondentCell.PercentScore - dTargetValue, RQSRdd100.clsRQSRDDGroup.EXCLUDE_GROUP_SCORE), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    If bHasNationalBenchmark Then oSheet(iRow, iCol + 4).CellStyle.Font.Color = If(oRespondentCell.PercentScore - dTargetValue >= 0, ExcelKnownColors.Green, ExcelKnownColors.Red)
                    ' Shades every even-numbered row to band the respondent list.
                    If iRow Mod 2 = 0 Then oSheet(iRow, iCol + 1, iRow, iCol + 4).CellStyle.Color = AnswerListColor
                Next

                'Draw Mean Row ----------
                iRow += 1
                If iCol = 0 Then
                    FillCellWithText(oSheet, iRow, iCol + 1, My.Resources.Mean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    oSheet(iRow, iCol + 1).CellStyle.Font.Bold = True
                End If
                ' The mean row uses bHasBenchmark. Under NO_GROUP_SCORE the target equals this
                ' mean, so no gap or colour comparison is shown.
                FillCellWithValue(oSheet, iRow, iCol + 2, oTestCell.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                FillCellWithValue(oSheet, iRow, iCol + 3, oTestCell.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                With PrintDataBar(oSheet, iRow, iCol + 3)
                    .BarColor = If(bHasBenchmark, If(oTestCell.Percent >= dTargetValue, BarGreenColor, BarRedColor), TitleBackgroundColor)
                End With
                FillCellWithValue(oSheet, iRow, iCol + 4, If(bHasBenchmark, oTestCell.Percent - dTargetValue, RQSRdd100.clsRQSRDDGroup.EXCLUDE_GROUP_SCORE), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                If bHasBenchmark Then oSheet(iRow, iCol + 4).CellStyle.Font.Color = If(oTestCell.Percent >= dTargetValue, ExcelKnownColors.Green, ExcelKnownColors.Red)

                ' layout for the Mean row ----------
                If iCol = 0 Then oSheet(iRow, iCol + 1).BorderAround(ExcelLineStyle.Medium)
                ' Outlines the gap column from the heading row down to the mean row, then the mean
                ' row, then the whole block including the benchmark line.
                oSheet(iSaveRow + 1, iCol + 4, iRow, iCol + 4).BorderAround(ExcelLineStyle.Medium)
                oSheet(iRow, iCol + 2, iRow, iCol + 4).BorderAround(ExcelLineStyle.Medium)
                oSheet(iSaveRow, iCol + 2, iRow, iCol + 4).BorderAround(ExcelLineStyle.Thick)

                ' Widens the bar column to 30 and fits the gap column to its contents.
                oSheet.SetColumnWidth(iCol + 3, 30)
                oSheet.AutofitColumn(iCol + 4)

                ' Moves to the next block. The first block uses columns 2–4 and the next uses 5–7.
                iCol = iCol + 3
            Next

            sTitle = My.Resources.ReportTitleStudentAchievement
            ' The title is printed again at row 1 now that the final width (iCol + 1 columns) is
            ' known; the first call spanned only one column.
            PrintTitle(sTitle, 1, oSheet, iCol + 1)

            oSheet.AutofitColumn(1)
            ' Freezing at row 1, column 2 keeps column 1 (labels and IDs) visible while scrolling
            ' across the blocks.
            oSheet(1, 2).FreezePanes()
            Return True
        Catch ex As Exception
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other two sheets, this one works for both tests and non-tests. Tests include
    ''' questions flagged IncludeGrade, while other data includes those flagged IncludeTally.
    ''' </summary>
    Private Function ExportDetailedItemAnalysis(ByRef oSheet As IWorksheet) As Boolean
        Try
            Dim iCol As Integer
            Dim bIsTest As Boolean

            iCol = 1
            bIsTest = IsTest()

            oSheet.Name = My.Resources.ReportTitleDetailedItemAnalysis
            Dim sTitle = My.Resources.ReportTitleDetailedItemAnalysis
            PrintTitle(sTitle, iCol, oSheet, 6)

            For Each oVersion In oStats.First.Keys
                oRDD.Questions.VersionID = CStr(oVersion)
                PrintVersion(oSheet, oVersion, iCol)

                For Each sQuestionID As String In oRDD.Questions.Keys
                    If (bIsTest AndAlso oRDD.Questions(sQuestionID).IncludeGrade) OrElse (Not bIsTest AndAlso oRDD.Questions(sQuestionID).IncludeTally) Then
                        ' Passes the respondent count for this version, the question definition,
                        ' and that question's statistics for the version.
                        PrintDetailedItemAnalysis(iCol, oSheet, oStats.First.Respondents.NumByVersion(CStr(oVersion)), oRDD.Questions(sQuestionID), oStats.First.Item(CStr(oVersion)).Questions(sQuestionID))
                    End If
                Next
                ' Leaves one empty row before the next version.
                iCol += 1
            Next

            ' Fits every used column first, then fixes column 5 at 40 so the fitting does not
            ' override it.
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(5, 40)
            Return True
        Catch ex As Exception
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

#End Region
End Class
