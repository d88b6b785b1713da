' Writes two survey statistics reports into Syncfusion XlsIO worksheets as part of the partial
' class Excel30. Each method throws when IsTest() is true, gives the sheet the report title as its
' name, writes the title with PrintTitle, builds a header block, and then writes one row per
' question. Rows follow the key order of oStats.First().First().Questions, skipping questions
' whose oRDD entry has IncludeTally unset. Each key is also looked up in oRDD.Questions, so both
' collections must share keys. Any exception goes to HandleError with code 9000, and the method
' returns False instead of rethrowing.
Option Strict Off
Option Explicit On

Imports Syncfusion.XlsIO

Partial Public Class Excel30

#Region " Private Declarations "

	'	Error record object.
	'---------------------------------------------------------------------

	' Stats object
	'---------------------------------------------------------------------

#End Region

#Region " BasicItemAnalysis "

	''' <summary>
	''' Export passed BasicItemAnalysis report with Statistics into the designated worksheet
	''' </summary>
	''' <param name="oSheet">The Excel worksheet to place the basic item analysis report.</param>
	''' <returns>True if the script was run succefully</returns>
	Private Function ExportBasicItemAnalysisWithStatistics(ByRef oSheet As IWorksheet) As Boolean

		' The test-mode guard below throws inside this Try, so it ends in the same Catch and
		' returns False.
		Try

			If IsTest() Then
				Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleCondensedTest))
			End If

			Dim sCurrQstNm As String = String.Empty
			Dim lRow As Integer = 1, lCol As Integer = 1

			Dim lNumMaxAnswers As Integer

			Dim var As Object

			' The widest answer list is taken over every question in oRDD, tallied or not, and
			' this width sets the column count.
			For Each var In oRDD.Questions.Keys
				lNumMaxAnswers = Math.Max(lNumMaxAnswers, oRDD.Questions(CType(var, String)).Answers.Count)
			Next

			' With no answers on any question, no title or sheet name is written and the method
			' reports failure.
			If lNumMaxAnswers = 0 Then
				Return False
			End If

			' Column 1 holds the question, columns 2 to N+1 hold answer frequencies, and four
			' summary columns follow. For example, with N = 5, Total is column 7, Mean 8, Median 9
			' and StdDev 10.
			Dim lColTot As Integer = lNumMaxAnswers + 2
			Dim lColMean As Integer = lNumMaxAnswers + 3
			Dim lColMedian As Integer = lNumMaxAnswers + 4
			Dim lColStdDev As Integer = lNumMaxAnswers + 5

			' After the decrement, lNumMaxAnswers + 2 is the last frequency column and 6 +
			' lNumMaxAnswers is the StdDev column. With N = 5 that gives 4, so frequencies merge
			' over columns 2 to 6 and lLastColumn is 10.
			lNumMaxAnswers -= 1

			Dim lLastColumn As Integer = 6 + lNumMaxAnswers

			PrintTitle(My.Resources.ReportTitleBasicItemAnalysisStatistics, lRow, oSheet, lLastColumn)

			CType(oSheet, ITabSheet).Name = My.Resources.ReportTitleBasicItemAnalysisStatistics

			' Borders and row striping are measured from this first header row.
			Dim lBodyStartRow As Integer = lRow

			' The header spans two rows. The question and summary labels are merged down both
			' rows, and the frequency label covers only the first. The first pass of the loop
			' writes answer labels into the second row.
			oSheet(lRow, 1, lRow + 1, 1).Merge()
			FillCellWithText(oSheet, lRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

			oSheet(lRow, 2, lRow, lNumMaxAnswers + 2).Merge()
			FillCellWithText(oSheet, lRow, 2, My.Resources.ResponseFrequency, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)

			oSheet(lRow, lColTot, lRow + 1, lColTot).Merge()
			FillCellWithText(oSheet, lRow, lColTot, My.Resources.Total, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)
			oSheet(lRow, lColMean, lRow + 1, lColMean).Merge()
			FillCellWithText(oSheet, lRow, lColMean, My.Resources.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)
			oSheet(lRow, lColMedian, lRow + 1, lColMedian).Merge()
			FillCellWithText(oSheet, lRow, lColMedian, My.Resources.Median, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)
			oSheet(lRow, lColStdDev, lRow + 1, lColStdDev).Merge()
			FillCellWithText(oSheet, lRow, lColStdDev, My.Resources.StandardDev, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)
			CType(oSheet(lRow, 1, lRow + 1, lLastColumn).CellStyle, IExtendedFormat).Color = HeaderBackgroundColor


			lCol = 3

			For Each var In oStats.First().First().Questions.Keys
				Dim oQuestion As RQSRdd100.clsRQSRDDQuestion = oRDD.Questions(CType(var, String))
				If oQuestion.IncludeTally Then
					Dim oStatsQuestion As RQS101U.clsRQSQuestionStats = oStats.First().First().Questions(CType(var, String))
					lRow += 1
					' An answer-label row is written only when the tab-joined answer values differ
					' from the last tallied question's. Consecutive questions on the same scale
					' share one label row. Each label row takes header colour and pushes the data
					' row down by one.
					If sCurrQstNm = CType(oQuestion.Answers, RQSRdd100._clsRQSRDDAnswers).ValuesAsString(vbTab) Then
						'Same
					Else
						lCol = 1
						' Labels start in column 2, in the key order of the RDD answers.
						For Each var1 In oQuestion.Answers.Keys
							lCol += 1
							FillCellWithText(oSheet, lRow, lCol, oQuestion.Answers(CType(var1, String)).Value, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
						Next
						CType(oSheet(lRow, 1, lRow, lLastColumn).CellStyle, IExtendedFormat).Color = HeaderBackgroundColor
						lRow += 1
						sCurrQstNm = CType(oQuestion.Answers, RQSRdd100._clsRQSRDDAnswers).ValuesAsString(vbTab)
					End If

					FillCellWithText(oSheet, lRow, 1, oQuestion.Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

					' Percentages are placed in the key order of the statistics answers, also from
					' column 2. They line up under the labels only if both collections list
					' answers in the same order.
					lCol = 2
					For Each var1 In oStatsQuestion.Answers.Keys
						FillCellWithValue(oSheet, lRow, lCol, oStatsQuestion.Answers(CType(var1, String)).Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
						lCol += 1
					Next

					' The Total column shows the valid response count as a whole number, not a
					' percentage.
					FillCellWithValue(oSheet, lRow, lColTot, oStatsQuestion.NumValid, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
					FillCellWithValue(oSheet, lRow, lColMean, oStatsQuestion.QuestionMean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, lColMedian, oStatsQuestion.QuestionMedian, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, lColStdDev, oStatsQuestion.QuestionStandardDeviation, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

					' Striping depends on the offset from lBodyStartRow, and label rows count
					' toward it. For example, with a start of 3, a data row at 6 (offset 3) gets
					' AnswerListColor and a data row at 5 does not.
					If (lRow - lBodyStartRow) Mod 2 = 1 Then
						CType(oSheet(lRow, 1, lRow, lLastColumn).CellStyle, IExtendedFormat).Color = AnswerListColor
					End If
				End If
			Next

			' The borders cover the header through the last row written, which is the header's
			' last row if no question is tallied.
			oSheet(lBodyStartRow, 1, lRow, lLastColumn).BorderAround(ExcelLineStyle.Medium)
			oSheet(lBodyStartRow, 1, lRow, lLastColumn).BorderInside(ExcelLineStyle.Thin)

			' Autofit runs last so that widths reflect every written value.
			oSheet.UsedRange.AutofitColumns()

			Return True

		Catch ex As Exception
			' HandleError receives a line number parsed from the exception text and the method
			' name qualified by the assembly name.
			HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
			Return False
		End Try

	End Function

	''' <summary>
	''' Export the Item Statistics report with summary, descriptive and percentile statistics into the designated worksheet
	''' </summary>
	''' <param name="oSheet">The Excel worksheet to place the item statistics report</param>
	''' <returns>True if the report was exported successfully</returns>
	Private Function ExportItemStatistics(ByRef oSheet As IWorksheet) As Boolean

		Try

			If IsTest() Then
				Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleCondensedTest))
			End If

			Dim lRow As Integer = 1, lCol As Integer = 1

			' The layout is a fixed 15 columns in four groups: question (1 to 3), summary (4 to
			' 7), descriptive (8 to 11) and percentiles (12 to 15). The same group boundaries
			' recur in the merges and borders below.
			PrintTitle(My.Resources.ReportTitleItemStatistics, lRow, oSheet, 15)

			CType(oSheet, ITabSheet).Name = My.Resources.ReportTitleItemStatistics

			Dim lBodyStartRow As Integer = lRow

			' The first header row merges each group's columns under one bold 12-point caption.
			oSheet(lRow, 1, lRow, 3).Merge()
			FillCellWithText(oSheet, lRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			CType(oSheet(lRow, 1).CellStyle, IExtendedFormat).Font.Bold = True
			CType(oSheet(lRow, 1).CellStyle, IExtendedFormat).Font.Size = 12
			oSheet(lRow, 4, lRow, 7).Merge()
			FillCellWithText(oSheet, lRow, 4, My.Resources.SummaryStats, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			CType(oSheet(lRow, 4).CellStyle, IExtendedFormat).Font.Bold = True
			CType(oSheet(lRow, 4).CellStyle, IExtendedFormat).Font.Size = 12
			oSheet(lRow, 8, lRow, 11).Merge()
			FillCellWithText(oSheet, lRow, 8, My.Resources.DescriptiveStats, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			CType(oSheet(lRow, 8).CellStyle, IExtendedFormat).Font.Bold = True
			CType(oSheet(lRow, 8).CellStyle, IExtendedFormat).Font.Size = 12
			oSheet(lRow, 12, lRow, 15).Merge()
			FillCellWithText(oSheet, lRow, 12, My.Resources.Percentiles, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			CType(oSheet(lRow, 12).CellStyle, IExtendedFormat).Font.Bold = True
			CType(oSheet(lRow, 12).CellStyle, IExtendedFormat).Font.Size = 12

			oSheet(lRow, 1, lRow, 15).BorderAround(ExcelLineStyle.Medium)


			' The second header row gives each of the 15 columns its own label. lCol steps from 1
			' to 15 in the same order as the value columns written per question.
			lRow += 1

			FillCellWithText(oSheet, lRow, lCol, My.Resources.Item, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.SampleSize, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.Excluded, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.Variance, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.StdD, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.StdErr, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.Skewness, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.Kurtosis, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.TValue, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.MAD, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.Percentile25, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.Median, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.Percentile75, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			lCol += 1
			FillCellWithText(oSheet, lRow, lCol, My.Resources.IQR, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
			' The colour range spans both header rows, because lCol is 15 after the last label.
			CType(oSheet(lBodyStartRow, 1, lRow, lCol).CellStyle, IExtendedFormat).Color = HeaderBackgroundColor

			oSheet(lRow, 1, lRow, 15).BorderAround(ExcelLineStyle.Medium)


			' Only tallied questions produce rows, using the same key-matching rule as the basic
			' item analysis.
			For Each var As Object In oStats.First.First.Questions.Keys
				If oRDD.Questions(CType(var, String)).IncludeTally Then
					Dim oStatsQuestion As RQS101U.clsRQSQuestionStats = oStats.First().First().Questions(CType(var, String))
					lRow += 1

					FillCellWithText(oSheet, lRow, 1, oRDD.Questions(CType(var, String)).Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
					FillCellWithValue(oSheet, lRow, 2, oStatsQuestion.NumValid, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
					' Excluded is the sum of blank, multiple, missing and not-applicable counts.
					' For example, 2 blank, 1 multiple, 0 missing and 3 NA give 6.
					FillCellWithValue(oSheet, lRow, 3, oStatsQuestion.Blank.Total + oStatsQuestion.Multiple.Total + oStatsQuestion.Missing.Total + oStatsQuestion.NumNA, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
					FillCellWithValue(oSheet, lRow, 4, oStatsQuestion.QuestionMean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 5, oStatsQuestion.QuestionVariance, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 6, oStatsQuestion.QuestionStandardDeviation, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 7, oStatsQuestion.QuestionStandardError, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 8, oStatsQuestion.QuestionSkewness, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 9, oStatsQuestion.QuestionKurtosis, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 10, oStatsQuestion.QuestionTValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 11, oStatsQuestion.QuestionMeanAbsDev, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

					FillCellWithValue(oSheet, lRow, 12, oStatsQuestion.Question25Percentile, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 13, oStatsQuestion.QuestionMedian, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 14, oStatsQuestion.Question75Percentile, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					FillCellWithValue(oSheet, lRow, 15, oStatsQuestion.QuestionInterQuartileRange, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					' This sets the sample-size and excluded cells to "#0" after they were written
					' with WholeNumberFormat, and is the later of the two assignments.
					oSheet(lRow, 2, lRow, 3).NumberFormat = "#0"
				End If
			Next

			' Each group is boxed from its caption row down to the last question row, so the group
			' borders match the header merges.
			oSheet(lBodyStartRow, 1, lRow, 3).BorderAround(ExcelLineStyle.Medium)
			oSheet(lBodyStartRow, 4, lRow, 7).BorderAround(ExcelLineStyle.Medium)
			oSheet(lBodyStartRow, 8, lRow, 11).BorderAround(ExcelLineStyle.Medium)
			oSheet(lBodyStartRow, 12, lRow, 15).BorderAround(ExcelLineStyle.Medium)

			oSheet.UsedRange.AutofitColumns()

			Return True

		Catch ex As Exception
			' The error path matches the other report, returning False after HandleError.
			HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
			Return False
		End Try

	End Function

#End Region

End Class
