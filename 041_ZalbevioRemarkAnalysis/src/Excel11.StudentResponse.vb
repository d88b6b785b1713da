' Builds the "student response" worksheet of an Excel report for a test. Students run down the
' first column, and each graded question gets its own column. Cell values are formulas that point
' to named ranges on a Data sheet, so the workbook recalculates by itself and no computed values
' are stored here. Each question column has a header row, an answer-key row, one row per
' respondent and a mean row. Total, Percent and Grade columns follow, and they use the same row
' layout. Any exception is reported through HandleError, and the function then returns False.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Zalbevio.Remark.AnswerKey
Imports Syncfusion.XlsIO

Partial Public Class Excel11

    Private Function ExportStudentResponse(ByRef oSheet As IWorksheet, ByRef oAnswerKey As AnswerKey.Key) As Boolean
        Try
            ' The report is only meaningful for tests, so any other survey type throws here; the
            ' Catch block below turns this into a reported error and a False result.
            If Not IsTest Then Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.StudentResponseReport))
            ' y and r move a cursor over the sheet, one column and one row at a time; each cell
            ' below is addressed through them.
            Dim y As Integer = 1 'Column
            Dim r As Integer = 1 'row
            Dim iStartRow As Integer 'Start of list of students
            Dim QuestionColumns As New Dictionary(Of Question, Integer)
            PrintTitle(My.Resources.StudentResponseReport, r, oSheet, oAnswerKey.Questions.Count + 4, 20)
            oSheet.Name = My.Resources.StudentResponseReport
            oSheet(r, y).Text = My.Resources.Students & ":"
            ' iRow marks the header row, and each question column later rewinds r to it so that
            ' every column lines up with the student rows in column 1.
            Dim iRow As Integer = r
            r += 1
            oSheet(r, y).Text = My.Resources.AnswerKey
            oSheet(r, y).CellStyle.Color = HeaderBackgroundColor
            ' Each respondent row pulls its name from the Data sheet by position, so row order
            ' here matches the respondent order in the Data ranges.
            For student As Integer = 1 To _NumRespondents
                r += 1
                oSheet(r, y).Formula = "INDEX(Data!" & My.Resources.RespondentExcelName & "," & student & ")"
            Next
            r += 1
            oSheet(r, y).Text = My.Resources.Mean
            oSheet(r, y).CellStyle.Color = HeaderBackgroundColor
            'Header for objectives
            For Each Q As Question In oAnswerKey.Questions
                Dim dMean As Double
                Dim iNumberSubjectiveGrade As Integer
                ' Questions that are neither objectively nor subjectively graded are skipped, so
                ' they take no column and do not advance y.
                If Not (Q.IsGradedObjective Or Q.IsGradedSubjective) Then
                    'Not graded item. Don't include
                Else
                    dMean = 0
                    iNumberSubjectiveGrade = 0
                    r = iRow
                    y += 1
                    ' Dictionary.Add throws on a repeated question, which ends the export through
                    ' the Catch block.
                    QuestionColumns.Add(Q, y)
                    oSheet(r, y).Text = Q.Name
                    oSheet(r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(r, y).CellStyle.Rotation = 150
                    oSheet(r, y).CellStyle.Font.Underline = ExcelUnderline.Single
                    r += 1
                    ' iStartRow holds the answer-key row; the percent formulas in the statistics
                    ' columns divide by the totals stored there.
                    iStartRow = r
                    'Print objective correct answer
                    If Q.IsGradedSubjective Then
                        ' For subjective questions the key row shows the points for the first
                        ' version only.
                        oSheet(r, y).Number = Q.Points.SubjectiveResponse(oAnswerKey.Versions.First.ID)
                    ElseIf Q.CorrectAnswers.Count > 0 Then
                        oSheet(r, y).Formula = "INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _QuestionColumns.Item(Q.Reference) & ")"
                    End If
                    oSheet(r, y).CellStyle.Color = HeaderBackgroundColor
                    oSheet(r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    For student As Integer = 1 To _NumRespondents
                        r += 1
                        Dim col As Integer = 1
                        ' The nested IF swaps the missing, blank and multiple-response marker
                        ' characters for the question's display texts and shows any other raw
                        ' response unchanged.
                        oSheet(r, y).Formula = "IF(INDEX(Data!" & Q.Reference & "," & student & ")=""" & My.Resources.ExcelMissingChar & """,""" & Q.MissingResponseText & """,IF(INDEX(Data!" & Q.Reference & "," & student & ")=""" & My.Resources.ExcelBlankChar & """,""" & Q.NoResponseText & """,IF(INDEX(Data!" & Q.Reference & "," & student & ")=""" & My.Resources.ExcelMultiChar & """,""" & Q.MultipleResponsesText & """,INDEX(Data!" & Q.Reference & "," & student & "))))"
                        If Q.IsGradedSubjective Then
                            oSheet(r, y).NumberFormat = My.Resources.DecimalFormat
                            dMean += oSheet(r, y).Number
                        ElseIf Q.IsGradedObjective Then
                            'Format if the answer is correct
                            Dim CFand As IConditionalFormat = oSheet.Range(r, y).ConditionalFormats.AddCondition
                            ' StopIfTrue on each rule keeps later rules from restyling a cell that
                            ' an earlier rule already matched.
                            CFand.BackColor = ExcelKnownColors.Dark_blue
                            CFand.FormatType = ExcelCFType.Formula
                            CFand.StopIfTrue = True
                            If Q.IsAnyCorrectAnswerAccepted AndAlso Q.Answers.Count > 1 Then
                                ' When any one of several answers is accepted, a response counts
                                ' as correct only if it equals exactly one possible response and
                                ' is also found in the key text (SEARCH ignores case).
                                CFand.FirstFormula = "AND(SUM((Data!" & My.Resources.PossibleResponsesExcelName & Q.Reference & "=INDEX(Data!" & Q.Reference & "," & student & "))*1)=1,ISNUMBER(SEARCH(INDEX(Data!" & Q.Reference & "," & student & "),INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _QuestionColumns.Item(Q.Reference) & "))))"
                            Else
                                ' With a single key, the response is correct when FIND, which is
                                ' case-sensitive, finds it inside the key cell.
                                CFand.FirstFormula = "NOT(ISERROR(FIND(INDEX(Data!" & Q.Reference & "," & student & "),INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _QuestionColumns.Item(Q.Reference) & "))))"
                            End If

                            'Format if the answer does not have a response
                            CFand = oSheet.Range(r, y).ConditionalFormats.AddCondition
                            CFand.FormatType = ExcelCFType.Formula
                            ' The second rule colours the cell when the raw response equals the
                            ' question's missing, blank or multiple-response value on the Data
                            ' sheet.
                            CFand.FirstFormula = "OR(INDEX(Data!" & Q.Reference & "," & student & ")=Data!" & My.Resources.ResponseMissingExcelName & Q.Reference & ",INDEX(Data!" & Q.Reference & "," & student & ")=Data!" & My.Resources.ResponseBlankExcelName & Q.Reference & ",INDEX(Data!" & Q.Reference & "," & student & ")=Data!" & My.Resources.ResponseMultipleExcelName & Q.Reference & ")"
                            CFand.BackColor = ExcelKnownColors.Dark_yellow
                            CFand.StopIfTrue = True
                            CFand = oSheet.Range(r, y).ConditionalFormats.AddCondition
                            CFand.FirstFormula = GetExcelColumnChar(y) & r
                            CFand.FormatType = ExcelCFType.CellValue
                            CFand.Operator = ExcelComparisonOperator.Equal
                            CFand.BackColor = ExcelKnownColors.Violet
                        End If
                        oSheet(r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        iNumberSubjectiveGrade += 1
                    Next
                    r += 1
                    ' The mean row holds an average score for subjective questions and a
                    ' percentage of respondents for objective ones.
                    If Q.IsGradedSubjective Then
                        'Calculate mean for subjectives
                        oSheet(r, y).Formula = "AVERAGE(" & GetExcelColumnChar(y) & iStartRow + 1 & ":" & GetExcelColumnChar(y) & r - 1 & ")"
                    ElseIf Q.Answers.Count > 0 Then
                        'Don't calculate mean if there aren't any possible correct answers in key
                        Dim strAnswer As String = String.Empty
                        ' The loop builds one array-formula term per possible answer, and the
                        ' terms are joined by "+" or "*" depending on the grading mode.
                        For Each answer As Answer In Q.Answers
                            If Q.IsAnyCorrectAnswerAccepted Then
                                ' For each answer that appears in the key, this term counts the
                                ' respondents who chose it. Example: with key "AB", 12 of 30
                                ' choosing A and 9 choosing B gives (12+9)/30*100 = 70.
                                strAnswer &= "+IF(ISNUMBER(SEARCH(INDEX(Data!" & My.Resources.PossibleResponsesExcelName & Q.Reference & "," & Q.Answers.IndexOf(answer) + 1 & "),INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _QuestionColumns.Item(Q.Reference) & "))),COUNTIF(Data!" & Q.Reference & ",INDEX(Data!" & My.Resources.PossibleResponsesExcelName & Q.Reference & "," & Q.Answers.IndexOf(answer) + 1 & ")),0)"
                            Else
                                ' Answers absent from the key give a 0 or 1 per respondent row, 1
                                ' when the response contains none of them; answers in the key give
                                ' TRUE (1), so the product counts respondents who picked no answer
                                ' outside the key.
                                strAnswer &= "*IF(NOT(ISNUMBER(SEARCH(INDEX(Data!" & My.Resources.PossibleResponsesExcelName & Q.Reference & "," & Q.Answers.IndexOf(answer) + 1 & "),INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _QuestionColumns.Item(Q.Reference) & ")))),NOT(ISNUMBER(SEARCH(INDEX(Data!" & My.Resources.PossibleResponsesExcelName & Q.Reference & "," & Q.Answers.IndexOf(answer) + 1 & "),Data!" & Q.Reference & ")))*1,TRUE)"
                            End If
                        Next
                        If Q.IsAnyCorrectAnswerAccepted Then
                            ' Substring(1) removes the leading operator that the first term added
                            ' before the expression is wrapped.
                            strAnswer = "(" & strAnswer.Substring(1) & ")"
                        Else
                            strAnswer = "SUM(" & strAnswer.Substring(1) & ")"
                        End If
                        ' FormulaArray is required because the terms compare whole Data ranges
                        ' against single values.
                        oSheet(r, y).FormulaArray = strAnswer & "/" & _NumRespondents & "*100"
                    End If
                    oSheet(r, y).NumberFormat = My.Resources.DecimalFormat
                    oSheet(r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(r, y).CellStyle.Color = HeaderBackgroundColor
                End If
            Next
            'Add another column to left for Total
            y += 1
            ' iColStats is the Total column; Percent and Grade follow it at offsets 1 and 2.
            Dim iColStats As Integer = y
            r = iRow
            oSheet(r, y).Text = My.Resources.Total
            oSheet(r, y).CellStyle.Rotation = 150
            oSheet(r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter
            y += 1
            oSheet(r, y).Text = My.Resources.Percent
            oSheet(r, y).CellStyle.Rotation = 150
            oSheet(r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter
            y += 1
            oSheet(r, y).Text = My.Resources.Grade
            oSheet(r, y).CellStyle.Rotation = 150
            oSheet(r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter
            r += 1
            y = iColStats
            ' The key row of the Total column shows the total possible points, taken from a Data
            ' name built from the first objective's description.
            oSheet(r, y).Formula = "Data!" & My.Resources.TotalPossiblePointsExcelName & oAnswerKey.Objectives.First.Description
            oSheet(r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(r, y, r, y + 2).NumberFormat = My.Resources.DecimalFormat
            oSheet(r, y, r, y + 2).CellStyle.Color = HeaderBackgroundColor
            oSheet(r, y + 1).Number = 100
            oSheet(r, y + 1).HorizontalAlignment = ExcelHAlign.HAlignCenter

            'Add Total Score and percentage for each student
            For student As Integer = 1 To _NumRespondents
                r += 1
                oSheet.Range(r, iColStats).Formula = "INDEX(Data!" & oAnswerKey.Objectives.First.Description & "," & student & ")"
                ' Percent is the student's total divided by the possible total in the key row,
                ' e.g. 18/24*100 = 75.
                oSheet.Range(r, iColStats + 1).Formula = GetExcelColumnChar(iColStats) & r & "/" & GetExcelColumnChar(iColStats) & iStartRow & "*100"
                oSheet.Range(r, iColStats + 1).NumberFormat = My.Resources.DecimalFormat
                ' The grade letter comes from BuildGradeScale applied to the percent cell in the
                ' same row.
                oSheet.Range(r, iColStats + 2).Formula = BuildGradeScale(GetExcelColumnChar(iColStats + 1) & r, oAnswerKey.Objectives.First)
                oSheet.Range(r, iColStats + 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet.Range(r, iColStats + 2).VerticalAlignment = ExcelVAlign.VAlignCenter
            Next
            'Mean
            y = iColStats
            r += 1
            ' The average covers the student rows only. For example, with the key in row 4 and
            ' three students, it reads rows 5 to 7 and is written in row 8.
            oSheet(r, iColStats).Formula = "AVERAGE(" & GetExcelColumnChar(y) & iStartRow + 1 & ":" & GetExcelColumnChar(y) & r - 1 & ")"
            oSheet.Range(r, iColStats + 1).Formula = GetExcelColumnChar(iColStats) & r & "/" & GetExcelColumnChar(iColStats) & iStartRow & "*100"
            oSheet.Range(r, iColStats + 1).NumberFormat = My.Resources.DecimalFormat
            oSheet.Range(r, iColStats + 2).Formula = BuildGradeScale(GetExcelColumnChar(iColStats + 1) & r, oAnswerKey.Objectives.First)
            oSheet.Range(r, iColStats + 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(r, iColStats + 2).VerticalAlignment = ExcelVAlign.VAlignCenter

            y = iColStats + 2
            oSheet(r, iColStats, r, y).NumberFormat = My.Resources.DecimalFormat
            oSheet(r, iColStats, r, y).CellStyle.Color = HeaderBackgroundColor
            oSheet(r, iColStats, r, y).HorizontalAlignment = ExcelHAlign.HAlignCenter

            ' The borders frame the whole table, from the header row to the mean row and from
            ' column 1 through the Grade column.
            oSheet(iRow, 1, r, y).BorderAround(ExcelLineStyle.Medium)
            oSheet(iRow, 1, r, y).BorderInside(ExcelLineStyle.Thin)

            y = 1
            oSheet.SetColumnWidth(1, 25)
            oSheet.UsedRange.AutofitRows()
            ' Freezing at row 1, column 2 keeps the student-name column visible while scrolling
            ' across the question columns.
            oSheet(1, 2).FreezePanes()
            Return True
        Catch ex As Exception
            ' The error report passes the line number of the current frame, the assembly and
            ' method name, and code 9000.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly().GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function
End Class
