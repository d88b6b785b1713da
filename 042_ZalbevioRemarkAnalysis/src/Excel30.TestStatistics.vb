' Fills one worksheet with test statistics for every group in oRDD.Groups, reading the matching
' per-group results from oStats. It writes a title and a header row, then a fixed block of
' labelled rows that holds the first group's Extra Credit, Objective and Subjective figures. It
' then calls PrintTestStatReportCol once per group, for the first group in column 2 and for each
' later group in its own column from 6 onward. It ends by shading alternate columns, drawing an
' outer border, autofitting and freezing panes. Any failure, including a report that is not a
' test, is passed to basError.HandleError and turns the Boolean result into False.
Imports VB = Microsoft.VisualBasic

Imports Syncfusion.XlsIO

Partial Public Class Excel30

    ''' <summary>
    ''' Placeholder written into any cell whose statistic is not calculated here, and into a percent
    ''' cell whose possible-points total is not above zero, so those cells show -999 rather than
    ''' being left empty.
    ''' </summary>
    Friend Const RQSInvalidValue As Integer = -999

    '
    ' **********************************************************************************
    '   PRIVATE DATA
    ' **********************************************************************************
    '
    '   Private objects used throughout the class.
    '


    '*** RDD objects

#Region "Report Generation: Specific Function"

    ''' <summary>
    ''' Returns True only when every step runs without an exception. The sheet is named, formatted
    ''' and filled in place, and the class-level oRDD, oStats and oError must already be set up.
    ''' When an exception is raised partway through, rows already written stay on the sheet.
    ''' </summary>
    Private Function ExportTestStatistics(ByRef oSheet As IWorksheet) As Boolean

        Try

            ' This throw does not leave the method: the Catch below logs it and the caller only
            ' sees False.
            If Not IsTest() Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleTestStats))
            End If

            'fixed columns
            Dim iFirstUsedColumn As Integer = 1
            ' Column layout: column 1 holds the row labels, 2 the first group's column, 3 to 5 the
            ' three score categories of the first group, and 6 onward one column per remaining
            ' group.
            Dim iStatTitleColumn As Integer = 1
            Dim iTestStatColumn As Integer = 2
            Dim iExtraCreditColumn As Integer = 3
            Dim iObjectiveColumn As Integer = 4
            Dim iSubjectiveColumn As Integer = 5
            Dim iFirstScoreColumn As Integer = 6
            ' For 3 groups this is 6 + 3 - 2 = 7, so the groups after the first fill columns 6 and
            ' 7. With a single group it is 5, so section merges and the outer border stop at the
            ' Subjective column.
            Dim iLastScoreColumn As Integer = iFirstScoreColumn + oRDD.Groups.Count - 2
            Dim iRow As Integer
            Dim iColumn As Integer

            ' The last score column is passed along with the first column, so the title call gets
            ' the full width the table will reach.
            PrintTitle(My.Resources.ReportTitleTestStats, iFirstUsedColumn, oSheet, iLastScoreColumn)

            oSheet.Name = My.Resources.ReportTitleTestStats

            ' iFirstUsedColumn (1) also serves as the header row index, so the three category
            ' captions go into row 1, columns 3 to 5.
            FillCellWithText(oSheet, iFirstUsedColumn, iExtraCreditColumn, My.Resources.ExtraCredit)
            FillCellWithText(oSheet, iFirstUsedColumn, iObjectiveColumn, My.Resources.Objective)
            FillCellWithText(oSheet, iFirstUsedColumn, iSubjectiveColumn, My.Resources.Subjective)

            oSheet(iFirstUsedColumn, iExtraCreditColumn, iFirstUsedColumn, iSubjectiveColumn).CellStyle.Font.Bold = True


            ' Only the first group's statistics fill columns 3 to 5 of every labelled row below.
            ' Later groups appear only through their own PrintTestStatReportCol column.
            Dim oStat As RQS101U.clsRQSTestStats = oStats.First.Test 'first test
            'this column will be printed together with the first test answers
            PrintTestStatReportCol(oSheet, oRDD.Groups.First, oStat, iFirstUsedColumn, iTestStatColumn)
            ' Data rows start directly under the header, at row 2.
            iRow = iFirstUsedColumn + 1

            'print stats
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.Score & " " & My.Resources.Data)
            oSheet(iRow, iStatTitleColumn).CellStyle.Font.Bold = True
            ' Every section heading uses the same three steps: bold label, merge across to the
            ' last score column, then a medium border. The merged cell keeps the text written into
            ' its first column.
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).Merge()
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).BorderAround(ExcelLineStyle.Medium)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.NumGradedItems)
            ' Item counts alone get WholeNumberFormat, while the point and score rows keep the
            ' default format of FillCellWithValue.
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.NumGradedItemsExtraCredit, , , ExcelHAlign.HAlignRight, WholeNumberFormat)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.NumGradedItemsObjective, , , ExcelHAlign.HAlignRight, WholeNumberFormat)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.NumGradedItemsSubjective, , , ExcelHAlign.HAlignRight, WholeNumberFormat)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.TotalPossiblePoints)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.PossibleExtraCreditPoints, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.PossibleObjectivePoints, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.PossibleSubjectivePoints, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.MaxScore)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.HighScoreExtraCredit, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.HighScoreObjective, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.HighScoreSubjective, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.MinScore)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.LowScoreExtraCredit, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.LowScoreObjective, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.LowScoreSubjective, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.Stats)
            oSheet(iRow, iStatTitleColumn).CellStyle.Font.Bold = True
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).Merge()
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).BorderAround(ExcelLineStyle.Medium)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.MeanScore)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.MeanExtraCredit, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.MeanObjective, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.MeanSubjective, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.MeanPercentScore)
            ' Percent is mean divided by possible points times 100. For example, a mean of 42 out
            ' of 60 possible gives 70. A total of zero or less writes RQSInvalidValue instead, so
            ' no division by zero happens.
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, If(oStat.PossibleExtraCreditPoints > 0, oStat.MeanExtraCredit / oStat.PossibleExtraCreditPoints * 100, RQSInvalidValue), , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, If(oStat.PossibleObjectivePoints > 0, oStat.MeanObjective / oStat.PossibleObjectivePoints * 100, RQSInvalidValue), , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, If(oStat.PossibleSubjectivePoints > 0, oStat.MeanSubjective / oStat.PossibleSubjectivePoints * 100, RQSInvalidValue), , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.Benchmark)
            ' Benchmark has no calculation here, so all three categories show the placeholder.
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.RangeOfScores)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.RangeExtraCredit, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.RangeObjective, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.RangeSubjective, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.StandardDev)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.StandardDeviationExtraCredit, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.StandardDeviationObjective, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.StandardDeviationSubjective, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.Variance)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.VarianceExtraCredit, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.VarianceObjective, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.VarianceSubjective, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.Percentiles)
            oSheet(iRow, iStatTitleColumn).CellStyle.Font.Bold = True
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).Merge()
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).BorderAround(ExcelLineStyle.Medium)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.Percentile25)
            ' Only the median comes from oStat in this section. The 25th and 75th percentiles and
            ' the IQR are written as placeholders.
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.Median)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, oStat.MedianExtraCredit, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, oStat.MedianObjective, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, oStat.MedianSubjective, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.Percentile75)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.IQR)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.ConfidenceIntervals)
            oSheet(iRow, iStatTitleColumn).CellStyle.Font.Bold = True
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).Merge()
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).BorderAround(ExcelLineStyle.Medium)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.per1)
            ' Every confidence interval row below writes the placeholder in all three categories.
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.per5)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.per95)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.per99)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.TestReliability)
            oSheet(iRow, iStatTitleColumn).CellStyle.Font.Bold = True
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).Merge()
            oSheet.Range(iRow, iStatTitleColumn, iRow, iLastScoreColumn).BorderAround(ExcelLineStyle.Medium)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.KRF20)
            ' The reliability rows, through to the last one, are all written as placeholders too.
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.KRF21)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.CCA)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            iRow = iRow + 1
            FillCellWithText(oSheet, iRow, iStatTitleColumn, My.Resources.SEOM)
            FillCellWithValue(oSheet, iRow, iExtraCreditColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iObjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)
            FillCellWithValue(oSheet, iRow, iSubjectiveColumn, RQSInvalidValue, , , ExcelHAlign.HAlignRight)

            'other groups stats
            Dim i As Integer
            ' Group 1 was already written to column 2, so the loop starts at 2. Group i lands in
            ' column 6 + i - 2: group 2 goes to 6 and the last group to iLastScoreColumn. With one
            ' group the loop body never runs. oStats(i) is paired with oRDD.Groups(i), so both
            ' collections must list the groups in the same order.
            For i = 2 To oRDD.Groups.Count
                PrintTestStatReportCol(oSheet, oRDD.Groups(i), oStats(i).Test, iFirstUsedColumn, iFirstScoreColumn + i - 2)
            Next

            'add background color to some alternating columns to help the reader
            For iColumn = 1 To iLastScoreColumn
                ' Even columns are shaded, from row 1 down to the last written row. For example,
                ' with iLastScoreColumn 7, columns 2, 4 and 6 are shaded.
                If iColumn Mod 2 = 0 Then
                    oSheet(iFirstUsedColumn, iColumn, iRow, iColumn).CellStyle.Color = AnswerListColor
                End If
            Next

            ' iRow is not advanced after the last data row, so it still points at that row, and
            ' the border ends exactly there.
            oSheet.Range(iFirstUsedColumn, iStatTitleColumn, iRow, iLastScoreColumn).BorderAround(ExcelLineStyle.Medium)

            'smooth the columns
            oSheet.UsedRange.AutofitColumns()

            ' The cell at row 8, column 2 is the first Mean row next to the labels, so rows 1 to 7
            ' (header and score data) and the label column stay visible while scrolling. Adding or
            ' removing rows above the Mean row needs this fixed position changed to match.
            oSheet(8, 2).FreezePanes()

            ' Only reached after every write has succeeded.
            ExportTestStatistics = True

        Catch ex As Exception

            ' The line number is parsed from the exception text, and the method is identified as
            ' assembly name plus method name, with code 9000. The error is not rethrown, so
            ' callers learn of failure only through the False below.
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            ExportTestStatistics = False

        End Try

    End Function

#End Region

End Class
