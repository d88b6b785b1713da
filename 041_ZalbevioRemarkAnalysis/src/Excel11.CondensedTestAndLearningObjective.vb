' Builds two report worksheets from an answer key with Syncfusion XlsIO: a condensed per-question
' item analysis, and a per-learning-objective score summary. Neither method computes scores
' itself. Each writes Excel formulas that point into a sheet named Data, at ranges named by
' joining resource prefixes with question references or objective descriptions, so results appear
' only when the workbook calculates. Both need IsTest to be true and share class state such as
' _QuestionColumns, _NumRespondents, PartitionFactor and the header and band colours. Any
' exception is passed to basError.HandleError, and the method then returns False instead of
' rethrowing.
Option Strict Off
Option Explicit On

Imports Syncfusion.XlsIO
Imports Zalbevio.Remark.AnswerKey

Partial Public Class Excel11

    ''' <summary>
    ''' Lays out three summary rows after the title, a two-row header, then one row per question
    ''' that has answers. A header row of possible responses is inserted before a question whenever
    ''' its answer set differs from the previous one. Columns run: number, name, correct answer,
    ''' coltotal response-frequency columns, non-distractors, three correct-group columns,
    ''' point-biserial.
    ''' </summary>
    Private Function ExportCondensedTest(ByRef oSheet As Syncfusion.XlsIO.IWorksheet, ByRef oAnswerKey As Zalbevio.Remark.AnswerKey.Key) As Boolean
        Try
            Dim c, a, iHeaderCol, iRow, coltotal As Integer
            Dim oAnswer As Zalbevio.Remark.AnswerKey.Answer
            Dim ss, sRowRef, sTotalPossiblePoints, sgrade As String
            Dim oQuestion As Zalbevio.Remark.AnswerKey.Question
            Dim iNumberOfStudents As Integer
            Dim itemCount As String
            Dim oCellStart As Integer
            Dim iPos As Integer
            Dim iQuestionNum As Integer

            ' Refuses to build the report unless the key is a test; the exception is caught below
            ' and the method returns False.
            If Not IsTest Then Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.CondensedTestReport))

            'initialize
            iRow = 1
            c = 1

            'get labels and columns for the condensed test report
            sgrade = String.Empty
            ' The first objective's Description is used as the suffix of the total-score range,
            ' and every summary, ranking and reliability formula below reads Data! with that
            ' suffix.
            sTotalPossiblePoints = oAnswerKey.Objectives.First.Description
            ' coltotal becomes the largest answer count of any question, which sets the width of
            ' the response-frequency block; for example, answer counts 4, 5 and 2 give coltotal =
            ' 5.
            For Each oquestion In oAnswerKey.Questions
                If oQuestion.Answers.Count > 0 Then
                    coltotal = Math.Max(oQuestion.Answers.Count, coltotal)
                End If
            Next

            'print title for the condensed test report
            PrintTitle(My.Resources.CondensedTestReport, iRow, oSheet, 8 + coltotal, 10)
            oSheet.Name = My.Resources.CondensedTestReport

            'print summary data
            oSheet(iRow, 1, iRow, 2).Merge()
            oSheet(iRow, 1).Text = My.Resources.TotalPossiblePoints & ":"
            oSheet(iRow, 3).Formula = "Data!" & My.Resources.TotalPossiblePointsExcelName & sTotalPossiblePoints
            oSheet(iRow, 4, iRow, 5).Merge()
            oSheet(iRow, 4).Text = My.Resources.Median & ":"
            ' The median is taken as the 50th percentile of the total-score range.
            oSheet(iRow, 6).Formula = "PERCENTILE(Data!" & sTotalPossiblePoints & ",0.50)"
            oSheet(iRow, 7, iRow, 8).Merge()
            oSheet(iRow, 7).Text = My.Resources.MaxScore & ":"
            oSheet(iRow, 9).Formula = "MAX(Data!" & sTotalPossiblePoints & ")"
            iRow += 1

            oSheet(iRow, 1, iRow, 2).Merge()
            oSheet(iRow, 1).Text = My.Resources.TotalStudents & ":"
            oSheet(iRow, 3).Formula = "COUNT(Data!" & sTotalPossiblePoints & ")"
            oSheet(iRow, 4, iRow, 5).Merge()
            oSheet(iRow, 4).Text = My.Resources.MeanScore & ":"
            oSheet(iRow, 6).Formula = "AVERAGE(Data!" & sTotalPossiblePoints & ")"
            oSheet(iRow, 7, iRow, 8).Merge()
            oSheet(iRow, 7).Text = My.Resources.MinScore
            oSheet(iRow, 9).Formula = "MIN(Data!" & sTotalPossiblePoints & ")"
            iRow += 1

            oSheet(iRow, 1, iRow, 2).Merge()
            oSheet(iRow, 1).Text = My.Resources.StdD & ":"
            oSheet(iRow, 3).Formula = "STDEV.P(Data!" & sTotalPossiblePoints & ")"
            oSheet(iRow, 4, iRow, 5).Merge()
            oSheet(iRow, 4).Text = My.Resources.TestReliability & ":"
            ' Assigned as an array formula so Excel evaluates the KR-20 expression over whole
            ' ranges rather than one cell.
            oSheet(iRow, 6).FormulaArray = BuildKR20Formula(sTotalPossiblePoints)
            oSheet(iRow, 6).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignRight
            oSheet(iRow, 7, iRow, 8).Merge()
            oSheet(iRow, 7).Text = My.Resources.RangeOfScores & ":"
            oSheet(iRow, 9).Formula = "MAX(Data!" & sTotalPossiblePoints & ")-MIN(Data!" & sTotalPossiblePoints & ")"
            ' iRow - 2 to iRow spans the three summary rows just written, columns 1 to 9.
            oSheet(iRow - 2, 1, iRow, 9).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)
            oSheet(iRow - 2, 1, iRow, 9).BorderInside(Syncfusion.XlsIO.ExcelLineStyle.Medium)
            oSheet(iRow - 2, 1, iRow, 9).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignRight
            oSheet(iRow - 2, 1, iRow, 9).NumberFormat = My.Resources.DecimalFormat

            'main headers for the condensed test report
            iRow += 2
            ' Single headers are merged down over two rows, while grouped headers are merged
            ' across one row and get sub-headings on the second row.
            oSheet(iRow, c, iRow + 1, c).Merge()
            oSheet(iRow, c).Text = My.Resources.Numb
            c += 1

            oSheet(iRow, c, iRow + 1, c).Merge()
            oSheet(iRow, c).Text = My.Resources.Question
            c += 1

            oSheet(iRow, c, iRow + 1, c).Merge()
            oSheet(iRow, c).Text = My.Resources.CorrectAnswer
            oSheet(iRow, c).CellStyle.WrapText = True
            c += 1

            oSheet(iRow, c, iRow, c + coltotal - 1).Merge()
            oSheet(iRow, c).Text = My.Resources.ResponseFrequency
            ' a keeps the first response-frequency column; the question loop and the final
            ' column-width call both depend on it.
            a = c
            c += coltotal

            oSheet(iRow, c, iRow + 1, c).Merge()
            oSheet(iRow, c).Text = My.Resources.Nondistractor
            oSheet(iRow, c).CellStyle.WrapText = True
            c += 1

            oSheet(iRow, c, iRow, c + 2).Merge()
            oSheet(iRow, c).Text = My.Resources.CorrectGroupresponses

            oSheet(iRow + 1, c).Text = My.Resources.TotalPer
            oSheet(iRow + 1, c + 1).Text = String.Format(My.Resources.UpperPartition, PartitionFactor)
            oSheet(iRow + 1, c + 2).Text = String.Format(My.Resources.LowerPartition, PartitionFactor)
            c += 3

            oSheet(iRow, c, iRow + 1, c).Merge()
            oSheet(iRow, c).Text = My.Resources.PointBiserial
            oSheet(iRow, c).CellStyle.WrapText = True

            oSheet(iRow, 1, iRow + 1, c).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignCenter
            oSheet(iRow, 1, iRow + 1, c).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)
            oSheet(iRow, 1, iRow + 1, c).BorderInside(Syncfusion.XlsIO.ExcelLineStyle.Medium)
            oSheet(iRow, 1, iRow + 1, c).CellStyle.Color = Me.HeaderBackgroundColor
            ' iHeaderCol is the point-biserial column, the last grid column, used to colour
            ' inserted response header rows across the full width; oCellStart marks the first grid
            ' row for the final borders.
            iHeaderCol = c
            oCellStart = iRow + 2

            'fill in the grid with headers and cell formulas for the condensed test report
            For Each oQuestion In oAnswerKey.Questions
                ' Questions with no answers get no row and do not advance iQuestionNum, so the
                ' printed numbers skip them.
                If oQuestion.Answers.Count = 0 Then Continue For

                ss = String.Empty
                iRow += 1

                'set a header row of possible responses whenever the response set changes
                If sgrade <> oQuestion.Answers.ToString Then
                    c = 3
                    For Each oAnswer In oQuestion.Answers
                        c += 1
                        ' c - 3 turns the column into a 1-based position in the question's
                        ' possible-responses range; column 4 reads position 1.
                        oSheet(iRow, c).Formula = _
                            "INDEX(Data!" & My.Resources.PossibleResponsesExcelName & _
                            oQuestion.Reference & "," & c - 3 & ")"
                    Next
                    oSheet(iRow, 1, iRow, iHeaderCol).CellStyle.Color = Me.HeaderBackgroundColor
                    sgrade = oQuestion.Answers.ToString
                    iRow += 1
                End If

                'print the question data
                c = 1
                iQuestionNum += 1
                oSheet(iRow, c).Number = iQuestionNum

                c += 1
                oSheet(iRow, c).Text = oQuestion.Name

                c += 1
                If oQuestion.CorrectAnswers.Count > 0 Then
                    ' The correct answer is read from the answer-key range at this question's
                    ' column in _QuestionColumns; a question with no correct answers leaves the
                    ' cell blank.
                    oSheet(iRow, c).Formula = _
                        "INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _
                         _QuestionColumns(oQuestion.Reference) & ")"
                End If

                'formula for an array of possible responses
                sRowRef = "CONCATENATE("

                ' c - a is the zero-based index into Answers and c - a + 1 the 1-based INDEX
                ' position; with a = 4, column 5 reads Answers(1) and INDEX position 2.
                For c = a To a + oQuestion.Answers.Count - 1
                    oAnswer = oQuestion.Answers(c - a)

                    'print response frequency percents
                    oSheet(iRow, c).Formula = _
                        "COUNTIF(Data!" & oQuestion.Reference & _
                        ",INDEX(Data!" & _
                            My.Resources.PossibleResponsesExcelName & _
                            oQuestion.Reference & "," & c - a + 1 & "))/COUNTA(Data!" & _
                            oQuestion.Reference & ")*100"
                    oSheet(iRow, c).NumberFormat = My.Resources.DecimalFormat

                    'create formulas for non-distractors
                    sRowRef += "IF(" & GetExcelColumnChar(c) & iRow & _
                        "=0,INDEX(Data!" & My.Resources.PossibleResponsesExcelName & _
                        oQuestion.Reference & "," & c - a + 1 & "),""""),"

                    'set conditional formats for correct answers
                    oSheet(iRow, c).ConditionalFormats.AddCondition()
                    oSheet(iRow, c).ConditionalFormats(0).FormatType = Syncfusion.XlsIO.ExcelCFType.Formula
                    oSheet(iRow, c).ConditionalFormats(0).FirstFormula = _
                        "ISNUMBER(SEARCH(INDEX(Data!" & My.Resources.PossibleResponsesExcelName & _
                        oQuestion.Reference & "," & c - a + 1 & "),INDEX(Data!" & _
                        My.Resources.AnswerKeyExcelName & "," & _
                        _QuestionColumns(oQuestion.Reference) & ")))"
                    oSheet(iRow, c).ConditionalFormats(0).IsBold = True

                    'set conditional formats for incorrect responses chosen more often than the correct answer
                    oSheet(iRow, c).ConditionalFormats.AddCondition()
                    oSheet(iRow, c).ConditionalFormats(1).FormatType = Syncfusion.XlsIO.ExcelCFType.Formula
                    oSheet(iRow, c).ConditionalFormats(1).FontColor = Syncfusion.XlsIO.ExcelKnownColors.Red

                    ' Condition 1 colours red a response that is not the key yet was picked more
                    ' often than the correct answer. When any correct answer is accepted, the
                    ' correct count is the number of Data responses FIND locates inside the key,
                    ' using case-sensitive substring matching. Otherwise it is the count of exact
                    ' matches to the key.
                    If oQuestion.IsAnyCorrectAnswerAccepted Then
                        oSheet(iRow, c).ConditionalFormats(1).FirstFormula = _
                            "AND(INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _
                             _QuestionColumns(oQuestion.Reference) & ")" & _
                            "<>" & _
                            "INDEX(Data!" & My.Resources.PossibleResponsesExcelName & _
                            oQuestion.Reference & "," & c - a + 1 & "),COUNTIF(Data!" & _
                            oQuestion.Reference & ",INDEX(Data!" & _
                            My.Resources.PossibleResponsesExcelName & _
                            oQuestion.Reference & "," & c - a + 1 & "))>" & _
                            "SUM(NOT(ISERROR(FIND(Data!" & oQuestion.Reference & ",INDEX(Data!" & _
                            My.Resources.AnswerKeyExcelName & "," & _
                            _QuestionColumns(oQuestion.Reference) & "))))*1))"
                    Else
                        oSheet(iRow, c).ConditionalFormats(1).FirstFormula = _
                            "AND(INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _
                             _QuestionColumns(oQuestion.Reference) & ")" & _
                            "<>" & _
                            "INDEX(Data!" & My.Resources.PossibleResponsesExcelName & _
                            oQuestion.Reference & "," & c - a + 1 & "),COUNTIF(Data!" & _
                            oQuestion.Reference & ",INDEX(Data!" & _
                            My.Resources.PossibleResponsesExcelName & _
                            oQuestion.Reference & "," & c - a + 1 & "))>" & _
                            "COUNTIF(Data!" & oQuestion.Reference & ",INDEX(Data!" & _
                            My.Resources.AnswerKeyExcelName & "," & _
                             _QuestionColumns(oQuestion.Reference) & ")))"
                    End If
                Next

                'non-distractor and total percent correct formulas
                c = a + coltotal
                ' Trim removes the trailing comma left by the last IF before the closing
                ' parenthesis is added, so "CONCATENATE(IF(..),IF(..)," becomes
                ' "CONCATENATE(IF(..),IF(..))".
                oSheet(iRow, c).Formula = sRowRef.Trim(","c) & ")"

                c += 1
                ' Percent correct is the count of responses equal to the key over the non-blank
                ' response count, times 100.
                oSheet(iRow, c).Formula = _
                    "COUNTIF(Data!" & oQuestion.Reference & _
                    ",INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _
                     _QuestionColumns(oQuestion.Reference) & "))/COUNTA(Data!" & _
                    oQuestion.Reference & ")*100"
                ' Formats the four cells from percent correct through point-biserial in one call.
                oSheet(iRow, c, iRow, c + 3).NumberFormat = My.Resources.DecimalFormat

                'formulas for the percent correct in the upper and lower partitions
                c += 1

                ' The partition size is floor(respondents * PartitionFactor / 100), and at least one.
                ' For example, 37 respondents at 27 gives floor(9.99) = 9 students per group.
                iNumberOfStudents = Math.Max(1, CInt(Math.Floor(_NumRespondents * Me.PartitionFactor / 100)))

                'highest scoring students who selected the correct answer
                itemCount = "("
                ' For rank iPos, LARGE finds the iPos-th highest total and AGGREGATE picks the
                ' Data row of the k-th student holding that total, where k is iPos less the count
                ' of strictly higher totals, so students with equal totals resolve to different
                ' rows. The question's column is read there through an R1C1 address, since
                ' ADDRESS uses a1=0 and INDIRECT uses FALSE.
                For iPos = 1 To iNumberOfStudents
                    itemCount = itemCount & "IF(INDIRECT(ADDRESS(AGGREGATE(15,6,ROW(Data!" & sTotalPossiblePoints & _
                    ")/(Data!" & sTotalPossiblePoints & "=LARGE(Data!" & sTotalPossiblePoints & "," & iPos & "))," & iPos & _
                    "-COUNTIF(Data!" & sTotalPossiblePoints & ","">""&LARGE(Data!" & sTotalPossiblePoints & "," & iPos & ")))," & _
                     _QuestionColumns(oQuestion.Reference) & _
                    ",1,0,""Data""),FALSE)=INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _
                     _QuestionColumns(oQuestion.Reference) & "),1,0)+"
                Next
                ' The summed 0/1 terms become a percentage of the group; 6 correct among 9 ranked
                ' students gives 66.67. Trim removes the dangling "+" after the last term.
                itemCount = itemCount.Trim("+"c) & ")/" & iNumberOfStudents & "*100"
                ' The lower-group cell beside it reuses this text with LARGE replaced by SMALL and
                ' the quoted ">" criterion by "<". It therefore ranks from the lowest total and
                ' subtracts the count of strictly lower totals when choosing among tied rows.
                oSheet(iRow, c).Formula = itemCount

                'lowest scoring students who selected the correct answer - use the same formula as before, but change large to small and > to <
                oSheet(iRow, c + 1).Formula = itemCount.Replace("LARGE", "SMALL").Replace(""">""", """<""")

                c += 2
                ' The point-biserial is written as an array formula built from the question's
                ' response range, the total-score range and the key expression for this question.
                oSheet(iRow, c).FormulaArray = BuildPointBiserialFormula(oQuestion.Reference, sTotalPossiblePoints, _
                    "INDEX(Data!" & My.Resources.AnswerKeyExcelName & "," & _
                     _QuestionColumns(oQuestion.Reference) & ")")
                oSheet(iRow, c).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignRight

                ' Banding follows the sheet row number, so inserted response header rows can shift
                ' which questions are shaded.
                If iRow Mod 2 = 0 Then oSheet(iRow, 1, iRow, c).CellStyle.Color = Me.AnswerListColor
            Next

            'draw border for the report
            oSheet(oCellStart, 1, iRow, c).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)
            ' c now holds the point-biserial column of the last question row, so the border covers
            ' the full grid.
            oSheet(oCellStart, 1, iRow, c).BorderInside(Syncfusion.XlsIO.ExcelLineStyle.Thin)

            oSheet.UsedRange.AutofitColumns()
            ' After autofit, the non-distractor column is set to width 10; its header wraps, and
            ' its width no longer follows its contents.
            oSheet.SetColumnWidth(a + coltotal, 10)
            Return True
        Catch ex As Exception
            ' Reports the frame's line number, the message, the assembly-qualified method name and
            ' code 9000, then returns False so the caller can continue without this sheet.
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes two header rows, then one row per objective. Each row holds a grade, an overall
    ''' average out of the possible points with its percent and a data bar, and the objective and
    ''' subjective averages out of their possible points. A "/" sits in a narrow column between each
    ''' average and its total.
    ''' </summary>
    Private Function ExportLearningObjective(ByRef oSheet As Syncfusion.XlsIO.IWorksheet, ByRef oAnswerKey As Zalbevio.Remark.AnswerKey.Key) As Boolean
        Try
            Dim iRow, c, j As Integer
            Dim oObjective As Zalbevio.Remark.AnswerKey.Objective

            ' The same test-only guard as the condensed report; the thrown message is reported
            ' through the catch block.
            If Not IsTest Then Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ClassLearningObjReport))

            'print title for the class leaning objective report
            iRow = 1
            PrintTitle(My.Resources.ClassLearningObjReport, iRow, oSheet, 13, 10)
            oSheet.Name = My.Resources.ClassLearningObjReport

            'print the column headers
            j = iRow

            oSheet(iRow, 2, iRow, 7).Merge()
            oSheet(iRow, 2).Text = My.Resources.Overall & " " & My.Resources.IncludesBonusPoints
            oSheet(iRow, 8, iRow, 10).Merge()
            oSheet(iRow, 8).Text = My.Resources.Objective
            oSheet(iRow, 11, iRow, 13).Merge()
            oSheet(iRow, 11).Text = My.Resources.Subjective

            iRow += 1
            oSheet(iRow, 1).Text = My.Resources.LearnngObjective
            oSheet(iRow, 2).Text = My.Resources.Grade
            oSheet(iRow, 3, iRow, 5).Merge()
            oSheet(iRow, 3).Text = My.Resources.Total
            oSheet(iRow, 6, iRow, 7).Merge()
            oSheet(iRow, 6).Text = My.Resources.Percent
            oSheet(iRow, 8, iRow, 10).Merge()
            oSheet(iRow, 8).Text = My.Resources.Total
            oSheet(iRow, 11, iRow, 13).Merge()
            oSheet(iRow, 11).Text = My.Resources.Total

            'print a row for each student learning objective
            c = iRow + 1
            For Each oObjective In oAnswerKey.Objectives
                iRow += 1
                oSheet(iRow, 1).Text = oObjective.Name
                ' The grade is built by BuildGradeScale from the percent cell in column F of the
                ' same row and the objective.
                oSheet(iRow, 2).Formula = BuildGradeScale(GetExcelColumnChar(6) & iRow, oObjective)
                oSheet(iRow, 3).Formula = "AVERAGE(Data!" & oObjective.Description & ")"
                oSheet(iRow, 4).Text = "/"
                oSheet(iRow, 5).Formula = "Data!" & My.Resources.TotalPossiblePointsExcelName & oObjective.Description
                ' Percent is the average over the possible points, times 100; an average of 18 out
                ' of 24 gives 75.
                oSheet(iRow, 6).Formula = "AVERAGE(Data!" & oObjective.Description & ")/Data!" & My.Resources.TotalPossiblePointsExcelName & oObjective.Description & "*100"
                ' Column 7 repeats the percent so PrintDataBar can be applied to that column,
                ' leaving the numeric percent in column 6.
                oSheet(iRow, 7).Formula = GetExcelColumnChar(6) & iRow
                PrintDataBar(oSheet, iRow, 7)
                oSheet(iRow, 8).Formula = "AVERAGE(Data!" & My.Resources.ObjectiveExcelName & oObjective.Description & ")"
                oSheet(iRow, 9).Text = "/"
                oSheet(iRow, 10).Formula = "Data!" & My.Resources.TotalPossiblePointsObjectiveExcelName & oObjective.Description
                oSheet(iRow, 11).Formula = "AVERAGE(Data!" & My.Resources.SubjectiveExcelName & oObjective.Description & ")"
                oSheet(iRow, 12).Text = "/"
                oSheet(iRow, 13).Formula = "Data!" & My.Resources.TotalPossiblePointsSubjectiveExcelName & oObjective.Description
                oSheet(iRow, 1, iRow, 13).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Thin)
            Next

            'draw outline borders for the report
            oSheet(j, 2, iRow, 7).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Thin)
            oSheet(j, 8, iRow, 10).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Thin)
            ' Thin outlines frame the overall and objective groups, and a thick outline frames the
            ' whole table.
            oSheet(j, 1, iRow, 13).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Thick)

            'apply the decimal number format
            oSheet(j, 1, iRow, 13).NumberFormat = My.Resources.DecimalFormat

            'format the headers
            oSheet(j, 1, j + 1, 13).CellStyle.Color = Me.HeaderBackgroundColor
            oSheet(j, 1, j + 1, 13).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignCenter
            oSheet(j, 1, j + 1, 13).BorderInside(Syncfusion.XlsIO.ExcelLineStyle.Thin)

            'format data in columns
            oSheet(c, 2, iRow, 2).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignCenter
            ' Totals in columns 5, 10 and 13 are left-aligned so they sit next to the "/"
            ' separators.
            oSheet(c, 5, iRow, 5).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignLeft
            oSheet(c, 10, iRow, 10).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignLeft
            oSheet(c, 13, iRow, 13).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignLeft

            'autofit cell widths and adjust special columns
            oSheet.AutofitColumn(1)
            ' Autofit is applied only to the objective names; column 7 is widened to 20 to give
            ' the data bar room.
            oSheet.SetColumnWidth(7, 20)

            ' The "/" separator columns 4, 9 and 12 are shrunk to width 1 so each average reads as
            ' "average / total".
            oSheet.SetColumnWidth(4, 1)
            oSheet.SetColumnWidth(9, 1)
            oSheet.SetColumnWidth(12, 1)

            Return True
        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

End Class
