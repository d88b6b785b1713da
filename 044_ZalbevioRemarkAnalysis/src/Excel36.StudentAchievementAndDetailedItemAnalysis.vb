Imports System.Runtime.InteropServices

Partial Public Class Excel36

    ''' <summary>
    ''' Writes one three-column block per rollup (percent, data bar, gap), side by side across the
    ''' sheet. Only the first block also carries the respondent ID columns. Returns False after
    ''' HandleError on any exception, so the sheet may already be partly filled.
    ''' </summary>
    Private Function ExportStudentAchievement(ByRef oSheet As Syncfusion.XlsIO.IWorksheet) As Boolean

        Try

            ' check if the statistics are test stats
            If Not IsTest() Then Throw New System.Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleStudentAchievement))

            Dim iCurrentRow As Integer = 1
            Dim percent As Double

            Dim ibasecolStudentData As Integer

            ' At least one ID column is always reserved, so the "Students" heading and the Mean
            ' label have a cell even when no ID fields are defined.
            Dim columnMerge As Integer = Math.Max(oRDD.Questions.NumIDField, 1)

            Dim sRollupTitle = My.Resources.ReportTitleStudentAchievement
            PrintTitle(sRollupTitle, iCurrentRow, oSheet, 1, 1)

            'Rename the worksheet
            CType(oSheet, Syncfusion.XlsIO.ITabSheet).Name = My.Resources.ReportTitleStudentAchievement


            ' Every rollup starts on the same row, so the blocks line up horizontally. The row is
            ' reset at the top of each pass.
            Dim iBeginRollUpRow As Integer = iCurrentRow

            For Each Rollup As Object In oStats.Keys

                ' Reset so this row is at the top for EVERY rollup (gets incremented below...)
                iCurrentRow = iBeginRollUpRow

                'get rollup test stats
                Dim oTestStats As RQSStats107.clsRQSTestStats = CType(oStats(Rollup).Test, RQSStats107.clsRQSTestStats)

                ' Get group definition
                Dim oGroupDef As Definition.Interop.Group = CType(oRDD.Groups(Rollup), Definition.Interop.Group)

                ' Skip the rollup if we don't have respondents
                If oTestStats.TotalPossiblePoints <= 0 Then Continue For

                ' Setup the Benchmark percent that will be used to calculate the gap
                Dim bBenchmarkExists As Boolean = (oGroupDef.Benchmark <> RQSInvalidValue)
                ' Group-level gaps need a real benchmark. With -998 the benchmark is the group's
                ' own percent, so the group gap would always be 0 and is suppressed. Students are
                ' still compared because bBenchmarkExists stays True.
                Dim bCanGap = bBenchmarkExists AndAlso oGroupDef.Benchmark <> RQSClassAverage

                ' A benchmark of -998 means the group's own percent is used
                If (oGroupDef.Benchmark = RQSClassAverage) Then
                    ' Students are then measured against their group mean. Example: group mean 72,
                    ' student 80 gives a gap of +8, shown in green.
                    percent = oTestStats.Percent
                Else
                    ' With -999, percent holds -999 here. Every use of it below sits behind
                    ' bBenchmarkExists or bCanGap, or in the gap cell's -999 marker.
                    percent = oGroupDef.Benchmark
                End If

                Dim iRollupStartRow As Integer = iCurrentRow
                ' Print the rollup title
                FillCellWithText(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 1, oGroupDef.Name, Syncfusion.XlsIO.ExcelHAlign.HAlignCenter)

                ' The benchmark is held on a 0–100 scale and divided by 100 for
                ' PercentNumberFormat, e.g. 75 is written as 0.75.
                If bBenchmarkExists Then
                    'Print the percent label
                    FillCellWithText(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 2, My.Resources.Benchmark & ":", Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                    'Print the % Benchmark column
                    FillCellWithValue(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 3, percent / 100, Syncfusion.XlsIO.ExcelHAlign.HAlignLeft,,
                                  Syncfusion.XlsIO.ExcelHAlign.HAlignRight,
                                  PercentNumberFormat)
                End If

                ' Increment 1 -- lowest of the group's names
                iCurrentRow += 1

                ' if first group, then print all of the questions that we will calculate later
                If ibasecolStudentData = 0 Then
                    'The first Student is the question field
                    Dim iQuestion As String = oRDD.Questions.NextIDField
                    ' Walks the ID fields in order. Any ID that is not a question is labelled with
                    ' the Students heading instead.
                    For iColumn As Integer = 1 To columnMerge
                        FillCellWithText(oSheet, iCurrentRow, ibasecolStudentData + iColumn, If(oRDD.Questions.Exists(iQuestion), oRDD.Questions(iQuestion).Name, My.Resources.Students),
                            Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
                        iQuestion = oRDD.Questions.NextIDField(iQuestion)
                    Next
                End If


                ' Print 1 row: print the Titles of the sheet
                oSheet(iCurrentRow, ibasecolStudentData + columnMerge + 1, iCurrentRow, ibasecolStudentData + columnMerge + 2).Merge()
                FillCellWithText(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 1, My.Resources.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
                FillCellWithText(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 3, My.Resources.AchievementGap, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

                'Format the titles row
                oSheet(iCurrentRow, ibasecolStudentData + 1, iCurrentRow, ibasecolStudentData + columnMerge + 3).BorderAround(
                                    Syncfusion.XlsIO.ExcelLineStyle.Medium)
                CType(oSheet(iCurrentRow, ibasecolStudentData + 1, iCurrentRow, ibasecolStudentData + columnMerge + 3).CellStyle, Syncfusion.XlsIO.IExtendedFormat).Color = HeaderBackgroundColor
                oSheet(iCurrentRow, ibasecolStudentData + 1, iCurrentRow, ibasecolStudentData + columnMerge + 3).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignCenter

                'values
                For Each Student As Object In oStats(Rollup).Respondents.Keys

                    ' Advance 1 row for each student
                    iCurrentRow += 1

                    ' Get test stats
                    Dim oRespondent As RQSStats107.clsRQSRespondentStats = CType(oStats(Rollup).Respondents(Student), RQSStats107.clsRQSRespondentStats)
                    ' A score equal to the benchmark counts as above it: 75 against 75 gives a gap
                    ' of 0, coloured green.
                    Dim isAboveBenchmark = (oRespondent.PercentScore - percent) >= 0

                    'print all the questions
                    If ibasecolStudentData = 0 Then ' only print if we are on the first "group", since all groups use the same set of questions. If we don't print in the first group, then later we must loop thru all the questions instead to catch those that may not be printed for this sub-group (the same logic is used for the regular RQS, where the primary loop is over the (in the following case) respondentids.)

                        ' We printed all the questions above in the first group
                        Dim iAnswerCount = 0
                        ' IDs are written left to right in key order, starting at column 1 under
                        ' the ID headings.
                        For Each sKey As String In oRespondent.RespondentIDs.Keys
                            iAnswerCount += 1
                            ' Place the Respondent ID under the question heading
                            FillCellWithText(oSheet, iCurrentRow, ibasecolStudentData + iAnswerCount, oRespondent.RespondentIDs(sKey), Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
                        Next
                    End If

                    'Print the Score Percent for each Student (first time)
                    FillCellWithValue(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 1, oRespondent.PercentScore, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                    'Print the Score Percent for each Student (2nd time for the data bar) -- databar info...
                    FillCellWithValue(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 2, oRespondent.PercentScore, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight)
                    ' Green or red compares each student with this group's benchmark. With no
                    ' benchmark, the bar takes the title colour.
                    PrintDataBar(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 2).BarColor =
                                    If(bBenchmarkExists, If(isAboveBenchmark, BarGreenColor, BarRedColor), TitleBackgroundColor) 'each bar is based on its own group's benchmark color


                    'Print the Score Percent for each Student (last time for the gap)
                    FillCellWithValue(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 3, If(bBenchmarkExists, oRespondent.PercentScore - percent, RQSInvalidValue), Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                    ' Without a benchmark the gap cell holds the -999 marker, so it is given no
                    ' colour.
                    If bBenchmarkExists Then
                        oSheet(iCurrentRow, ibasecolStudentData + columnMerge + 3).CellStyle.Font.Color = If(isAboveBenchmark, _
                                Syncfusion.XlsIO.ExcelKnownColors.Green,
                                Syncfusion.XlsIO.ExcelKnownColors.Red)
                    End If


                    'Fill the row gray for every other Student
                    If iCurrentRow Mod 2 = 0 Then
                        ' Banding follows the absolute sheet row, not the student's index. Because
                        ' all blocks start on the same row, the grey rows match across blocks.
                        CType(oSheet(iCurrentRow, ibasecolStudentData + 1, iCurrentRow, ibasecolStudentData + columnMerge + 3).CellStyle, Syncfusion.XlsIO.IExtendedFormat).Color = _
                            AnswerListColor
                    End If
                Next

                ' Increment and start a new row for the Average for the group
                iCurrentRow += 1

                ' Print the Average row title
                If ibasecolStudentData = 0 Then
                    ' The Mean label belongs in the ID columns, which exist only in the first
                    ' block.
                    FillCellWithText(oSheet, iCurrentRow, ibasecolStudentData + 1, My.Resources.Mean, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
                    CType(oSheet(iCurrentRow, ibasecolStudentData + 1).CellStyle, Syncfusion.XlsIO.IExtendedFormat).Font.Bold = True
                End If

                'Print the group's Score Percent (first time)
                FillCellWithValue(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 1, oTestStats.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                ' Print the group's Score Percent (2nd time for the data bar) -- databar info...
                FillCellWithValue(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 2, oTestStats.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                Syncfusion.XlsIO.ExcelHAlign.HAlignRight)
                ' The group bar uses bCanGap rather than bBenchmarkExists. With a -998 benchmark
                ' the bar gets the neutral colour, since comparing the mean with itself says
                ' nothing.
                PrintDataBar(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 2).BarColor =
                                    If(bCanGap, If(oTestStats.Percent >= percent, BarGreenColor, BarRedColor), TitleBackgroundColor) 'each bar is based on its own group's benchmark color


                'Print the group's Score Percent (last time for the gap)
                FillCellWithValue(oSheet, iCurrentRow, ibasecolStudentData + columnMerge + 3, If(bCanGap, oTestStats.Percent - percent, RQSInvalidValue), Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                If bCanGap Then
                    oSheet(iCurrentRow, ibasecolStudentData + columnMerge + 3).CellStyle.Font.Color = If(oTestStats.Percent >= percent,
                            Syncfusion.XlsIO.ExcelKnownColors.Green,
                            Syncfusion.XlsIO.ExcelKnownColors.Red)
                End If

                'Format the table around
                If ibasecolStudentData = 0 Then
                    oSheet(iCurrentRow, ibasecolStudentData + 1, iCurrentRow, ibasecolStudentData + columnMerge).BorderAround(
                                            Syncfusion.XlsIO.ExcelLineStyle.Medium)
                End If

                ' Outlines the gap column from the header row down to the mean row.
                oSheet(iRollupStartRow + 1, ibasecolStudentData + columnMerge + 3, iCurrentRow, ibasecolStudentData + columnMerge + 3).BorderAround(
                                    Syncfusion.XlsIO.ExcelLineStyle.Medium)

                oSheet(iCurrentRow, ibasecolStudentData + columnMerge + 1, iCurrentRow, ibasecolStudentData + columnMerge + 3).BorderAround(
                                    Syncfusion.XlsIO.ExcelLineStyle.Medium)

                ' A thick outline around the whole block, including its title row, separates it
                ' from the next rollup.
                oSheet(iRollupStartRow, ibasecolStudentData + columnMerge + 1, iCurrentRow, ibasecolStudentData + columnMerge + 3).BorderAround(
                                    Syncfusion.XlsIO.ExcelLineStyle.Thick)

                ' widen the data bar column
                oSheet.SetColumnWidth(ibasecolStudentData + columnMerge + 2, 30)

                'autofit the gap column
                oSheet.AutofitColumn(ibasecolStudentData + columnMerge + 3)

                'next group starts 3 columns later
                ibasecolStudentData += 3

            Next

            ' write the title again after the last group
            sRollupTitle = My.Resources.ReportTitleStudentAchievement
            ' After the loop, ibasecolStudentData + columnMerge is the last column of the last
            ' block. Example: with 2 rollups and one ID field, 6 + 1 = 7.
            PrintTitle(sRollupTitle, 1, oSheet, ibasecolStudentData + columnMerge, 1)

            'autofit the fields
            For ii = 1 To columnMerge
                ' Only the shared ID columns are fitted here. Each block's gap column is fitted
                ' inside the loop.
                oSheet.AutofitColumn(ii)
            Next

            'freeze the header panes so that it is visible on scroll
            oSheet(8, columnMerge + 1).FreezePanes()

            ExportStudentAchievement = True

        Catch ex As Exception
            ' Reports the failure with the method name and code 9000, then returns False to the
            ' caller.
            HandleError(oError, GetLineNumber(ex.ToString()), ex.ToString(), System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            ExportStudentAchievement = False
        End Try

    End Function

    ''' <summary>
    ''' Stacks one table per included question for each answer-key version, with a blank row between
    ''' versions.
    ''' </summary>
    Private Function ExportDetailedItemAnalysis(ByRef oSheet As Syncfusion.XlsIO.IWorksheet) As Boolean

        Try
            'Keep track of the current row number
            Dim iCurrentRow = 1

            Dim bIsTest = IsTest()

            'Rename the worksheet
            CType(oSheet, Syncfusion.XlsIO.ITabSheet).Name = My.Resources.ReportTitleDetailedItemAnalysis

            Dim sRollupTitle = My.Resources.ReportTitleDetailedItemAnalysis
            PrintTitle(sRollupTitle, iCurrentRow, oSheet, 6, 1)

            ' Versions and counts come from the first rollup only. Questions.VersionID must be set
            ' before Questions.Keys is enumerated, so the keys match the version.
            For Each iVersion As Object In oStats.First.Keys

                ' Iterate thru questions in order, and print the results for each one sorted by version

                oRDD.Questions.VersionID = iVersion   ' Set the questions for this version

                'Set current version
                PrintVersion(oSheet, iVersion, iCurrentRow, 1)

                ' print each question
                For Each Qid As String In oRDD.Questions.Keys
                    ' And binds tighter than OrElse, so this reads (test And IncludeGrade) OrElse
                    ' (survey And IncludeTally).
                    If bIsTest AndAlso oRDD.Questions(Qid).IncludeGrade OrElse Not bIsTest AndAlso oRDD.Questions(Qid).IncludeTally Then ' Only print analysis if needed

                        ' iCurrentRow is passed ByRef and advanced by the callee. Its return value
                        ' is not checked: a failing question is reported inside it and the loop
                        ' goes on.
                        PrintDetailedItemAnalysis _
                            (iCurrentRow, _
                             oSheet, _
                             oStats.First.Respondents.NumByVersion(iVersion),
                             oRDD.Questions(Qid),
                             oStats.First()(iVersion).Questions(Qid))

                    End If
                Next
                'break a line after each version
                iCurrentRow += 1
            Next

            'Set column width
            oSheet.UsedRange.AutofitColumns()
            ' Set after AutofitColumns so the fixed width is the one that stays. Columns 5–6 hold
            ' the merged Graph heading and the chart.
            oSheet.SetColumnWidth(5, 40)

            ' We succeeded in processing this sheet
            ExportDetailedItemAnalysis = True
        Catch ex As Exception
            HandleError(oError, GetLineNumber(ex.ToString()), ex.ToString(), System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            ExportDetailedItemAnalysis = False
        End Try

    End Function

    ''' <summary>
    ''' Export the stats for a specific question to the current sheet.
    ''' </summary>
    ''' <param name="iCurrentRow">The current row number in the report to start</param>
    ''' <param name="oSheet">The worksheet to print the stats in</param>
    ''' <param name="iTotalResponses">The total number of responses for this version</param>
    ''' <param name="oQuestion">The definition of this question</param>
    ''' <param name="oQuestionStats">The statistics of this question</param>
    ''' <returns>True if we succeeded, false otherwise</returns>
    Private Function PrintDetailedItemAnalysis(ByRef iCurrentRow As Integer, _
                                                    ByRef oSheet As Syncfusion.XlsIO.IWorksheet, _
                                                    ByVal iTotalResponses As Integer, _
                                                    ByVal oQuestion As Definition.Interop.Question, _
                                                    ByVal oQuestionStats As RQSStats107.clsRQSQuestionStats) As Boolean

        ' Layout: a title row, a header row, answer rows padded to at least 11 for the chart,
        ' summary rows, a Total row, a thick outline, then 2 blank rows. On return iCurrentRow
        ' points past this.
        Try

            'Remember the first row of this report
            Dim iCurrentBaseRow = iCurrentRow

            'print the first row of the report
            oSheet(iCurrentRow, 1, iCurrentRow, 4).Merge()

            ' Falls back to the question name when the text is blank.
            FillCellWithText(oSheet, iCurrentRow, 1, If(String.IsNullOrWhiteSpace(oQuestion.Text), oQuestion.Name, oQuestion.Text), Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

            'if it's not a test then print the mean.
            If Not IsTest() Then
                'print the Label
                FillCellWithText(oSheet, iCurrentRow, 5, My.Resources.Mean & ":", Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                'print the Mean
                FillCellWithValue(oSheet, iCurrentRow, 6, oQuestionStats.QuestionMean, Syncfusion.XlsIO.ExcelHAlign.HAlignLeft,,Syncfusion.XlsIO.ExcelHAlign.HAlignRight)
            End If

            iCurrentRow += 1

            'print the title of the rows (format of the table)
            oSheet(iCurrentRow, 1, iCurrentRow, 6).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)

            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Response, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
            ' Test and survey tables use different columns. Test: Response, Frequency, Percent,
            ' PointBiserial. Survey: Response, Value, Frequency, Percent. The chart values and
            ' Total cells follow the same shift.
            FillCellWithText(oSheet, iCurrentRow, 2, If(IsTest(), My.Resources.Frequency, My.Resources.Value), Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
            FillCellWithText(oSheet, iCurrentRow, 3, If(IsTest(), My.Resources.Percent, My.Resources.Frequency), Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
            FillCellWithText(oSheet, iCurrentRow, 4, If(IsTest(), My.Resources.PointBiserial, My.Resources.Percent), Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

            'merge all of the cells with the graph
            oSheet(iCurrentRow, 5, iCurrentRow, 6).Merge()

            'print the graph title
            FillCellWithText(oSheet, iCurrentRow, 5, My.Resources.Graph, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
            oSheet(iCurrentRow, 1, iCurrentRow, 5).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignCenter


            CType(oSheet(iCurrentRow, 1, iCurrentRow, 6).CellStyle, Syncfusion.XlsIO.IExtendedFormat).Color = _
            HeaderBackgroundColor


            'Advance the row counter
            iCurrentRow += 1

            'Remember the last row with data about the answers and the chart
            Dim iBaseDataStart = iCurrentRow
            ' Reserves at least 11 rows for the chart even with few answers. Example: starting at
            ' row 10, 4 answers end at max(20, 13) = 20, and 15 answers end at max(20, 24) = 24.
            Dim iBaseChartEnd As Integer = Math.Max(iCurrentRow + 10, iCurrentRow + oQuestionStats.Answers.Count - 1)

            'print the data and the answers
            For Each key As Object In oQuestionStats.Answers.Keys
                Dim oAnswer As RQSStats107.clsRQSAnswerItemStats = CType(oQuestionStats.Answers(key), RQSStats107.clsRQSAnswerItemStats)

                FillCellWithText(oSheet, iCurrentRow, 1, oAnswer.AnswerValue, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)
                If IsTest() Then
                    ' Bold marks the answer counted as correct for this question.
                    oSheet(iCurrentRow, 1).CellStyle.Font.Bold = IsAnswerCorrect(oQuestion, oAnswer.AnswerValue)

                    FillCellWithValue(oSheet, iCurrentRow, 2, oAnswer.Total, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, , _
                                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight, _
                                                    WholeNumberFormat)

                    FillCellWithValue(oSheet, iCurrentRow, 3, oAnswer.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                    FillCellWithValue(oSheet, iCurrentRow, 4, oAnswer.PointBiserial, Syncfusion.XlsIO.ExcelHAlign.HAlignRight, ,
                                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight)
                Else
                    FillCellWithValue(oSheet, iCurrentRow, 2, oAnswer.AnswerCode, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, , _
                                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight)


                    FillCellWithValue(oSheet, iCurrentRow, 3, oAnswer.Total, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, , _
                                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight, _
                                                    WholeNumberFormat)

                    FillCellWithValue(oSheet, iCurrentRow, 4, oAnswer.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, , _
                                                    Syncfusion.XlsIO.ExcelHAlign.HAlignRight)
                End If

                ' Shading is relative to the first answer row, so the 2nd, 4th and later answers
                ' are shaded. Column 6 sits under the chart and is left unshaded.
                If (iCurrentRow - iBaseDataStart) Mod 2 = 1 Then
                    'color the table for each other entry
                    CType(oSheet(iCurrentRow, 1, iCurrentRow, 5).CellStyle, Syncfusion.XlsIO.IExtendedFormat).Color = _
                        AnswerListColor
                End If

                'increment the row number
                iCurrentRow += 1

            Next

            'Close off the table
            oSheet(iBaseDataStart, 1, iBaseChartEnd, 6).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)


            ' Create and configure a chart shape.
            Dim chart As Syncfusion.XlsIO.IChartShape = CType(oSheet, Syncfusion.XlsIO.ITabSheet).Charts.Add()

            'hide legend
            chart.HasLegend = False

            chart.PrimaryCategoryAxis.TickLabelSpacing = 1

            ' Column 1 supplies the answer labels as categories. The series values are replaced
            ' below with the percent column.
            chart.DataRange = oSheet(iBaseDataStart, 1, iBaseDataStart + oQuestionStats.Answers.Count - 1, 1)

            ' The percents are on a 0–100 scale, so the axis is fixed at 100 to make charts
            ' comparable across questions.
            chart.PrimaryValueAxis.MaximumValue = 100

            Dim series As Syncfusion.XlsIO.IChartSerie = chart.Series(0)

            ' Gives each answer's bar its own colour, since there is no legend to tell them apart.
            series.SerieFormat.CommonSerieOptions.IsVaryColor = True


            If IsTest() Then
                ' In a test the percent is in column 3; in a survey it is in column 4.
                series.Values = oSheet(iBaseDataStart, 3, iBaseDataStart + oQuestionStats.Answers.Count - 1, 3)
            Else
                series.Values = oSheet(iBaseDataStart, 4, iBaseDataStart + oQuestionStats.Answers.Count - 1, 4)
            End If

            ' The chart spans from the first answer row to one row past the padded area, over
            ' columns 5 to 7.
            chart.TopRow = iBaseDataStart
            chart.BottomRow = iBaseChartEnd + 1
            chart.LeftColumn = 5
            chart.RightColumn = 7

            'Update the current row number 
            iCurrentRow = iBaseChartEnd + 1

            'print the extra infomation
            If IsTest() Then
                ' Summary rows are skipped when the version has no responses.
                If iTotalResponses > 0 Then
                    'Print additional information if needed, blank, missing, nothing, multiple selection
                    If oQuestionStats.Blank.Total > 0 Then
                        'print blank
                        FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.NoResponse, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

                        FillCellWithValue(oSheet, iCurrentRow, 2, oQuestionStats.Blank.Total, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                Syncfusion.XlsIO.ExcelHAlign.HAlignRight, WholeNumberFormat)

                        FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Blank.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                        Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                        iCurrentRow += 1
                    End If

                    If oQuestionStats.Missing.Total + oQuestionStats.Multiple.Total > 0 Then
                        'print missing
                        FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.NumMissing, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

                        FillCellWithValue(oSheet, iCurrentRow, 2, oQuestionStats.Missing.Total + oQuestionStats.Multiple.Total, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                        Syncfusion.XlsIO.ExcelHAlign.HAlignRight, WholeNumberFormat)

                        FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Missing.Percent + oQuestionStats.Multiple.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                        Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                        iCurrentRow += 1
                    End If

                End If
            Else
                'Print additional information if needed, blank, missing, nothing, multiple selection
                If iTotalResponses > 0 Then
                    ' The Total valid row appears only when some responses are blank, missing, N/A
                    ' or multiple.
                    If oQuestionStats.Blank.Total + oQuestionStats.Missing.Total + oQuestionStats.NumNA +
                        oQuestionStats.Multiple.Total > 0 Then
                        'print total valid
                        oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()

                        FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.TotalValid, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

                        ' Example: 50 responses with 3 blank, 2 missing and 1 multiple gives 44
                        ' valid.
                        FillCellWithValue(oSheet, iCurrentRow, 3, iTotalResponses - (oQuestionStats.Blank.Total + oQuestionStats.Missing.Total + oQuestionStats.Multiple.Total),
                                                        Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, , Syncfusion.XlsIO.ExcelHAlign.HAlignRight, WholeNumberFormat)

                        ' iTotalResponses > 0 is checked above, so this cannot divide by zero.
                        ' With the numbers above, 44 / 50 * 100 = 88.
                        FillCellWithValue(oSheet, iCurrentRow, 4,
                                                        CDbl(iTotalResponses - (oQuestionStats.Blank.Total + oQuestionStats.Missing.Total + oQuestionStats.Multiple.Total)) /
                                                        CDbl(iTotalResponses) * 100, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, , Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                        iCurrentRow += 1

                        If oQuestionStats.Blank.Total > 0 Then
                            'print blank
                            oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()

                            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.NoResponse, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

                            FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Blank.Total, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                            Syncfusion.XlsIO.ExcelHAlign.HAlignRight, WholeNumberFormat)

                            FillCellWithValue(oSheet, iCurrentRow, 4, oQuestionStats.Blank.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                            Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                            iCurrentRow += 1
                        End If

                        If oQuestionStats.Multiple.Total > 0 Then
                            'print multiple
                            oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()

                            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.MultipleTotal, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

                            FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Multiple.Total, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                        Syncfusion.XlsIO.ExcelHAlign.HAlignRight, WholeNumberFormat)

                            FillCellWithValue(oSheet, iCurrentRow, 4, oQuestionStats.Multiple.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                        Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                            iCurrentRow += 1
                        End If


                        If oQuestionStats.Missing.Total + oQuestionStats.NumNA > 0 Then
                            'print missing
                            oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()

                            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.NumMissing, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

                            FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Missing.Total, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                            Syncfusion.XlsIO.ExcelHAlign.HAlignRight, WholeNumberFormat)

                            FillCellWithValue(oSheet, iCurrentRow, 4, oQuestionStats.Missing.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                                            Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

                            iCurrentRow += 1
                        End If
                    End If
                End If

            End If

            'print total
            If Not IsTest() Then
                ' The survey Total label spans columns 1–2, matching the Frequency and Percent
                ' columns at 3 and 4.
                oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()
            End If

            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Total, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral)

            FillCellWithValue(oSheet, iCurrentRow, If(IsTest(), 2, 3), iTotalResponses, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                                Syncfusion.XlsIO.ExcelHAlign.HAlignRight, WholeNumberFormat)

            ' The total percent is written as a fixed 100, not summed from the rows.
            FillCellWithValue(oSheet, iCurrentRow, If(IsTest(), 3, 4), 100, Syncfusion.XlsIO.ExcelHAlign.HAlignGeneral, ,
                            Syncfusion.XlsIO.ExcelHAlign.HAlignRight)

            'format the table
            oSheet(iCurrentBaseRow, 1, iCurrentRow, 6).BorderAround(
                Syncfusion.XlsIO.ExcelLineStyle.Thick)

            'increment the row count
            iCurrentRow += 2

            'We succeeded in printing the current question
            Return True
        Catch ex As Exception
            ' Returns False after reporting. iCurrentRow may already have moved past partly
            ' written rows.
            HandleError(oError, GetLineNumber(ex.ToString()), ex.ToString(), System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

End Class
