
' Builds up to three Excel worksheets from survey results: response frequencies with means, the
' same frequencies with totals and central statistics, and a fixed fifteen-column table of
' descriptive statistics. Each exporter reads the question definitions in oRDD and the
' per-question figures in oStats.First.First, which are matched by the same key. Only questions
' flagged IncludeTally get rows. Each exporter refuses test data by throwing inside its own Try,
' so that case and any other failure reach basError.HandleError and the method returns False;
' otherwise it returns True after the borders are drawn and the columns autofitted.
Imports Syncfusion.XlsIO

Imports System.Reflection

Partial Public Class Excel36

    'Error object 

#Region "Analysis Worksheets"

    ''' <summary>
    ''' ExportBasicItemAnalysis
    ''' Export item analysis (i.e. frequencies) with the question means.
    ''' </summary>

    Private Function ExportBasicItemAnalysis(ByRef oSheet As IWorksheet) As Boolean

        ' Every exit below, including the thrown test check, ends in either Return True or the
        ' Catch, so callers only ever see a Boolean result.
        Try

            ' Test reports are rejected by throwing, not by returning early, so the rejection is
            ' reported through the same error handler as any other failure.
            If IsTest() = True Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleCondensedTest))
            End If

            Dim LastGroupList As String = String.Empty

            Dim iRow As Integer = 1
            Dim iColumn As Integer = 1 'hold the question number/answer text

            Dim iMaxAnswers As Integer = 0

            ' Figure out how many answer columns we need (Some questions may have different number of answers)
            For Each sQuestion As String In oRDD.Questions.Keys
                ' The widest answer list across all defined questions sets the table width,
                ' including questions later skipped because IncludeTally is off.
                iMaxAnswers = Math.Max(iMaxAnswers, oRDD.Questions(sQuestion).Answers.Count)
            Next

            ' With no answers on any question there are no frequency columns, so no sheet content
            ' is written and False is returned.
            If iMaxAnswers = 0 Then

                Return False

            End If

            iMaxAnswers -= 1
            ' Column 1 holds the question name, column 2 the mean, and columns 3 onward hold one
            ' frequency each; for example, 5 answers give 3 + 4 = 7 columns.
            Dim Columns = 3 + iMaxAnswers

            PrintTitle(My.Resources.ReportTitleBasicItemAnalysis, iRow, oSheet, Columns, 1)

            oSheet.Name = My.Resources.ReportTitleBasicItemAnalysis
            ' BeginTable marks the first header row and anchors both the border range and the
            ' parity used for row shading.
            Dim BeginTable As Integer = iRow

            ' Question and Mean span both header rows, while the Response Frequency caption covers
            ' only the top row, leaving the second row for answer labels.
            oSheet(iRow, 1, iRow + 1, 1).Merge()
            FillCellWithText(oSheet, iRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

            oSheet(iRow, 2, iRow + 1, 2).Merge()
            FillCellWithText(oSheet, iRow, 2, My.Resources.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

            oSheet(iRow, 3, iRow, Columns).Merge()
            FillCellWithText(oSheet, iRow, 3, My.Resources.ResponseFrequency, ExcelHAlign.HAlignCenter)

            'Set the color for the header row 
            oSheet(iRow, 1, iRow + 1, Columns).CellStyle.Color = HeaderBackgroundColor

            iColumn = 3

            ' Rows follow the key order of the first statistics set, and each key is also used to
            ' look up its definition in oRDD.Questions, so the two must share keys.
            For Each AverageGroupKey In oStats.First.First.Questions.Keys

                Dim Question As Zalbevio.Remark.Analysis.Definition.Interop.Question = oRDD.Questions(AverageGroupKey)

                If Question.IncludeTally = True Then

                    Dim Stats = oStats.First.First.Questions(CStr(AverageGroupKey))

                    ' On the first pass this lands on the second header row, so the first answer
                    ' labels fill the row left open under Response Frequency.
                    iRow += 1

                    ' An answer-label row is written only when a question's answer list differs
                    ' from the previous tallied question's, so consecutive questions sharing a
                    ' scale share one label row.
                    If LastGroupList <> Question.Answers.ValuesAsString() Then

                        iColumn = 2

                        For Each AnswerKey In Question.Answers.Keys

                            iColumn += 1

                            ' Labels start at column 3, matching where the frequency values are
                            ' written below.
                            FillCellWithText(oSheet, iRow, iColumn, Question.Answers(AnswerKey).Value, ExcelHAlign.HAlignCenter)

                        Next

                        'Set the color for the answer header row 
                        oSheet(iRow, 1, iRow, Columns).CellStyle.Color = HeaderBackgroundColor

                        ' The label row consumes a row, so the question's data goes on the next
                        ' one.
                        iRow += 1
                        LastGroupList = Question.Answers.ValuesAsString()

                    End If

                    FillCellWithText(oSheet, iRow, 1, Question.Name)


                    ' The mean is written directly without a number format argument.
                    FillCellWithValue(oSheet, iRow, 2, Stats.QuestionMean, , , ExcelHAlign.HAlignRight)

                    iColumn = 3

                    For Each AverageKey In Stats.Answers.Keys

                        ' Percentages are written in the key order of Stats.Answers, starting at
                        ' column 3; dividing by 100 stores a fraction, for example 45 becomes
                        ' 0.45, which a percentage format displays as 45%.
                        FillCellWithValue(oSheet, iRow, iColumn, Stats.Answers(CStr(AverageKey)).Percent / 100.0, , , ExcelHAlign.HAlignRight, PercentNumberFormat)
                        iColumn += 1

                    Next

                    'Set the color for the alternating row to highlight
                    If (iRow - BeginTable) Mod 2 = 1 Then

                        ' Shading depends on the row's offset from BeginTable, not on how many
                        ' data rows came before, so an inserted label row flips the pattern; with
                        ' BeginTable 3, row 5 is unshaded and row 6 is shaded.
                        oSheet(iRow, 1, iRow, Columns).CellStyle.Color = AnswerListColor

                    End If

                End If

            Next

            'Set the borders 
            oSheet(BeginTable, 1, iRow, Columns).BorderAround(ExcelLineStyle.Medium)
            ' If no question is tallied, iRow never moves past the first header row and the
            ' borders cover only that row.
            oSheet(BeginTable, 1, iRow, Columns).BorderInside(ExcelLineStyle.Thin)

            'Set the column width 
            oSheet.UsedRange.AutofitColumns()

            Return True

        Catch ex As Exception

            ' The handler receives the line number parsed from the exception text, the full
            ' exception text, the assembly and method name, and the code 9000; the method then
            ' reports failure.
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".", MethodInfo.GetCurrentMethod.Name), 9000)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Writes the same frequency table as ExportBasicItemAnalysis but without a leading mean
    ''' column, adding per-question Total, Mean, Median and standard deviation columns to the right
    ''' of the frequencies.
    ''' </summary>
    Private Function ExportBasicItemAnalysisWithStatistics(ByRef oSheet As IWorksheet) As Boolean

        Try

            If IsTest() = True Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleCondensedTest))
            End If

            Dim LastGroupList As String = String.Empty

            Dim iRow As Integer = 1
            Dim iColumn As Integer = 1 'hold the question number/answer text

            Dim iMaxAnswers As Integer = 0

            ' Figure out how many answer columns we need (Some questions may have different number of answers)
            For Each sQuestion As String In oRDD.Questions.Keys
                iMaxAnswers = Math.Max(iMaxAnswers, oRDD.Questions(sQuestion).Answers.Count)
            Next

            If iMaxAnswers = 0 Then

                Return False

            End If

            ' These positions are computed before the decrement below, so with 5 answers the
            ' frequencies use columns 2 to 6, Total is 7, Mean 8, Median 9 and StdD 10.
            Dim Total As Integer = iMaxAnswers + 2
            Dim Mean As Integer = iMaxAnswers + 3
            Dim Median As Integer = iMaxAnswers + 4
            Dim StdD As Integer = iMaxAnswers + 5

            iMaxAnswers -= 1
            ' After the decrement, Columns equals 6 + 4 = 10 for 5 answers, which is the StdD
            ' column, so the shading and borders end at the last statistic.
            Dim Columns = 6 + iMaxAnswers

            PrintTitle(My.Resources.ReportTitleBasicItemAnalysisStatistics, iRow, oSheet, Columns, 1)

            oSheet.Name = My.Resources.ReportTitleBasicItemAnalysisStatistics
            Dim BeginTable As Integer = iRow

            oSheet(iRow, 1, iRow + 1, 1).Merge()
            FillCellWithText(oSheet, iRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

            ' The Response Frequency caption spans columns 2 to iMaxAnswers + 2, which after the
            ' decrement is the last frequency column, for example columns 2 to 6 with 5 answers.
            oSheet(iRow, 2, iRow, iMaxAnswers + 2).Merge()
            FillCellWithText(oSheet, iRow, 2, My.Resources.ResponseFrequency, ExcelHAlign.HAlignCenter)

            ' Each statistic heading spans both header rows, unlike the frequency caption, whose
            ' second row receives the answer labels.
            oSheet(iRow, Total, iRow + 1, Total).Merge()
            FillCellWithText(oSheet, iRow, Total, My.Resources.Total, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

            oSheet(iRow, Mean, iRow + 1, Mean).Merge()
            FillCellWithText(oSheet, iRow, Mean, My.Resources.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

            oSheet(iRow, Median, iRow + 1, Median).Merge()
            FillCellWithText(oSheet, iRow, Median, My.Resources.Median, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

            oSheet(iRow, StdD, iRow + 1, StdD).Merge()
            FillCellWithText(oSheet, iRow, StdD, My.Resources.StandardDev, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

            'Set the color for the header row 
            oSheet(iRow, 1, iRow + 1, Columns).CellStyle.Color = HeaderBackgroundColor

            iColumn = 3

            For Each AverageGroupKey In oStats.First.First.Questions.Keys

                Dim Question As Zalbevio.Remark.Analysis.Definition.Interop.Question = oRDD.Questions(AverageGroupKey)

                If Question.IncludeTally = True Then

                    Dim Stats = oStats.First.First.Questions(CStr(AverageGroupKey))

                    iRow += 1

                    ' The label row logic matches the basic sheet, but labels start one column
                    ' further left because there is no mean column here.
                    If LastGroupList <> Question.Answers.ValuesAsString() Then

                        ' Starting at 1 and incrementing before each write places the first label
                        ' in column 2.
                        iColumn = 1

                        For Each AnswerKey In Question.Answers.Keys

                            iColumn += 1

                            FillCellWithText(oSheet, iRow, iColumn, Question.Answers(AnswerKey).Value, ExcelHAlign.HAlignCenter)

                        Next

                        'Set the color for the answer header row 
                        oSheet(iRow, 1, iRow, Columns).CellStyle.Color = HeaderBackgroundColor

                        iRow += 1
                        LastGroupList = Question.Answers.ValuesAsString()

                    End If

                    FillCellWithText(oSheet, iRow, 1, Question.Name)

                    iColumn = 2

                    For Each AverageKey In Stats.Answers.Keys

                        ' Frequencies start at column 2, so a question with fewer answers than the
                        ' widest leaves the rightmost frequency cells empty before the Total
                        ' column.
                        FillCellWithValue(oSheet, iRow, iColumn, Stats.Answers(CStr(AverageKey)).Percent / 100.0, , , ExcelHAlign.HAlignRight, PercentNumberFormat)
                        iColumn += 1

                    Next

                    ' Total shows NumValid in a whole-number format, while mean, median and
                    ' standard deviation are written without a format argument.
                    FillCellWithValue(oSheet, iRow, Total, Stats.NumValid, , , ExcelHAlign.HAlignRight, WholeNumberFormat)

                    FillCellWithValue(oSheet, iRow, Mean, Stats.QuestionMean, , , ExcelHAlign.HAlignRight)

                    FillCellWithValue(oSheet, iRow, Median, Stats.QuestionMedian, , , ExcelHAlign.HAlignRight)

                    FillCellWithValue(oSheet, iRow, StdD, Stats.QuestionStandardDeviation, , , ExcelHAlign.HAlignRight)

                    'Set the color for the alternating row to highlight
                    If (iRow - BeginTable) Mod 2 = 1 Then

                        ' Same offset-based alternate shading as the basic sheet, spanning every
                        ' column up to StdD.
                        oSheet(iRow, 1, iRow, Columns).CellStyle.Color = AnswerListColor

                    End If

                End If

            Next

            'Set the borders 
            oSheet(BeginTable, 1, iRow, Columns).BorderAround(ExcelLineStyle.Medium)
            ' The border range starts at BeginTable, so it covers the header rows, every label row
            ' and every data row.
            oSheet(BeginTable, 1, iRow, Columns).BorderInside(ExcelLineStyle.Thin)

            'Set the column width 
            oSheet.UsedRange.AutofitColumns()

            Return True

        Catch ex As Exception

            ' Reports the failure through the shared handler with code 9000, then returns False.
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".", MethodInfo.GetCurrentMethod.Name), 9000)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' ExportItemStatistics
    ''' Export full item analysis statistics
    ''' </summary>

    Private Function ExportItemStatistics(ByRef oSheet As IWorksheet) As Boolean

        Try

            If IsTest() = True Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleCondensedTest))
            End If

            Dim iRow As Integer = 1
            Dim iColumn As Integer = 1

            ' Print out the Title (on the first row):
            PrintTitle(My.Resources.ReportTitleItemStatistics, iRow, oSheet, 15, 1)
            ' Unlike the other two exporters, this sheet always has 15 columns regardless of how
            ' many answers the questions have.
            oSheet.Name = My.Resources.ReportTitleItemStatistics

            Dim BeginTable As Integer = iRow

            ' The group captions span columns 1 to 3, 4 to 7, 8 to 11 and 12 to 15, matching the
            ' column headings written on the next row.
            oSheet(iRow, 1, iRow, 3).Merge()
            FillCellWithText(oSheet, iRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter)
            oSheet(iRow, 1).CellStyle.Font.Bold = True
            oSheet(iRow, 1).CellStyle.Font.Size = 12

            oSheet(iRow, 4, iRow, 7).Merge()
            FillCellWithText(oSheet, iRow, 4, My.Resources.SummaryStats, ExcelHAlign.HAlignCenter)
            oSheet(iRow, 4).CellStyle.Font.Bold = True
            oSheet(iRow, 4).CellStyle.Font.Size = 12

            oSheet(iRow, 8, iRow, 11).Merge()
            FillCellWithText(oSheet, iRow, 8, My.Resources.DescriptiveStats, ExcelHAlign.HAlignCenter)
            oSheet(iRow, 8).CellStyle.Font.Bold = True
            oSheet(iRow, 8).CellStyle.Font.Size = 12

            oSheet(iRow, 12, iRow, 15).Merge()
            FillCellWithText(oSheet, iRow, 12, My.Resources.Percentiles, ExcelHAlign.HAlignCenter)
            oSheet(iRow, 12).CellStyle.Font.Bold = True
            oSheet(iRow, 12).CellStyle.Font.Size = 12

            'Draw a box around the group header row
            oSheet(iRow, 1, iRow, 15).BorderAround(ExcelLineStyle.Medium)

            ' Column headings go on the row below the group captions, so the table header is
            ' always two rows tall.
            iRow = iRow + 1

            'Print out the column header
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Item, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.SampleSize, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Excluded, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Mean, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Variance, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.StdD, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.StdErr, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Skewness, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Kurtosis, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.TValue, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.MAD, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Percentile25, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Median, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.Percentile75, ExcelHAlign.HAlignCenter): iColumn = iColumn + 1
            ' The last heading lands in column 15 without incrementing, so iColumn is 15 when the
            ' header colour range is applied.
            FillCellWithText(oSheet, iRow, iColumn, My.Resources.IQR, ExcelHAlign.HAlignCenter)

            'Set the color for the header row 
            oSheet(BeginTable, 1, iRow, iColumn).CellStyle.Color = HeaderBackgroundColor

            'Draw a box around the column header row
            oSheet(iRow, 1, iRow, 15).BorderAround(ExcelLineStyle.Medium)

            ' Rows follow the first statistics set's key order, and each key must also exist in
            ' oRDD.Questions for the IncludeTally check.
            For Each cStatKey In oStats.First.First.Questions.Keys

                If oRDD.Questions(cStatKey).IncludeTally = True Then

                    Dim cStats As RQSStats107.clsRQSQuestionStats

                    cStats = oStats.First.First.Questions(CStr(cStatKey))
                    iRow = iRow + 1

                    ' Print out question body:
                    FillCellWithText(oSheet, iRow, 1, oRDD.Questions(cStatKey).Name)

                    ' Column 2 shows NumValid, the sample size.
                    FillCellWithValue(oSheet, iRow, 2, cStats.NumValid, , , ExcelHAlign.HAlignRight, WholeNumberFormat)
                    ' The Excluded count adds blank, multiple and missing totals to NumNA; for
                    ' example 2 blanks, 1 multiple, 0 missing and 3 N/A give 6.
                    FillCellWithValue(oSheet, iRow, 3, (cStats.Blank.Total + cStats.Multiple.Total + cStats.Missing.Total + cStats.NumNA), , , ExcelHAlign.HAlignRight, WholeNumberFormat)

                    FillCellWithValue(oSheet, iRow, 4, cStats.QuestionMean, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 5, cStats.QuestionVariance, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 6, cStats.QuestionStandardDeviation, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 7, cStats.QuestionStandardError, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 8, cStats.QuestionSkewness, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 9, cStats.QuestionKurtosis, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 10, cStats.QuestionTValue, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 11, cStats.QuestionMeanAbsDev, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 12, cStats.Question25Percentile, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 13, cStats.QuestionMedian, , , ExcelHAlign.HAlignRight)
                    FillCellWithValue(oSheet, iRow, 14, cStats.Question75Percentile, , , ExcelHAlign.HAlignRight)
                    ' Column 15 holds the interquartile range; columns 12 to 15 follow the
                    ' Percentiles group from the first header row.
                    FillCellWithValue(oSheet, iRow, 15, cStats.QuestionInterQuartileRange, , , ExcelHAlign.HAlignRight)

                    'Set the integers column to whole numbers
                    oSheet(iRow, 2, iRow, 3).NumberFormat = "#0"

                End If

            Next

            'Set the borders
            oSheet(BeginTable, 1, iRow, 3).BorderAround(ExcelLineStyle.Medium)
            ' Each caption group gets its own medium border from the group header row down to the
            ' last data row, visually separating the four column groups.
            oSheet(BeginTable, 4, iRow, 7).BorderAround(ExcelLineStyle.Medium)
            oSheet(BeginTable, 8, iRow, 11).BorderAround(ExcelLineStyle.Medium)
            oSheet(BeginTable, 12, iRow, 15).BorderAround(ExcelLineStyle.Medium)

            'Set the column width 
            oSheet.UsedRange.AutofitColumns()

            ' The sheet is complete only after borders and autofit; an exception at any point
            ' before this is reported through the Catch instead.
            Return True

        Catch ex As Exception

            ' Errors are reported with the same code 9000 as the other exporters, so the method
            ' name in the third argument is what tells the three apart.
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".", MethodInfo.GetCurrentMethod.Name), 9000)
            Return False

        End Try

    End Function

#End Region

End Class
