' Builds the item-analysis worksheets of an Excel report with Syncfusion XlsIO from the first
' entry of oStats: a graph sheet, a condensed sheet, a condensed sheet with statistics, and a
' ballot-results sheet. Each Export routine names the sheet, prints its title, and walks every
' version key and then every question key of that version. It skips questions not flagged for the
' report type and passes each remaining question to a Print routine that writes one block starting
' at a given row and column. The Print routines take the row ByRef and leave it at or just past
' their last written row, and the Export routines use that row to stack blocks or pair them side
' by side. Each routine catches its own exceptions, reports them through basError.HandleError with
' code 9000, and returns False.
Imports Zalbevio.Remark.Analysis.Definition.Interop
Imports Syncfusion.XlsIO


Partial Public Class Excel36

    ' PRIVATE UTILITY FUNCTIONS
    Private Function ExportItemAnalysisGraph(ByRef oSheet As IWorksheet) As Boolean
        Try
            ' Lays out one graph block per question in two columns, starting at column 1 and
            ' column 6; each block spans four columns, so a title width of 9 covers both columns
            ' of blocks.
            Dim iCurrentRow As Integer = 1
            Dim iChartCol1 As Integer = 1
            Dim iChartCol2 As Integer = 6
            Dim iNumOnRow As Integer, iNumOnColumn1 As Integer
            ' Tests keep only questions with IncludeGrade, and surveys keep only those with
            ' IncludeTally.
            Dim bIsTest As Boolean = IsTest()

            oSheet.Name = My.Resources.ReportTitleItemAnalysisGraph
            PrintTitle(My.Resources.ReportTitleItemAnalysisGraph, iCurrentRow, oSheet, 9, 1)
            For Each vVersionKey As Object In oStats.First().Keys
                ' Every question lookup into oRDD.Questions for this version runs after VersionID
                ' is set to that version.
                oRDD.Questions.VersionID = vVersionKey.ToString()
                PrintVersion(oSheet, vVersionKey, iCurrentRow, 1)
                ' iCurrentTopRow is the row where the current pair of blocks starts, and both
                ' blocks of a pair reset iCurrentRow to it.
                Dim iCurrentTopRow As Integer = iCurrentRow
                Dim iNumPrintedChartsOnRow As Integer = 0
                For Each vQuestionKey As Object In oStats.First().Item(vVersionKey).Questions.Keys
                    Dim oQuestion As Question = oRDD.Questions(vQuestionKey)

                    If bIsTest AndAlso Not oQuestion.IncludeGrade Then
                        Continue For
                    ElseIf Not bIsTest AndAlso Not oQuestion.IncludeTally Then
                        Continue For
                    End If

                    Dim oQuestionStats As RQSStats107.clsRQSQuestionStats = oStats.First().Item(vVersionKey).Questions.Item(vQuestionKey)
                    iCurrentRow = iCurrentTopRow
                    ' An even count puts the block in the left column and an odd count in the
                    ' right. The counter restarts for each version, so every version begins on the
                    ' left.
                    If iNumPrintedChartsOnRow Mod 2 = 0 Then
                        ' Print On Column 1
                        PrintItemAnalysisGraph(iCurrentRow, iChartCol1, oSheet, oQuestion, oQuestionStats)
                        ' Holds the left block's last row so the right block can be compared
                        ' against it once it is printed.
                        iNumOnColumn1 = iCurrentRow
                    Else
                        ' Print On Column 2
                        PrintItemAnalysisGraph(iCurrentRow, iChartCol2, oSheet, oQuestion, oQuestionStats)
                        ' The next pair starts two rows below the taller block of this pair.
                        ' Example: top row 5, left block ends on 12, right block ends on 10, so
                        ' the next top row is Max(10, 12) + 2 = 14.
                        iCurrentTopRow = Math.Max(iCurrentRow, iNumOnColumn1) + 2
                    End If
                    iNumPrintedChartsOnRow += 1
                    iNumOnRow += 1
                Next

                ' Moves below this version's blocks. With an even count, iCurrentTopRow - 2 is
                ' already the taller end row. With an odd count, the last left block stands alone:
                ' ending on 20 with top row 14 gives Max(20, 12) + 2 = 22. With no printed
                ' questions, the cursor moves two rows.
                iCurrentRow = Math.Max(iCurrentRow, iCurrentTopRow - 2) + 2
            Next

            ' Fits the first column of each block column, where the question name and footer label
            ' sit.
            oSheet.AutofitColumn(1)
            oSheet.AutofitColumn(iChartCol2)

            Return True
        Catch ex As Exception
            ' Reports the failure with the assembly and method name, and the False result marks
            ' the sheet as not exported.
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    Private Function PrintItemAnalysisGraph(ByRef iCurrentRow As Integer, ByVal iCurrentCol As Integer, ByRef oSheet As IWorksheet, ByVal oQuestion As Question, ByVal oQuestionStats As RQSStats107.clsRQSQuestionStats) As Boolean
        Try

            ' Writes a block of four columns: title row, header row, one row per answer, and a
            ' footer row. The chart covers the first three columns below the title.
            Dim iStartRow As Integer = iCurrentRow, iStartCol As Integer = iCurrentCol
            Dim iEndCol As Integer = iStartCol + 3
            ' The question name sits in a title cell merged across all four columns.
            oSheet.Range(iStartRow, iStartCol, iStartRow, iEndCol).Merge()
            oSheet.Range(iStartRow, iStartCol, iStartRow, iEndCol).BorderAround(ExcelLineStyle.Thin)

            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oQuestion.Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            iCurrentRow += 1
            ' The header puts Response over column start+2 and Percent over column start+3;
            ' columns start and start+1 stay free for the chart.
            iCurrentCol += 2
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Response, Syncfusion.XlsIO.ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            iCurrentCol += 1
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Percent, Syncfusion.XlsIO.ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            iCurrentRow += 1

            ' The first answer row is kept so the chart series can point at the Percent cells
            ' written below.
            Dim iStartChartDataRow As Integer = iCurrentRow

            ' Answers are written in the dictionary's key order, one row each.
            For Each vAnswerKey As Object In oQuestionStats.Answers.Keys
                Dim oAnswerStats As RQSStats107.clsRQSAnswerItemStats = oQuestionStats.Answers.Item(vAnswerKey)
                iCurrentCol = iStartCol + 2
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oAnswerStats.AnswerValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                iCurrentCol += 1
                FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oAnswerStats.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                ' Shade the answer list
                If (iCurrentRow - iStartRow) Mod 2 = 0 Then
                    ' The first answer row is iStartRow + 2, an even offset, so it is shaded;
                    ' after that every other answer row is shaded.
                    oSheet.Range(iCurrentRow, iCurrentCol - 1, iCurrentRow, iCurrentCol).CellStyle.Color = Me.AnswerListColor
                End If
                iCurrentRow += 1
            Next

            ' After the loop, iCurrentRow is the first row past the answers. The footer is written
            ' there and the row is not advanced, so the caller's row ends on the footer.
            iCurrentCol = iStartCol

            If Me.IsTest() Then
                ' Print the Correct Answer
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.CorrectAnswer & ":", ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                iCurrentCol += 1
                ' Tests show the correct answer in the footer; surveys show the question mean.
                FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, GetCorrectAnswer(oQuestion), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            Else
                ' Print the Question Mean
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Mean & ":", Syncfusion.XlsIO.ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                iCurrentCol += 1
                FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oQuestionStats.QuestionMean, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            End If

            ' Setup the chart
            Dim oChart As IChartShape = oSheet.Charts.Add(),
                oSerie As IChartSerie = oChart.Series.Add()

            ' The value axis is fixed to 0–100 so Percent values share one scale across every
            ' question's chart.
            oChart.PrimaryValueAxis.MinimumValue = 0
            oChart.PrimaryValueAxis.MaximumValue = 100

            ' The series reads the Percent column from the first answer row through Answers.Count
            ' rows, matching the rows the loop above wrote.
            oSerie.Values = oSheet.Range(iStartChartDataRow, iStartCol + 3, iStartChartDataRow + oQuestionStats.Answers.Count - 1, iStartCol + 3)
            ' IsVaryColor gives each answer's point its own color, since the legend and both axes
            ' are hidden.
            oSerie.SerieFormat.CommonSerieOptions.IsVaryColor = True
            oChart.PrimaryValueAxis.Visible = False
            oChart.PrimaryCategoryAxis.Visible = False
            oChart.HasLegend = False
            ' Anchors the chart from the header row down to the footer row, over the block's first
            ' three columns.
            oChart.TopRow = iStartRow + 1
            oChart.BottomRow = iCurrentRow
            oChart.LeftColumn = iStartCol
            oChart.RightColumn = iStartCol + 2
            ' The medium border encloses the whole block, from title through footer.
            oSheet.Range(iStartRow, iStartCol, iCurrentRow, iEndCol).BorderAround(ExcelLineStyle.Medium)
            Return True
        Catch ex As Exception
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    Private Function PrintCondensedItemAnalysis(ByVal vVersionKey As Object, ByRef iCurrentRow As Integer, ByVal iCurrentCol As Integer, ByRef oSheet As IWorksheet, ByVal oQuestion As Question, ByVal oQuestionStats As RQSStats107.clsRQSQuestionStats, Optional ByVal bIncludeStatistics As Boolean = False, Optional ByVal bIncludeMean As Boolean = True, Optional ByVal bSortChoices As Boolean = False) As Boolean
        Try
            ' Writes a block of a title row, a header row and one row per answer. Each answer row
            ' holds the response, its frequency, its percent and a data bar of the percent.
            Dim iStartCol As Integer = iCurrentCol, iStartRow As Integer = iCurrentRow
            ' iImportColumn is the block's first column; it holds the title, the Response header
            ' and each answer value.
            Dim iImportColumn = iStartCol
            Dim iResponseColumn = iStartCol + 1
            Dim iPercentColumn = iStartCol + 2
            Dim iPercentBarColumn = iStartCol + 3
            ' The mean label shares column start+3 with the percent bar. The label appears only in
            ' the header row, and the bars appear only in answer rows.
            Dim iMeanLabelColumn = iStartCol + 3
            Dim iMeanValueColumn = iStartCol + 4
            Dim iMedianLabelColumn = iStartCol + 5
            Dim iMedianValueColumn = iStartCol + 6
            Dim iStdDevLabelColumn = iStartCol + 7
            Dim iStdDevValueColumn = iStartCol + 8
            Dim iEndColumn As Integer

            ' The block is nine columns wide when statistics or sorting are requested and five
            ' otherwise. The ballot sheet sorts without statistics and still gets the wide block.
            If bIncludeStatistics OrElse bSortChoices Then
                iEndColumn = iStartCol + 8
            Else
                iEndColumn = iStartCol + 4
            End If
            oSheet.Range(iCurrentRow, iImportColumn, iCurrentRow, iEndColumn).Merge()
            ' Question text is preferred, and the name is used when the text is empty or
            ' whitespace.
            If Not String.IsNullOrWhiteSpace(oQuestion.Text) Then
                FillCellWithText(oSheet, iCurrentRow, iImportColumn, oQuestion.Text, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            Else
                FillCellWithText(oSheet, iCurrentRow, iImportColumn, oQuestion.Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            End If
            ' Wrapping lets long question text fill the merged title cell over several lines.
            oSheet(iCurrentRow, iImportColumn).CellStyle.WrapText = True
            iCurrentRow += 1
            FillCellWithText(oSheet, iCurrentRow, iImportColumn, My.Resources.Response, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, iResponseColumn, My.Resources.Frequency, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, iPercentColumn, My.Resources.Percent, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            ' Mean, median and standard deviation appear in the header only for surveys; a test
            ' header has just the three column labels.
            If Not Me.IsTest Then
                If bIncludeMean Then
                    FillCellWithText(oSheet, iCurrentRow, iMeanLabelColumn, My.Resources.Mean & ":", Syncfusion.XlsIO.ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, iCurrentRow, iMeanValueColumn, oQuestionStats.QuestionMean, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, Syncfusion.XlsIO.ExcelHAlign.HAlignRight, Nothing)
                End If
                If bIncludeStatistics Then
                    FillCellWithText(oSheet, iCurrentRow, iMedianLabelColumn, My.Resources.Median & ":", Syncfusion.XlsIO.ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, iCurrentRow, iMedianValueColumn, oQuestionStats.QuestionMedian, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithText(oSheet, iCurrentRow, iStdDevLabelColumn, My.Resources.StandardDev & ":", Syncfusion.XlsIO.ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, iCurrentRow, iStdDevValueColumn, oQuestionStats.QuestionStandardDeviation, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                End If
            End If

            ' The header row is colored and bordered across the block's full width.
            oSheet(iCurrentRow, iStartCol, iCurrentRow, iEndColumn).CellStyle.Color = Me.HeaderBackgroundColor
            oSheet(iCurrentRow, iStartCol, iCurrentRow, iEndColumn).BorderAround(ExcelLineStyle.Medium)
            ' Answers are copied into a list so they can be reordered without touching the stats
            ' dictionary.
            Dim oAnswerStats As New List(Of RQSStats107.clsRQSAnswerItemStats)

            For Each vAnswerKey As Object In oQuestionStats.Answers.Keys
                oAnswerStats.Add(oQuestionStats.Answers.Item(vAnswerKey))
            Next

            If bSortChoices Then
                ' This sort is necessary here because in a multiple choice question where they select more than one answer the order of 
                ' ... answers is arbitrary because the answer code is based on the combination of choices that were picked.
                ' ... To display answer choices in order based on the total responses to those choices then it would be necessary to 
                ' ... sort the answer stats
                ' Sort by total in descending order (most responses to least)
                oAnswerStats.Sort(Function(_Answer1 As RQSStats107.clsRQSAnswerItemStats, _Answer2 As RQSStats107.clsRQSAnswerItemStats)
                                      ' The comparison orders totals from high to low and returns
                                      ' 0 on equal totals. List.Sort is not stable, so answers
                                      ' with equal totals may come out in any order.
                                      If _Answer1.Total > _Answer2.Total Then Return -1
                                      If _Answer1.Total < _Answer2.Total Then Return 1
                                      Return 0
                                  End Function)
            End If

            ' The row is advanced before each answer is written, so the first answer lands on the
            ' row below the header.
            For Each oAnsItem As RQSStats107.clsRQSAnswerItemStats In oAnswerStats
                iCurrentRow += 1
                FillCellWithText(oSheet, iCurrentRow, iImportColumn, oAnsItem.AnswerValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter)
                If IsTest() Then
                    ' If this is a Test then bold the correct answer
                    If IsAnswerCorrect(oQuestion, oAnsItem.AnswerValue) Then
                        oSheet(iCurrentRow, iImportColumn).CellStyle.Font.Bold = True
                    End If
                End If
                FillCellWithValue(oSheet, iCurrentRow, iResponseColumn, oAnsItem.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)
                FillCellWithValue(oSheet, iCurrentRow, iPercentColumn, oAnsItem.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                ' The bar cell is merged from column start+3 to the block's last column. The
                ' percent is written into it again so the data bar has a value to draw.
                oSheet(iCurrentRow, iPercentBarColumn, iCurrentRow, iEndColumn).Merge()
                FillCellWithValue(oSheet, iCurrentRow, iPercentBarColumn, oAnsItem.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                ' Create a Databar
                Dim oBar As Syncfusion.XlsIO.IDataBar = PrintDataBar(oSheet, iCurrentRow, iPercentBarColumn)

                If IsTest() Then
                    If IsAnswerCorrect(oQuestion, oAnsItem.AnswerValue) Then
                        ' Test bars are green for a correct answer. A wrong answer chosen more
                        ' often than NumCorrect is yellow, and any other is red. Example:
                        ' NumCorrect 12 gives yellow for a wrong answer with 15 picks and red for
                        ' one with 8.
                        oBar.BarColor = Me.BarGreenColor
                    ElseIf oAnsItem.Total > oQuestionStats.NumCorrect Then
                        oBar.BarColor = Me.BarYellowColor
                    Else
                        oBar.BarColor = Me.BarRedColor
                    End If
                Else
                    ' Survey bars all use the title background color.
                    oBar.BarColor = Me.TitleBackgroundColor
                End If
            Next
            ' The thick border wraps the whole block. The row then moves one past the last answer
            ' row, so callers start on an empty row.
            oSheet(iStartRow, iStartCol, iCurrentRow, iEndColumn).BorderAround(ExcelLineStyle.Thick)
            iCurrentRow += 1
            Return True
        Catch ex As Exception
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    Private Function ExportBallotResults(ByRef oSheet As IWorksheet) As Boolean
        Try
            ' Tests are rejected by throwing; the Catch below reports the exception and the method
            ' returns False without building the sheet.
            If Me.IsTest() Then
                Throw New System.Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleCondensedTest))
            End If

            Dim iCurrentRow As Integer = 1

            oSheet.Name = My.Resources.ReportTitleBallotResults
            PrintTitle(My.Resources.ReportTitleBallotResults, iCurrentRow, oSheet, 9, 1)
            For Each vVersionKey As Object In oStats.First().Keys
                oRDD.Questions.VersionID = vVersionKey.ToString()
                PrintVersion(oSheet, vVersionKey, iCurrentRow, 1)
                For Each vQuestionKey As Object In oStats.First().Item(vVersionKey).Questions.Keys
                    Dim oQuestion As Question = oRDD.Questions(vQuestionKey)
                    ' Only the IncludeTally flag decides whether a question appears, since tests
                    ' never reach this point.
                    If Not oQuestion.IncludeTally Then
                        Continue For
                    End If

                    Dim oQuestionStats As RQSStats107.clsRQSQuestionStats = oStats.First().Item(vVersionKey).Questions.Item(vQuestionKey)
                    ' Ballot blocks sort answers by total and show neither the mean nor the
                    ' statistics.
                    PrintCondensedItemAnalysis(vVersionKey, iCurrentRow, 1, oSheet, oQuestion, oQuestionStats, False, False, True)
                    ' The Print routine leaves the row one past the block, so adding 2 leaves two
                    ' blank rows between blocks.
                    iCurrentRow += 2
                Next
            Next

            oSheet.AutofitColumn(1)
            ' Column 8 is the standard deviation label column when blocks start at column 1.
            oSheet.AutofitColumn(8)

            Return True
        Catch ex As Exception
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    Private Function ExportCondensedItemAnalysisStatistics(ByRef oSheet As IWorksheet) As Boolean
        Try
            ' Tests are rejected the same way as on the ballot sheet.
            If Me.IsTest() Then
                Throw New System.Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleCondensedTest))
            End If

            Dim iCurrentRow As Integer = 1

            oSheet.Name = My.Resources.ReportTitleCondensedItemAnalysisStatistics
            PrintTitle(My.Resources.ReportTitleCondensedItemAnalysisStatistics, iCurrentRow, oSheet, 9, 1)
            For Each vVersionKey As Object In oStats.First().Keys
                oRDD.Questions.VersionID = vVersionKey.ToString()
                PrintVersion(oSheet, vVersionKey, iCurrentRow, 1)
                For Each vQuestionKey As Object In oStats.First().Item(vVersionKey).Questions.Keys
                    Dim oQuestion As Question = oRDD.Questions(vQuestionKey)
                    If Not oQuestion.IncludeTally Then
                        Continue For
                    End If

                    Dim oQuestionStats As RQSStats107.clsRQSQuestionStats = oStats.First().Item(vVersionKey).Questions.Item(vQuestionKey)
                    ' The statistics blocks show the mean, median and standard deviation, with
                    ' answers in dictionary order.
                    PrintCondensedItemAnalysis(vVersionKey, iCurrentRow, 1, oSheet, oQuestion, oQuestionStats, True, True, False)
                    ' This leaves two blank rows between stacked blocks, as on the ballot sheet.
                    iCurrentRow += 2
                Next
            Next

            ' Fits the answer column and the standard deviation label column of blocks at column
            ' 1.
            oSheet.AutofitColumn(1)
            oSheet.AutofitColumn(8)

            Return True
        Catch ex As Exception
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    Private Function ExportCondensedItemAnalysis(ByRef oSheet As IWorksheet) As Boolean
        Try
            Dim iCurrentRow As Integer = 1
            ' Condensed blocks are five columns wide, so blocks at columns 1 and 7 leave column 6
            ' empty, and a title width of 11 spans both.
            Dim iChartCol1 As Integer = 1
            Dim iChartCol2 As Integer = 7
            Dim iNumOnRow As Integer, iNumOnColumn1 As Integer
            Dim bIsTest As Boolean = IsTest()

            oSheet.Name = My.Resources.ReportTitleCondensedItemAnalysis
            ' The title spans eleven columns so it covers both block columns.
            PrintTitle(My.Resources.ReportTitleCondensedItemAnalysis, iCurrentRow, oSheet, 11, 1)
            For Each vVersionKey As Object In oStats.First().Keys
                ' The counter restarts for each version, so every version's first block goes on
                ' the left.
                Dim iNumPrintedChartsOnRow As Integer = 0
                oRDD.Questions.VersionID = vVersionKey.ToString()

                PrintVersion(oSheet, vVersionKey, iCurrentRow, 1)
                Dim iCurrentTopRow As Integer = iCurrentRow
                For Each vQuestionKey As Object In oStats.First().Item(vVersionKey).Questions.Keys
                    Dim oQuestion As Question = oRDD.Questions.Item(vQuestionKey)

                    ' Can we print?
                    If bIsTest AndAlso Not oQuestion.IncludeGrade Then
                        Continue For
                    ElseIf Not bIsTest AndAlso Not oQuestion.IncludeTally Then
                        Continue For
                    End If

                    Dim oQuestionStats As RQSStats107.clsRQSQuestionStats = oStats.First().Item(vVersionKey).Questions.Item(vQuestionKey)
                    ' This follows the same pairing as the graph sheet. PrintCondensedItemAnalysis
                    ' leaves the row one past each block, so every gap here is one row larger.
                    iCurrentRow = iCurrentTopRow
                    If iNumPrintedChartsOnRow Mod 2 = 0 Then
                        ' Print On Column 1
                        PrintCondensedItemAnalysis(vVersionKey, iCurrentRow, iChartCol1, oSheet, oQuestion, oQuestionStats, False, True, False)
                        ' Holds the row just past the left block for comparison with the right
                        ' block.
                        iNumOnColumn1 = iCurrentRow
                    Else
                        ' Print On Column 2
                        PrintCondensedItemAnalysis(vVersionKey, iCurrentRow, iChartCol2, oSheet, oQuestion, oQuestionStats, False, True, False)
                        ' The next pair starts below the taller block of the pair, with blank rows
                        ' between.
                        iCurrentTopRow = Math.Max(iCurrentRow, iNumOnColumn1) + 2
                    End If
                    iNumPrintedChartsOnRow += 1
                    iNumOnRow += 1
                Next

                ' Moves below this version's blocks. An unpaired final left block is covered by
                ' iCurrentRow, and a completed pair by iCurrentTopRow - 2.
                iCurrentRow = Math.Max(iCurrentRow, iCurrentTopRow - 2) + 2
            Next

            oSheet.AutofitColumn(1)
            ' Column 7 holds the Response header and answer values of right-hand blocks.
            oSheet.AutofitColumn(iChartCol2)

            Return True
        Catch ex As Exception
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName().Name & "." & Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

End Class
