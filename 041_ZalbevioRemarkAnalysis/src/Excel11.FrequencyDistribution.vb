' Builds the class frequency distribution sheet of a test report in a workbook through Syncfusion
' XlsIO. For every objective that has a grade scale, it writes a block of live formulas that read
' named ranges on the Data sheet. Each block holds a mean percent score and one row per grade with
' its percent and raw score band. Each row also holds the count of scores in that band and that
' count as a share of respondents, and a stacked column chart of the counts sits under the table.
' Blocks start on the same row and sit side by side, and any failure, including a report that is
' not a test, goes to HandleError and yields False.
Option Strict Off
Option Explicit On

Imports Syncfusion.XlsIO
Imports GA = Zalbevio.Remark.Analysis
Imports GR = Zalbevio.Remark
Imports RK = Zalbevio.Remark.AnswerKey

Partial Public Class Excel11

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?

#Region " Variable declarations"
	''' <summary>
	''' Passed to HandleError from the catch block below; nothing in this code assigns it.
	''' </summary>
	Dim oError As Object
#End Region

	Private Function ExportFrequencyDistribution(ByRef oSheet As IWorksheet, ByRef oAnswerkey As RK.Key) As Boolean
        ' Each block uses table columns 0 to 8 and ends its chart at column 9, so the next block
        ' starts 10 columns to the right.
        Const XOffset As Integer = 10
        Try

            ' Throwing here lands in the Catch, so a report that is not a test is logged and the
            ' function returns False.
            If Not IsTest Then Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ClassFreqDistrReport))

            Dim LeftBorder As Integer
            Dim ChartLeftBorder As Integer
            Dim TopBorder As Integer
            Dim MaxPercent As Double = 100
            Dim ChartShape As IChartShape
            Dim ChartSerie As IChartSerie

            TopBorder = 1
            LeftBorder = 1

            PrintTitle(My.Resources.ClassFreqDistrReport, TopBorder, oSheet, XOffset * oAnswerkey.Objectives.Count - 1, XOffset)

            oSheet.Name = My.Resources.ClassFreqDistrReport

            ' Holds the row where every objective block starts, which is why the blocks line up
            ' horizontally instead of stacking.
            Dim counter As Integer = TopBorder

            For Each objective As RK.Objective In oAnswerkey.Objectives
                MaxPercent = 100

                ' A skipped objective does not advance LeftBorder, so the next objective's block
                ' takes its columns.
                If objective.GradeScale.Count = 0 Then Continue For

                'Print out the objective with the average score
                TopBorder = counter

                ' Remembers the block's first column so each grade row, the borders and the chart
                ' can rewind to it.
                ChartLeftBorder = LeftBorder

                'Write header row
                oSheet(TopBorder, LeftBorder).Text = objective.Name
                oSheet(TopBorder, LeftBorder + 7).Text = My.Resources.MeanScore & ":"
                ' Gives the mean as a percent of the objective's possible points, for example an
                ' average of 36 out of 48 points shows 75.
                oSheet(TopBorder, LeftBorder + 8).Formula = "AVERAGE(Data!" & objective.Description & ")/Data" & "!" & My.Resources.TotalPossiblePointsExcelName & objective.Description & "*100"
                oSheet(TopBorder, LeftBorder + 8).NumberFormat = My.Resources.DecimalFormat

				TopBorder = TopBorder + 1
				'Writes column Headers
                oSheet(TopBorder, LeftBorder).Text = My.Resources.Grade

                LeftBorder = LeftBorder + 1
                oSheet(TopBorder, LeftBorder, TopBorder, LeftBorder + 2).Merge()
                oSheet(TopBorder, LeftBorder).Text = My.Resources.PercentScore

                LeftBorder = LeftBorder + 3
                oSheet(TopBorder, LeftBorder, TopBorder, LeftBorder + 2).Merge()
                oSheet(TopBorder, LeftBorder).Text = My.Resources.RawScore

                LeftBorder = LeftBorder + 3
                oSheet(TopBorder, LeftBorder).Text = My.Resources.Frequency

                LeftBorder = LeftBorder + 1
                oSheet(TopBorder, LeftBorder).Text = My.Resources.Percent

                'Set Color of the Header Background
                oSheet(TopBorder, ChartLeftBorder, TopBorder, LeftBorder).BorderAround()
                oSheet(TopBorder, ChartLeftBorder, TopBorder, LeftBorder).CellStyle.Color = HeaderBackgroundColor
                oSheet(TopBorder, ChartLeftBorder, TopBorder, LeftBorder).HorizontalAlignment = ExcelHAlign.HAlignCenter

                'Start printing out all the grades
                Dim ChartsTopRow As Integer = TopBorder + 1
                ' Column offsets from ChartLeftBorder are 0 grade, 1 percent from, 2 separator, 3
                ' percent to, 4 raw from, 5 separator, 6 raw to, 7 frequency and 8 percent.
                For Items As Integer = 1 To objective.GradeScale.Count
					LeftBorder = ChartLeftBorder
					TopBorder = TopBorder + 1

					'Grade
					oSheet(TopBorder, LeftBorder).Formula = "INDEX(Data!" & My.Resources.GradeTextExcelName & objective.Description & "," & Items & ")"
					LeftBorder = LeftBorder + 1

					'Grade score
					oSheet(TopBorder, LeftBorder).Formula = "INDEX(Data!" & My.Resources.GradeScoreExcelName & objective.Description & "," & Items & ")"
					oSheet(TopBorder, LeftBorder).NumberFormat = My.Resources.DecimalFormat
					oSheet(TopBorder, LeftBorder).HorizontalAlignment = ExcelHAlign.HAlignRight

					'Add it to the Percentage Score Column
					LeftBorder = LeftBorder + 1

					oSheet(TopBorder, LeftBorder).Text = My.Resources.DataInvalidChar
					oSheet(TopBorder, LeftBorder).HorizontalAlignment = ExcelHAlign.HAlignCenter

					'Percentage Score upper bound
					LeftBorder = LeftBorder + 1
					' The first grade's upper bound is 100, and each later grade ends 0.01 below
					' the previous row's lower percent, so a previous lower bound of 90 gives
					' 89.99.
					If Items = 1 Then
						'First item - should just be 100%
						oSheet(TopBorder, LeftBorder).Number = MaxPercent
					Else
						oSheet(TopBorder, LeftBorder).Formula = GetExcelColumnChar(LeftBorder - 2) & TopBorder - 1 & "-0.01"
					End If
					oSheet(TopBorder, LeftBorder).NumberFormat = My.Resources.DecimalFormat
					oSheet(TopBorder, LeftBorder).HorizontalAlignment = ExcelHAlign.HAlignLeft

					'Raw Score From
					LeftBorder = LeftBorder + 1
					' Scales the lower percent into points, for example 80 percent of 50 possible
					' points gives 40.
					oSheet(TopBorder, LeftBorder).Formula = GetExcelColumnChar(LeftBorder - 3) & TopBorder & "*Data!" & My.Resources.TotalPossiblePointsExcelName & objective.Description & "/100"
					oSheet(TopBorder, LeftBorder).NumberFormat = My.Resources.DecimalFormat
					oSheet(TopBorder, LeftBorder).HorizontalAlignment = ExcelHAlign.HAlignRight

					'----------------------------------------------------------------------
					'Separator column
					LeftBorder = LeftBorder + 1
					oSheet(TopBorder, LeftBorder).Text = My.Resources.DataInvalidChar
					oSheet(TopBorder, LeftBorder).HorizontalAlignment = ExcelHAlign.HAlignCenter

					'Raw Score To
					LeftBorder = LeftBorder + 1
					' Scales the upper percent from column 3 the same way, so 89.99 percent of 50
					' gives about 45.
					oSheet(TopBorder, LeftBorder).Formula = GetExcelColumnChar(LeftBorder - 3) & TopBorder & "*Data!" & My.Resources.TotalPossiblePointsExcelName & objective.Description & "/100"
					oSheet(TopBorder, LeftBorder).NumberFormat = My.Resources.DecimalFormat
					oSheet(TopBorder, LeftBorder).HorizontalAlignment = ExcelHAlign.HAlignLeft

					'Frequency
					LeftBorder = LeftBorder + 1
					If Items = 1 Then
						' The top grade counts every score at or above its raw lower bound, which
						' leaves it with no upper limit.
						oSheet(TopBorder, LeftBorder).Formula = "COUNTIF(Data!" & objective.Description & ","">=""&" & GetExcelColumnChar(LeftBorder - 3) & TopBorder & ")"
                        oSheet(TopBorder, LeftBorder).NumberFormat = My.Resources.DecimalFormat
                    Else
                        ' The difference of the two counts is the number of scores s with raw from
                        ' <= s < raw to for this row.
                        oSheet(TopBorder, LeftBorder).Formula = "COUNTIF(Data!" & objective.Description & ",""<""&" & GetExcelColumnChar(LeftBorder - 1) & TopBorder & ")-COUNTIF(Data!" & objective.Description & ",""<""&" & GetExcelColumnChar(LeftBorder - 3) & TopBorder & ")"
                        oSheet(TopBorder, LeftBorder).NumberFormat = My.Resources.DecimalFormat
                    End If

                    'Percent
                    LeftBorder = LeftBorder + 1
                    ' The respondent count is written into the formula as a literal when the sheet
                    ' is exported, and a count of zero makes the cell show a division error.
                    oSheet(TopBorder, LeftBorder).Formula = GetExcelColumnChar(LeftBorder - 1) & TopBorder & "/" & _NumRespondents & "*100"
                    oSheet(TopBorder, LeftBorder).NumberFormat = My.Resources.DecimalFormat
                Next

                ' Rewinds to the block's first column so the section borders use the same offsets
                ' as the rows.
                LeftBorder = ChartLeftBorder

                'Draw Borders around the grade section, the percent score section, the raw score section, the frequency, and the percent sections
                'Grade Section
                oSheet(ChartsTopRow, LeftBorder, TopBorder, LeftBorder).BorderAround(ExcelLineStyle.Medium)

                'Percent score section
                LeftBorder = LeftBorder + 1
                oSheet(ChartsTopRow, LeftBorder, TopBorder, LeftBorder + 2).BorderAround(ExcelLineStyle.Medium)

				'Raw score section
				LeftBorder = LeftBorder + 3
				oSheet(ChartsTopRow, LeftBorder, TopBorder, LeftBorder + 2).BorderAround(ExcelLineStyle.Medium)

				'Frequency section
				LeftBorder = LeftBorder + 3
				oSheet(ChartsTopRow, LeftBorder, TopBorder, LeftBorder).BorderAround(ExcelLineStyle.Medium)

				'Percent section
				LeftBorder = LeftBorder + 1
				oSheet(ChartsTopRow, LeftBorder, TopBorder, LeftBorder).BorderAround(ExcelLineStyle.Medium)

				'Draw Chart
				LeftBorder = LeftBorder + 1
				' The categories come from the grade column and the values from the frequency
				' column at offset 7, giving one column per grade with varied colours.
				ChartShape = oSheet.Charts.Add
				ChartSerie = ChartShape.Series.Add
				ChartShape.DataRange = oSheet(ChartsTopRow, ChartLeftBorder, TopBorder, ChartLeftBorder)
				ChartSerie.Values = oSheet(ChartsTopRow, ChartLeftBorder + 7, TopBorder, ChartLeftBorder + 7)
				ChartShape.ChartType = ExcelChartType.Column_Stacked
				ChartShape.HasLegend = False
				ChartShape.PrimaryCategoryAxis.CategoryLabels = oSheet(ChartsTopRow, ChartLeftBorder, TopBorder, ChartLeftBorder)
				ChartSerie.SerieFormat.CommonSerieOptions.IsVaryColor = True
				' Places the chart in the ten rows below the last grade row, across the block's
				' columns 0 to 9.
				ChartShape.TopRow = TopBorder + 1
				ChartShape.BottomRow = TopBorder + 10
				ChartShape.LeftColumn = ChartLeftBorder
				ChartShape.RightColumn = LeftBorder

				'Add an extra separator column
				LeftBorder = LeftBorder + 1
			Next

            ' Autofit runs once, after all blocks are written, so it sizes the columns to the
            ' widest content across every objective.
            oSheet.UsedRange.AutofitColumns()

            Return True
        Catch ex As Exception

            ' Logs the line number of the current frame, the message and the qualified method name
            ' with code 9000, and then the function reports failure by returning False.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)

            Return False
        End Try

    End Function

End Class
