' Builds two report worksheets from an answer key: a per-question table of response percentages,
' and a per-question table of summary statistics. Neither computes values in code. Each cell gets
' an Excel formula that points at the Data sheet, using the question's Reference and named ranges
' formed by joining a resource name to that Reference. Both methods place a title with PrintTitle,
' lay out a header, add one row per question that has answers, shade alternate rows counted from
' FirstRow, and draw borders. Any exception is passed to HandleError with code 9000, and the
' method then returns False.
Imports XLS = Syncfusion.XlsIO
Imports System.Reflection
Imports Zalbevio.Remark.AnswerKey
Imports Res = Zalbevio.Remark.Analysis.My.Resources.Resources

Partial Public Class Excel11

#Region " Member Variables "
#End Region

#Region " Export Analysis "

#Region " Export Basic Item Analysis "
    ''' <summary>
    ''' Creates the 'Basic Item Analysis' worksheet for 'Answer Specified' questions
    ''' </summary>
    Private Function ExportBasicItemAnalysis(ByRef oSheet As XLS.IWorksheet, _
                                             ByRef oAnswerKey As AnswerKey.Key) As Boolean
        Try
            Dim col As Integer
            Dim anscol As Integer
            Dim r As Integer = 1
            Dim m As Integer
            Dim FirstRow As Integer
            Dim headercol As Integer
            Dim sAnswerCount As String
            Dim oAnswer As Answer
            Dim oQuestion As Question

            Dim sHeader As String = String.Empty

            ' m becomes the longest answer list across all questions, so every question's choices
            ' fit in the same block of frequency columns.
            m = 0
            For Each oQuestion In oAnswerKey.Questions

                m = Math.Max(m, oQuestion.Answers.Count)

            Next

            ' Worked example: if the longest list has 5 answers, m becomes 4 and headercol becomes
            ' 7. Column 1 holds the question, column 2 the mean, and columns 3 to 7 the five
            ' choices.
            m = m - 1

            headercol = m + 3
            '**********************************************************
            PrintTitle(Res.BasicItemAnalysisTitle, r, oSheet, headercol, 10)
            '**********************************************************

            oSheet.Name = Res.BasicItemAnalysisTitle
            FirstRow = r

            ' The Question and Mean labels each span rows r and r+1. Response Frequency spans only
            ' row r, so the first choice row written by the loop below lands in row r+1 under it.
            oSheet.Range(r, 1, r + 1, 1).Merge()
            oSheet.Range(r, 1).Text = Res.Question
            oSheet.Range(r, 1).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter

            oSheet.Range(r, 2, r + 1, 2).Merge()
            oSheet.Range(r, 2).Text = Res.Mean
            oSheet.Range(r, 2).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter

            oSheet.Range(r, 3, r, headercol).Merge()
            oSheet.Range(r, 3).Text = Res.ResponseFrequency
            oSheet.Range(r, 3).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter

            ' Both header rows are coloured out to headercol, so the width follows the longest
            ' answer list found above.
            oSheet.Range(r, 1, (r + 1), headercol).CellStyle.Color = HeaderBackgroundColor

            col = 3
            FirstRow = r
            For Each oQuestion In oAnswerKey.Questions

                ' sAnswerCount is a count: the non-empty cells of the question less
                ' those holding the N/A choice text. It is the denominator of every percentage in
                ' the row.
                sAnswerCount = "COUNTA(Data!" & oQuestion.Reference & ")"

                ' The N/A choice is the answer whose NumericValue equals Val of
                ' NotApplicableResponseValue's text. If there is no such answer, the denominator
                ' stays a plain COUNTA.
                Dim NAAnswer As Answer = oQuestion.Answers.Find(Function(item) item.NumericValue = Val(oQuestion.NotApplicableResponseValue.ToString))
                If Not NAAnswer Is Nothing Then
                    ' Worked example: 30 non-empty cells, 4 of which hold the N/A choice text,
                    ' give a denominator of (30-4) = 26.
                    sAnswerCount = "(" & sAnswerCount & "-COUNTIF(Data!" & oQuestion.Reference & ",""" & NAAnswer.Choice & """))"
                End If

                ' Questions with no answers get no row at all, and they do not affect the
                ' alternate shading.
                If oQuestion.Answers.Count <> 0 Then

                    'Question Number
                    r = r + 1

                    'Display the responses the first time; after that; only display the frequency values
                    If (sHeader <> oQuestion.Answers.ToString) Then

                        'Possible Response Choice (just print once for the whole block)
                        col = 2
                        ' Each choice cell uses INDEX on the possible-responses named range for
                        ' this question, with anscol as the 1-based position. The choices
                        ' therefore fill columns 3 onward, in list order.
                        For anscol = 1 To oQuestion.Answers.Count
                            col = col + 1
                            oSheet.Range(r, col).Formula = "INDEX(Data!" & Res.PossibleResponsesExcelName & oQuestion.Reference & "," & CStr(anscol) & ")"
                        Next
                        oSheet.Range(r, 1, r, headercol).CellStyle.Color = HeaderBackgroundColor

                        ' The question row goes below its choice row. sHeader then records this
                        ' answer list, so later questions with an equal ToString reuse the same
                        ' choice row.
                        r = r + 1
                        sHeader = oQuestion.Answers.ToString
                    End If

                    'Question Text
                    oSheet.Range(r, 1).Text = oQuestion.Name

                    'Mean
                    oSheet.Range(r, 2).Formula = "Data!" & Res.MeanExcelName & oQuestion.Reference
                    ' The mean is read directly from the Data sheet's named mean cell for this
                    ' question rather than recomputed here.
                    oSheet.Range(r, 2).NumberFormat = Res.DecimalFormat

                    'Response Counts
                    col = 3
                    For Each oAnswer In oQuestion.Answers

                        ' The N/A choice gets a greyed NA label instead of a percentage, because
                        ' its responses were already removed from the denominator.
                        If Val(oAnswer.NumericValue) = oQuestion.NotApplicableResponseValue Then
                            oSheet.Range(r, col).Text = Res.NA
                            oSheet.Range(r, col).CellStyle.Font.Color = XLS.ExcelKnownColors.Grey_40_percent
                            oSheet.Range(r, col).HorizontalAlignment = XLS.ExcelHAlign.HAlignRight
                        Else
                            ' Percentage = COUNTIF of the student values matching the response
                            ' value at this answer's 1-based position, divided by the denominator,
                            ' times 100. Worked example: 13 matches out of a denominator of 26
                            ' give 50.
                            oSheet.Range(r, col).Formula = "COUNTIF(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & _
                                                            ",INDEX(Data!" & Res.ResponseValuesExcelName & oQuestion.Reference & "," & oQuestion.Answers.IndexOf(oAnswer) + 1 & "))" & _
                                                            "/" & sAnswerCount & "*100"
                            oSheet.Range(r, col).NumberFormat = Res.DecimalFormat
                        End If
                        col = col + 1
                    Next

                    'color every other row as it comes
                    If (r - FirstRow) Mod 2 = 1 Then
                        oSheet.Range(r, 1, r, headercol).CellStyle.Color = AnswerListColor
                    End If
                End If

            Next

            ' The borders cover both header rows, every choice row and every question row, out to
            ' headercol.
            oSheet.Range(FirstRow, 1, r, headercol).BorderAround(XLS.ExcelLineStyle.Medium)
            oSheet.Range(FirstRow, 1, r, headercol).BorderInside(XLS.ExcelLineStyle.Thin)

            ' Only the question-name column is autofitted. The frequency columns keep their
            ' existing widths.
            oSheet.AutofitColumn(1)

            ExportBasicItemAnalysis = True
        Catch ex As Exception
            ' The line number comes from a frame created at this statement, so it marks the
            ' handler rather than the failing statement. The method name comes from reflection.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), _
                        ex.Message, String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".", MethodBase.GetCurrentMethod().Name), 9000)
            ExportBasicItemAnalysis = False
        End Try
    End Function
#End Region

#Region " Export Item Statistics "
    ''' <summary>
    ''' Builds a 15-column statistics sheet with four bordered groups: question counts (1–3),
    ''' summary statistics (4–7), descriptive statistics (8–11) and percentiles (12–15). Every value
    ''' is a Data-sheet formula for each question that has answers.
    ''' </summary>
    Private Function ExportItemStatistics(ByRef oSheet As XLS.IWorksheet, _
                                          ByRef oAnswerKey As AnswerKey.Key) As Boolean
        Try
            Dim r As Integer = 1
            Dim c As Integer = 1
            Dim FirstRow As Integer
            Dim sAnswerCount As String
            Dim oQuestion As Question

            '**********************************************************
            PrintTitle(Res.ItemStatistics, r, oSheet, 15, 10)
            '**********************************************************

            oSheet.Name = Res.ItemStatistics
            ' The group headings are placed in row r. The column labels go in the next row, and
            ' both rows are shaded together below.
            FirstRow = r
            oSheet.Range(r, 1, r, 3).Merge()
            oSheet.Range(r, 1).Text = Res.Question
            oSheet.Range(r, 1).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            oSheet.Range(r, 1).CellStyle.Font.Bold = True
            oSheet.Range(r, 1).CellStyle.Font.Size = 12
            oSheet.Range(r, 4, r, 7).Merge()
            oSheet.Range(r, 4).Text = Res.SummaryStats
            oSheet.Range(r, 4).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            oSheet.Range(r, 4).CellStyle.Font.Bold = True
            oSheet.Range(r, 4).CellStyle.Font.Size = 12
            oSheet.Range(r, 8, r, 11).Merge()
            oSheet.Range(r, 8).Text = Res.DescriptiveStats
            oSheet.Range(r, 8).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            oSheet.Range(r, 8).CellStyle.Font.Bold = True
            oSheet.Range(r, 8).CellStyle.Font.Size = 12
            oSheet.Range(r, 12, r, 15).Merge()
            oSheet.Range(r, 12).Text = Res.Percentiles
            oSheet.Range(r, 12).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            oSheet.Range(r, 12).CellStyle.Font.Bold = True
            oSheet.Range(r, 12).CellStyle.Font.Size = 12
            ' The group borders here cover only the heading row. The full-height group borders are
            ' drawn after the loop.
            oSheet.Range(r, 1, r, 15).BorderAround(XLS.ExcelLineStyle.Medium)

            r = r + 1

            ' c advances once per label and ends at 15. It is then reused as the shading width for
            ' the header and for every data row, so adding a label widens both.
            oSheet.Range(r, c).Text = Res.Item              '"Item"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.SampleSize        '"Sample size"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.MissingNA         '"Missing/NA"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.Mean              '"Mean"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.Variance          '"Variance"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.StdD              '"Std. Dev."
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.StdErr            '"Std. Err."
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.Skewness          '"Skewness"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.Kurtosis          '"Kurtosis"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.TValue            '"T-value"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.MAD               '"MAD"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.Percentile25      '"25th %-tile"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.Median            '"Median"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.Percentile75      '"75th %-tile"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            c = c + 1
            oSheet.Range(r, c).Text = Res.IQR               '"IQR"
            oSheet.Range(r, c).HorizontalAlignment = XLS.ExcelHAlign.HAlignCenter
            ' Both header rows, from FirstRow to the label row, get the header colour across
            ' columns 1 to c.
            oSheet.Range(FirstRow, 1, r, c).CellStyle.Color = HeaderBackgroundColor
            oSheet.Range(r, 1, r, 15).BorderAround(XLS.ExcelLineStyle.Medium)

            For Each oQuestion In oAnswerKey.Questions
                ' The denominator is built exactly as in ExportBasicItemAnalysis: the non-empty
                ' cells minus the cells holding the N/A choice text.
                sAnswerCount = "COUNTA(Data!" & oQuestion.Reference & ")"

                Dim NAAnswer As Answer = oQuestion.Answers.Find(Function(item) item.NumericValue = Val(oQuestion.NotApplicableResponseValue.ToString))
                If Not NAAnswer Is Nothing Then
                    sAnswerCount = "(" & sAnswerCount & "-COUNTIF(Data!" & oQuestion.Reference & ",""" & NAAnswer.Choice & """))"
                End If

                ' Questions with no answers are skipped, so they neither take a row nor change the
                ' shading parity.
                If oQuestion.Answers.Count > 0 Then
                    r = r + 1
                    ' Shading is applied before the cells are written, so it spans columns 1 to c
                    ' of this data row.
                    If (r - FirstRow) Mod 2 = 1 Then
                        oSheet.Range(r, 1, r, c).CellStyle.Color = AnswerListColor
                    End If

                    ' Sample size is the denominator minus three counts: cells equal to the blank
                    ' marker, cells equal to the missing marker, and text cells starting with "(".
                    ' The missing column is (_NumRespondents minus denominator) plus the same
                    ' three counts, so the two columns always add to _NumRespondents. Worked
                    ' example: 40 respondents, denominator 36 and 2 marked cells give 34 and 6.
                    oSheet.Range(r, 1).Text = oQuestion.Name
                    ' Number of Cases
                    oSheet.Range(r, 2).Formula = sAnswerCount & "-(COUNTIF(Data!" & oQuestion.Reference & ",Data!" & Res.ResponseBlankExcelName & oQuestion.Reference & _
                                                                       ")+COUNTIF(Data!" & oQuestion.Reference & ",Data!" & Res.ResponseMissingExcelName & oQuestion.Reference & _
                                                                       ")+COUNTIF(Data!" & oQuestion.Reference & ",""(*""))"    'skip blank and NA responses returned as Missing (*) 
                    ' Number of missing
                    oSheet.Range(r, 3).Formula = "(" & _NumRespondents & "-" & sAnswerCount & ")+(COUNTIF(Data!" & oQuestion.Reference & ",Data!" & Res.ResponseBlankExcelName & oQuestion.Reference & _
                                                                       ")+COUNTIF(Data!" & oQuestion.Reference & ",Data!" & Res.ResponseMissingExcelName & oQuestion.Reference & _
                                                                       ")+COUNTIF(Data!" & oQuestion.Reference & ",""(*""))"
                    'Mean
                    oSheet.Range(r, 4).Formula = "Data!" & Res.MeanExcelName & oQuestion.Reference
                    'Variance
                    oSheet.Range(r, 5).Formula = "VAR(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ")"
                    'Standard Deviation
                    oSheet.Range(r, 6).Formula = "STDEV(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ")"
                    'Standard Error
                    oSheet.Range(r, 7).Formula = "STDEV(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ")/SQRT(" & sAnswerCount & "-(COUNTIF(Data!" & oQuestion.Reference & ",Data!" & Res.ResponseBlankExcelName & oQuestion.Reference & _
                                                                       ")+COUNTIF(Data!" & oQuestion.Reference & ",Data!" & Res.ResponseMissingExcelName & oQuestion.Reference & _
                                                                       ")+COUNTIF(Data!" & oQuestion.Reference & ",""(*"")))"    'skip blank and NA responses returned as Missing (*) 
                    'Skewness 
                    oSheet.Range(r, 8).Formula = "IF(ISERROR(SKEW(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & "))," & """-""" & ",SKEW(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & "))"
                    'Kurtosis 
                    oSheet.Range(r, 9).Formula = "IF(ISERROR(KURT(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & "))," & """-""" & ",KURT(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & "))"
                    'T-value
                    oSheet.Range(r, 10).Formula = "IF(ISERROR(Data!" & Res.MeanExcelName & oQuestion.Reference & "/(STDEV(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ")/SQRT(" & _
                        GetExcelColumnChar(2) & CStr(r) & "))),""-"",Data!" & Res.MeanExcelName & oQuestion.Reference & "/(STDEV(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ")/SQRT(" & GetExcelColumnChar(2) & CStr(r) & ")))"
                    'MAD 
                    oSheet.Range(r, 11).FormulaArray = "1/(" & GetExcelColumnChar(2) & CStr(r) & ")*SUMPRODUCT(ABS(IF(ISNUMBER(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & "),Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & "-Data!" & Res.MeanExcelName & oQuestion.Reference & ",0)))"
                    '25th %-tile
                    oSheet.Range(r, 12).Formula = "QUARTILE(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ",1)"
                    'Median
                    oSheet.Range(r, 13).Formula = "QUARTILE(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ",2)"
                    '75th %-tile
                    oSheet.Range(r, 14).Formula = "QUARTILE(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ",3)"
                    'IQR
                    oSheet.Range(r, 15).Formula = "QUARTILE(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ",3)-QUARTILE(Data!" & Res.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ",1)"
                    ' Columns 4 to 15 share the decimal format. Standard error is STDEV over the
                    ' square root of the sample-size expression, which is recomputed in full. The
                    ' T-value is the mean divided by STDEV over the square root of this row's
                    ' column-2 cell. Skewness, kurtosis and T-value show "-" when their formula
                    ' errors. MAD is an array formula: the summed absolute deviations of numeric
                    ' values from the mean, divided by the column-2 cell. IQR is QUARTILE 3 minus
                    ' QUARTILE 1.
                    oSheet.Range(r, 4, r, 15).NumberFormat = Res.DecimalFormat
                    ' The statistics are right-aligned, including the "-" text shown for errors,
                    ' so the columns line up.
                    oSheet.Range(r, 4, r, 15).HorizontalAlignment = XLS.ExcelHAlign.HAlignRight
                End If

            Next

            ' The four group borders run from FirstRow to the last written row. When no question
            ' qualifies, they enclose only the two header rows.
            oSheet.Range(FirstRow, 1, r, 3).BorderAround(XLS.ExcelLineStyle.Medium)
            oSheet.Range(FirstRow, 4, r, 7).BorderAround(XLS.ExcelLineStyle.Medium)
            oSheet.Range(FirstRow, 8, r, 11).BorderAround(XLS.ExcelLineStyle.Medium)
            oSheet.Range(FirstRow, 12, r, 15).BorderAround(XLS.ExcelLineStyle.Medium)

            ' Autofit covers every used column, so long question names and labels size their
            ' columns here.
            oSheet.UsedRange.AutofitColumns()

            ExportItemStatistics = True
        Catch ex As Exception
            ' The same error path as the first method: report through HandleError with code 9000
            ' and return False, leaving any partial sheet content in place.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), _
                        ex.Message, String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".", MethodBase.GetCurrentMethod().Name), 9000)
            ExportItemStatistics = False
        End Try
    End Function
#End Region

#End Region

End Class
