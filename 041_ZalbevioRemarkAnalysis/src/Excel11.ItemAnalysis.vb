Imports Zalbevio.Remark.AnswerKey
Imports Syncfusion.XlsIO

Partial Public Class Excel11

    ''' <summary>
    ''' The survey answer that scores no value (its numeric value is not a number), which the
    ''' survey values block treats like a missing response.
    ''' </summary>
    Private Function IsMatch(ByVal oAnswer As Answer) As Boolean
        ' IsNumeric also accepts strings that convert to numbers, so a text value such as "3"
        ' counts as scored here, not as a match.
        Return Not IsNumeric(oAnswer.NumericValue)
    End Function

    ''' <summary>
    ''' Writes one question block four columns wide, as Excel102 lays it out: a banner with the
    ''' question name, a Response/Percent list over the Data sheet, then the correct answer (tests)
    ''' or the mean (surveys), with a chart of the percentages beside them. iCurrentRow is left on
    ''' that last row.
    ''' </summary>
    Private Function PrintItemAnalysisGraph(ByRef iCurrentRow As Integer, ByVal iCurrentCol As Integer, ByRef oSheet As IWorksheet, ByVal oQuestion As Question) As Boolean
        Try
            Dim iOpeningRow As Integer = iCurrentRow
            Dim iOpeningColumn As Integer = iCurrentCol
            ' The block is four columns wide: the first two hold the chart and, at the bottom, the
            ' correct answer or mean label and value; the last two hold the Response and Percent
            ' list.
            Dim iEndColumn As Integer = iCurrentCol + 3

            oSheet.Range(iOpeningRow, iOpeningColumn, iOpeningRow, iEndColumn).Merge()
            oSheet.Range(iOpeningRow, iOpeningColumn, iOpeningRow, iEndColumn).BorderAround(ExcelLineStyle.Thin)
            oSheet(iCurrentRow, iCurrentCol).Text = oQuestion.Name
            iCurrentRow += 1

            oSheet(iCurrentRow, iOpeningColumn + 2).Text = My.Resources.Resources.Response
            oSheet(iCurrentRow, iOpeningColumn + 3).Text = My.Resources.Resources.Percent
            oSheet(iCurrentRow, iOpeningColumn + 2, iCurrentRow, iOpeningColumn + 3).HorizontalAlignment = ExcelHAlign.HAlignCenter
            iCurrentRow += 1

            Dim iAnswerListStartingRow As Integer = iCurrentRow
            For Each oAnswer In oQuestion.Answers
                ' Each response is read from the question's named list on the Data sheet by its
                ' 1-based position, so the order of Answers must match that list's order.
                Dim sResponse As String = "INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & ")"
                oSheet(iCurrentRow, iOpeningColumn + 2).Formula = sResponse
                ' The percent is this response's count over the non-empty cells in the question's
                ' range; for example, 6 of 24 gives 25. With no non-empty cells, Excel shows a
                ' divide-by-zero error here.
                oSheet(iCurrentRow, iOpeningColumn + 3).Formula = "COUNTIF(Data!" & oQuestion.Reference & "," & sResponse & ")/COUNTA(Data!" & oQuestion.Reference & ")*100"
                oSheet(iCurrentRow, iOpeningColumn + 3).NumberFormat = My.Resources.Resources.DecimalFormat
                ' The first answer row is two rows below the banner, so the first, third and later
                ' odd-numbered answers are shaded.
                If (iCurrentRow - iOpeningRow) Mod 2 = 0 Then
                    oSheet.Range(iCurrentRow, iOpeningColumn + 2, iCurrentRow, iOpeningColumn + 3).CellStyle.Color = AnswerListColor
                End If
                iCurrentRow += 1
            Next

            ' For a test, _QuestionColumns gives this question's position within the answer key
            ' row on the Data sheet. For a survey, the cell shows the question's named mean cell
            ' instead.
            If IsTest Then
                oSheet(iCurrentRow, iOpeningColumn).Text = My.Resources.Resources.CorrectAnswer & ":"
                oSheet(iCurrentRow, iOpeningColumn + 1).Formula = "INDEX(Data!" & My.Resources.Resources.AnswerKeyExcelName & "," & _QuestionColumns(oQuestion.Reference) & ")"
            Else
                oSheet(iCurrentRow, iOpeningColumn).Text = My.Resources.Resources.Mean & ":"
                oSheet(iCurrentRow, iOpeningColumn + 1).Formula = "Data!" & My.Resources.Resources.MeanExcelName & oQuestion.Reference
                oSheet(iCurrentRow, iOpeningColumn + 1).NumberFormat = My.Resources.Resources.DecimalFormat
                oSheet(iCurrentRow, iOpeningColumn + 1).HorizontalAlignment = ExcelHAlign.HAlignLeft
            End If

            Dim oChart As IChartShape = oSheet.Charts.Add()
            ' A fixed 0 to 100 axis makes bar heights comparable between questions, since every
            ' value is a percentage.
            oChart.PrimaryValueAxis.MinimumValue = 0
            oChart.PrimaryValueAxis.MaximumValue = 100
            Dim oChartSerie As IChartSerie = oChart.Series.Add()
            ' The series covers exactly one row per answer, starting at the first response row.
            oChartSerie.Values = oSheet.Range(iAnswerListStartingRow, iOpeningColumn + 3, iAnswerListStartingRow + oQuestion.Answers.Count - 1, iOpeningColumn + 3)
            oChartSerie.SerieFormat.CommonSerieOptions.IsVaryColor = True
            oChart.PrimaryValueAxis.Visible = False
            oChart.PrimaryCategoryAxis.Visible = False
            oChart.HasLegend = False
            ' The chart fills the space from the row under the banner down to the correct answer
            ' or mean row, so it sits beside the list.
            oChart.TopRow = iOpeningRow + 1
            oChart.BottomRow = iCurrentRow
            oChart.LeftColumn = iOpeningColumn
            oChart.RightColumn = iOpeningColumn + 2

            ' The medium outline runs around the whole block, from the banner down to the last
            ' row.
            oSheet.Range(iOpeningRow, iOpeningColumn, iCurrentRow, iEndColumn).BorderAround(ExcelLineStyle.Medium)
            Return True
        Catch ex As Exception
            ' The error is logged with code 9000 and False is returned; cells already written stay
            ' on the sheet.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lays the graded objective questions out in two columns (1 and 7), as Excel102 does: each
    ''' block holds the question text, then Response, Frequency and Percent over the Data sheet with
    ''' a data bar of the percentage.
    ''' </summary>
    Private Function ExportCondensedItemAnalysis(ByRef oSheet As IWorksheet, ByRef oAnswerKey As Key) As Boolean
        Try
            oSheet.Name = My.Resources.Resources.CondensedItemAnalysis
            Dim iCurrentRow As Integer = 1
            ' The eleven-column title spans both block columns: 1 to 5 and 7 to 11, with column 6
            ' left empty as a gap.
            PrintTitle(My.Resources.Resources.CondensedItemAnalysis, iCurrentRow, oSheet, 11)

            Dim iRowLeft As Integer = iCurrentRow
            Dim iRowRight As Integer
            Dim iPrintCount As Integer = 0
            For Each oQuestion As Question In oAnswerKey.Questions
                ' A skipped question does not advance iPrintCount, so the next question that is
                ' printed takes its left or right slot.
                If oQuestion.IsGradedSubjective OrElse oQuestion.Answers.Count = 0 Then Continue For
                ' Questions alternate between slots: even counts go left and odd counts go right.
                Dim iCol As Integer = If(iPrintCount Mod 2 = 0, 1, 7)
                ' Both blocks of a pair start on the same row, iRowLeft.
                iCurrentRow = iRowLeft

                oSheet.Range(iCurrentRow, iCol, iCurrentRow, iCol + 4).Merge()
                ' When Text is empty or whitespace, the question's Name is shown instead.
                oSheet(iCurrentRow, iCol).Text = If(String.IsNullOrWhiteSpace(oQuestion.Text), oQuestion.Name, oQuestion.Text)
                oSheet(iCurrentRow, iCol).CellStyle.WrapText = True
                iCurrentRow += 1
                oSheet(iCurrentRow, iCol).Text = My.Resources.Resources.Response
                oSheet(iCurrentRow, iCol + 1).Text = My.Resources.Resources.Frequency
                oSheet(iCurrentRow, iCol + 2).Text = My.Resources.Resources.Percent
                oSheet(iCurrentRow, iCol, iCurrentRow, iCol + 4).CellStyle.Color = HeaderBackgroundColor
                oSheet(iCurrentRow, iCol, iCurrentRow, iCol + 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
                ' iFirstRow is the header row, so iFirstRow - 1 is the question text row where the
                ' outline starts.
                Dim iFirstRow As Integer = iCurrentRow
                For Each oAnswer In oQuestion.Answers
                    iCurrentRow += 1
                    Dim sResponse As String = "INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & ")"
                    oSheet(iCurrentRow, iCol).Formula = sResponse
                    oSheet(iCurrentRow, iCol + 1).Formula = "COUNTIF(Data!" & oQuestion.Reference & "," & sResponse & ")"
                    ' The percent divides the Frequency cell of the same row by the question's
                    ' non-empty count. For example, block column 1 on row 5 gives
                    ' "B5/COUNTA(...)*100".
                    oSheet(iCurrentRow, iCol + 2).Formula = GetExcelColumnChar(iCol + 1) & iCurrentRow & "/COUNTA(Data!" & oQuestion.Reference & ")*100"
                    oSheet(iCurrentRow, iCol + 2).NumberFormat = My.Resources.Resources.DecimalFormat
                    oSheet(iCurrentRow, iCol + 3, iCurrentRow, iCol + 4).Merge()
                    ' The merged bar cell repeats the percent so the data bar has a value to draw.
                    oSheet(iCurrentRow, iCol + 3).Formula = GetExcelColumnChar(iCol + 2) & iCurrentRow
                    PrintDataBar(oSheet, iCurrentRow, iCol + 3)
                    ' On tests, the correct response is shown in bold.
                    If IsTest AndAlso oAnswer.IsCorrect Then oSheet(iCurrentRow, iCol).CellStyle.Font.Bold = True
                Next
                oSheet(iFirstRow - 1, iCol, iCurrentRow, iCol + 4).BorderAround(ExcelLineStyle.Medium)
                iCurrentRow += 1

                ' After a left block, its end row is saved. After a right block, the next pair
                ' starts two rows below the taller of the two. For example, if the left ends at 9
                ' and the right at 12, the next pair starts at 14.
                If iPrintCount Mod 2 = 0 Then
                    iRowRight = iCurrentRow
                Else
                    iRowLeft = Math.Max(iCurrentRow, iRowRight) + 2
                End If
                iPrintCount += 1
            Next

            ' Only the Response columns of the two slots are autofitted; the other columns keep
            ' their widths.
            oSheet.AutofitColumn(1)
            oSheet.AutofitColumn(7)
            Return True
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

End Class
