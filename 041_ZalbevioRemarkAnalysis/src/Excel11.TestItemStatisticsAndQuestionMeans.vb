' Builds three statistics worksheets and a reliability formula for a workbook export. The cells
' get formulas that point into named ranges on a sheet called Data, not computed values, so every
' number is worked out when the workbook is opened. Each export method takes a worksheet and the
' answer key, writes a title through PrintTitle, and moves a row counter through the headers and
' one row per qualifying question. It then sets borders and column widths. On failure each export
' method passes the exception to basError.HandleError and returns False instead of rethrowing.
Option Strict Off
Option Explicit On
Imports System
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.AnswerKey
Imports Syncfusion.XlsIO
Imports System.Reflection

Partial Public Class Excel11

    ' Summary : Export the Excel 11 Test Item Statistics report
    '******************************************************************************
    Private Function ExportTestItemStatistics(ByRef oSheet As IWorksheet, ByRef oAnswerKey As Key) As Boolean
        ' The whole body sits in one Try, so any exception ends in the Catch and yields False,
        ' leaving a partly filled sheet. That includes the one thrown just below and one from a
        ' missing _QuestionColumns key.
        Try
            ' For forms that are not tests, the resource message gets the report name in place of
            ' its "#" placeholder, and the method fails through the Catch.
            If Me.IsTest = False Then
                Throw New Exception(My.Resources.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.Resources.TestItemStatsReport))
            End If

            Dim iCurrentRow As Integer = 1
            ' The header block starts at whatever row the counter holds after this call, which is
            ' why iHeaderBegin is read afterwards.
            Me.PrintTitle(My.Resources.Resources.TestItemStatsReport, iCurrentRow, oSheet, 9, 10)
            oSheet.Name = My.Resources.Resources.TestItemStatsReport

            'Print Headers
            Dim iHeaderBegin As Integer = iCurrentRow
            ' There are two header rows. The first groups columns 1-2, 3-6 and 7-9 under merged
            ' captions, and the second names each column; both rows are centred by this one call.
            oSheet.Range(iCurrentRow, 1, iCurrentRow + 1, 9).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRow, 1, iCurrentRow, 9).BorderAround(ExcelLineStyle.Medium)
            oSheet.Range(iCurrentRow, 1, iCurrentRow, 2).Merge()
            oSheet.Range(iCurrentRow, 1).Text = My.Resources.Resources.Question
            oSheet.Range(iCurrentRow, 3, iCurrentRow, 6).Merge()
            oSheet.Range(iCurrentRow, 3).Text = My.Resources.Resources.SummaryStats
            oSheet.Range(iCurrentRow, 7, iCurrentRow, 9).Merge()
            oSheet.Range(iCurrentRow, 7).Text = My.Resources.Resources.TestReliability

            iCurrentRow += 1
            oSheet.Range(iCurrentRow, 1, iCurrentRow, 9).BorderAround(ExcelLineStyle.Medium)
            ' Columns 8 and 9 share the percent-correct caption because column 8 holds the number
            ' and column 9 repeats it as a data bar.
            oSheet.Range(iCurrentRow, 8, iCurrentRow, 9).Merge()
            oSheet.Range(iCurrentRow, 1).Text = My.Resources.Resources.Question
            oSheet.Range(iCurrentRow, 2).Text = My.Resources.Resources.Points
            oSheet.Range(iCurrentRow, 3).Text = My.Resources.Resources.Graded
            oSheet.Range(iCurrentRow, 4).Text = My.Resources.Resources.Correct
            oSheet.Range(iCurrentRow, 5).Text = My.Resources.Resources.Incorrect
            oSheet.Range(iCurrentRow, 6).Text = If(IsTest, My.Resources.Resources.Missing, My.Resources.Resources.MissingNA)
            oSheet.Range(iCurrentRow, 7).Text = My.Resources.Resources.PointBiserial
            oSheet.Range(iCurrentRow, 8).Text = My.Resources.Resources.PercentCorrect

            ' Only graded objective questions get a row. Others are skipped without moving the
            ' counter, so the rows stay contiguous.
            For Each oQuestion As Question In oAnswerKey.Questions
                Dim sCalculateNumCorrectResponse As String
                Dim sCalculateNumGradedResponse As String
                If oQuestion.IsGradedObjective = True Then

                    ' FIND looks for each respondent's response text inside this question's key
                    ' cell, taken from the answer key range at the column index in
                    ' _QuestionColumns. Each match becomes 1 and the array SUM counts them. FIND
                    ' is case-sensitive, and a response that is a substring of the key counts as a
                    ' match.
                    If oQuestion.IsAnyCorrectAnswerAccepted = True Then
                        sCalculateNumCorrectResponse = "SUM(NOT(ISERROR(FIND(Data!" & oQuestion.Reference & ",INDEX(Data!" & My.Resources.Resources.AnswerKeyExcelName & "," & _QuestionColumns(oQuestion.Reference) & "))))*1)"
                    Else
                        ' One factor is built per possible answer. If the answer is absent from
                        ' the key, the response must not contain it (SEARCH, case-insensitive);
                        ' otherwise the factor is TRUE, which acts as 1 once multiplied. For key
                        ' "AC" and choices A to D, response "C" gives 1 and "AB" gives 0 on B.
                        sCalculateNumCorrectResponse = ""
                        For Each oAnswer As Answer In oQuestion.Answers
                            sCalculateNumCorrectResponse &= "*IF(NOT(ISNUMBER(SEARCH(INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & "),INDEX(Data!_ANSWER_KEY_," & _QuestionColumns(oQuestion.Reference) & ")))),NOT(ISNUMBER(SEARCH(INDEX(Data!" & My.Resources.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & "),Data!" & oQuestion.Reference & ")))*1,TRUE)"
                        Next
                        ' Every factor starts with "*", and Substring(1) drops the first one
                        ' before the SUM wraps them. This needs at least one answer in the loop
                        ' above. With no answers the string stays empty and the correct count
                        ' shows a dash.
                        sCalculateNumCorrectResponse = If(sCalculateNumCorrectResponse = "", "", "SUM(" & sCalculateNumCorrectResponse.Substring(1) & ")")
                    End If
                    ' Graded is the count of non-empty cells minus those equal to this question's
                    ' blank, missing and multiple markers. The parentheses matter because the text
                    ' is later both subtracted and subtracted from.
                    sCalculateNumGradedResponse = "(COUNTA(Data!" & oQuestion.Reference & ")-COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseBlankExcelName & oQuestion.Reference & ")-COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseMissingExcelName & oQuestion.Reference & ")-COUNTIF(Data!" & oQuestion.Reference & ",Data!" & My.Resources.Resources.ResponseMultipleExcelName & oQuestion.Reference & "))"

                    iCurrentRow += 1
                    oSheet.Range(iCurrentRow, 1).Text = oQuestion.Name
                    ' Points come from the correct-weight range at the same column index used for
                    ' the key.
                    oSheet.Range(iCurrentRow, 2).Formula = "INDEX(Data!" & My.Resources.Resources.CorrectWeightExcelName & "," & _QuestionColumns(oQuestion.Reference) & ")"
                    ' Column 3 counts every non-empty response cell, marker cells included, so it
                    ' can exceed the graded figure.
                    oSheet.Range(iCurrentRow, 3).Formula = "COUNTA(Data!" & oQuestion.Reference & ")"
                    If sCalculateNumCorrectResponse = "" Then
                        oSheet.Range(iCurrentRow, 4).Text = "-"
                    Else
                        ' Written as an array formula so the FIND or SEARCH tests run over the
                        ' whole response range rather than one implicit cell.
                        oSheet.Range(iCurrentRow, 4).FormulaArray = sCalculateNumCorrectResponse
                    End If
                    ' Incorrect is graded minus this row's column 4, so column 4 must already be
                    ' filled. Missing is _NumRespondents minus graded: 30 respondents with 26
                    ' graded gives 4. With no answers both cells show a dash.
                    If oQuestion.Answers.Count > 0 Then
                        oSheet.Range(iCurrentRow, 5).FormulaArray = sCalculateNumGradedResponse & "-" & GetExcelColumnChar(4) & iCurrentRow
                        oSheet.Range(iCurrentRow, 6).Formula = _NumRespondents & "-" & sCalculateNumGradedResponse
                    Else
                        oSheet.Range(iCurrentRow, 5).Text = "-"
                        oSheet.Range(iCurrentRow, 6).Text = "-"
                    End If

                    ' The point-biserial uses the first objective's description. First throws on
                    ' an empty objective list, which lands in the Catch.
                    oSheet.Range(iCurrentRow, 7).FormulaArray = BuildPointBiserialFormula(oQuestion.Reference, oAnswerKey.Objectives.First.Description, "Index(Data!" & My.Resources.Resources.AnswerKeyExcelName & "," & _QuestionColumns(oQuestion.Reference) & ")")

                    ' Percent correct divides the column 4 count by the non-empty response count
                    ' and scales it to 100, so 15 correct of 20 gives 75. Only the any-answer
                    ' branch writes it as an array formula.
                    If oQuestion.IsAnyCorrectAnswerAccepted = True Then
                        oSheet.Range(iCurrentRow, 8).FormulaArray = GetExcelColumnChar(4) & iCurrentRow & "/COUNTA(Data!" & oQuestion.Reference & ")*100"
                    Else
                        oSheet.Range(iCurrentRow, 8).Formula = GetExcelColumnChar(4) & iCurrentRow & "/COUNTA(Data!" & oQuestion.Reference & ")*100"
                    End If
                    ' Columns 7 and 8 share the decimal format. Column 9 just references column 8
                    ' so PrintDataBar can draw a bar beside the number.
                    oSheet.Range(iCurrentRow, 7, iCurrentRow, 8).NumberFormat = My.Resources.Resources.DecimalFormat
                    oSheet.Range(iCurrentRow, 9).Formula = GetExcelColumnChar(8) & iCurrentRow
                    PrintDataBar(oSheet, iCurrentRow, 9)

                    ' Shading follows the absolute row number, not the question index, so which
                    ' rows are shaded depends on where the title leaves the header.
                    If iCurrentRow Mod 2 = 0 Then
                        oSheet.Range(iCurrentRow, 1, iCurrentRow, 9).CellStyle.Color = AnswerListColor
                    End If
                    oSheet.Range(iCurrentRow, 1, iCurrentRow, 9).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet.Range(iCurrentRow, 1, iCurrentRow, 9).VerticalAlignment = ExcelVAlign.VAlignCenter
                End If
            Next

            ' Borders come after the loop because they need the last row. They frame the three
            ' header groups from the header down, and column 7 gets its own box below the first
            ' header row.
            oSheet.Range(iHeaderBegin, 1, iCurrentRow, 2).BorderAround(ExcelLineStyle.Medium)
            oSheet.Range(iHeaderBegin, 3, iCurrentRow, 6).BorderAround(ExcelLineStyle.Medium)
            oSheet.Range(iHeaderBegin, 7, iCurrentRow, 9).BorderAround(ExcelLineStyle.Medium)
            oSheet.Range(iHeaderBegin + 1, 7, iCurrentRow, 7).BorderAround(ExcelLineStyle.Medium)

            ' Autofit runs before the fixed widths so it cannot undo them; column 9 is widened to
            ' give the data bar room.
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(8, 7.0)
            oSheet.SetColumnWidth(9, 30.0)

            Return True
        Catch ex As Exception
            ' Sends the current line number, the assembly-qualified method name and code 9000 to
            ' the shared handler; the caller sees only False.
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly.GetName().Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ' Summary : Export the mean for each question
    '******************************************************************************
    Private Function ExportQuestionMean(ByRef oSheet As IWorksheet, ByRef oAnswerKey As Key) As Boolean
        Try
            Dim iCurrentRow As Integer = 1
            ' Seven columns are laid out: question, low, high and mean, then a three-cell scale of
            ' minimum value, bar and maximum value.
            Me.PrintTitle(My.Resources.Resources.QuestionMeanReport, iCurrentRow, oSheet, 7, 10)
            oSheet.Name = My.Resources.Resources.QuestionMeanReport

            'Print Headers
            Dim iHeaderBegin As Integer = iCurrentRow
            oSheet.Range(iCurrentRow, 1).Text = My.Resources.Resources.Question
            oSheet.Range(iCurrentRow, 1).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRow, 2).Text = My.Resources.Resources.Low
            oSheet.Range(iCurrentRow, 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRow, 3).Text = My.Resources.Resources.High
            oSheet.Range(iCurrentRow, 3).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRow, 4).Text = My.Resources.Resources.Mean
            oSheet.Range(iCurrentRow, 4).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRow, 5, iCurrentRow, 7).Merge()
            oSheet.Range(iCurrentRow, 1, iCurrentRow, 7).BorderAround(ExcelLineStyle.Medium)
            ' Only the header row gets the header colour; data rows get the alternating colour
            ' further down.
            oSheet.Range(iCurrentRow, 1, iCurrentRow, 7).CellStyle.Color = HeaderBackgroundColor

            For Each oQuestion As Question In oAnswerKey.Questions
                ' Questions without answers are left out entirely and take no row.
                If oQuestion.Answers.Count > 0 Then
                    iCurrentRow += 1
                    oSheet.Range(iCurrentRow, 1).Text = oQuestion.Name
                    oSheet.Range(iCurrentRow, 1).VerticalAlignment = ExcelVAlign.VAlignCenter
                    ' Low and High use the survey response values range, while the scale in
                    ' columns 5 to 7 uses the response values range. The two pairs therefore come
                    ' from different named ranges and can differ.
                    oSheet.Range(iCurrentRow, 2).Formula = "MIN(Data!" & My.Resources.Resources.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ")"
                    oSheet.Range(iCurrentRow, 2).VerticalAlignment = ExcelVAlign.VAlignCenter
                    oSheet.Range(iCurrentRow, 3).Formula = "MAX(Data!" & My.Resources.Resources.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ")"
                    oSheet.Range(iCurrentRow, 3).VerticalAlignment = ExcelVAlign.VAlignCenter
                    oSheet.Range(iCurrentRow, 4).Formula = "Data!" & My.Resources.Resources.MeanExcelName & oQuestion.Reference
                    oSheet.Range(iCurrentRow, 4).VerticalAlignment = ExcelVAlign.VAlignCenter
                    oSheet.Range(iCurrentRow, 4).NumberFormat = My.Resources.Resources.DecimalFormat
                    oSheet.Range(iCurrentRow, 5, iCurrentRow, 7).BorderAround(ExcelLineStyle.Thin)
                    ' Column 6 places the mean on the scale as a percentage. With values 1 to 5
                    ' and a mean of 3.5, (3.5-1)/(5-1)*100 gives 62.5, which the data bar then
                    ' draws. Equal MIN and MAX make the divisor zero.
                    oSheet.Range(iCurrentRow, 6).Formula = "(Data!" & My.Resources.Resources.MeanExcelName & oQuestion.Reference & "-MIN(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & "))/(MAX(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & ")-MIN(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & "))*100"

                    oSheet.Range(iCurrentRow, 5).Formula = "MIN(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & ")"
                    oSheet.Range(iCurrentRow, 5).HorizontalAlignment = ExcelHAlign.HAlignRight
                    oSheet.Range(iCurrentRow, 5).VerticalAlignment = ExcelVAlign.VAlignCenter

                    ' Add Conditional format
                    Dim oConditionalFormat As Syncfusion.XlsIO.IConditionalFormat = Nothing
                    ' The rule hatches the bar cell in 50 percent grey exactly when MAX equals
                    ' MIN, the case where column 6 divides by zero. StopIfTrue ends evaluation of
                    ' further conditional formats on the cell while that holds.
                    oConditionalFormat = oSheet.Range(iCurrentRow, 6).ConditionalFormats.AddCondition
                    With oConditionalFormat
                        .FirstFormula = "MAX(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & ")=MIN(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & ")"
                        .FillPattern = ExcelPattern.DarkDownwardDiagonal
                        .Color = Syncfusion.XlsIO.ExcelKnownColors.Grey_50_percent
                        .StopIfTrue = True
                        .FormatType = Syncfusion.XlsIO.ExcelCFType.Formula
                    End With
                    ' The data bar is added after the hatch rule, so the rule comes first on the
                    ' cell.
                    PrintDataBar(oSheet, iCurrentRow, 6)

                    oSheet.Range(iCurrentRow, 7).Formula = "MAX(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & ")"

                    oSheet.Range(iCurrentRow, 7).HorizontalAlignment = ExcelHAlign.HAlignLeft
                    oSheet.Range(iCurrentRow, 7).VerticalAlignment = ExcelVAlign.VAlignCenter

                    ' Shading covers columns 1 to 5 only, so the bar and maximum cells keep their
                    ' own look.
                    If iCurrentRow Mod 2 = 0 Then
                        oSheet.Range(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = AnswerListColor
                    End If
                End If
            Next

            ' The fixed widths follow autofit: narrow minimum and maximum cells around a wide bar
            ' column. The outer border spans the header to the last row, or only the header if no
            ' question had answers.
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(6, 30.0)
            oSheet.SetColumnWidth(5, 3.0)
            oSheet.SetColumnWidth(7, 3.0)
            oSheet.Range(iHeaderBegin, 1, iCurrentRow, 7).BorderAround(ExcelLineStyle.Medium)
            Return True
        Catch ex As Exception
            ' Same error path as the other exports: log through the shared handler and return
            ' False.
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly.GetName().Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ' Summary : Export the mean for the question grouped by analysis group
    '******************************************************************************
    Private Function ExportAnalysisGroup(ByRef oSheet As IWorksheet, ByRef oAnswerKey As Key) As Boolean
        Try
            Dim iCurrentRow As Integer = 1
            ' Five columns are used per block: question, mean, and the same minimum, bar and
            ' maximum scale.
            Me.PrintTitle(My.Resources.Resources.AnalysisGroupReport, iCurrentRow, oSheet, 5, 10)
            oSheet.Name = My.Resources.Resources.AnalysisGroupReport

            ' Each objective gets its own block: a name row, a header row, one row per question,
            ' then an outer border. iHeaderBegin is the name row, so the border includes it.
            For Each oObjective As Objective In oAnswerKey.Objectives
                'Print Headers for each objective/analysis group
                Dim iHeaderBegin As Integer = iCurrentRow
                oSheet.Range(iCurrentRow, 1).Text = oObjective.Name
                iCurrentRow += 1
                oSheet.Range(iCurrentRow, 1).Text = My.Resources.Resources.Question
                oSheet.Range(iCurrentRow, 1).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet.Range(iCurrentRow, 2).Text = My.Resources.Resources.Mean
                oSheet.Range(iCurrentRow, 2).HorizontalAlignment = ExcelHAlign.HAlignCenter

                oSheet.Range(iCurrentRow, 3, iCurrentRow, 5).Merge()

                oSheet.Range(iCurrentRow, 1, iCurrentRow, 5).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = HeaderBackgroundColor

                ' Rows come from what Objective.Questions returns when given the key's full
                ' question list; questions without answers are skipped as on the question mean
                ' sheet.
                For Each oQuestion As Question In oObjective.Questions(oAnswerKey.Questions)
                    If oQuestion.Answers.Count > 0 Then
                        iCurrentRow += 1
                        oSheet.Range(iCurrentRow, 1).Text = oQuestion.Name
                        oSheet.Range(iCurrentRow, 1).VerticalAlignment = ExcelVAlign.VAlignCenter
                        oSheet.Range(iCurrentRow, 2).Formula = "Data!" & My.Resources.Resources.MeanExcelName & oQuestion.Reference
                        oSheet.Range(iCurrentRow, 2).NumberFormat = My.Resources.Resources.DecimalFormat
                        oSheet.Range(iCurrentRow, 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        oSheet.Range(iCurrentRow, 2).VerticalAlignment = ExcelVAlign.VAlignCenter
                        oSheet.Range(iCurrentRow, 3, iCurrentRow, 5).BorderAround(ExcelLineStyle.Thin)

                        ' Same percentage-on-scale formula as the question mean sheet, moved to
                        ' column 4 with minimum and maximum in columns 3 and 5.
                        oSheet.Range(iCurrentRow, 4).Formula = "(Data!" & My.Resources.Resources.MeanExcelName & oQuestion.Reference & "-MIN(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & "))/(MAX(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & ")-MIN(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & "))*100"
                        oSheet.Range(iCurrentRow, 3).Formula = "MIN(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & ")"
                        oSheet.Range(iCurrentRow, 3).HorizontalAlignment = ExcelHAlign.HAlignRight
                        oSheet.Range(iCurrentRow, 3).VerticalAlignment = ExcelVAlign.VAlignCenter

                        PrintDataBar(oSheet, iCurrentRow, 4)

                        oSheet.Range(iCurrentRow, 5).Formula = "MAX(Data!" & My.Resources.Resources.ResponseValuesExcelName & oQuestion.Reference & ")"
                        oSheet.Range(iCurrentRow, 5).HorizontalAlignment = ExcelHAlign.HAlignLeft
                        oSheet.Range(iCurrentRow, 5).VerticalAlignment = ExcelVAlign.VAlignCenter
                        If iCurrentRow Mod 2 = 0 Then
                            oSheet.Range(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = AnswerListColor
                        End If
                    End If
                Next

                ' Autofit and the fixed widths run once per objective and always set the same
                ' widths, so the final pass decides the result.
                oSheet.UsedRange.AutofitColumns()
                oSheet.SetColumnWidth(4, 30.0)
                oSheet.SetColumnWidth(3, 3.0)
                oSheet.SetColumnWidth(5, 3.0)
                oSheet.Range(iHeaderBegin, 1, iCurrentRow, 5).BorderAround(ExcelLineStyle.Medium)

                ' Adding 2 leaves exactly one empty row, since the next objective's name goes on
                ' the second row after this block.
                iCurrentRow += 2
            Next
            Return True
        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly.GetName().Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Building the KR20 formula for the reliabilty report
    ''' KR20 = K/(K-1)*(1-SUM(pi*qi)/VAR(xi))
    ''' where K is the number of test items, Xi is the test score for the item i (in our case the correct weight 
    ''' assigned to the objective question or subset of answer choices for partial credit), p is the number of times a 
    ''' particular item is answered correctly divided by the number of students who took the test (K) and q is the
    ''' number of times an item is answered incorrectly divided by the number of students (K), VAR(Xi) is the variance of X
    ''' There is two important things to know about KR-20 formula:
    ''' 1 - The denominator N-1 comes from the fact that the variance itself has K-1 as its denominator. 
    ''' 2 - You can only use the KR-20 formula when creating a test where every item is marked correct or incorrect. 
    '''     You cannot use it if individual items may be partially correct.
    '''</summary>
    '''<remarks>
    '''We did not come up with a way to handle this situation, so we decided to only generate KR20 for subtest
    ''' Level with only question worth 1 point (so there is no partial credit
    ''' </remarks>
    Private Function BuildKR20Formula(ByRef sSubtestName As String) As String
        ' K is the number of Objective question
        Dim sPartialKFormula As String = "SUM(Data!" & My.Resources.Resources.IsQuestionInSubtestExcelName & sSubtestName & "*(1*(Data!" & My.Resources.Resources.TypeExcelName & "=""" & My.Resources.Resources.Objective & """)+1*(Data!" & My.Resources.Resources.TypeExcelName & "=""" & My.Resources.Resources.PartialCredit & """)))"
        ' The p term per question is the proportion correct, with non-numeric cells replaced by 0
        ' through IF(ISNUMBER). It is zeroed unless the type is Objective or PartialCredit and the
        ' question is flagged in this subtest. The two 1*(...) terms turn booleans into 0 or 1 and
        ' add them, acting as an OR because a type matches only one.
        Dim sPartialSumPqIFormula As String = "(IF(ISNUMBER(Data!" & My.Resources.Resources.PropCorrectPerQuestionExcelName & "),Data!" & My.Resources.Resources.PropCorrectPerQuestionExcelName & ",0)*(1*(Data!" & My.Resources.Resources.TypeExcelName & "=""" & My.Resources.Resources.Objective & """)+1*(Data!" & My.Resources.Resources.TypeExcelName & "=""" & My.Resources.Resources.PartialCredit & """))*Data!" & My.Resources.Resources.IsQuestionInSubtestExcelName & sSubtestName & ")"
        ' The q term masks proportion incorrect the same way, so both arrays line up question by
        ' question for SUMPRODUCT.
        Dim sPartialSumQIFormula As String = "(IF(ISNUMBER(Data!" & My.Resources.Resources.PropIncorrectPerQuestionExcelName & "),Data!" & My.Resources.Resources.PropIncorrectPerQuestionExcelName & ",0)*(1*(Data!" & My.Resources.Resources.TypeExcelName & "=""" & My.Resources.Resources.Objective & """)+1*(Data!" & My.Resources.Resources.TypeExcelName & "=""" & My.Resources.Resources.PartialCredit & """))*Data!" & My.Resources.Resources.IsQuestionInSubtestExcelName & sSubtestName & ")"
        ' VARP gives the population variance of the unweighted subtest scores. Its range name is
        ' the prefix plus sSubtestName, so the name must match a range on Data; the ByRef
        ' parameter is only read.
        Dim sPartialUnweightedScoreVar As String = "VARP(Data!" & My.Resources.Resources.UnweightedScoreExcelName & sSubtestName & ")"

        ' KR-20
        Dim sKR20 = sPartialKFormula & "/(" & sPartialKFormula & "-1)*(1-SUMPRODUCT(" & sPartialSumPqIFormula & "," & sPartialSumQIFormula & ")/" & sPartialUnweightedScoreVar & ")"
        ' SUMPRODUCT multiplies p and q per question and sums them. With K=4, a sum of 0.8 and
        ' variance 2, the result is 4/3*(1-0.4)=0.8. K of 1 or zero variance raises an error,
        ' shown as "-"; the formula text appears twice.
        Return "IF(ISERROR(" & sKR20 & "),""-""," & sKR20 & ")"
    End Function
End Class
