' Builds the student statistics worksheet for a test report, with one block of columns per group
' laid side by side. Each group block has a group-name row, a header row, one row per respondent
' and a closing mean row. A set of include flags decides which column sets are used, and the same
' flags drive the header, student and mean passes so that their columns line up. The first group
' alone writes column A with the student IDs, which later groups share. Percent cells carry a data
' bar that is coloured green or red against the group's benchmark. Any exception, including the
' non-test guard, is passed to basError.HandleError and the method returns False.
Imports Vb = Microsoft.VisualBasic
Imports System.Reflection
Imports Syncfusion.XlsIO
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports RQS101U
Imports RQSRdd100


Partial Public Class Excel30

    'Formats

    Private Function ExportStudentStatistics(ByRef oSheet As IWorksheet) As Boolean
        Try
            ' This exception is caught by the method's own Catch, so a non-test report ends in
            ' HandleError and a False return instead of reaching the caller.
            If Not IsTest() Then Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleStudentStats))

            Dim nRow As Integer = 1
            Dim nCol As Integer = 1
            ' nBeginGroupIndex is the group-name row that every group shares, which is row 2.
            ' nBeginColIndex is the first column of the group being written.
            Dim nBeginGroupIndex, nBeginColIndex, nEndColIndex As Integer
            Dim benchmark As Double
            Dim oGroup As clsRQSRDDGroup
            Dim oGroupStats As clsRQSGroupStats
            Dim oTestStat As clsRQSTestStats

            Dim bIncludeTotalScore As Boolean
            Dim bIncludePercent As Boolean
            Dim bIncludeGrade As Boolean
            Dim bIncludeObjective As Boolean
            Dim bIncludeSubjective As Boolean
            Dim bIncludeEC As Boolean
            Dim bIncludeBenchmark As Boolean
            ' Holds the column of the current group's numeric percent cell, so that the benchmark
            ' label can later be placed above it in row 1.
            Dim nBenchmarkIndex As Integer

            Dim sReportTitle As String
            Dim nNumGroups, nIndex As Integer

            sReportTitle = My.Resources.ReportTitleStudentStats
            PrintTitle(sReportTitle, nRow, oSheet, 1)

            oSheet.Name = My.Resources.ReportTitleStudentStats

            ' Row 1 is left for the title and for the benchmark labels, so the group blocks start
            ' at row 2.
            nRow = nRow + 1

            nBeginGroupIndex = nRow
            ' Groups and their stats are both looked up by the string keys "1" to N, so
            ' oRDD.Groups and oStats must use the same keys for the same group.
            nNumGroups = oRDD.Groups.Count
            For nIndex = 1 To nNumGroups

                oGroup = oRDD.Groups.Item(CStr(nIndex))
                oGroupStats = oStats.Item(CStr(nIndex))
                oTestStat = oGroupStats.Test

                ' Each group starts again at the shared top row and in the column just after the
                ' previous group, which places the blocks side by side.
                nRow = nBeginGroupIndex
                nBeginColIndex = nCol

                'init the include flags
                bIncludeTotalScore = True
                bIncludeGrade = True
                bIncludePercent = True
                bIncludeObjective = True
                bIncludeSubjective = True
                ' A benchmark of -999 means no benchmark, so no bar colouring. A benchmark of -998
                ' means the group's own mean percent is used as the benchmark.
                bIncludeBenchmark = (oGroup.Benchmark <> -999)
                If oGroup.Benchmark = -998 Then
                    benchmark = oTestStat.Percent
                Else
                    benchmark = oGroup.Benchmark
                End If
                bIncludeEC = True

                'Column selection for including columns based on the data

                'Percent
                If oTestStat.TotalPossiblePoints <= 0 Then
                    ' With no possible points there is no percent to compute or grade, so both of
                    ' these columns are dropped.
                    bIncludeGrade = False
                    bIncludePercent = False
                End If
                'Extra Credit
                bIncludeEC = (oTestStat.PossibleExtraCreditPoints > 0)
                'Objective
                bIncludeObjective = (oTestStat.PossibleObjectivePoints > 0)
                'Subjective
                bIncludeSubjective = (oTestStat.PossibleSubjectivePoints > 0)
                ' When exactly one point type exists, the total already equals it, so all
                ' sub-columns are dropped. For example, objective 20 with no subjective or extra
                ' credit gives a count of 1, and no sub-columns appear. Objective 20 with extra
                ' credit 5 gives a count of 2, and both are kept.
                If (If(bIncludeEC, 1, 0) + If(bIncludeObjective, 1, 0) + If(bIncludeSubjective, 1, 0)) = 1 Then
                    'no need for any sub columns because there is only 1
                    bIncludeEC = False
                    bIncludeObjective = False
                    bIncludeSubjective = False
                End If

                'header
                FillCellWithText(oSheet, nRow, nCol, oGroup.Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                'header row spanning all columns
                nRow = nRow + 1
                'student id
                If nCol = 1 Then
                    ' Only the first group starts at column 1, so the student ID column is written
                    ' once and every later block uses the same rows.
                    FillCellWithText(oSheet, nRow, nCol, My.Resources.Students, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    nCol = nCol + 1
                End If
                'grade
                If bIncludeGrade Then
                    FillCellWithText(oSheet, nRow, nCol, My.Resources.Grade, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    nCol = nCol + 1
                End If
                'total score
                oSheet(nRow, nCol, nRow, nCol + 2).Merge()
                ' Total spans three columns, holding the score, a "/" and the possible points, to
                ' match the three cells written in each student row.
                FillCellWithText(oSheet, nRow, nCol, My.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                nCol = nCol + 3
                'percent
                If bIncludePercent Then
                    nBenchmarkIndex = nCol
                    oSheet(nRow, nCol, nRow, nCol + 1).Merge()
                    FillCellWithText(oSheet, nRow, nCol, My.Resources.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    ' The second percent column holds the data bar, so it is widened to 25 for the
                    ' bar to show.
                    oSheet(nRow, nCol + 1).ColumnWidth = 25
                    nCol = nCol + 2
                End If
                'objective
                If bIncludeObjective Then
                    oSheet(nRow, nCol, nRow, nCol + 2).Merge()
                    FillCellWithText(oSheet, nRow, nCol, My.Resources.Objective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    nCol = nCol + 3
                End If
                'subjective
                If bIncludeSubjective Then
                    oSheet(nRow, nCol, nRow, nCol + 2).Merge()
                    FillCellWithText(oSheet, nRow, nCol, My.Resources.Subjective, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    nCol = nCol + 3
                End If
                'extra credit
                If bIncludeEC Then
                    FillCellWithText(oSheet, nRow, nCol, My.Resources.ExtraCredit, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    nCol = nCol + 1
                End If

                ' Each step leaves nCol one past its last cell, so this moves it back to the
                ' block's last column for the range styling below. With grade, percent, objective
                ' and subjective present, the first group uses A, B, C–E, F–G, H–J and K–M, which
                ' ends at column 13.
                nCol = nCol - 1

                'rows between 2 and 3 should have a background color
                oSheet(nRow, nBeginColIndex, nRow, nCol).CellStyle.Color = HeaderBackgroundColor
                oSheet(nRow, nBeginColIndex, nRow, nCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

                'next row for first student
                nRow = nRow + 1
                'print each student row
                For Each oRespondentKey In oGroupStats.Respondents.Keys()
                    ' Respondents are written in the order that the Keys collection returns them.
                    Dim oRSStats As clsRQSRespondentStats = oGroupStats.Respondents(oRespondentKey)

                    'note which col this student starts at
                    nCol = nBeginColIndex

                    If nCol = 1 Then
                        ' A respondent can have several IDs, and they are joined into one cell
                        ' with sIDDelimiter.
                        FillCellWithText(oSheet, nRow, nCol, oRSStats.RespondentIDs.ValuesAsString(sIDDelimiter), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                        nCol = nCol + 1
                    End If
                    'grade
                    If bIncludeGrade Then
                        FillCellWithText(oSheet, nRow, nCol, oRSStats.Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        nCol = nCol + 1
                    End If
                    'total score
                    FillCellWithValue(oSheet, nRow, nCol, oRSStats.TotalScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
                    nCol = nCol + 1
                    FillCellWithText(oSheet, nRow, nCol, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    ' The "/" separator column is kept narrow so that the score and possible
                    ' points read as one fraction.
                    oSheet(nRow, nCol).ColumnWidth = 1
                    nCol = nCol + 1
                    FillCellWithValue(oSheet, nRow, nCol, oRSStats.TotalPossiblePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
                    nCol = nCol + 1
                    'percent
                    If bIncludePercent Then
                        nBenchmarkIndex = nCol
                        FillCellWithValue(oSheet, nRow, nCol, oRSStats.PercentScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        nCol = nCol + 1
                        ' The same percent is written twice: the first cell shows the number, and
                        ' the second is the cell that PrintDataBar draws the bar in.
                        FillCellWithValue(oSheet, nRow, nCol, oRSStats.PercentScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        Dim oDataBar = PrintDataBar(oSheet, nRow, nCol)
                        ' With no benchmark, the bar keeps whatever colour PrintDataBar gave it.
                        If bIncludeBenchmark Then
                            If oRSStats.PercentScore >= benchmark Then
                                oDataBar.BarColor = BarGreenColor
                            Else
                                oDataBar.BarColor = BarRedColor
                            End If
                        End If
                        nCol = nCol + 1
                    End If
                    'objective
                    If bIncludeObjective Then
                        FillCellWithValue(oSheet, nRow, nCol, oRSStats.ObjectiveScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
                        nCol = nCol + 1
                        FillCellWithText(oSheet, nRow, nCol, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        oSheet(nRow, nCol).ColumnWidth = 1
                        nCol = nCol + 1
                        FillCellWithValue(oSheet, nRow, nCol, oRSStats.PossibleObjectivePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
                        nCol = nCol + 1
                    End If
                    'subjective
                    If bIncludeSubjective Then
                        FillCellWithValue(oSheet, nRow, nCol, oRSStats.SubjectiveScore, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
                        nCol = nCol + 1
                        FillCellWithText(oSheet, nRow, nCol, "/", ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        oSheet(nRow, nCol).ColumnWidth = 1
                        nCol = nCol + 1
                        FillCellWithValue(oSheet, nRow, nCol, oRSStats.PossibleSubjectivePoints, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
                        nCol = nCol + 1
                    End If
                    'extra credit
                    If bIncludeEC Then
                        FillCellWithValue(oSheet, nRow, nCol, oRSStats.ExtraCreditScore, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, GeneralNumberFormat)
                        nCol = nCol + 1
                    End If

                    nCol = nCol - 1

                    ' Shading goes by the absolute sheet row, so all side-by-side groups stripe
                    ' alike. Students start at row 4, so the second student, on row 5, is the
                    ' first one shaded.
                    If nRow Mod 2 = 1 Then
                        oSheet(nRow, nBeginColIndex, nRow, nCol).CellStyle.Color = AnswerListColor
                    End If

                    nRow = nRow + 1
                Next

                ' After the student loop, nRow is the row just below the last student, which
                ' becomes the mean row. With no respondents, that is row 4.
                nCol = nBeginColIndex

                'average row
                If nCol = 1 Then
                    FillCellWithText(oSheet, nRow, nCol, My.Resources.Mean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    nCol = nCol + 1
                End If
                'grade
                If bIncludeGrade Then
                    FillCellWithValue(oSheet, nRow, nCol, oTestStat.Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    nCol = nCol + 1
                End If
                oSheet(nRow, nCol, nRow, nCol + 2).Merge()
                FillCellWithValue(oSheet, nRow, nCol, oTestStat.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                ' The border runs from the group-name row down to the mean row, framing the whole
                ' Total column set for the block.
                oSheet(nBeginGroupIndex, nCol, nRow, nCol + 2).BorderAround(ExcelLineStyle.Thin)
                nCol = nCol + 3

                If bIncludePercent Then
                    oSheet(nBeginGroupIndex, nCol, nRow, nCol + 1).BorderAround(ExcelLineStyle.Thin)
                    FillCellWithValue(oSheet, nRow, nCol, oTestStat.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    nCol = nCol + 1
                    FillCellWithValue(oSheet, nRow, nCol, oTestStat.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    Dim oDataBar = PrintDataBar(oSheet, nRow, nCol)
                    ' With -998 the benchmark is this same mean, so the comparison could only ever
                    ' be green. In that case, and when there is no benchmark, the neutral title
                    ' colour is used.
                    If bIncludeBenchmark AndAlso oGroup.Benchmark <> -998 Then
                        If oTestStat.Percent >= benchmark Then
                            oDataBar.BarColor = BarGreenColor
                        Else
                            oDataBar.BarColor = BarRedColor
                        End If
                    Else
                        oDataBar.BarColor = TitleBackgroundColor
                    End If
                    nCol = nCol + 1
                End If
                If bIncludeObjective Then
                    oSheet(nRow, nCol, nRow, nCol + 2).Merge()
                    FillCellWithValue(oSheet, nRow, nCol, oTestStat.MeanObjective, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    oSheet(nBeginGroupIndex, nCol, nRow, nCol + 2).BorderAround(ExcelLineStyle.Thin)
                    nCol = nCol + 3
                End If
                If bIncludeSubjective Then
                    oSheet(nRow, nCol, nRow, nCol + 2).Merge()
                    FillCellWithValue(oSheet, nRow, nCol, oTestStat.MeanSubjective, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    oSheet(nBeginGroupIndex, nCol, nRow, nCol + 2).BorderAround(ExcelLineStyle.Thin)
                    nCol = nCol + 3
                End If
                If bIncludeEC Then
                    FillCellWithValue(oSheet, nRow, nCol, oTestStat.MeanExtraCredit, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    oSheet(nBeginGroupIndex, nCol, nRow, nCol).BorderAround(ExcelLineStyle.Thin)
                    ' Only the single extra credit column is autofitted, because the other column
                    ' sets are merged or have fixed widths.
                    oSheet.AutofitColumn(nCol)
                    nCol = nCol + 1
                End If

                nCol = nCol - 1

                ' The group name can only be merged across its block here, once the last column is
                ' known.
                oSheet(nBeginGroupIndex, nBeginColIndex, nBeginGroupIndex, nCol).Merge()
                oSheet(nBeginGroupIndex, nBeginColIndex, nBeginGroupIndex, nCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

                oSheet(nBeginGroupIndex, nBeginColIndex, nBeginGroupIndex, nCol).BorderAround(ExcelLineStyle.Thick)
                ' A thick frame goes round the whole group block, and a medium one round its mean
                ' row, to set the mean apart from the student rows.
                oSheet(nBeginGroupIndex, nBeginColIndex, nRow, nCol).BorderAround(ExcelLineStyle.Thick)
                oSheet(nRow, nBeginColIndex, nRow, nCol).BorderAround(ExcelLineStyle.Medium)
                oSheet(nRow, nBeginColIndex, nRow, nCol).CellStyle.Color = HeaderBackgroundColor
                ' This leaves nCol at the first column of the next group.
                nCol = nCol + 1

                'Print benchmark

                If bIncludeBenchmark Then
                    If bIncludePercent Then
                        ' nBeginGroupIndex - 1 is row 1, so the label sits above the percent
                        ' column. The value is divided by 100 for the percent format, so a
                        ' benchmark of 70 is written as 0.7.
                        FillCellWithText(oSheet, nBeginGroupIndex - 1, nBenchmarkIndex, My.Resources.Benchmark & ": ", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, nBeginGroupIndex - 1, nBenchmarkIndex + 1, benchmark / 100, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, PercentNumberFormat)
                    End If
                End If
            Next

            sReportTitle = My.Resources.ReportTitleStudentStats
            ' The title is printed again now that the last used column across all groups is known.
            PrintTitle(sReportTitle, 1, oSheet, nCol - 1)

            ' Freezes column A with the student IDs, along with the rows above the first student row.
            oSheet(nBeginGroupIndex + 2, 2).FreezePanes()
            ' Column A is autofitted only after every ID and the "Mean" label have been written.
            oSheet.AutofitColumn(1)

            Return True
        Catch ex As Exception
            ' The line number is taken from the exception text, and 9000 is passed as the error
            ' code together with the assembly and method name.
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & MethodBase.GetCurrentMethod.Name, 9000)
            ' A False return is how callers learn that the sheet was not completed.
            Return False
        End Try
    End Function

End Class
