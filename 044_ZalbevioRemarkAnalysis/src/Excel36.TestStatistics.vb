' Fills one worksheet with statistics for a test. It writes a title row and column headings for
' extra-credit, objective and subjective scores, then labelled rows grouped under merged section
' headers. Overall figures come from the first entry of oStats and the first group of oRDD.
' PrintTestStatReportCol writes a column for that first group and one column for each further
' group, all starting at the same top row so they line up with the labels. After every row is
' written, alternate columns are shaded, an outer border is drawn, columns are auto-fitted and
' panes are frozen; any exception becomes a False result through HandleError.
Imports Syncfusion.XlsIO

Partial Public Class Excel36


    '----------------------------------------------------------------------------------------------------------
    Private Function ExportTestStatistics(ByRef oSheet As IWorksheet) As Boolean
        ' Returns True once the sheet is fully built. The precondition throw sits inside this Try,
        ' so a non-test run does not raise an exception to the caller. It is reported through
        ' HandleError and the function returns False, so callers must check the result.
        Try
            'PreCondition
            If Not IsTest() Then _
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleTestStats))

            'Initialize
            Dim nCurRow As Integer = 1
            ' Column layout: column 1 holds row labels, column 2 the first group's column, columns
            ' 3 to 5 the three score categories, and columns 6 onward one column for each
            ' remaining group.
            Dim nTitleCol As Integer = 1
            Dim nScoreCol As Integer = 2
            Dim nExtraCreditCol As Integer = 3
            Dim nObjectiveCol As Integer = 4
            Dim nSubjectiveCol As Integer = 5
            Dim nFirstGrpCol As Integer = 6
            ' The last column grows by one for each group after the first. With three groups,
            ' nLastCol = 6 + 3 - 2 = 7, so groups two and three land in columns 6 and 7. With one
            ' group it is 5, the subjective column. Merged headers, banding and the outer border
            ' all stop at this column, so it has to stay equal to the last column the group loop
            ' writes.
            Dim nLastCol As Integer = nFirstGrpCol + oRDD.Groups.Count - 2

            '
            'Create the worksheet with title and column headers.
            '
            PrintTitle(My.Resources.ReportTitleTestStats, nCurRow, oSheet, nLastCol, 1)
            ' The sheet takes the same resource string as its title.
            oSheet.Name = My.Resources.ReportTitleTestStats
            ' The three category headings go on whatever row nCurRow holds after PrintTitle, and
            ' the bold range on the next line covers only columns 3 to 5.
            FillCellWithText(oSheet, nCurRow, nExtraCreditCol, My.Resources.ExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, nCurRow, nObjectiveCol, My.Resources.Objective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, nCurRow, nSubjectiveCol, My.Resources.Subjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            oSheet(nCurRow, nExtraCreditCol, nCurRow, nSubjectiveCol).CellStyle.Font.Bold = True

            '
            'Copy the test stats into the worksheet.
            '

            '
            ' Overall test stats.
            '
            Dim oTestStats As RQSStats107.clsRQSTestStats
            Dim nFirstStatRow As Integer
            ' Overall statistics are read from the first entry of oStats; later groups are looked
            ' up by key in the loop further down.
            oTestStats = oStats.First.Test

            ' nFirstStatRow holds the first row of the statistics block. The subgroup
            ' columns, the banding and the outer border all start from this row, so it must be
            ' captured before nCurRow advances.
            nFirstStatRow = nCurRow
            ' Writes the first group's column starting at row nFirstStatRow. The subgroup loop uses
            ' the same start row, so all group columns line up with the row labels.
            PrintTestStatReportCol(oSheet, oRDD.Groups.First, oTestStats, nCurRow, nScoreCol)
            ' Moves past the row where the group columns start, so the first section header sits
            ' below it.
            nCurRow += 1

            ' Score header
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.Score & " " & My.Resources.Data, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            oSheet(nCurRow, nTitleCol).CellStyle.Font.Bold = True
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).Merge()
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).BorderAround(ExcelLineStyle.Medium)
            nCurRow += 1

            'Number of graded questions.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.NumGradedItems, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' The graded-item counts are the only values given WholeNumberFormat; every other row
            ' passes Nothing as the format.
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.NumGradedItemsExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.NumGradedItemsObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.NumGradedItemsSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
            nCurRow += 1

            'Total possible points.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.TotalPossiblePoints, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.PossibleExtraCreditPoints, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.PossibleObjectivePoints, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.PossibleSubjectivePoints, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Max score.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.MaxScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' The maximum and minimum rows take each category's high and low score straight from
            ' oTestStats. The range row below is also read from oTestStats rather than computed
            ' from these two.
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.HighScoreExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.HighScoreObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.HighScoreSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Min score.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.MinScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.LowScoreExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.LowScoreObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.LowScoreSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            ' Stats header
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.Stats, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            oSheet(nCurRow, nTitleCol).CellStyle.Font.Bold = True
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).Merge()
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).BorderAround(ExcelLineStyle.Medium)
            nCurRow += 1

            ' Mean Score
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.MeanScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.MeanExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.MeanObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.MeanSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Mean percent score.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.MeanPercentScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' The percent is computed here rather than read from oTestStats: the mean divided by
            ' the possible points, times 100. A category with zero or negative possible points
            ' gets RQSInvalidValue instead of a division by zero. For example, a mean objective
            ' score of 15 out of 20 possible points gives 15 / 20 * 100 = 75.
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, If(oTestStats.PossibleExtraCreditPoints > 0, _
                    oTestStats.MeanExtraCredit / oTestStats.PossibleExtraCreditPoints * 100, RQSInvalidValue), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            ' The guard is applied to each category separately, so a category with no possible
            ' points shows RQSInvalidValue without affecting the other two cells.
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, If(oTestStats.PossibleObjectivePoints > 0, _
                    oTestStats.MeanObjective / oTestStats.PossibleObjectivePoints * 100, RQSInvalidValue), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, If(oTestStats.PossibleSubjectivePoints > 0, _
                    oTestStats.MeanSubjective / oTestStats.PossibleSubjectivePoints * 100, RQSInvalidValue), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Benchmark.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.Benchmark, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' Benchmark writes RQSInvalidValue in all three columns. This is the same value used
            ' above when a percent cannot be computed; nothing from oTestStats feeds this row.
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Range of scores.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.RangeOfScores, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.RangeExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.RangeObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.RangeSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Standard deviation.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.StandardDev, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.StandardDeviationExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.StandardDeviationObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.StandardDeviationSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Variance.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.Variance, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.VarianceExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.VarianceObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.VarianceSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            ' Percentiles
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.Percentiles, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            oSheet(nCurRow, nTitleCol).CellStyle.Font.Bold = True
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).Merge()
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).BorderAround(ExcelLineStyle.Medium)
            nCurRow += 1

            ' 25th Percentile
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.Percentile25, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' In the percentiles section only the median row reads oTestStats. The 25th and 75th
            ' percentile rows and the IQR row write RQSInvalidValue in every category column.
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Median.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.Median, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' Median values come from oTestStats for each category, like the mean and spread rows
            ' above.
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, oTestStats.MedianExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, oTestStats.MedianObjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, oTestStats.MedianSubjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Percentile 75.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.Percentile75, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'IQR.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.IQR, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            ' Confidence intervals
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.ConfidenceIntervals, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            oSheet(nCurRow, nTitleCol).CellStyle.Font.Bold = True
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).Merge()
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).BorderAround(ExcelLineStyle.Medium)
            nCurRow += 1

            ' The four confidence-interval rows are labelled by the resources per1, per5, per95
            ' and per99. Each writes RQSInvalidValue in all three category columns.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.per1, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.per5, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.per95, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.per99, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            ' Test reliability
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.TestReliability, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            oSheet(nCurRow, nTitleCol).CellStyle.Font.Bold = True
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).Merge()
            oSheet(nCurRow, nTitleCol, nCurRow, nLastCol).BorderAround(ExcelLineStyle.Medium)
            nCurRow += 1

            'KRF-20.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.KRF20, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' Every reliability row, from this one down to the standard error of measurement,
            ' writes RQSInvalidValue in all three category columns.
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'KRF-21.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.KRF21, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Cronbach's Alpha.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.CCA, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            nCurRow += 1

            'Standard error of measurement.
            FillCellWithText(oSheet, nCurRow, nTitleCol, My.Resources.SEOM, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' This last row does not advance nCurRow, so nCurRow still points at the last written
            ' row. The banding and the outer border below use it as their bottom edge, so a row
            ' added after this one must first increment nCurRow.
            FillCellWithValue(oSheet, nCurRow, nExtraCreditCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nObjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            FillCellWithValue(oSheet, nCurRow, nSubjectiveCol, RQSInvalidValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

            '
            ' Sub-group stats.
            '
            Dim nGroup As Integer
            ' Groups is indexed from zero, so group number nGroup comes from Groups(nGroup - 1),
            ' while its statistics come from oStats keyed by the group number as text, for example
            ' "2". The target column is nFirstGrpCol + nGroup - 2: group 2 goes to column 6 and
            ' group 3 to column 7, ending at nLastCol. With a single group the loop body never
            ' runs.
            For nGroup = 2 To oRDD.Groups.Count  'the first group was printed in the score column
                PrintTestStatReportCol(oSheet, oRDD.Groups(nGroup - 1), oStats(CStr(nGroup)).Test, nFirstStatRow, nFirstGrpCol + nGroup - 2)
            Next

            ' Banding stats for easier reading.
            For nCol = 1 To nLastCol
                ' Even-numbered columns are shaded with AnswerListColor over the rows from
                ' nFirstStatRow to nCurRow. With nLastCol at 7 that is columns 2, 4 and 6, and odd
                ' columns keep their default fill.
                If nCol Mod 2 = 0 Then
                    oSheet(nFirstStatRow, nCol, nCurRow, nCol).CellStyle.Color = AnswerListColor
                End If
            Next

            ' Draw square around the main corner
            oSheet(nFirstStatRow, nTitleCol, nCurRow, nLastCol).BorderAround(ExcelLineStyle.Medium)

            '
            'Shrink fit columns and freeze the panes.
            '
            oSheet.UsedRange.AutofitColumns()
            ' Autofit runs only after all cells are written, so the widths account for every label
            ' and value. The freeze point is fixed at row 8, column 2 rather than derived from
            ' nCurRow or nFirstStatRow. Rows above row 8 and column 1 stay in view while
            ' scrolling, and moving the header rows changes which rows stay frozen.
            oSheet(8, 2).FreezePanes()

            Return True
        Catch ex As Exception
            ' The error is reported with a line number parsed from the exception text, the
            ' assembly-qualified method name and the code 9000. The sheet may already be partly
            ' filled when this runs.
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, _
                        Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & _
                        Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            ' False tells the caller the worksheet was not completed, whether the precondition
            ' failed or a later call threw.
            Return False
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------

End Class
