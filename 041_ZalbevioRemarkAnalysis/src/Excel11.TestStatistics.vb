' Builds the test statistics worksheet of the Excel export. It has a label column, one summary
' column per objective, and extra-credit, objective and subjective score columns, filled mostly
' with worksheet formulas over named ranges on the Data sheet, so the spreadsheet computes the
' values. The answer key's first objective drives the three score columns and column 2, and each
' further objective up to _NumSubtests gets its own column from 6 rightward via
' PrintTestStatReportCol. Shading, border, number format and column widths are applied only after
' every row and column is written, because they span down to the final row. Any failure, including
' a non-test key, is passed to HandleError and turns into a False result.
Imports System.Data.OleDb
Imports Zalbevio.Remark.AnswerKey
Imports System.Drawing
Imports Syncfusion.XlsIO

Partial Public Class Excel11

#Region "Public Reports"

    ''' <summary>
    ''' Number of objectives laid out as report columns. It sets the right edge of the merged
    ''' section headers and how many extra objective columns are printed. It is only read here, so
    ''' it must hold its value before ExportTestStatistics runs.
    ''' </summary>
    Private _NumSubtests As Integer

    ''' <summary>
    ''' Writes the report onto oSheet and returns True on success, or False after the exception is
    ''' handled. The answer key must hold at least one objective, since First is read, and at least
    ''' _NumSubtests objectives, since indexes 1 to _NumSubtests - 1 are read for the later columns.
    ''' </summary>
    Private Function ExportTestStatistics(ByRef oSheet As IWorksheet, ByRef oConnection As OleDbConnection,
                                          ByRef oAnswerKey As Key) As Boolean
        Try
            ' The method's own Catch catches this throw, so a non-test run goes through
            ' HandleError and returns False instead of propagating.
            If Not IsTest Then Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.TestStatsReport))
            Dim iRow As Integer = 1
            Dim iHeaderRow As Integer = 1
            Dim iDataCol As Integer = 2
            Dim iEFCScoreCol As Integer = 3
            Dim iOMRScoreCol As Integer = 4
            Dim iOEScoreCol As Integer = 5
            Dim iTestScoreCol As Integer = 6
            ' The first objective takes column 2, so only _NumSubtests - 1 objectives go from
            ' column 6 onward. With 3 subtests the last column is 6 + 3 - 2 = 7, covering columns
            ' 6 and 7.
            Dim iLastTestCol As Integer = iTestScoreCol + _NumSubtests - 2
            Dim sObjective As String
            Dim sAKName As String
            ' Description is the suffix added to every Data sheet range name built below, and Name
            ' is passed with it to PrintTestStatReportCol.
            sObjective = oAnswerKey.Objectives.First.Description
            sAKName = oAnswerKey.Objectives.First.Name
            PrintTitle(My.Resources.TestStatsReport, iRow, oSheet, iLastTestCol, 10)
            oSheet.Name = My.Resources.TestStatsReport
            ' iReportTopRow is the top row of the report block. Column shading, the
            ' outer border and the number format all start from it.
            Dim iReportTopRow As Integer = iRow
            ' Fills column 2 for the first objective, starting at the block's top row. The same
            ' call is repeated near the end for the other objectives at their own columns.
            PrintTestStatReportCol(oSheet, oConnection, iReportTopRow, iDataCol, sObjective, sAKName)
            ' These captions sit on the block's top row, the same row PrintTestStatReportCol
            ' starts from.
            oSheet(iRow, iEFCScoreCol).Text = My.Resources.ExtraCredit
            oSheet(iRow, iOMRScoreCol).Text = My.Resources.Objective
            oSheet(iRow, iOEScoreCol).Text = My.Resources.Subjective

            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).CellStyle.Font.Bold = True
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
            iRow += 1
            ' iHeaderRow is 1 and is used as a column index throughout, so every row label lands
            ' in column 1 and each section header merges from column 1 to iLastTestCol.
            oSheet(iRow, iHeaderRow).Text = My.Resources.Score + My.Resources.Data
            oSheet(iRow, iHeaderRow).CellStyle.Font.Bold = True
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).Merge()
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).BorderAround(ExcelLineStyle.Medium)
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.NumGradedItems
            ' Each cell is a bare reference to a defined name on the Data sheet, made of a
            ' resource prefix plus the objective description, so that name must exist in the
            ' workbook for the cell to resolve.
            oSheet(iRow, iEFCScoreCol).Formula = "Data!" & My.Resources.NumGradedExtraCreditExcelName & sObjective
            oSheet(iRow, iOMRScoreCol).Formula = "Data!" & My.Resources.NumGradedObjectiveExcelName & sObjective
            oSheet(iRow, iOEScoreCol).Formula = "Data!" & My.Resources.NumGradedSubjectiveExcelName & sObjective
            iRow += 1
            Dim iTotalPointsRow As Integer = iRow
            oSheet(iRow, iHeaderRow).Text = My.Resources.TotalPossiblePoints
            oSheet(iRow, iEFCScoreCol).Formula = "Data!" & My.Resources.TotalPossiblePointsExtraCreditExcelName & sObjective
            oSheet(iRow, iOMRScoreCol).Formula = "Data!" & My.Resources.TotalPossiblePointsObjectiveExcelName & sObjective
            oSheet(iRow, iOEScoreCol).Formula = "Data!" & My.Resources.TotalPossiblePointsSubjectiveExcelName & sObjective
            iRow += 1
            Dim iMaxScoreRow As Integer = iRow
            oSheet(iRow, iHeaderRow).Text = My.Resources.MaxScore
            ' MAX, MIN and the later aggregates take the whole named range of per-student scores
            ' for each score type.
            oSheet(iRow, iEFCScoreCol).Formula = "MAX(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ")"
            oSheet(iRow, iOMRScoreCol).Formula = "MAX(Data!" & My.Resources.ObjectiveExcelName & sObjective & ")"
            oSheet(iRow, iOEScoreCol).Formula = "MAX(Data!" & My.Resources.SubjectiveExcelName & sObjective & ")"
            iRow += 1
            Dim iMinScoreRow As Integer = iRow
            oSheet(iRow, iHeaderRow).Text = My.Resources.MinScore
            oSheet(iRow, iEFCScoreCol).Formula = "MIN(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ")"
            oSheet(iRow, iOMRScoreCol).Formula = "MIN(Data!" & My.Resources.ObjectiveExcelName & sObjective & ")"
            oSheet(iRow, iOEScoreCol).Formula = "MIN(Data!" & My.Resources.SubjectiveExcelName & sObjective & ")"
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.Stats
            oSheet(iRow, iHeaderRow).CellStyle.Font.Bold = True
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).Merge()
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).BorderAround(ExcelLineStyle.Medium)
            iRow += 1
            Dim sScoreFormula As String
            oSheet(iRow, iHeaderRow).Text = My.Resources.MeanScore
            oSheet(iRow, iEFCScoreCol).Formula = "AVERAGE(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ")"
            oSheet(iRow, iOMRScoreCol).Formula = "AVERAGE(Data!" & My.Resources.ObjectiveExcelName & sObjective & ")"
            oSheet(iRow, iOEScoreCol).Formula = "AVERAGE(Data!" & My.Resources.SubjectiveExcelName & sObjective & ")"
            iRow += 1

            oSheet(iRow, iHeaderRow).Text = My.Resources.MeanPercentScore
            sScoreFormula = "AVERAGE(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ")/Data!" & My.Resources.TotalPossiblePointsExtraCreditExcelName & sObjective & "*100"
            ' The percent is the average divided by possible points, times 100; scores 2, 4, 6, 8
            ' out of 10 give 5/10*100 = 50. The IF(ISERROR(...)) wrapper shows "-" instead of an
            ' Excel error, for example when total possible points is zero or the range is empty.
            oSheet(iRow, iEFCScoreCol).Formula = "IF(ISERROR(" & sScoreFormula & "),""-""," & sScoreFormula & ")"
            sScoreFormula = "AVERAGE(Data!" & My.Resources.ObjectiveExcelName & sObjective & ")/Data!" & My.Resources.TotalPossiblePointsObjectiveExcelName & sObjective & "*100"
            oSheet(iRow, iOMRScoreCol).Formula = "IF(ISERROR(" & sScoreFormula & "),""-""," & sScoreFormula & ")"
            sScoreFormula = "AVERAGE(Data!" & My.Resources.SubjectiveExcelName & sObjective & ")/Data!" & My.Resources.TotalPossiblePointsSubjectiveExcelName & sObjective & "*100"
            oSheet(iRow, iOEScoreCol).Formula = "IF(ISERROR(" & sScoreFormula & "),""-""," & sScoreFormula & ")"
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.Benchmark
            ' Benchmark has no formula: the three score cells hold the DataInvalidChar resource
            ' text, right-aligned like the numeric rows.
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).Text = My.Resources.DataInvalidChar
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.RangeOfScores
            ' Range is recomputed as MAX minus MIN rather than taken from the max and min rows
            ' above; for 2, 4, 6, 8 it is 8 - 2 = 6.
            oSheet(iRow, iEFCScoreCol).Formula = "MAX(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ")-MIN(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ")"
            oSheet(iRow, iOMRScoreCol).Formula = "MAX(Data!" & My.Resources.ObjectiveExcelName & sObjective & ")-MIN(Data!" & My.Resources.ObjectiveExcelName & sObjective & ")"
            oSheet(iRow, iOEScoreCol).Formula = "MAX(Data!" & My.Resources.SubjectiveExcelName & sObjective & ")-MIN(Data!" & My.Resources.SubjectiveExcelName & sObjective & ")"
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.StandardDev
            ' STDEV.P and VAR.P are population statistics that divide by n. For 2, 4, 6, 8 the
            ' mean is 5, the squared deviations sum to 20, the variance is 20/4 = 5 and the
            ' deviation is about 2.236.
            oSheet(iRow, iEFCScoreCol).Formula = "STDEV.P(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ")"
            oSheet(iRow, iOMRScoreCol).Formula = "STDEV.P(Data!" & My.Resources.ObjectiveExcelName & sObjective & ")"
            oSheet(iRow, iOEScoreCol).Formula = "STDEV.P(Data!" & My.Resources.SubjectiveExcelName & sObjective & ")"
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.Variance
            oSheet(iRow, iEFCScoreCol).Formula = "VAR.P(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ")"
            oSheet(iRow, iOMRScoreCol).Formula = "VAR.P(Data!" & My.Resources.ObjectiveExcelName & sObjective & ")"
            oSheet(iRow, iOEScoreCol).Formula = "VAR.P(Data!" & My.Resources.SubjectiveExcelName & sObjective & ")"
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.Percentiles
            oSheet(iRow, iHeaderRow).CellStyle.Font.Bold = True
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).Merge()
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).BorderAround(ExcelLineStyle.Medium)
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.Percentile25
            ' PERCENTILE is inclusive and interpolates at rank (n-1)*p. For 2, 4, 6, 8 the 25th
            ' percentile sits at rank 0.75, giving 2 + 0.75*2 = 3.5; the median is 5 and the 75th
            ' percentile is 6.5.
            oSheet(iRow, iEFCScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ",0.25)"
            oSheet(iRow, iOMRScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.ObjectiveExcelName & sObjective & ",0.25)"
            oSheet(iRow, iOEScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.SubjectiveExcelName & sObjective & ",0.25)"
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.Median
            oSheet(iRow, iEFCScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ",0.5)"
            oSheet(iRow, iOMRScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.ObjectiveExcelName & sObjective & ",0.5)"
            oSheet(iRow, iOEScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.SubjectiveExcelName & sObjective & ",0.5)"
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.Percentile75
            oSheet(iRow, iEFCScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ",0.75)"
            oSheet(iRow, iOMRScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.ObjectiveExcelName & sObjective & ",0.75)"
            oSheet(iRow, iOEScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.SubjectiveExcelName & sObjective & ",0.75)"
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.IQR
            ' IQR repeats both PERCENTILE expressions instead of referencing the rows above; for
            ' 2, 4, 6, 8 it is 6.5 - 3.5 = 3.
            oSheet(iRow, iEFCScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ",0.75)-PERCENTILE(Data!" & My.Resources.ExtraCreditExcelName & sObjective & ",0.25)"
            oSheet(iRow, iOMRScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.ObjectiveExcelName & sObjective & ",0.75)-PERCENTILE(Data!" & My.Resources.ObjectiveExcelName & sObjective & ",0.25)"
            oSheet(iRow, iOEScoreCol).Formula = "PERCENTILE(Data!" & My.Resources.SubjectiveExcelName & sObjective & ",0.75)-PERCENTILE(Data!" & My.Resources.SubjectiveExcelName & sObjective & ",0.25)"
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.ConfidenceIntervals
            oSheet(iRow, iHeaderRow).CellStyle.Font.Bold = True
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).Merge()
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).BorderAround(ExcelLineStyle.Medium)
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.per95
            ' The confidence interval rows, like the reliability rows below, hold only the
            ' DataInvalidChar resource text across the three score columns.
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).Text = My.Resources.DataInvalidChar
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.per99
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).Text = My.Resources.DataInvalidChar
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.TestReliability
            oSheet(iRow, iHeaderRow).CellStyle.Font.Bold = True
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).Merge()
            oSheet(iRow, iHeaderRow, iRow, iLastTestCol).BorderAround(ExcelLineStyle.Medium)
            iRow += 1
            ' This is the last row written, and iRow is not advanced past the final reliability
            ' row, so the shading, border and number format below end exactly on it.
            oSheet(iRow, iHeaderRow).Text = My.Resources.KRF20
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).Text = My.Resources.DataInvalidChar
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.KRF21
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).Text = My.Resources.DataInvalidChar
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.CCA
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).Text = My.Resources.DataInvalidChar
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iRow += 1
            oSheet(iRow, iHeaderRow).Text = My.Resources.SEOM
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).Text = My.Resources.DataInvalidChar
            oSheet(iRow, iEFCScoreCol, iRow, iOEScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            'now make repeating lines for the objective columns
            For i As Integer = 2 To _NumSubtests
                ' Objective i - 1 goes to column 6 + i - 2, so objective index 1 lands in column
                ' 6. When _NumSubtests is 1 or less, the loop body never runs.
                PrintTestStatReportCol(oSheet, oConnection, iReportTopRow, iTestScoreCol + i - 2, oAnswerKey.Objectives(i - 1).Description, oAnswerKey.Objectives(i - 1).Name)
            Next i
            'score column color every other
            For i As Integer = 1 To iLastTestCol
                ' Even columns (2, 4, 6, ...) get the AnswerListColor fill from the report's top
                ' row down to the last written row. Odd columns, including the label column, keep
                ' their default fill.
                If i Mod 2 = 0 Then oSheet(iReportTopRow, i, iRow, i).CellStyle.Color = AnswerListColor
            Next
            ' Border and number format are applied after all columns exist, so they cover the full
            ' block from iReportTopRow to the final iRow across columns 1 to iLastTestCol.
            oSheet(iReportTopRow, iHeaderRow, iRow, iLastTestCol).BorderAround(ExcelLineStyle.Medium)
            oSheet(iReportTopRow, iHeaderRow, iRow, iLastTestCol).NumberFormat = My.Resources.DecimalFormat
            'we need to autofit columns starting with the second column and ending with last column
            oSheet.UsedRange.AutofitColumns()
            For i As Integer = 2 To oSheet.UsedRange.LastColumn
                ' After autofit, each column from 2 to the last used column is raised to a width
                ' of at least 15: a column autofitted to 9 becomes 15, while one at 20 stays 20.
                ' Column 1 keeps its autofit width.
                If oSheet.GetColumnWidth(i) < 15 Then oSheet.SetColumnWidth(i, 15)
            Next
            Return True
        Catch ex As Exception
            ' Passes oError, the file line number from a fresh stack frame, the exception message,
            ' the assembly-qualified method name and the code 9000 to HandleError, then reports
            ' failure to the caller with False.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try

    End Function

#End Region

End Class
