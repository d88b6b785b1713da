' Builds two test-only worksheet reports with Syncfusion XlsIO: a per-student score table, and a
' grade-band frequency distribution with a chart. Both methods walk oRDD.Groups in order and lay
' each group out as a block to the right of the previous one, sharing the same top rows. Per-group
' figures come from oStats, keyed by the same group name. Row and column cursors advance as each
' cell is written, so the order of the writes defines the layout. Each method returns False on
' failure and logs through basError when an exception is thrown.
Option Explicit On

Imports Syncfusion.XlsIO
Imports System.Drawing
Imports System.Reflection

Partial Public Class Excel36

	'FIELD DECLARATIONS:

	'CLASS METHODS:
	Private Function ExportStudentStatistics(ByRef oSheet As IWorksheet) As Boolean

		'PURPOSE: Dump the Student Stats to the current Excel workbook
		'RECEIVES: oSheet=the current Excel worksheet
		'RETURNS: TRUE on success, FALSE otherwise

		Try
			' Only test data can produce this report; the exception is caught below, so the caller
			' just sees False.
			If Not IsTest() Then
				Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleStudentStats))
			End If

			Dim i As Integer
			Dim j As Integer
			j = 1
			i = 1

			' Number of respondent ID columns, kept at least 1 so the header loop, the Mean label
			' and the freeze point still have one column when no ID field exists.
			Dim iTotalColumns As Integer = Math.Max(oRDD.Questions.NumIDField(Nothing), 1)

			PrintTitle(My.Resources.ReportTitleStudentStats, j, oSheet, 1, 1)

			oSheet.Name = My.Resources.ReportTitleStudentStats

			j += 1

			Dim l As Integer
			Dim m As Integer
			Dim n As Integer

			' m is the group-name row shared by every group; the benchmark is written one row
			' above it.
			m = j

			For Each sGroup As String In oRDD.Groups.Keys
				Dim oGroup As Definition.Interop.Group = oRDD.Groups(sGroup)
				Dim oStatsGroup As RQSStats107.clsRQSGroupStats = oStats(sGroup)
				Dim oStatsTest As RQSStats107.clsRQSTestStats = oStatsGroup.Test

				' Every group restarts at row m and at the column where the previous group ended,
				' so groups sit side by side; l remembers this group's first column.
				j = m
				l = i

				Dim bDisplayPercent As Boolean = True
				Dim bDisplayObjective As Boolean = True
				Dim bDisplayGrade As Boolean = True
				Dim bDisplaySubjective As Boolean = True
				Dim bDisplayHighlight As Boolean = True
				' Highlighting is on unless the benchmark is RQSInvalidValue. RQSClassAverage
				' makes the group's own mean percent the benchmark, so a mean of 72.5 colours
				' every student bar against 72.5.
				Dim bHighlight As Boolean = oGroup.Benchmark <> RQSInvalidValue
				Dim dBenchmark As Double = If(oGroup.Benchmark = RQSClassAverage, oStatsTest.Percent, oGroup.Benchmark)

				' Without possible points there is no percent or grade to show.
				If oStatsTest.TotalPossiblePoints <= 0 Then
					bDisplayPercent = False
					bDisplayGrade = False
				End If

				bDisplayHighlight = oStatsTest.PossibleExtraCreditPoints > 0
				bDisplayObjective = oStatsTest.PossibleObjectivePoints > 0
				bDisplaySubjective = oStatsTest.PossibleSubjectivePoints > 0
				' The objective, subjective and extra-credit breakdown is kept only when at least
				' two of those kinds carry points; with just one, all three are hidden.
				If (If(bDisplayHighlight, 1, 0) + If(bDisplayObjective, 1, 0) + If(bDisplaySubjective, 1, 0)) = 1 Then
					bDisplayHighlight = False
					bDisplayObjective = False
					bDisplaySubjective = False
				End If

				FillCellWithText(oSheet, j, i, oGroup.Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
				j += 1

				' Only the leftmost group writes ID column headers; later groups have no ID
				' columns. The For loop leaves i at iTotalColumns + 1, the first statistic column.
				If i = 1 Then
					Dim iRecordingField As String
					iRecordingField = oRDD.Questions.NextIDField(Nothing)

					' Headers follow the question ID fields in order; once no field exists the
					' Students caption is used instead.
					For i = 1 To iTotalColumns
						FillCellWithText(oSheet, j, i, If(oRDD.Questions.Exists(iRecordingField), oRDD.Questions(iRecordingField).Name, My.Resources.Students), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

						iRecordingField = oRDD.Questions.NextIDField(iRecordingField)
					Next
				End If
				If bDisplayGrade Then
					FillCellWithText(oSheet, j, i, My.Resources.Grade, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
					i += 1
				End If

				' Total spans three columns: score, a one-wide slash column, and possible points.
				oSheet(j, i, j, i + 2).Merge()
				FillCellWithText(oSheet, j, i, My.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

				i += 3
				If bDisplayPercent Then
					' n keeps the first Percent column so the benchmark can be printed above it
					' once the block is finished.
					n = i
					' Percent spans two columns: the number, and a wide copy of it that carries a
					' data bar.
					oSheet(j, i, j, i + 1).Merge()
					FillCellWithText(oSheet, j, i, My.Resources.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

					oSheet(j, i + 1).ColumnWidth = 25

					i += 2
				End If
				If bDisplayObjective Then

					oSheet(j, i, j, i + 2).Merge()
					FillCellWithText(oSheet, j, i, My.Resources.Objective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

					i += 3
				End If
				If bDisplaySubjective Then
					oSheet(j, i, j, i + 2).Merge()
					FillCellWithText(oSheet, j, i, My.Resources.Subjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

					i += 3
				End If
				If bDisplayHighlight Then
					FillCellWithText(oSheet, j, i, My.Resources.ExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
					i += 1
				End If

				' Step back to the last written column so the header colouring covers exactly
				' columns l to i.
				i -= 1
				oSheet(j, l, j, i).CellStyle.Color = HeaderBackgroundColor
				oSheet(j, l, j, i).HorizontalAlignment = ExcelHAlign.HAlignCenter

				j += 1

				For Each oRespondentKey As Object In oStatsGroup.Respondents.Keys
					Dim oRespondent As RQSStats107.clsRQSRespondentStats = oStatsGroup.Respondents(CStr(oRespondentKey))
					' Each respondent row restarts at the group's first column.
					i = l

					' ID cells are written only in the first group, one per entry in
					' RespondentIDs.
					If i = 1 Then
						For Each sIDField As String In oRespondent.RespondentIDs.Keys
							FillCellWithText(oSheet, j, i, oRespondent.RespondentIDs(sIDField), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
							i += 1
						Next
					End If

					If bDisplayGrade Then
						FillCellWithText(oSheet, j, i, oRespondent.Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
						i += 1
					End If

					FillCellWithValue(oSheet, j, i, oRespondent.TotalScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
					i += 1
					FillCellWithText(oSheet, j, i, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
					oSheet(j, i).ColumnWidth = 1
					i += 1
					FillCellWithValue(oSheet, j, i, oRespondent.TotalPossiblePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
					i += 1

					If bDisplayPercent Then
						n = i
						FillCellWithValue(oSheet, j, i, oRespondent.PercentScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
						i += 1

						' The percent is written a second time so this copy can carry the data
						' bar, green at or above the benchmark and red below when highlighting is
						' on.
						FillCellWithValue(oSheet, j, i, oRespondent.PercentScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

						Dim iDataBar As IDataBar = PrintDataBar(oSheet, j, i)
						If bHighlight Then
							iDataBar.BarColor = If(oRespondent.PercentScore >= dBenchmark, BarGreenColor, BarRedColor)
						End If

						i += 1
					End If

					If bDisplayObjective Then
						FillCellWithValue(oSheet, j, i, oRespondent.ObjectiveScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
						i += 1
						FillCellWithText(oSheet, j, i, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
						oSheet(j, i).ColumnWidth = 1
						i += 1
						FillCellWithValue(oSheet, j, i, oRespondent.PossibleObjectivePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
						i += 1
					End If

					If bDisplaySubjective Then
						FillCellWithValue(oSheet, j, i, oRespondent.SubjectiveScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
						i += 1
						FillCellWithText(oSheet, j, i, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
						oSheet(j, i).ColumnWidth = 1
						i += 1
						FillCellWithValue(oSheet, j, i, oRespondent.PossibleSubjectivePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
						i += 1
					End If

					If bDisplayHighlight Then
						FillCellWithValue(oSheet, j, i, oRespondent.ExtraCreditScore, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
						i += 1
					End If

					i -= 1
					' Odd sheet rows are shaded to band the list.
					If j Mod 2 = 1 Then
						oSheet(j, l, j, i).CellStyle.Color = AnswerListColor
					End If

					j += 1

				Next

				' The mean row follows the last respondent; in the first group its label occupies
				' the ID columns.
				i = l
				If i = 1 Then
					FillCellWithText(oSheet, j, i, My.Resources.Mean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
					i += iTotalColumns
				End If

				If bDisplayGrade Then
					FillCellWithValue(oSheet, j, i, oStatsTest.Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					' Each column block is boxed from the group-name row m down to the mean row j.
					oSheet(m, i, j, i).BorderAround(ExcelLineStyle.Thin)
					i += 1
				End If

				oSheet(j, i, j, i + 2).Merge()
				FillCellWithValue(oSheet, j, i, oStatsTest.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
				oSheet(m, i, j, i + 2).BorderAround(ExcelLineStyle.Thin)
				i += 3

				If bDisplayPercent Then
					oSheet(m, i, j, i + 1).BorderAround(ExcelLineStyle.Thin)
					FillCellWithValue(oSheet, j, i, oStatsTest.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					i += 1
					FillCellWithValue(oSheet, j, i, oStatsTest.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

					Dim iDataBar As IDataBar = PrintDataBar(oSheet, j, i)
					' With a class-average benchmark the mean equals the benchmark by
					' construction, so the bar takes the neutral title colour instead of green or
					' red.
					If bHighlight AndAlso Not oGroup.Benchmark = RQSClassAverage Then
						iDataBar.BarColor = If(oStatsTest.Percent >= dBenchmark, BarGreenColor, BarRedColor)
					Else
						iDataBar.BarColor = TitleBackgroundColor
					End If

					i += 1
				End If

				If bDisplayObjective Then
					oSheet(j, i, j, i + 2).Merge()
					FillCellWithValue(oSheet, j, i, oStatsTest.MeanObjective, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					oSheet(m, i, j, i + 2).BorderAround(ExcelLineStyle.Thin)
					i += 3
				End If

				If bDisplaySubjective Then
					oSheet(j, i, j, i + 2).Merge()
					FillCellWithValue(oSheet, j, i, oStatsTest.MeanSubjective, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					oSheet(m, i, j, i + 2).BorderAround(ExcelLineStyle.Thin)
					i += 3
				End If

				If bDisplayHighlight Then
					FillCellWithValue(oSheet, j, i, oStatsTest.MeanExtraCredit, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

					oSheet(m, i, j, i).BorderAround(ExcelLineStyle.Thin)
					oSheet.AutofitColumn(i)
					i += 1
				End If

				' i becomes this group's last column for the merge and borders below.
				i -= 1

				oSheet(m, l, m, i).Merge()
				oSheet(m, l, m, i).HorizontalAlignment = ExcelHAlign.HAlignCenter
				oSheet(m, l, m, i).BorderAround(ExcelLineStyle.Thick)
				oSheet(m, l, j, i).BorderAround(ExcelLineStyle.Thick)
				oSheet(j, l, j, i).BorderAround(ExcelLineStyle.Medium)

				oSheet(j, l, j, i).CellStyle.Color = HeaderBackgroundColor

				' The next group starts in the column right after this one.
				i += 1

				'Print the Benchmark that was used
				If bHighlight Then
					' The benchmark sits one row above the group name, over the Percent columns.
					' dBenchmark is on a 0–100 scale, so it is divided by 100 before
					' PercentNumberFormat is applied; 75 becomes 0.75.
					If bDisplayPercent Then
						FillCellWithText(oSheet, m - 1, n, My.Resources.Benchmark & ": ", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
						FillCellWithValue(oSheet, m - 1, n + 1, dBenchmark / 100, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, PercentNumberFormat)
					End If
				End If
			Next

			' The title is rewritten at row 1 now that the last used column, i - 1, is known.
			PrintTitle(My.Resources.ReportTitleStudentStats, 1, oSheet, i - 1, 1)
			' Panes freeze at row 9 and just right of the ID columns, keeping IDs in view while
			' scrolling across groups.
			oSheet(9, iTotalColumns + 1).FreezePanes()

			For c As Integer = 1 To iTotalColumns
				oSheet.AutofitColumn(c)
			Next

			Return True
		Catch ex As Exception
			' Errors are logged with the assembly and method name, and the method reports failure
			' instead of rethrowing.
			basError.HandleError(oError, _
							 basError.GetLineNumber(ex.ToString), ex.ToString, _
							 System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & _
							 System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
			Return False
		End Try

	End Function

	Private Function ExportFrequencyDistribution(ByRef oSheet As IWorksheet) As Boolean

		'PURPOSE: Dump the Frequency Distribution Stats to the current Excel workbook
		'RECEIVES: oSheet=the current Excel worksheet
		'RETURNS: TRUE on success, FALSE otherwise

		Try
			If Not IsTest() Then
				Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleClassFreqDistr))
			End If

			Dim i As Integer
			Dim j As Integer = 1
			Dim k As Integer
			Dim l As Integer
			Dim m As Integer = 1
			Dim n As Integer
			Dim p As Double
			Dim q As Double

			' Gap between one band's start and the next band's upper bound, one unit in the last
			' shown decimal place: iDecimalPlaces = 2 builds "0.01". Below 1 the string
			' constructor throws, and the method returns False.
			Dim fInterval As Double = Val("0." & New String("0"c, iDecimalPlaces - 1) & "1")

			PrintTitle(My.Resources.ReportTitleClassFreqDistr, j, oSheet, 9, 1)

			oSheet.Name = My.Resources.ReportTitleClassFreqDistr

			' l is the header row shared by all groups; m is the next free column, so groups run
			' left to right.
			l = j
			For Each sGroup As String In oRDD.Groups.Keys
				Dim oStatsTest As RQSStats107.clsRQSTestStats = oStats(sGroup).Test

				' p is the upper percent bound of the current band, starting at 100; q is the
				' point total used to turn percents into raw points.
				p = 100
				q = oStatsTest.TotalPossiblePoints

				Dim fMean As Double = oStatsTest.Mean
				' Groups with no possible points get no block and use no columns.
				If q = 0 Then
					Continue For
				End If

				j = l
				i = m
				FillCellWithText(oSheet, j, m, oRDD.Groups(sGroup).Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
				' The mean percent goes in the block's last two columns, i + 7 and i + 8, on the
				' group-name row.
				FillCellWithText(oSheet, j, m + 7, My.Resources.MeanScore & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
				FillCellWithValue(oSheet, j, m + 8, oStatsTest.Percent / 100, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, PercentNumberFormat)
				j += 1
				FillCellWithText(oSheet, j, m, My.Resources.Grade, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
				' Nine columns per block: grade, percent range (start, separator, end), raw range
				' (start, separator, end), frequency, and percent of respondents.
				m += 1
				oSheet(j, m, j, m + 2).Merge()
				FillCellWithText(oSheet, j, m, My.Resources.PercentScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
				m += 3
				oSheet(j, m, j, m + 2).Merge()
				FillCellWithText(oSheet, j, m, My.Resources.RawScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
				m += 3
				FillCellWithText(oSheet, j, m, My.Resources.Frequency, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
				m += 1
				FillCellWithText(oSheet, j, m, My.Resources.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

				oSheet(j, i, j, m).BorderAround()
				oSheet(j, i, j, m).CellStyle.Color = HeaderBackgroundColor
				oSheet(j, i, j, m).HorizontalAlignment = ExcelHAlign.HAlignCenter

				' k is the first band row, used later for borders and chart ranges.
				k = j + 1

				Dim voGradeScale As Definition.Interop.GradeScale = Nothing
				' The group's own grade scale is used when present, otherwise the first defined
				' one. With none, the method returns False at once, without logging.
				If oRDD.GradeScales.Exists(oRDD.Groups(sGroup).GradeScaleID) Then
					voGradeScale = oRDD.GradeScales(oRDD.Groups(sGroup).GradeScaleID)
				ElseIf oRDD.GradeScales.HasAny() Then
					voGradeScale = oRDD.GradeScales.First
				End If

				If voGradeScale Is Nothing Then
					Return False
				End If

				' Each row's upper bound is the previous band's start minus fInterval, so the
				' scale is read highest first. With q = 50, fInterval = 0.01 and starts 90 then
				' 80, the rows read 90–100 (45–50 points) and 80–89.99 (40–44.995 points).
				For gs As Integer = 1 To voGradeScale.Count
					Dim sGrade As String = voGradeScale(gs - 1).Grade
					Dim q1 As Double = voGradeScale(gs - 1).StartValue

					m = i

					j += 1

					FillCellWithText(oSheet, j, m, sGrade, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
					m += 1
					FillCellWithValue(oSheet, j, m, q1, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					m += 1
					FillCellWithText(oSheet, j, m, My.Resources.DataInvalidChar, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
					oSheet.SetColumnWidth(m, 1)
					m += 1
					FillCellWithValue(oSheet, j, m, p, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					m += 1
					FillCellWithValue(oSheet, j, m, q1 / 100 * q, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					m += 1
					FillCellWithText(oSheet, j, m, My.Resources.DataInvalidChar, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
					oSheet.SetColumnWidth(m, 1)
					m += 1
					FillCellWithValue(oSheet, j, m, q * p / 100, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
					p = q1 - fInterval
					m += 1
					' Distribution keys run the other way: row gs reads key Count - gs + 1, so the
					' first row uses the highest key and the last row key "1". A missing key
					' counts as 0.
					n = If(oStatsTest.Distribution.Exists(CStr(voGradeScale.Count - gs + 1)), oStatsTest.Distribution(CStr(voGradeScale.Count - gs + 1)).Count, 0)
					FillCellWithValue(oSheet, j, m, n, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
					m += 1
					' Share of the group's respondents in this band on a 0–100 scale; 0 when the
					' group has no respondents, which avoids dividing by zero.
					FillCellWithValue(oSheet, j, m, If(oStats(sGroup).Respondents.HasAny(), n / oStats(sGroup).Respondents.Count * 100, 0), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
				Next

				' Each column group of the table is boxed from the first band row k to the last
				' band row j.
				m = i
				oSheet(k, m, j, m).BorderAround(ExcelLineStyle.Medium)
				m += 1
				oSheet(k, m, j, m + 2).BorderAround(ExcelLineStyle.Medium)
				m += 3
				oSheet(k, m, j, m + 2).BorderAround(ExcelLineStyle.Medium)
				m += 3
				oSheet(k, m, j, m).BorderAround(ExcelLineStyle.Medium)
				m += 1
				oSheet(k, m, j, m).BorderAround(ExcelLineStyle.Medium)
				m += 1

				Dim my_Chart As Syncfusion.XlsIO.IChartShape
				Dim my_Series As IChartSerie
				my_Chart = oSheet.Charts.Add()
				my_Series = my_Chart.Series.Add()
				' Categories come from the grade column and values from the percent-of-respondents
				' column i + 8, so each bar shows a band's share on the 0–100 axis.
				my_Chart.DataRange = oSheet(k, i, j, i)
				my_Series.Values = oSheet(k, i + 8, j, i + 8)
				my_Chart.ChartType = ExcelChartType.Column_Clustered

				my_Chart.HasLegend = False
				my_Series.SerieFormat.CommonSerieOptions.IsVaryColor = True
				my_Chart.PrimaryValueAxis.MaximumValue = 100
				' The chart fills the ten rows below the table and spans columns i to i + 9: the
				' block's nine columns plus the spare one.
				my_Chart.TopRow = j + 1
				my_Chart.BottomRow = j + 10
				my_Chart.LeftColumn = i
				my_Chart.RightColumn = m

				' One more step leaves column i + 9 free, so the next group starts at i + 10.
				m += 1
			Next

			' The title is redrawn across the sheet's used width once all blocks exist.
			PrintTitle(My.Resources.ReportTitleClassFreqDistr, 1, oSheet, oSheet.UsedRange.LastColumn, 1)

			Return True
		Catch ex As Exception
			basError.HandleError(oError, _
							 basError.GetLineNumber(ex.ToString), ex.ToString, _
							 System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & _
							 System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
			Return False
		End Try

	End Function

End Class
