' Builds two sheets of an Excel workbook through Syncfusion XlsIO: a student achievement sheet
' laid out per objective and a detailed item analysis sheet laid out per question. The achievement
' sheet holds no computed numbers; each cell gets a formula that reads named ranges on a sheet
' called Data, so values recalculate inside Excel. The item analysis sheet passes each question
' that has answers to PrintDetailedItemAnalysis, along with the same row variable each time. Both
' methods report exceptions through HandleError and return False; otherwise they return True.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Syncfusion.XlsIO
Imports Zalbevio.Remark.Analysis.Enums
Imports Zalbevio.Remark.AnswerKey


Partial Public Class Excel11


#Region "Private Subs"

    ''' <summary>
    ''' Only valid for test data: when IsTest is False it throws, which the Catch turns into a False
    ''' result. Column offset c starts at 0, and each objective fills columns c+1 to c+4. The
    ''' student column is written only when c is 0, and c then grows by 3, so the first objective
    ''' takes columns 1 to 4 and the second takes 5 to 7.
    ''' </summary>
    Private Function ExportStudentAchievement(ByRef oSheet As IWorksheet, ByRef oAnswerKey As AnswerKey.Key) As Boolean

        Try
            If Not IsTest Then
                ' The resource message carries a "#" placeholder that is replaced with the report
                ' name.
                Throw New Exception(My.Resources.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.Resources.StudentAchievementReport))
            End If

            'Title
            Dim x As Integer = 1
            PrintTitle(My.Resources.Resources.StudentAchievementReport, x, oSheet, 1, 20)
            oSheet.Name = My.Resources.Resources.StudentAchievementReport

            'For each Objective
            Dim y As Integer
            Dim z As Integer
            Dim i As Integer
            Dim c As Integer

            Dim oConditionalFormat As IConditionalFormat
            y = x    'Set to the title row
            For Each oObjective As Objective In oAnswerKey.Objectives
                ' Every objective restarts at the same row y, so the blocks sit side by side, and
                ' z keeps the block's top row for the borders drawn later.
                x = y
                z = x
                oSheet.Range(x, c + 2).Text = oObjective.Name
                oSheet.Range(x, c + 3).Text = My.Resources.Resources.Benchmark
                oSheet.Range(x, c + 3).HorizontalAlignment = ExcelHAlign.HAlignRight
                ' Named ranges are addressed by joining a resource prefix with the objective's
                ' Description, so the Description must form part of a valid Excel name.
                oSheet.Range(x, c + 4).Formula = "Data!" + My.Resources.Resources.BenchmarkExcelName + oObjective.Description
                oSheet.Range(x, c + 4).NumberFormat = My.Resources.Resources.DecimalFormat
                oSheet.Range(x, c + 4).HorizontalAlignment = ExcelHAlign.HAlignLeft
                x += 1
                If c = 0 Then
                    oSheet.Range(x, c + 1).Text = My.Resources.Resources.Students
                End If
                oSheet.Range(x, c + 2, x, c + 3).Merge()
                oSheet.Range(x, c + 2).Text = My.Resources.Resources.Percent
                oSheet.Range(x, c + 4).Text = My.Resources.Resources.AchievementGap
                oSheet.Range(x, c + 1, x, c + 4).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(x, c + 1, x, c + 4).CellStyle.Color = HeaderBackgroundColor
                oSheet.Range(x, c + 1, x, c + 4).HorizontalAlignment = ExcelHAlign.HAlignCenter
                ' With no respondents this loop is skipped and the block has only the header row
                ' and the mean row.
                For i = 1 To _NumRespondents
                    x += 1
                    If c = 0 Then
                        oSheet.Range(x, 1).Formula = "INDEX(Data!" + My.Resources.Resources.RespondentExcelName + "," & i & ")"
                    End If
                    ' Percent is the i-th score in the objective's range divided by its total
                    ' possible points, times 100; for example, 8 of 10 points shows 80.
                    oSheet.Range(x, c + 2).Formula = "INDEX(Data!" + oObjective.Description + "," & i & ")/Data!" + My.Resources.Resources.TotalPossiblePointsExcelName + oObjective.Description + "*100"
                    oSheet.Range(x, c + 2).NumberFormat = My.Resources.Resources.DecimalFormat
                    ' The bar column only references the percent cell in the same row, giving
                    ' PrintDataBar a value to draw.
                    oSheet.Range(x, c + 3).Formula = GetExcelColumnChar(c + 2) & x
                    PrintDataBar(oSheet, x, c + 3)
                    ' Gap is the percent minus the objective's benchmark: 80 against a benchmark
                    ' of 70 gives 10, and 60 gives -10.
                    oSheet.Range(x, c + 4).Formula = "INDEX(Data!" + oObjective.Description + "," & i & ")/Data!" + My.Resources.Resources.TotalPossiblePointsExcelName + oObjective.Description + "*100-" + "Data!" + My.Resources.Resources.BenchmarkExcelName + oObjective.Description
                    oSheet.Range(x, c + 4).NumberFormat = My.Resources.Resources.DecimalFormat
                    ' The two conditions repeat the gap expression instead of pointing at the
                    ' cell: >=0 is green and <0 is red, so a gap of exactly zero shows green.
                    oConditionalFormat = oSheet.Range(x, c + 4).ConditionalFormats.AddCondition()
                    oConditionalFormat.FormatType = ExcelCFType.Formula
                    oConditionalFormat.FirstFormula = "INDEX(Data!" + oObjective.Description + "," & i & ")/Data!" + My.Resources.Resources.TotalPossiblePointsExcelName + oObjective.Description + "*100-" + "Data!" + My.Resources.Resources.BenchmarkExcelName + oObjective.Description + ">=0"
                    oConditionalFormat.FontColor = ExcelKnownColors.Green
                    oConditionalFormat = oSheet.Range(x, c + 4).ConditionalFormats.AddCondition()
                    oConditionalFormat.FormatType = ExcelCFType.Formula
                    oConditionalFormat.FirstFormula = "INDEX(Data!" + oObjective.Description + "," & i & ")/Data!" + My.Resources.Resources.TotalPossiblePointsExcelName + oObjective.Description + "*100-" + "Data!" + My.Resources.Resources.BenchmarkExcelName + oObjective.Description + "<0"
                    oConditionalFormat.FontColor = ExcelKnownColors.Red
                    ' Shading follows the sheet row number rather than i, so it stays aligned
                    ' across all the side-by-side blocks.
                    If x Mod 2 = 0 Then
                        oSheet.Range(x, c + 1, x, c + 4).CellStyle.Color = AnswerListColor
                    End If
                Next
                ' The mean row sits directly below the last respondent.
                x += 1

                'Adding average students value:
                If c = 0 Then
                    oSheet.Range(x, c + 1).Text = My.Resources.Resources.Mean
                    oSheet.Range(x, c + 1).CellStyle.Font.Bold = True
                End If
                ' The average of the raw scores divided by one shared total equals the mean of the
                ' per-student percents, so this matches the rows above.
                oSheet.Range(x, c + 2).Formula = "AVERAGE(Data!" + oObjective.Description + ")/Data!" + My.Resources.Resources.TotalPossiblePointsExcelName + oObjective.Description + "*100"
                oSheet.Range(x, c + 2).NumberFormat = My.Resources.Resources.DecimalFormat
                oSheet.Range(x, c + 3).Formula = GetExcelColumnChar(c + 2) & x
                PrintDataBar(oSheet, x, c + 3)
                oSheet.Range(x, c + 4).Formula = "AVERAGE(Data!" + oObjective.Description + ")/Data!" + My.Resources.Resources.TotalPossiblePointsExcelName + oObjective.Description + "*100-" + "Data!" + My.Resources.Resources.BenchmarkExcelName + oObjective.Description
                oSheet.Range(x, c + 4).NumberFormat = My.Resources.Resources.DecimalFormat
                oConditionalFormat = oSheet.Range(x, c + 4).ConditionalFormats.AddCondition()
                oConditionalFormat.FormatType = ExcelCFType.Formula
                oConditionalFormat.FirstFormula = "AVERAGE(Data!" + oObjective.Description + ")/Data!" + My.Resources.Resources.TotalPossiblePointsExcelName + oObjective.Description + "*100-" + "Data!" + My.Resources.Resources.BenchmarkExcelName + oObjective.Description + ">=0"
                oConditionalFormat.FontColor = ExcelKnownColors.Green
                oConditionalFormat = oSheet.Range(x, c + 4).ConditionalFormats.AddCondition()
                oConditionalFormat.FormatType = ExcelCFType.Formula
                oConditionalFormat.FirstFormula = "AVERAGE(Data!" + oObjective.Description + ")/Data!" + My.Resources.Resources.TotalPossiblePointsExcelName + oObjective.Description + "*100-" + "Data!" + My.Resources.Resources.BenchmarkExcelName + oObjective.Description + "<0"
                oConditionalFormat.FontColor = ExcelKnownColors.Red

                If c = 0 Then
                    oSheet.Range(x, c + 1).BorderAround(ExcelLineStyle.Medium)
                End If

                'Draw borders
                oSheet.Range(z + 1, c + 4, x, c + 4).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(x, c + 2, x, c + 4).BorderAround(ExcelLineStyle.Medium)
                ' The thick outline runs from the objective header row z and leaves out the
                ' student column.
                oSheet.Range(z, c + 2, x, c + 4).BorderAround(ExcelLineStyle.Thick)

                ' A fixed width gives the data bars room; the gap column is sized to fit its
                ' contents instead.
                oSheet.SetColumnWidth(c + 3, 30)
                oSheet.AutofitColumn(c + 4)

                'next col after the PrintDataBar
                c += 3
            Next

            'Title
            PrintTitle(My.Resources.Resources.StudentAchievementReport, 1, oSheet, c + 1, 10)

            ' Freezing at row 1, column 2 keeps the student column visible while scrolling across
            ' the objective blocks.
            oSheet.SetColumnWidth(1, 25)
            oSheet.Range(1, 2).FreezePanes()

            ExportStudentAchievement = True

        Catch ex As Exception
            ' Reports with error code 9000 and the assembly-qualified method name;
            ' GetFileLineNumber yields 0 when debug symbols are absent.
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000) 'uses standard error notification
            ExportStudentAchievement = False
        End Try
    End Function

    ''' <summary>
    ''' Questions with an empty Answers collection get no section; the answer key is also passed on
    ''' to each section.
    ''' </summary>
    Private Function ExportDetailedItemAnalysis(ByRef oSheet As IWorksheet, ByRef oAnswerKey As AnswerKey.Key) As Boolean

        Try
            'Title
            Dim y As Integer = 1
            oSheet.Name = My.Resources.Resources.DetailedItemAnalysisTitle
            ' The title is written at row y before any question sections.
            PrintTitle(My.Resources.Resources.DetailedItemAnalysisTitle, y, oSheet, 6, 10)

            'For each Question
            For Each oQuestion As AnswerKey.Question In oAnswerKey.Questions
                If oQuestion.Answers.Count > 0 Then
                    Call PrintDetailedItemAnalysis(y, oSheet, oQuestion, oAnswerKey)
                End If
            Next
            ' The autofit runs first so that the fixed width set for column 5 afterwards is not
            ' overwritten.
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(5, 40)

            ExportDetailedItemAnalysis = True

        Catch ex As Exception
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000) 'uses standard error notification
            ExportDetailedItemAnalysis = False
        End Try
    End Function

#End Region

End Class
