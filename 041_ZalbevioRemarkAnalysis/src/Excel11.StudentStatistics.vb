' Builds a per-student statistics worksheet from an answer key, placing one column block per
' objective side by side. Each block has a merged objective-name row, a header row, one row per
' respondent and a closing mean row. Cells hold formulas into named ranges on a sheet called Data,
' so values are computed in the workbook rather than here. The set of sub-columns in a block
' depends on the kinds of questions found in that objective. The shared column counter carries
' from one block to the next, and the last column reached sets the final title span.
Imports System.Reflection
Imports Zalbevio.Remark.AnswerKey
Imports Syncfusion.XlsIO


Partial Public Class Excel11

    ''' <summary>
    ''' Number of respondent rows written in every objective block. The INDEX positions 1 to this
    ''' value and the row of each mean line depend on it; at zero, a block has only its headers and
    ''' mean row.
    ''' </summary>
    Private _NumRespondents As Integer


    ''' <summary>
    ''' Returns True once every objective block is written. On any exception, including the non-test
    ''' check below, it reports through basError and returns False instead of throwing.
    ''' </summary>
    Private Function ExportStudentStatistics(ByRef oSheet As IWorksheet, ByVal oAnswerKey As Key) As Boolean

        Dim InCol, NextRow, j, x, Starty, IDRow, _
            ResponseIndex, ColSave As Integer
        Dim StudentGrade As Boolean
        Dim objObjective As Objective
        Dim objQuestion As Question
        Dim Subjective, ExtraCredit, StudentStats, Objective, IsShowBenchmark As Boolean
        Dim cellDataBar, cellDataBar2 As IDataBar

        Try

            ' The exception thrown here is caught by this method's own Catch, so a non-test run
            ' ends with False and an error report rather than an unhandled error.
            If Not IsTest Then
                Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.StudentStatsReport))
            End If

            InCol = 1

            NextRow = 1

            ' The title is first printed with 1 as the fourth argument; it is printed again at the
            ' end, with the last used column, once the total width is known.
            PrintTitle(My.Resources.StudentStatsReport, NextRow, oSheet, 1, 20)

            oSheet.Name = My.Resources.StudentStatsReport

            NextRow = NextRow + 2


            ' Title at row 1 plus 2 gives row 3 for the objective names, so row 2 (IDRow - 1) is
            ' free for the benchmark label. Row 4 holds the headers and respondents start at row
            ' 5.
            IDRow = NextRow

            ' InCol is not reset between objectives, so each block starts one column to the right
            ' of the previous one, while NextRow returns to IDRow so all blocks share the same
            ' rows.
            For Each objObjective In oAnswerKey.Objectives

                NextRow = IDRow

                'reset columns
                j = InCol

                'includes extra credit, objective and has a grade column
                StudentStats = False
                Subjective = False
                StudentGrade = False
                Objective = False
                ExtraCredit = False
                IsShowBenchmark = True

                ' Any extra-credit, graded objective or graded subjective question turns on both
                ' StudentStats and StudentGrade, so the two flags always end up equal. An
                ' objective with none of these gets only the Total columns.
                For Each objQuestion In objObjective.Questions(oAnswerKey.Questions)

                    If objQuestion.IsExtraCredit Then
                        ExtraCredit = True ' I.E. Question is objective but does not get graded, still need column for grade only
                        StudentStats = True
                        StudentGrade = True
                    End If

                    If objQuestion.IsGradedObjective Then
                        Objective = True
                        StudentStats = True
                        StudentGrade = True
                    End If

                    If objQuestion.IsGradedSubjective Then
                        Subjective = True
                        StudentStats = True
                        StudentGrade = True
                    End If
                Next

                'if only 1 of any subcategory is true, cancel that category
                If If(ExtraCredit, 1, 0) + If(Objective, 1, 0) + If(Subjective, 1, 0) = 1 Then
                    ' With exactly one subcategory present, its columns would only repeat the
                    ' Total, so all three are dropped. With two or three present, each keeps its
                    ' own three-column group.
                    ExtraCredit = False
                    Objective = False
                    Subjective = False
                End If

                oSheet(NextRow, InCol).Text = objObjective.Name
                NextRow = NextRow + 1


                'now that we know what we have print out table headers
                If InCol = 1 Then
                    ' Only the block that starts at column 1 gets the Students column. Later
                    ' blocks begin after it and rely on that first column for the IDs.
                    oSheet(NextRow, InCol).Text = My.Resources.Students
                    InCol = InCol + 1
                End If

                If StudentGrade Then
                    oSheet(NextRow, InCol).Text = My.Resources.Grade
                    InCol = InCol + 1
                End If

                ' Each score group takes three cells: points, a one-wide "/" cell and the possible
                ' points. That is why the header is merged over three columns and InCol moves by
                ' 3.
                oSheet(NextRow, InCol, NextRow, InCol + 2).Merge()
                oSheet(NextRow, InCol).Text = My.Resources.Total
                'Note total point value includes extra credit (I.E. extra credit points add to total, not just a way to "get higher")
                InCol = InCol + 3

                ' Percent takes two columns: the number, then a copy of it that carries the data
                ' bar. The wider second column leaves room for the bar.
                If StudentStats Then
                    oSheet(NextRow, InCol, NextRow, InCol + 1).Merge()
                    oSheet(NextRow, InCol).Text = My.Resources.Percent
                    'set_width of column
                    oSheet(NextRow, InCol + 1).ColumnWidth = 25
                    InCol = InCol + 2
                End If

                If ExtraCredit Then
                    oSheet(NextRow, InCol, NextRow, InCol + 2).Merge()
                    oSheet(NextRow, InCol).Text = My.Resources.ExtraCredit
                    InCol = InCol + 3
                End If
                If Objective Then
                    oSheet(NextRow, InCol, NextRow, InCol + 2).Merge()
                    oSheet(NextRow, InCol).Text = My.Resources.Objective
                    InCol = InCol + 3
                End If

                If Subjective Then
                    oSheet(NextRow, InCol, NextRow, InCol + 2).Merge()
                    oSheet(NextRow, InCol).Text = My.Resources.Subjective
                    InCol = InCol + 3
                End If
                ' Backs off the last increment, so InCol is now the block's last column, and the
                ' header fill runs from j to it.
                InCol = InCol - 1

                ' Color headers
                oSheet(NextRow, j, NextRow, InCol).CellStyle.Color = HeaderBackgroundColor
                oSheet(NextRow, j, NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

                'Do all answers
                NextRow = NextRow + 1
                ' Starty is the header row, so NextRow - Starty is the respondent's 1-based
                ' position in each named range: row 5 minus 4 gives INDEX position 1.
                Dim StartRow As Integer = NextRow
                ResponseIndex = NextRow + _NumRespondents
                Starty = NextRow - 1

                For x = 1 To _NumRespondents

                    InCol = j

                    'keep the ID number
                    If InCol = 1 Then	'logical record ID or number of student?

                        ' This column holds the respondent's identifier from the named range in
                        ' RespondentExcelName.
                        oSheet(NextRow, InCol).Formula = "INDEX(Data!" & My.Resources.RespondentExcelName & "," & NextRow - Starty & ")"

                        InCol = InCol + 1
                    End If

                    If StudentGrade Then

                        ' Grade sits at column c, points at c+1 and possible points at c+3. For c
                        ' = 2 on row 5 the expression passed is "C5/E5*100", which BuildGradeScale
                        ' wraps with this objective's grading.
                        oSheet(NextRow, InCol).Formula = BuildGradeScale(GetExcelColumnChar(InCol + 1) & NextRow & "/" & GetExcelColumnChar(InCol + 3) & NextRow & "*100", objObjective)
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

                        InCol = InCol + 1

                    End If

                    ' The objective's Description serves as the name of the Data range holding
                    ' each respondent's points for that objective.
                    oSheet(NextRow, InCol).Formula = "=INDEX(Data!" & objObjective.Description & "," & NextRow - Starty & ")"

                    oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignRight
                    InCol = InCol + 1

                    oSheet(NextRow, InCol).Text = "/"
                    oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(NextRow, InCol).ColumnWidth = 1
                    InCol = InCol + 1
                    ' Possible points come from a single Data name, made by joining the
                    ' TotalPossiblePointsExcelName prefix to the Description. The value is the
                    ' same on every row.
                    oSheet(NextRow, InCol).Formula = "Data!" + My.Resources.TotalPossiblePointsExcelName + objObjective.Description
                    oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignLeft

                    InCol = InCol + 1

                    ' With percent at column p, p-3 is the points cell and p-1 the possible cell.
                    ' For p = 5 on row 5 this gives "B5/D5*100" in the first block if it has no
                    ' Grade column. ColSave keeps p for the benchmark label.
                    If StudentStats Then
                        'third column will have percent generated
                        ColSave = InCol
                        'grade not required for student stats
                        oSheet(NextRow, InCol).Formula = GetExcelColumnChar(InCol - 3) & NextRow & "/" & GetExcelColumnChar(InCol - 1) & NextRow & "*100"

                        oSheet(NextRow, InCol).CellStyle.NumberFormat = My.Resources.DecimalFormat

                        InCol += 1
                        ' The second percent cell only mirrors the first, so the data bar drawn by
                        ' PrintDataBar shows the same figure next to the numeric value.
                        oSheet(NextRow, InCol).Formula = GetExcelColumnChar(InCol - 1) & NextRow
                        cellDataBar = PrintDataBar(oSheet, NextRow, InCol)
                        InCol += 1
                    End If

                    ' Extra credit, objective and subjective groups follow the Total layout
                    ' (points, "/", possible), each with its own prefixed Data names and no
                    ' percent column.
                    If ExtraCredit Then
                        'no percent generated
                        oSheet(NextRow, InCol).Formula = "INDEX(Data!" & My.Resources.ExtraCreditExcelName & objObjective.Description & "," & NextRow - Starty & ")"
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignRight

                        InCol = InCol + 1

                        'just according to formula
                        oSheet(NextRow, InCol).Text = "/"
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        oSheet(NextRow, InCol).ColumnWidth = 1

                        InCol = InCol + 1
                        oSheet(NextRow, InCol).Formula = "Data!" + My.Resources.TotalPossiblePointsExtraCreditExcelName + objObjective.Description
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignLeft

                        InCol = InCol + 1

                    End If

                    If Objective Then
                        'no percent generated
                        oSheet(NextRow, InCol).Formula = "INDEX(Data!" & My.Resources.ObjectiveExcelName & objObjective.Description & "," & NextRow - Starty & ")"
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignRight

                        InCol = InCol + 1

                        'just according to formula
                        oSheet(NextRow, InCol).Text = "/"
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        oSheet(NextRow, InCol).ColumnWidth = 1

                        InCol = InCol + 1
                        oSheet(NextRow, InCol).Formula = "Data!" + My.Resources.TotalPossiblePointsObjectiveExcelName + objObjective.Description
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignLeft
                        InCol = InCol + 1

                    End If

                    If Subjective Then
                        'no percent generated
                        oSheet(NextRow, InCol).Formula = "=INDEX(Data!" & My.Resources.SubjectiveExcelName & objObjective.Description & "," & NextRow - Starty & ")"
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignRight

                        InCol = InCol + 1

                        'just according to formula
                        oSheet(NextRow, InCol).Text = "/"
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        oSheet(NextRow, InCol).ColumnWidth = 1

                        InCol = InCol + 1
                        oSheet(NextRow, InCol).Formula = "Data!" + My.Resources.TotalPossiblePointsSubjectiveExcelName + objObjective.Description
                        oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignLeft
                        InCol = InCol + 1

                    End If

                    'remove last line
                    InCol = InCol - 1

                    ' Shades odd worksheet rows. With respondents starting at row 5, the first,
                    ' third and fifth respondents get AnswerListColor.
                    If (NextRow) Mod 2 = 1 Then
                        'format options and header
                        oSheet(NextRow, j, NextRow, InCol).CellStyle.Color = AnswerListColor
                    End If

                    NextRow = NextRow + 1
                Next

                'reset rows and put average at the end of itself and bars
                InCol = j

                ' In the first block, the Students column of the mean row holds the Mean label
                ' instead of an ID.
                If InCol = 1 Then
                    oSheet(NextRow, 1).Text = My.Resources.Mean
                    InCol = InCol + 1
                End If

                ' From the grade column, Total fills +1 to +3 and Percent is at +4, so the mean
                ' grade is scaled from the mean percent on this row.
                If StudentGrade Then

                    'hardcoded current row
                    oSheet(NextRow, InCol).Formula = BuildGradeScale(GetExcelColumnChar(InCol + 4) & NextRow, objObjective)
                    oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

                    InCol = InCol + 1

                End If

                oSheet(NextRow, InCol, NextRow, InCol + 2).Merge()
                oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                ' Averages the whole Data range for the objective, not the cells above, so the
                ' result does not depend on the rows written on this sheet.
                oSheet(NextRow, InCol).Formula = "AVERAGE(Data!" & objObjective.Description & ")"
                oSheet(NextRow, InCol).CellStyle.NumberFormat = My.Resources.DecimalFormat

                ' The thin border runs from the objective-name row down to the mean row, boxing
                ' each column group over the full block height.
                oSheet(IDRow, InCol, NextRow, InCol + 2).BorderAround(ExcelLineStyle.Thin)
                InCol = InCol + 3

                If StudentStats Then
                    ColSave = InCol
                    oSheet(IDRow, InCol, NextRow, InCol + 1).BorderAround(ExcelLineStyle.Thin)
                    ' Mean percent is the average points over the objective's possible points
                    ' times 100, matching the per-row percent formula.
                    oSheet(NextRow, InCol).Formula = "AVERAGE(Data!" & objObjective.Description & ")/Data!" + My.Resources.TotalPossiblePointsExcelName & objObjective.Description & "*100"
                    oSheet(NextRow, InCol).CellStyle.NumberFormat = My.Resources.DecimalFormat

                    InCol += 1

                    oSheet(NextRow, InCol).Formula = GetExcelColumnChar(InCol - 1) & NextRow
                    cellDataBar2 = PrintDataBar(oSheet, NextRow, InCol)
                    InCol += 1
                End If

                If ExtraCredit Then
                    oSheet(NextRow, InCol, NextRow, InCol + 2).Merge()
                    oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(NextRow, InCol).Formula = "AVERAGE(Data!" & My.Resources.ExtraCreditExcelName & objObjective.Description & ")"
                    oSheet(NextRow, InCol).CellStyle.NumberFormat = My.Resources.DecimalFormat

                    oSheet(IDRow, InCol, NextRow, InCol + 2).BorderAround(ExcelLineStyle.Thin)
                    InCol = InCol + 3

                End If
                If Objective Then
                    oSheet(NextRow, InCol, NextRow, InCol + 2).Merge()
                    oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(NextRow, InCol).Formula = "AVERAGE(Data!" & My.Resources.ObjectiveExcelName & objObjective.Description & ")"
                    oSheet(NextRow, InCol).CellStyle.NumberFormat = My.Resources.DecimalFormat

                    oSheet(IDRow, InCol, NextRow, InCol + 2).BorderAround(ExcelLineStyle.Thin)
                    InCol = InCol + 3

                End If

                If Subjective Then
                    oSheet(NextRow, InCol, NextRow, InCol + 2).Merge()
                    oSheet(NextRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(NextRow, InCol).Formula = "AVERAGE(Data!" & My.Resources.SubjectiveExcelName & objObjective.Description & ")"
                    oSheet(NextRow, InCol).CellStyle.NumberFormat = My.Resources.DecimalFormat

                    oSheet(IDRow, InCol, NextRow, InCol + 2).BorderAround(ExcelLineStyle.Thin)
                    InCol = InCol + 3
                End If

                ' Put a border around the ID and put borders between questions
                InCol = InCol - 1

                ' The objective name written at the block's first column is merged across the
                ' whole block width and given a thick outline.
                oSheet(IDRow, j, IDRow, InCol).Merge()
                oSheet(IDRow, j, IDRow, InCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet(IDRow, j, IDRow, InCol).BorderAround(ExcelLineStyle.Thick)

                'border for column names
                oSheet(IDRow, j, NextRow, InCol).BorderAround(ExcelLineStyle.Thick)

                'mean row
                oSheet(NextRow, j, NextRow, InCol).BorderAround(ExcelLineStyle.Medium)

                oSheet(NextRow, j, NextRow, InCol).CellStyle.Color = HeaderBackgroundColor

                ' Moves one past the block's last column, which is where the next objective block
                ' starts; after the loop, InCol - 1 is the sheet's last used column.
                InCol = InCol + 1

                ' IsShowBenchmark is always True here, so the benchmark label and value go in row
                ' 2, above the Percent columns, whenever the block has them.
                If IsShowBenchmark Then

                    If StudentStats Then
                        oSheet(IDRow - 1, ColSave).HorizontalAlignment = ExcelHAlign.HAlignRight
                        oSheet(IDRow - 1, ColSave).Text = My.Resources.Benchmark + ": "
                        oSheet(IDRow - 1, ColSave).AutofitColumns()
                        oSheet(IDRow - 1, ColSave + 1).Formula = "Data!" & My.Resources.BenchmarkExcelName & objObjective.Description
                        oSheet(IDRow - 1, ColSave + 1).NumberFormat = My.Resources.DecimalFormat
                        oSheet(IDRow - 1, ColSave + 1).HorizontalAlignment = ExcelHAlign.HAlignLeft

                    End If

                End If


            Next

            ' Reprints the title now that InCol - 1, the last column of the final block, is known.
            PrintTitle(My.Resources.StudentStatsReport, 1, oSheet, InCol - 1, 20)

            ' Freezing at row 1, column 2 keeps column 1 (student IDs and the Mean label) in view
            ' while scrolling across the objective blocks.
            oSheet(1, 2).FreezePanes()

            oSheet.SetColumnWidth(1, 25)


            ExportStudentStatistics = True

        Catch ex As Exception
            ' Logs the line number from the current stack frame, the message and the
            ' assembly-qualified method name with code 9000, then reports failure through the
            ' False result.
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly().GetName().Name & "." & MethodBase.GetCurrentMethod().Name, 9000)
            ExportStudentStatistics = False
        End Try

    End Function

End Class
