' Builds the per-question item analysis on worksheets whose cells hold Excel formulas over named
' ranges on a sheet called Data, so the counts stay live in the workbook.
' PrintDetailedItemAnalysis writes one block per call: a heading, a table with one row per answer
' choice, a column chart of the percentages, then summary rows. It advances the caller's row index
' past the block so that repeated calls stack blocks down the sheet. ExportItemAnalysisGraph
' instead lays questions out in two columns through PrintItemAnalysisGraph. The IsTest flag
' switches both the column layout and the formulas used between test and survey output.
Imports System.Drawing
Imports Zalbevio.Remark.AnswerKey
Imports Syncfusion.XlsIO

Partial Public Class Excel11
#Region "Member Variables"

#End Region
#Region "Class Methods"

    ''' <summary>
    ''' Writes one question's block starting at iCurrentRowIndex and leaves the index two rows past
    ''' the block's last row, so the next block starts after one blank row. Returns False after
    ''' reporting through HandleError if any step throws; in that case the index may already have
    ''' moved part way through the block.
    ''' </summary>
    Private Function PrintDetailedItemAnalysis(ByRef iCurrentRowIndex As Integer, ByRef oSheet As IWorksheet, ByVal oQuestion As AnswerKey.Question, ByRef oAnswerKey As Key) As Boolean
        Try
            Dim iStartRowIndex As Integer = iCurrentRowIndex
            ' Denominator shared by every percentage in the block. It starts as the count of
            ' non-empty Data cells for the question.
            Dim sAnswerCountFormulaLogic As String = "COUNTA(Data!" & oQuestion.Reference & ")"

            Dim sAnswerCorrect As String = String.Empty
            Dim oCorrectAnswer = oQuestion.Answers.Find(Function(o) o.IsCorrect)
            If oCorrectAnswer IsNot Nothing Then sAnswerCorrect = oCorrectAnswer.Choice
            ' When a correct choice exists, cells exactly equal to it are subtracted from the
            ' denominator. Example: 50 non-empty cells, 30 of them equal to the correct choice,
            ' gives a denominator of 20.
            If Not String.IsNullOrWhiteSpace(sAnswerCorrect) Then
                sAnswerCountFormulaLogic = "(" & sAnswerCountFormulaLogic & "-COUNTIF(Data!" & oQuestion.Reference & ",""" & sAnswerCorrect & """))"
            End If

            oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 4).Merge()
            ' Falls back to the question name when its text is blank or whitespace.
            oSheet(iCurrentRowIndex, 1).Text = If(String.IsNullOrWhiteSpace(oQuestion.Text), oQuestion.Name, oQuestion.Text)

            If Not IsTest Then
                oSheet(iCurrentRowIndex, 5).Text = My.Resources.Resources.Mean & ":"
                oSheet(iCurrentRowIndex, 5).HorizontalAlignment = ExcelHAlign.HAlignRight
                ' iStartRowIndex still equals the heading row here, so the mean sits beside the
                ' question text. The named range is the mean prefix joined to the question
                ' reference.
                oSheet(iStartRowIndex, 6).Formula = "Data!" & My.Resources.Resources.MeanExcelName & oQuestion.Reference
                oSheet(iStartRowIndex, 6).HorizontalAlignment = ExcelHAlign.HAlignLeft
                oSheet(iStartRowIndex, 6).CellStyle.NumberFormat = My.Resources.Resources.DecimalFormat
            End If

            iCurrentRowIndex += 1
            oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 6).BorderAround(ExcelLineStyle.Medium)
            oSheet(iCurrentRowIndex, 1).Text = My.Resources.Resources.Response
            ' Column meaning depends on mode. A test uses Response, Frequency, Percent and
            ' PointBiserial, while a survey uses Response, Value, Frequency and Percent, which
            ' shifts the percent column from 3 to 4.
            oSheet(iCurrentRowIndex, 2).Text = If(IsTest, My.Resources.Resources.Frequency, My.Resources.Resources.Value)
            oSheet(iCurrentRowIndex, 3).Text = If(IsTest, My.Resources.Resources.Percent, My.Resources.Resources.Frequency)
            oSheet(iCurrentRowIndex, 4).Text = If(IsTest, My.Resources.Resources.PointBiserial, My.Resources.Resources.Percent)
            oSheet(iCurrentRowIndex, 5, iCurrentRowIndex, 6).Merge()
            oSheet(iCurrentRowIndex, 5).Text = My.Resources.Resources.Graph
            oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 5).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 6).CellStyle.Color = HeaderBackgroundColor

            iCurrentRowIndex += 1

            Dim iStartRowIndexAnswers As Integer = iCurrentRowIndex
            ' Reserves at least eleven answer rows so the chart has room even for short answer
            ' lists. Example: with the first answer on row 5, 4 answers give max(15, 8) = 15, and
            ' 14 answers give max(15, 18) = 18.
            Dim iMaxAnswerRowIndex As Integer = Math.Max(iCurrentRowIndex + 10, iCurrentRowIndex + oQuestion.Answers.Count - 1)

            For Each oAnswer In oQuestion.Answers
                ' Shows the answer's label by position in the question's possible-responses range;
                ' INDEX is 1-based, hence IndexOf + 1.
                oSheet(iCurrentRowIndex, 1).Formula = "INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & ")"
                If IsTest Then
                    oSheet(iCurrentRowIndex, 1).ConditionalFormats.AddCondition()
                    oSheet(iCurrentRowIndex, 1).ConditionalFormats(0).FormatType = ExcelCFType.Formula
                    ' Bolds the label when it occurs, by case-insensitive SEARCH, inside the
                    ' answer key entry for this question's column.
                    oSheet(iCurrentRowIndex, 1).ConditionalFormats(0).FirstFormula = "ISNUMBER(SEARCH(INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & "),INDEX(Data!" & My.Resources.Resources.AnswerKeyExcelName & "," & _QuestionColumns(oQuestion.Reference) & ")))"
                    oSheet(iCurrentRowIndex, 1).ConditionalFormats(0).IsBold = True
                    ' When any correct answer is accepted, only cells exactly equal to the choice
                    ' are counted.
                    If oQuestion.IsAnyCorrectAnswerAccepted Then
                        oSheet(iCurrentRowIndex, 2).Formula = "COUNTIF(Data!" & oQuestion.Reference & ",INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & "))"
                    Else
                        ' Otherwise an array formula counts every cell that contains the choice as
                        ' a substring, so one cell holding several marks adds to each choice it
                        ' contains.
                        oSheet(iCurrentRowIndex, 2).FormulaArray = "SUM(ISNUMBER(SEARCH(INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & "),Data!" & oQuestion.Reference & "))*1)"
                    End If
                    oSheet(iCurrentRowIndex, 3).Formula = GetExcelColumnChar(2) & iCurrentRowIndex & "/" & sAnswerCountFormulaLogic & "*100"
                    ' Point-biserial array formula for this choice, built against the first
                    ' objective's description.
                    oSheet(iCurrentRowIndex, 4).FormulaArray = BuildPointBiserialFormula(oQuestion.Reference, oAnswerKey.Objectives.First.Description, "INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & ")")
                    oSheet(iCurrentRowIndex, 4).HorizontalAlignment = ExcelHAlign.HAlignRight
                Else
                    oSheet(iCurrentRowIndex, 2).Formula = "INDEX(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & ")"
                    oSheet(iCurrentRowIndex, 3).Formula = "COUNTIF(Data!" & oQuestion.Reference & ",INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & "))"
                    ' Val reads only the leading numeric part of the string and yields 0 when
                    ' there is none. A choice matching the not-applicable value is greyed out and
                    ' gets no percent, which leaves its chart bar empty.
                    If oQuestion.NotApplicableResponseValue = Val(oAnswer.NumericValue) Then
                        oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 4).CellStyle.Font.Color = ExcelKnownColors.Grey_40_percent
                    Else
                        oSheet(iCurrentRowIndex, 4).Formula = "COUNTIF(Data!" & oQuestion.Reference & ",INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & "))/" & sAnswerCountFormulaLogic & "*100"
                    End If
                End If
                oSheet(iCurrentRowIndex, 2, iCurrentRowIndex, 4).NumberFormat = My.Resources.Resources.DecimalFormat
                ' Shades every second answer row (offsets 1, 3, …) across columns 1–5, leaving the
                ' chart columns' second half unshaded.
                If (iCurrentRowIndex - iStartRowIndexAnswers) Mod 2 = 1 Then oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 5).CellStyle.Color = AnswerListColor
                iCurrentRowIndex += 1
            Next

            ' Borders the whole reserved area through iMaxAnswerRowIndex, not only the rows
            ' actually filled.
            oSheet(iStartRowIndexAnswers, 1, iMaxAnswerRowIndex, 6).BorderAround(ExcelLineStyle.Medium)

            Dim oChart As IChartShape = oSheet.Charts.Add
            oChart.ChartType = ExcelChartType.Column_Clustered
            oChart.HasLegend = False
            ' A tick label spacing of 1 labels every choice, and a fixed axis maximum of 100 keeps
            ' charts of different questions on the same percent scale.
            oChart.PrimaryCategoryAxis.TickLabelSpacing = 1
            oChart.PrimaryValueAxis.MaximumValue = 100
            Dim oSerie As IChartSerie = oChart.Series.Add
            oSerie.SerieFormat.CommonSerieOptions.IsVaryColor = True
            ' Categories and values cover exactly the filled answer rows. The values are the
            ' percent column: column 3 for tests and column 4 for surveys.
            oSerie.CategoryLabels = oSheet(iStartRowIndexAnswers, 1, iStartRowIndexAnswers + oQuestion.Answers.Count - 1, 1)
            If IsTest Then
                oSerie.Values = oSheet(iStartRowIndexAnswers, 3, iStartRowIndexAnswers + oQuestion.Answers.Count - 1, 3)
            Else
                oSerie.Values = oSheet(iStartRowIndexAnswers, 4, iStartRowIndexAnswers + oQuestion.Answers.Count - 1, 4)
            End If
            ' The chart spans the reserved answer rows plus one and columns 5–7, overlapping the
            ' Graph header's merged columns.
            oChart.TopRow = iStartRowIndexAnswers
            oChart.BottomRow = iMaxAnswerRowIndex + 1
            oChart.LeftColumn = 5
            oChart.RightColumn = 7

            ' Jumps past any unused reserved rows before the summary.
            iCurrentRowIndex = iMaxAnswerRowIndex + 1
            If Not IsTest Then
                oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
                oSheet(iCurrentRowIndex, 1).Text = My.Resources.Resources.TotalValid
                ' Valid responses are the denominator minus blank, missing and multiple markers
                ' and minus cells beginning with "(", since "(*" is a COUNTIF wildcard pattern.
                oSheet(iCurrentRowIndex, 3).Formula = sAnswerCountFormulaLogic & "-COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseBlankExcelName & oQuestion.Reference & ")-COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseMissingExcelName & oQuestion.Reference & ")-COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseMultipleExcelName & oQuestion.Reference & ")-COUNTIF(Data!" & oQuestion.Reference & ",""(*"")"
                oSheet(iCurrentRowIndex, 4).Formula = GetExcelColumnChar(3) & iCurrentRowIndex & "/" & sAnswerCountFormulaLogic & "*100"
                oSheet(iCurrentRowIndex, 4).CellStyle.NumberFormat = My.Resources.Resources.DecimalFormat
                iCurrentRowIndex += 1
            End If

            ' Summary rows shift one column left in test mode, because the label is not merged
            ' across two columns there.
            If Not IsTest Then oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
            oSheet(iCurrentRowIndex, 1).Text = My.Resources.Resources.NoResponse
            oSheet(iCurrentRowIndex, If(IsTest, 2, 3)).Formula = "COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseBlankExcelName & oQuestion.Reference & ")"
            oSheet(iCurrentRowIndex, If(IsTest, 3, 4)).Formula = "COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseBlankExcelName & oQuestion.Reference & ")/" & sAnswerCountFormulaLogic & "*100"
            oSheet(iCurrentRowIndex, If(IsTest, 3, 4)).CellStyle.NumberFormat = My.Resources.Resources.DecimalFormat
            iCurrentRowIndex += 1

            If Not IsTest Then
                oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
                oSheet(iCurrentRowIndex, 1).Text = My.Resources.Resources.NumberMultiple
                ' Counts cells beginning with "(", the same pattern that was subtracted from the
                ' valid total.
                oSheet(iCurrentRowIndex, 3).Formula = "COUNTIF(Data!" & oQuestion.Reference & ",""(*"")"
                oSheet(iCurrentRowIndex, 4).Formula = "COUNTIF(Data!" & oQuestion.Reference & ",""(*"")/" & sAnswerCountFormulaLogic & "*100"
                oSheet(iCurrentRowIndex, 4).CellStyle.NumberFormat = My.Resources.Resources.DecimalFormat
                iCurrentRowIndex += 1
            End If

            If Not IsTest Then oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
            oSheet(iCurrentRowIndex, 1).Text = My.Resources.Resources.NumMissing
            ' Missing combines the missing-marker and multiple-marker counts.
            oSheet(iCurrentRowIndex, If(IsTest, 2, 3)).Formula = "COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseMissingExcelName & oQuestion.Reference & ")+COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseMultipleExcelName & oQuestion.Reference & ")"
            oSheet(iCurrentRowIndex, If(IsTest, 3, 4)).Formula = "(COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseMissingExcelName & oQuestion.Reference & ")+COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseMultipleExcelName & oQuestion.Reference & "))/" & sAnswerCountFormulaLogic & "*100"
            oSheet(iCurrentRowIndex, If(IsTest, 3, 4)).CellStyle.NumberFormat = My.Resources.Resources.DecimalFormat
            iCurrentRowIndex += 1

            If Not IsTest Then oSheet(iCurrentRowIndex, 1, iCurrentRowIndex, 2).Merge()
            oSheet(iCurrentRowIndex, 1).Text = My.Resources.Resources.Total
            oSheet(iCurrentRowIndex, If(IsTest, 2, 3)).Formula = sAnswerCountFormulaLogic
            ' Written as a constant rather than computed, so it does not reflect whether the rows
            ' above add up to 100.
            oSheet(iCurrentRowIndex, If(IsTest, 3, 4)).Number = 100
            oSheet(iCurrentRowIndex, If(IsTest, 3, 4)).CellStyle.NumberFormat = My.Resources.Resources.DecimalFormat

            ' The thick outer border runs from the heading row to the Total row across all six
            ' columns.
            oSheet(iStartRowIndex, 1, iCurrentRowIndex, 6).BorderAround(ExcelLineStyle.Thick)

            iCurrentRowIndex += 2

            Return True
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Names the sheet, prints the title, and then places each question that has answers
    ''' alternately in a left column at 1 and a right column at 6. Both questions of a pair start on
    ''' the same row. Returns False after HandleError on any exception.
    ''' </summary>
    Private Function ExportItemAnalysisGraph(ByRef oSheet As IWorksheet, ByRef oAnswerKey As Key) As Boolean
        Try
            Dim iCurrentRowIndex As Integer = 1
            Dim iCurrentColumnIndexRight As Integer = 6
            oSheet.Name = My.Resources.Resources.ItemAnalysisGraph
            PrintTitle(My.Resources.Resources.ItemAnalysisGraph, iCurrentRowIndex, oSheet, 9, 10)

            Dim iStartRowIndex As Integer = iCurrentRowIndex
            Dim iLastRowIndexLeft As Integer
            Dim iQuestionCounter As Integer

            For iQuestion = 0 To oAnswerKey.Questions.Count - 1
                If oAnswerKey.Questions(iQuestion).Answers.Count > 0 Then
                    iCurrentRowIndex = iStartRowIndex
                    ' Alternation uses the count of printed questions, not the loop index, so
                    ' skipped questions without answers do not break the left/right pattern.
                    If iQuestionCounter Mod 2 = 0 Then
                        PrintItemAnalysisGraph(iCurrentRowIndex, 1, oSheet, oAnswerKey.Questions(iQuestion))
                        iLastRowIndexLeft = iCurrentRowIndex
                    Else
                        PrintItemAnalysisGraph(iCurrentRowIndex, iCurrentColumnIndexRight, oSheet, oAnswerKey.Questions(iQuestion))
                        ' The next pair starts two rows below the taller of the pair. Example: if
                        ' the left question ends on row 20 and the right one on row 18, the next
                        ' pair starts on row 22. After an unpaired left question the start row is
                        ' not advanced, but no further questions follow it.
                        iStartRowIndex = Math.Max(iCurrentRowIndex, iLastRowIndexLeft) + 2
                    End If
                    iQuestionCounter += 1
                End If
            Next

            ' Only the two label columns are autofitted; the other columns keep their widths.
            oSheet.AutofitColumn(1)
            oSheet.AutofitColumn(iCurrentColumnIndexRight)
            Return True
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

#End Region
End Class
