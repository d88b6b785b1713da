' Builds three Syncfusion XlsIO report sheets from scored response data: a side-by-side
' per-subtest student achievement table, a stacked detailed item analysis with one bar chart per
' question, and a two-column grid of item analysis graphs. The achievement sheet reads its numbers
' through OleDb queries against the teststats, respondentstats and subtests tables for the current
' DataSet, with EscapeSqlText guarding the quoted data-set literal. The item sheets walk a list of
' QuestionData and skip subjective questions. The detailed sheet hands each remaining question to
' a printer that advances a shared row index by reference. Each of the four report methods catches
' its own exceptions, reports them through HandleError with code 9000, and returns False instead
' of rethrowing.
Option Explicit On

Imports System.Data.OleDb
Imports Syncfusion.XlsIO
Imports Zalbevio.Remark.AnswerKey

Partial Public Class Excel102

    ''' <summary>
    ''' Doubles every double-quote character so the value can sit inside a double-quoted text
    ''' literal in the query strings below; for example a"b becomes a""b. A Nothing value is
    ''' returned as Nothing.
    ''' </summary>
    Private Shared Function EscapeSqlText(ByVal sValue As String) As String
        If sValue Is Nothing Then
            Return sValue
        End If
        Return sValue.Replace("""", """""")
    End Function

    ''' <summary>
    ''' Writes one three-column block per subtest, all starting on the same row, so subtests sit
    ''' side by side and share student ID column 1, which is filled by the first written block.
    ''' oBenchmarks is indexed by subtest number minus one: Item1 says whether the benchmark is
    ''' shown, and Item2 holds its percent value.
    ''' </summary>
    Private Function ExportStudentAchievement(ByRef oSheet As IWorksheet, ByRef oConnection As OleDbConnection, ByRef oBenchmarks As List(Of Tuple(Of Boolean, Double))) As Boolean
        Try

            ' Only test data can produce this report. The thrown exception lands in the Catch
            ' below, so the caller just gets False after HandleError has reported it.
            If IsTest = False Then
                Throw New System.Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ReportTitleStudentAchievement))
            End If

            ' Row 1 is handed to PrintTitle, and every subtest block then restarts at the row
            ' index held after that call.
            Dim iCurrentRowIndex As Integer = 1

            PrintTitle(My.Resources.ReportTitleStudentAchievement, iCurrentRowIndex, oSheet, 1)

            oSheet.Name = My.Resources.ReportTitleStudentAchievement

            Dim iFirstRowIndex As Integer = iCurrentRowIndex
            Dim iFirstColumnLetterIndex As Integer = 0

            ' iFirstColumnLetterIndex is the column offset of the current block, which fills
            ' columns offset+2 to offset+4. The offset grows by 3 only for subtests that are
            ' written, so subtest 1 uses columns 2 to 4 and the next written one uses 5 to 7.
            For i As Integer = 1 To _NumSubtests
                iCurrentRowIndex = iFirstRowIndex
                Dim TotalPoints As Double = GetObjectFromQuery(oConnection, "select [total possible points] from teststats where [data set] = """ & EscapeSqlText(DataSet) & """  and subtest= " & i)
                ' A subtest with zero total possible points is skipped without advancing the
                ' column offset, so the following subtest takes its place on the sheet.
                If TotalPoints = 0 Then
                    Continue For
                End If

                Dim dBenchmark As Double
                Dim bHasBenchmark As Boolean


                ' Subtests beyond the end of the supplied list fall back to the subtest's mean
                ' percent as a hidden benchmark, so the gaps then measure each student against the
                ' group mean.
                If i <= oBenchmarks.Count Then
                    dBenchmark = oBenchmarks(i - 1).Item2
                    bHasBenchmark = oBenchmarks(i - 1).Item1
                Else
                    dBenchmark = getSanitaryData(oConnection, "select mean/[total possible points]*100 from teststats where [data set] = """ & EscapeSqlText(DataSet) & """  and  subtest = " & i)
                    bHasBenchmark = False
                End If

                Dim oRespondentData As New DataTable

                ' Rows come ordered by [recordid]. Later blocks write scores onto the rows
                ' labelled by the first block's IDs, so every subtest is expected to return the
                ' same respondents in the same order.
                Dim odapter As New OleDbDataAdapter("select [respondent id], [percent score] from respondentstats where [data set] = """ & EscapeSqlText(DataSet) & """  and  [subtest] =  " & i & " order by [recordid]", oConnection)
                odapter.Fill(oRespondentData)

                Dim iTestStartRowIndex As Integer
                iTestStartRowIndex = iCurrentRowIndex
                ' The subtest name row sits above the column headers and is where the thick block
                ' border starts.
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 2).Text = GetObjectFromQuery(oConnection, "select [subtest name] from subtests where subtest = " & i)

                If bHasBenchmark Then
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 3).Text = My.Resources.Benchmark
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 3).HorizontalAlignment = ExcelHAlign.HAlignRight
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).Number = dBenchmark
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).NumberFormat = My.Resources.NumberFormatDecimal
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).HorizontalAlignment = ExcelHAlign.HAlignLeft
                End If

                iCurrentRowIndex += 1

                ' An offset of 0 means this is the first written block, the only one that fills
                ' the shared label column 1.
                If iFirstColumnLetterIndex = 0 Then
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 1).Text = My.Resources.Students
                End If

                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 2, iCurrentRowIndex, iFirstColumnLetterIndex + 3).Merge()
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 2).Text = My.Resources.Percent
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).Text = My.Resources.AchievementGap
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 1, iCurrentRowIndex, iFirstColumnLetterIndex + 4).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 1, iCurrentRowIndex, iFirstColumnLetterIndex + 4).CellStyle.Color = HeaderBackgroundColor
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 1, iCurrentRowIndex, iFirstColumnLetterIndex + 4).HorizontalAlignment = ExcelHAlign.HAlignCenter

                For Each oRow As DataRow In oRespondentData.Rows

                    iCurrentRowIndex += 1
                    ' A gap of exactly zero counts as meeting the benchmark. For example, 72.5
                    ' against 65 gives 7.5 in green, and 60 against 65 gives -5 in red.
                    Dim bIsScoreAboveMeanPercent As Boolean = CDbl(oRow.Item(1)) - dBenchmark >= 0

                    If iFirstColumnLetterIndex = 0 Then
                        oSheet.Range(iCurrentRowIndex, 1).Text = oRow.Item(0)
                    End If

                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 2).Number = oRow.Item(1)
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 2).NumberFormat = My.Resources.NumberFormatDecimal
                    ' The middle column holds a formula that points at the percent cell beside it,
                    ' so the data bar drawn here sizes itself from that percent.
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 3).Formula = GetExcelColumnChar(iFirstColumnLetterIndex + 2) & iCurrentRowIndex
                    PrintDataBar(oSheet, iCurrentRowIndex, iFirstColumnLetterIndex + 3).BarColor = If(bIsScoreAboveMeanPercent, BarGreenColor, BarRedColor)

                    ' The gap column holds the signed difference as a number, with its font color
                    ' following the same at-or-above test as the bar.
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).Number = CDbl(oRow.Item(1)) - dBenchmark
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).NumberFormat = My.Resources.NumberFormatDecimal

                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).CellStyle.Font.Color = If(bIsScoreAboveMeanPercent, ExcelKnownColors.Green, ExcelKnownColors.Red)

                    ' Striping follows the absolute row number rather than the position in the
                    ' block, so stripes line up across side-by-side blocks that start on the same
                    ' row.
                    If iCurrentRowIndex Mod 2 = 0 Then

                        oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 1, iCurrentRowIndex, iFirstColumnLetterIndex + 4).CellStyle.Color = AnswerListColor

                    End If
                Next

                iCurrentRowIndex += 1
                If iFirstColumnLetterIndex = 0 Then
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 1).Text = My.Resources.Mean
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 1).CellStyle.Font.Bold = True
                End If

                ' This is the same expression as the fallback benchmark query, so a subtest
                ' without a supplied benchmark shows a zero mean gap in green.
                Dim dMean As Double = GetObjectFromQuery(oConnection, "select mean/[total possible points]*100 from teststats where [data set] = """ & EscapeSqlText(DataSet) & """  and  subtest = " & i)
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 2).Number = dMean
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 2).NumberFormat = My.Resources.NumberFormatDecimal
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 3).Formula = GetExcelColumnChar(iFirstColumnLetterIndex + 2) & iCurrentRowIndex
                ' The mean row repeats the per-student layout: a formula cell for the bar, and a
                ' bar color chosen by comparing the mean with the benchmark.
                PrintDataBar(oSheet, iCurrentRowIndex, iFirstColumnLetterIndex + 3).BarColor =
                    If(dMean >= dBenchmark,
                       BarGreenColor,
                       BarRedColor)

                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).Number = (dMean - dBenchmark)
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).NumberFormat = My.Resources.NumberFormatDecimal
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 4).CellStyle.Font.Color = If(dMean >= dBenchmark, ExcelKnownColors.Green, ExcelKnownColors.Red)
                If iFirstColumnLetterIndex = 0 Then
                    oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 1).BorderAround(ExcelLineStyle.Medium)
                End If

                ' Three borders are drawn: a medium frame down the gap column from the header to
                ' the mean row, another around the mean row's values, and a thick frame around the
                ' whole block from the subtest name row.
                oSheet.Range(iTestStartRowIndex + 1, iFirstColumnLetterIndex + 4, iCurrentRowIndex, iFirstColumnLetterIndex + 4).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(iCurrentRowIndex, iFirstColumnLetterIndex + 2, iCurrentRowIndex, iFirstColumnLetterIndex + 4).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(iTestStartRowIndex, iFirstColumnLetterIndex + 2, iCurrentRowIndex, iFirstColumnLetterIndex + 4).BorderAround(ExcelLineStyle.Thick)
                ' A fixed width of 30 gives the data bar column room, while the gap column is
                ' autofitted instead.
                oSheet.SetColumnWidth(iFirstColumnLetterIndex + 3, 30)
                oSheet.AutofitColumn(iFirstColumnLetterIndex + 4)
                iFirstColumnLetterIndex += 3
            Next

            ' The title is printed again now that the final column offset is known, passing
            ' offset+1 where the first call passed 1. With two written subtests, that value is 7.
            PrintTitle(My.Resources.ReportTitleStudentAchievement, 1, oSheet, iFirstColumnLetterIndex + 1)
            oSheet.AutofitColumn(1)
            ' Freezing at row 1, column 2 keeps the student ID column in view while scrolling
            ' across subtest blocks.
            oSheet.Range(1, 2).FreezePanes()

            Return True
        Catch ex As Exception
            ' Reports the current source line, the assembly-qualified method name and code 9000,
            ' then returns False so the caller decides whether to continue.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Stacks one analysis block per non-subjective question down the sheet.
    ''' PrintDetailedItemAnalysis advances iCurrentRowIndex by reference, so each block starts below
    ''' the last one. Its False return is ignored here, since it has already reported through
    ''' HandleError.
    ''' </summary>
    Private Function ExportDetailedItemAnalysis(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData)) As Boolean

        Try

            Dim iCurrentRowIndex As Integer = 1

            oSheet.Name = My.Resources.ReportTitleDetailedItemAnalysis
            PrintTitle(My.Resources.ReportTitleDetailedItemAnalysis, iCurrentRowIndex, oSheet, 6)

            For Each oQuestion As QuestionData In oQuestions
                If oQuestion.IsSubjective Then
                    Continue For
                End If

                PrintDetailedItemAnalysis(iCurrentRowIndex, oSheet, oQuestion)
            Next

            ' Autofit runs first and column 5 is set to 40 afterwards, so the fixed graph width is
            ' not overwritten.
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(5, 40)

            Return True
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Lays out one question as a title row, a header row, answer rows, a reserved chart area,
    ''' optional blank and missing rows, and a Total row, all framed thickly across columns 1 to 6.
    ''' On return, iCurrentRowIndex points two rows below the Total row, leaving one blank row
    ''' before the next block.
    ''' </summary>
    Private Function PrintDetailedItemAnalysis(ByRef iCurrentRowIndex As Integer, ByRef oSheet As IWorksheet, ByRef oQuestion As QuestionData) As Boolean
        Try
            Dim iFirstRowIndex As Integer = iCurrentRowIndex
            Dim iNumRespondents As Integer = oQuestion.TotalResponses
            oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 4).Merge()
            oSheet.Range(iCurrentRowIndex, 1).Text = oQuestion.QuestionText

            ' Survey mode shows the question mean beside the title. A mean of -999 marks a value
            ' that could not be computed and is shown as the invalid-data marker.
            If Not IsTest Then
                oSheet.Range(iCurrentRowIndex, 5).Text = My.Resources.Mean & ":"
                oSheet.Range(iCurrentRowIndex, 5).HorizontalAlignment = ExcelHAlign.HAlignRight
                If oQuestion.Mean <> -999 Then
                    oSheet.Range(iFirstRowIndex, 6).Number = oQuestion.Mean
                    oSheet.Range(iFirstRowIndex, 6).HorizontalAlignment = ExcelHAlign.HAlignLeft
                    oSheet.Range(iFirstRowIndex, 6).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                Else
                    oSheet.Range(iFirstRowIndex, 6).Text = My.Resources.DataInvalidChar
                End If
            End If

            iCurrentRowIndex += 1
            oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 6).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)

            oSheet.Range(iCurrentRowIndex, 1).Text = My.Resources.Response
            ' Column meanings switch with the mode: tests show Frequency, Percent and Point
            ' Biserial, while surveys show Value, Frequency and Percent. The chart and summary
            ' rows below therefore read the percent from column 3 or column 4.
            oSheet.Range(iCurrentRowIndex, 2).Text = If(IsTest = True, My.Resources.Frequency, My.Resources.Value)
            oSheet.Range(iCurrentRowIndex, 3).Text = If(IsTest = True, My.Resources.Percent, My.Resources.Frequency)
            oSheet.Range(iCurrentRowIndex, 4).Text = If(IsTest = True, My.Resources.PointBiserial, My.Resources.Percent)

            oSheet.Range(iCurrentRowIndex, 5, iCurrentRowIndex, 6).Merge()
            oSheet.Range(iCurrentRowIndex, 5).Text = My.Resources.Graph
            oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 5).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 6).CellStyle.Color = HeaderBackgroundColor
            iCurrentRowIndex += 1

            Dim iDataStartIndex As Integer = iCurrentRowIndex
            ' Reserves at least eleven rows for the chart even when there are few answers. With
            ' data starting at row 5, four answers give an end row of 15 and fourteen answers give
            ' 18.
            Dim iDataEndIndex As Integer = Math.Max(iCurrentRowIndex + 10, iCurrentRowIndex + oQuestion.Answers.Count - 1)

            For Each oAnswer As AnswerData In oQuestion.Answers

                oSheet.Range(iCurrentRowIndex, 1).Text = oAnswer.Response
                If IsTest Then
                    ' In test mode the correct answer is bolded, and a point biserial of -999
                    ' marks a value that could not be computed.
                    If oQuestion.CheckIfCorrectAnswer(oAnswer.Response) = True Then
                        oSheet.Range(iCurrentRowIndex, 1).CellStyle.Font.Bold = True
                    End If
                    oSheet.Range(iCurrentRowIndex, 2).Number = oAnswer.Frequency
                    oSheet.Range(iCurrentRowIndex, 3).Number = oAnswer.Percentile
                    If oAnswer.PointBiserial = -999 Then
                        oSheet.Range(iCurrentRowIndex, 4).Text = My.Resources.DataInvalidChar
                    Else
                        oSheet.Range(iCurrentRowIndex, 4).Number = oAnswer.PointBiserial
                    End If
                    oSheet.Range(iCurrentRowIndex, 4).HorizontalAlignment = ExcelHAlign.HAlignRight
                Else
                    oSheet.Range(iCurrentRowIndex, 2).Number = oAnswer.Value
                    oSheet.Range(iCurrentRowIndex, 3).Number = oAnswer.Frequency
                    oSheet.Range(iCurrentRowIndex, 4).Number = oAnswer.Percentile
                End If

                oSheet.Range(iCurrentRowIndex, 2, iCurrentRowIndex, 4).NumberFormat = My.Resources.NumberFormatDecimal
                ' Stripes every second answer row counted from the first answer, independent of
                ' absolute row parity.
                If (iCurrentRowIndex - iDataStartIndex) Mod 2 = 1 Then
                    oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 5).CellStyle.Color = AnswerListColor
                End If

                iCurrentRowIndex += 1

            Next

            ' The medium frame covers the full reserved area, including the empty rows below short
            ' answer lists.
            oSheet.Range(iDataStartIndex, 1, iDataEndIndex, 6).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)

            Dim oChart As IChartShape = oSheet.Charts.Add
            oChart.HasLegend = False
            oChart.PrimaryCategoryAxis.TickLabelSpacing = 1
            ' Categories come from the response texts in column 1, and the series values are then
            ' pointed at the percent column, so the axis is capped at 100. IsVaryColor gives each
            ' bar its own color.
            oChart.DataRange = oSheet.Range(iDataStartIndex, 1, iDataStartIndex + oQuestion.Answers.Count - 1, 1)
            oChart.PrimaryValueAxis.MaximumValue = 100

            Dim oSerie As IChartSerie = oChart.Series(0)
            oSerie.SerieFormat.CommonSerieOptions.IsVaryColor = True

            If IsTest Then
                oSerie.Values = oSheet.Range(iDataStartIndex, 3, iDataStartIndex + oQuestion.Answers.Count - 1, 3)
            Else
                oSerie.Values = oSheet.Range(iDataStartIndex, 4, iDataStartIndex + oQuestion.Answers.Count - 1, 4)
            End If

            ' The chart is anchored over columns 5 to 7, from the first answer row to one past the
            ' reserved end row. The summary rows begin right after that reserved area.
            oChart.TopRow = iDataStartIndex
            oChart.BottomRow = iDataEndIndex + 1
            oChart.LeftColumn = 5
            oChart.RightColumn = 7
            iCurrentRowIndex = iDataEndIndex + 1
            If IsTest Then
                ' Summary rows are skipped when there are no respondents, which keeps the
                ' percentage divisions from dividing by zero. Each percent is count / respondents
                ' * 100, so 3 blanks out of 40 give 7.5.
                If iNumRespondents > 0 Then

                    If oQuestion.NumberBlank > 0 Then

                        oSheet.Range(iCurrentRowIndex, 1).Text = My.Resources.NoResponse
                        oSheet.Range(iCurrentRowIndex, 2).Number = oQuestion.NumberBlank
                        oSheet.Range(iCurrentRowIndex, 3).Number = oQuestion.NumberBlank / iNumRespondents * 100
                        oSheet.Range(iCurrentRowIndex, 3).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                        iCurrentRowIndex += 1

                    End If
                    ' In test mode, missing and multiple-marked responses are counted together
                    ' under a single row.
                    If oQuestion.NumberMissing + oQuestion.NumberMultiple > 0 Then
                        oSheet.Range(iCurrentRowIndex, 1).Text = My.Resources.NumMissing
                        oSheet.Range(iCurrentRowIndex, 2).Number = oQuestion.NumberMissing + oQuestion.NumberMultiple
                        oSheet.Range(iCurrentRowIndex, 3).Number = (oQuestion.NumberMissing + oQuestion.NumberMultiple) / iNumRespondents * 100
                        oSheet.Range(iCurrentRowIndex, 3).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                        iCurrentRowIndex += 1

                    End If

                End If

            Else
                If iNumRespondents > 0 Then

                    ' Survey mode first prints a Total Valid row: respondents minus blank, missing
                    ' and multiple. For example, 40 respondents with 2 blank, 1 multiple and 1
                    ' missing give 36 valid, or 90 percent. NA counts only take part in deciding
                    ' whether these rows appear.
                    If oQuestion.NumberBlank + oQuestion.NumberMissing + oQuestion.NumberNA + oQuestion.NumberMultiple > 0 Then

                        oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
                        oSheet.Range(iCurrentRowIndex, 1).Text = My.Resources.TotalValid
                        oSheet.Range(iCurrentRowIndex, 3).Number = iNumRespondents - (oQuestion.NumberBlank + oQuestion.NumberMissing + oQuestion.NumberMultiple)
                        oSheet.Range(iCurrentRowIndex, 4).Number = (iNumRespondents - (oQuestion.NumberBlank + oQuestion.NumberMissing + oQuestion.NumberMultiple)) / iNumRespondents * 100
                        oSheet.Range(iCurrentRowIndex, 4).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                        iCurrentRowIndex += 1

                        If oQuestion.NumberBlank > 0 Then

                            oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
                            oSheet.Range(iCurrentRowIndex, 1).Text = My.Resources.NoResponse
                            oSheet.Range(iCurrentRowIndex, 3).Number = oQuestion.NumberBlank
                            oSheet.Range(iCurrentRowIndex, 4).Number = oQuestion.NumberBlank / iNumRespondents * 100
                            oSheet.Range(iCurrentRowIndex, 4).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                            iCurrentRowIndex += 1

                        End If

                        If oQuestion.NumberMultiple > 0 Then

                            oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
                            oSheet.Range(iCurrentRowIndex, 1).Text = My.Resources.NumberMultiple
                            oSheet.Range(iCurrentRowIndex, 3).Number = oQuestion.NumberMultiple
                            oSheet.Range(iCurrentRowIndex, 4).Number = oQuestion.NumberMultiple / iNumRespondents * 100
                            oSheet.Range(iCurrentRowIndex, 4).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                            iCurrentRowIndex += 1

                        End If

                        ' This row appears when either the missing count or the NA count is
                        ' positive, but its figures come from NumberMissing alone.
                        If oQuestion.NumberMissing + oQuestion.NumberNA > 0 Then

                            oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
                            oSheet.Range(iCurrentRowIndex, 1).Text = My.Resources.NumMissing
                            oSheet.Range(iCurrentRowIndex, 3).Number = oQuestion.NumberMissing
                            oSheet.Range(iCurrentRowIndex, 4).Number = oQuestion.NumberMissing / iNumRespondents * 100
                            oSheet.Range(iCurrentRowIndex, 4).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                            iCurrentRowIndex += 1

                        End If

                    End If

                End If

            End If

            ' The Total row always shows all respondents at 100 percent. Tests use columns 2 and
            ' 3, while surveys use columns 3 and 4, with the survey label spanning two merged
            ' cells.
            If Not IsTest Then oSheet.Range(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
            oSheet.Range(iCurrentRowIndex, 1).Text = My.Resources.Total
            oSheet.Range(iCurrentRowIndex, If(IsTest, 2, 3)).Number = iNumRespondents
            oSheet.Range(iCurrentRowIndex, If(IsTest, 3, 4)).Number = 100
            oSheet.Range(iCurrentRowIndex, If(IsTest, 3, 4)).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
            ' The thick frame runs from the question title row down to the Total row, so it
            ' encloses the chart area and every summary row.
            oSheet.Range(iFirstRowIndex, 1, iCurrentRowIndex, 6).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Thick)
            iCurrentRowIndex += 2

            Return True
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Places one graph per non-subjective question in a two-column grid. Even placements go at
    ''' column 1 and odd ones at column 6, and both graphs of a pair start on the same row, iCntRow.
    ''' </summary>
    Private Function ExportItemAnalysisGraph(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData)) As Boolean
        Try

            Dim iCurrentFirstRowIndex As Integer = 1
            Dim iCurrentFirstColumnLetterIndex As Integer = 6
            oSheet.Name = My.Resources.ReportTitleItemAnalysisGraph

            PrintTitle(My.Resources.ReportTitleItemAnalysisGraph, iCurrentFirstRowIndex, oSheet, 9)
            Dim iCntRow As Integer = iCurrentFirstRowIndex
            Dim iCntColumnLetter As Integer
            Dim iCurrentCntLRow As Integer
            For i As Integer = 0 To oQuestions.Count - 1

                ' Changing the For variable here skips subjective questions and carries over into
                ' the loop's own increment, so each pass handles the next question after the
                ' skipped ones.
                While (i < oQuestions.Count AndAlso oQuestions(i).IsSubjective)
                    i += 1
                End While

                iCurrentFirstRowIndex = iCntRow

                ' Skipping can run past the last question, so the loop exits here before indexing
                ' out of range.
                If i >= oQuestions.Count Then
                    Exit For
                End If

                ' iCntColumnLetter starts at 0 and counts only placed graphs, so skipped questions
                ' don't shift the left/right alternation.
                If iCntColumnLetter Mod 2 = 0 Then

                    PrintItemAnalysisGraph(iCurrentFirstRowIndex, 1, oSheet, oQuestions(i))
                    ' Remembers the row value after the left graph so it can be compared with the
                    ' right graph's row.
                    iCurrentCntLRow = iCurrentFirstRowIndex
                Else

                    PrintItemAnalysisGraph(iCurrentFirstRowIndex, iCurrentFirstColumnLetterIndex, oSheet, oQuestions(i))

                    ' After the right graph, the next pair starts two rows past the larger of the
                    ' row values held after the left and right calls. For example, 20 and 24 give
                    ' a next row of 26.
                    iCntRow = (Math.Max(iCurrentFirstRowIndex, iCurrentCntLRow) + 2)

                End If

                iCntColumnLetter += 1
            Next

            ' Only the two graph-label columns, 1 and 6, are autofitted.
            oSheet.AutofitColumn(1)
            oSheet.AutofitColumn(iCurrentFirstColumnLetterIndex)

            Return True
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

End Class
