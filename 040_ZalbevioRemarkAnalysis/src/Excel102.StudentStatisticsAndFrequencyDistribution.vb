' Builds two Excel report sheets with Syncfusion XlsIO from statistics tables read over an OLE DB
' connection: a per-student score sheet with data bars, and a class frequency-distribution sheet
' with a column chart for each subtest. Both methods loop over the subtests and place each
' subtest's table beside the previous one. A column cursor moves right from block to block, while
' each block starts again at the same top row. Each method refuses to run unless IsTest is set,
' filters TestStats and RespondentStats by the data set and subtest number, and reports any
' failure through HandleError with a False return instead of throwing.
Imports System.Reflection

Imports Syncfusion.XlsIO

Partial Public Class Excel102


    'The pieces below were copied in from the original VB6 code ThisWorkbook.cls



    ''' <summary>
    ''' The following function prints the student statistics including their
    ''' individual responces for each subtest, providing bar graphs for
    ''' percent score comparisons. Benchmarks (passing grades) are indicated
    ''' on the bar graphs in green for students who passed and red for failures.
    ''' </summary>
    Private Function ExportStudentStatistics(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData), ByRef oConnection As OleDb.OleDbConnection, ByRef oBenchmarks As List(Of Tuple(Of Boolean, Double))) As Boolean
        ' X is the 1-based subtest number; it picks the subtest in every query and indexes
        ' oBenchmarks as X - 1. iColBegin is the column cursor and keeps its value across
        ' subtests, so blocks line up left to right. iColBegin1 remembers where the current block
        ' started.
        Dim X As Integer
        Dim iColBegin As Integer
        Dim iColBegin1 As Integer
        Dim iRowSTC As Integer
        Dim sSQL As String
        Dim oTable As DataTable
        Dim oGradeRow As DataRow
        Dim oResponceRow As DataRow
        Dim oData As OleDb.OleDbDataAdapter
        Dim dTestMeanPercent As Double
        Dim bHasBenchmark As Boolean
        Dim Benchmark As Double
        Dim iRowGrade As Integer
        Dim bShowObjectiveSection As Boolean
        Dim bShowPercentSection As Boolean
        Dim bShowSubjectiveSection As Boolean
        Dim bHasPointsPossible As Boolean
        Dim bShowExtraCreditPointSection As Boolean
        ' Quotes are doubled because the data set name is placed inside double-quoted literals in
        ' every query below.
        Dim sDataSet As String = Replace(DataSet, """", """""")

        Try
            ' The thrown exception is caught by this method's own Catch, so a non-test data set
            ' gives a False return and a HandleError call rather than an exception to the caller.
            If IsTest = False Then
                Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ReportTitleStudentStats))
            End If

            iColBegin = 1
            iRowSTC = 1

            oTable = New DataTable()
            oData = New OleDb.OleDbDataAdapter()


            'add title
            Dim report_name As String = My.Resources.ReportTitleStudentStats
            ' The title is printed once here with a width of 1 so row 1 is filled early, then
            ' printed again at the end with the real width of all blocks.
            PrintTitle(report_name, iRowSTC, oSheet, 1)
            'name tabsheet
            oSheet.Name = My.Resources.ReportTitleStudentStats

            'create new rows of response data for each subtest
            iRowSTC = iRowSTC + 2
            ' iRowGrade is the subtest-name row (row 3 after the title), and every subtest block
            ' restarts there. Its row above, iRowGrade - 1, later receives the benchmark label.
            iRowGrade = iRowSTC
            For X = 1 To _NumSubtests
                'set row to current row
                iRowSTC = iRowGrade
                iColBegin1 = iColBegin

                ' All sections start visible and are switched off below when TestStats reports
                ' zero points of that kind for this subtest.
                bShowObjectiveSection = True
                bShowPercentSection = True
                bHasPointsPossible = True
                bShowSubjectiveSection = True
                bShowExtraCreditPointSection = True

                ' A subtest with no matching entry in oBenchmarks gets no benchmark, so its bars
                ' keep the default colour. In that case Benchmark keeps the value from the
                ' previous subtest, but it is not read.
                If oBenchmarks.Count >= X Then
                    bHasBenchmark = oBenchmarks.Item(X - 1).Item1
                    Benchmark = oBenchmarks.Item(X - 1).Item2
                Else
                    'Omit this section, no benchmark data is available
                    bHasBenchmark = False
                End If

                ' Zero total possible points hides both the Grade column and the Percent/bar
                ' section for this subtest.
                If CDbl(GetObjectFromQuery(oConnection, "select [total possible points] from teststats where [data set] = """ & sDataSet & """ and subtest = " & X)) = 0 Then
                    bShowPercentSection = False
                    bHasPointsPossible = False
                End If
                If CDbl(getSanitaryData(oConnection, "select [total extra credit points] from teststats where [data set] = """ & sDataSet & """ and subtest = " & X)) = 0 Then
                    bShowExtraCreditPointSection = False
                End If
                If CDbl(getSanitaryData(oConnection, "select [total objective points] from teststats where [data set] = """ & sDataSet & """ and subtest = " & X)) = 0 Then
                    bShowObjectiveSection = False
                End If
                If CDbl(getSanitaryData(oConnection, "select [total subjective points] from teststats where [data set] = """ & sDataSet & """ and subtest = " & X)) = 0 Then
                    bShowSubjectiveSection = False
                End If
                ' If exactly one of extra credit, objective and subjective has points, all three
                ' breakdown sections are hidden. So breakdown columns appear only when at least
                ' two kinds of points exist.
                If If(bShowExtraCreditPointSection, 1, 0) + If(bShowObjectiveSection, 1, 0) + If(bShowSubjectiveSection, 1, 0) = 1 Then
                    bShowExtraCreditPointSection = False
                    bShowObjectiveSection = False
                    bShowSubjectiveSection = False
                End If

                'Grab subtest name for respondents section
                oSheet(iRowSTC, iColBegin).Text = GetObjectFromQuery(oConnection, "select [Subtest Name] from Subtests where subtest = " & X)
                iRowSTC = iRowSTC + 1

                ' Only the leftmost block gets the Students column. Later blocks sit to its right
                ' on rows starting at the same row, and do not repeat the IDs.
                If iColBegin = 1 Then
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.Students
                    iColBegin = iColBegin + 1
                End If
                If bHasPointsPossible Then
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.Grade
                    iColBegin = iColBegin + 1
                End If
                ' Total spans three columns: score, a "/" separator and possible points, matching
                ' the three cells written per student.
                oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                oSheet(iRowSTC, iColBegin).Text = My.Resources.Total
                iColBegin = iColBegin + 3
                If bShowPercentSection Then
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 1).Merge()
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.Percent
                    ' The second Percent column holds the data bar, so it is widened to give the
                    ' bar room.
                    oSheet(iRowSTC, iColBegin + 1).ColumnWidth = 25
                    iColBegin = iColBegin + 2
                End If
                If bShowExtraCreditPointSection Then
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.ExtraCredit
                    iColBegin = iColBegin + 3
                End If
                If bShowObjectiveSection Then
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.Objective
                    iColBegin = iColBegin + 3
                End If
                If bShowSubjectiveSection Then
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.Subjective
                    iColBegin = iColBegin + 3
                End If
                ' Steps back from one-past-the-end to the last used column. For the first block
                ' with every section shown: Students 1, Grade 2, Total 3–5, Percent 6–7, Extra
                ' credit 8–10, Objective 11–13, Subjective 14–16, so the cursor goes from 17 to
                ' 16.
                iColBegin = iColBegin - 1

                oSheet(iRowSTC, iColBegin1, iRowSTC, iColBegin).CellStyle.Color = HeaderBackgroundColor
                oSheet(iRowSTC, iColBegin1, iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                iRowSTC = iRowSTC + 1

                'add responses
                sSQL = "SELECT [Respondent ID], [Grade], [Total Score], [Total Possible Points], [Percent Score]"
                ' Placeholder zeros keep the result positions fixed, so items 5–10 below always
                ' mean the same fields whether or not extra credit or subjective scores exist.
                sSQL += If(_ContainsExtraCredit, ",[Extra Credit Score], [Possible Extra Credit Points]", ",0,0") '5: ,6:
                sSQL += ",[Objective Score], [Possible Objective Points]" '7: ,8:
                sSQL += If(_ContainsSubjective, ",[Subjective Score], [Possible Subjective Points]", ",0,0") '9: ,10:
                sSQL += " FROM RespondentStats" & " where [data set] = """ & sDataSet & """ and Subtest = " & X
                ' Rows are written in RecordID order, one sheet row per respondent record.
                sSQL += " ORDER BY RecordID"

                oTable = New DataTable()
                oData = New OleDb.OleDbDataAdapter(sSQL, oConnection)
                oData.Fill(oTable)


                Dim iScoreCol As Integer
                For Each oResponceRow In oTable.Rows
                    ' Each student row restarts at the block's first column and repeats the
                    ' header's column decisions, so cells stay under the right headers.
                    iColBegin = iColBegin1
                    'first column is Student ID
                    If iColBegin = 1 Then
                        oSheet(iRowSTC, iColBegin).Text = oResponceRow.Item(0)
                        iColBegin = iColBegin + 1
                    End If
                    If bHasPointsPossible Then
                        'second column is Grade
                        oSheet(iRowSTC, iColBegin).Text = oResponceRow.Item(1)
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        iColBegin = iColBegin + 1
                    End If
                    'Student Score
                    oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(2)
                    iColBegin = iColBegin + 1
                    oSheet(iRowSTC, iColBegin).Text = "/"
                    oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    ' The "/" column is narrowed to width 1.
                    oSheet(iRowSTC, iColBegin).ColumnWidth = 1
                    iColBegin = iColBegin + 1
                    'possible score
                    oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(3)
                    oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignLeft
                    iColBegin = iColBegin + 1

                    If bShowPercentSection Then
                        ' iScoreCol remembers the percent column. It is reset in the mean row and
                        ' used later to place the benchmark label above the block.
                        iScoreCol = iColBegin
                        oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(4)
                        oSheet(iRowSTC, iColBegin).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                        iColBegin = iColBegin + 1
                        ' The bar cell holds a formula pointing at the percent cell to its left,
                        ' e.g. "F5" for percent in column 6 of row 5. This lets the data bar show
                        ' the same value.
                        oSheet(iRowSTC, iColBegin).Formula = GetExcelColumnChar(iColBegin - 1) & iRowSTC
                        Dim oBar As IDataBar = PrintDataBar(oSheet, iRowSTC, iColBegin)
                        If bHasBenchmark Then
                            ' A percent score equal to the benchmark counts as passing: with a
                            ' benchmark of 70, a score of 70 gets a green bar and 69.9 a red one.
                            If CDbl(oResponceRow.Item(4)) >= Benchmark Then
                                'green if passed
                                oBar.BarColor = BarGreenColor
                            Else
                                'red if failed
                                oBar.BarColor = BarRedColor
                            End If
                        End If
                        iColBegin = iColBegin + 1
                    End If

                    If bShowExtraCreditPointSection Then
                        'Extra Credit score
                        oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(5)
                        iColBegin = iColBegin + 1
                        oSheet(iRowSTC, iColBegin).Text = "/"
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        oSheet(iRowSTC, iColBegin).ColumnWidth = 1
                        iColBegin = iColBegin + 1
                        'possible score
                        oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(6)
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignLeft
                        iColBegin = iColBegin + 1
                    End If

                    If bShowObjectiveSection Then
                        'Objective score 
                        oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(7)
                        iColBegin = iColBegin + 1
                        oSheet(iRowSTC, iColBegin).Text = "/"
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        oSheet(iRowSTC, iColBegin).ColumnWidth = 1
                        iColBegin = iColBegin + 1
                        'possible score
                        oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(8)
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignLeft
                        iColBegin = iColBegin + 1
                    End If

                    If bShowSubjectiveSection Then
                        'Subjective score
                        oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(9)
                        iColBegin = iColBegin + 1
                        oSheet(iRowSTC, iColBegin).Text = "/"
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        oSheet(iRowSTC, iColBegin).ColumnWidth = 1
                        iColBegin = iColBegin + 1
                        'possible score
                        oSheet(iRowSTC, iColBegin).Number = oResponceRow.Item(10)
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignLeft
                        iColBegin = iColBegin + 1
                    End If
                    ' Again steps back to the last written column so the banding range ends at
                    ' this block's edge.
                    iColBegin = iColBegin - 1

                    'color
                    If iRowSTC Mod 2 = 1 Then
                        'color every other row
                        oSheet(iRowSTC, iColBegin1, iRowSTC, iColBegin).CellStyle.Color = AnswerListColor
                    End If

                    iRowSTC = iRowSTC + 1
                Next

                'append mean row
                iColBegin = iColBegin1

                ' As with the header, only the leftmost block carries the Mean label in its first
                ' column.
                If iColBegin = 1 Then
                    oSheet(iRowSTC, 1).Text = My.Resources.Mean
                    iColBegin = iColBegin + 1
                End If

                ' Column 0 is the grade shown under Grade, and column 1 is the mean raw score
                ' shown under Total.
                oGradeRow = getRowFromQuery(oConnection, "Select grade, mean from TestStats where [data set] = """ & sDataSet & """ and subtest = " & X)
                If bHasPointsPossible Then
                    oSheet(iRowSTC, iColBegin).Text = oGradeRow.Item(0)
                    oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    iColBegin = iColBegin + 1
                End If
                oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet(iRowSTC, iColBegin).Number = oGradeRow.Item(1)
                oSheet(iRowSTC, iColBegin).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                ' This border runs from the subtest-name row down to the mean row, boxing the
                ' whole Total column group.
                oSheet(iRowGrade, iColBegin, iRowSTC, iColBegin + 2).BorderAround(ExcelLineStyle.Thin)
                iColBegin = iColBegin + 3

                'Percent Benchmark
                If bShowPercentSection Then
                    ' The mean row's percent cell goes in the same column as the student percent
                    ' cells.
                    iScoreCol = iColBegin
                    oSheet(iRowGrade, iColBegin, iRowSTC, iColBegin + 1).BorderAround(ExcelLineStyle.Thin)
                    ' The mean percent is computed in the query: for example, a mean of 18 out of
                    ' 25 possible points gives 72. This branch only runs when total possible
                    ' points is nonzero.
                    dTestMeanPercent = getSanitaryData(oConnection, "select mean/[total possible points]*100 from teststats where [data set] = """ & sDataSet & """ and subtest = " & X)
                    oSheet(iRowSTC, iColBegin).Number = dTestMeanPercent
                    oSheet(iRowSTC, iColBegin).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal

                    iColBegin = iColBegin + 1
                    oSheet(iRowSTC, iColBegin).Formula = GetExcelColumnChar(iColBegin - 1) & iRowSTC
                    Dim oBar As IDataBar = PrintDataBar(oSheet, iRowSTC, iColBegin)
                    If bHasBenchmark Then
                        ' The class mean is coloured by the same rule as the students: at or above
                        ' the benchmark is green.
                        If dTestMeanPercent >= Benchmark Then
                            'green if passed
                            oBar.BarColor = BarGreenColor
                        Else
                            'red if failed
                            oBar.BarColor = BarRedColor
                        End If
                    End If
                    iColBegin = iColBegin + 1
                End If

                'Extra Credit Mean
                oGradeRow = getRowFromQuery(oConnection, BuildThreePartOptionalQuery("mean", "") & " and subtest = " & X)
                If bShowExtraCreditPointSection Then
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                    oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(iRowSTC, iColBegin).Number = oGradeRow.Item(0)
                    oSheet(iRowSTC, iColBegin).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                    oSheet(iRowGrade, iColBegin, iRowSTC, iColBegin + 2).BorderAround(ExcelLineStyle.Thin)
                    iColBegin = iColBegin + 3
                End If

                If bShowObjectiveSection Then
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                    oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(iRowSTC, iColBegin).Number = oGradeRow.Item(1)
                    oSheet(iRowSTC, iColBegin).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                    oSheet(iRowGrade, iColBegin, iRowSTC, iColBegin + 2).BorderAround(ExcelLineStyle.Thin)
                    iColBegin = iColBegin + 3
                End If

                If bShowSubjectiveSection Then
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                    oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(iRowSTC, iColBegin).Number = oGradeRow.Item(2)
                    oSheet(iRowSTC, iColBegin).CellStyle.NumberFormat = My.Resources.NumberFormatDecimal
                    oSheet(iRowGrade, iColBegin, iRowSTC, iColBegin + 2).BorderAround(ExcelLineStyle.Thin)
                    iColBegin = iColBegin + 3
                End If

                ' After this, iColBegin is the block's last column, and it is used for the
                ' whole-block styling below.
                iColBegin = iColBegin - 1

                'cure/restore/re-add border around mean
                oSheet(iRowGrade, iColBegin1, iRowGrade, iColBegin).Merge()
                oSheet(iRowGrade, iColBegin1, iRowGrade, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet(iRowGrade, iColBegin1, iRowGrade, iColBegin).BorderAround(ExcelLineStyle.Thick)
                oSheet(iRowGrade, iColBegin1, iRowSTC, iColBegin).BorderAround(ExcelLineStyle.Thick)
                oSheet(iRowSTC, iColBegin1, iRowSTC, iColBegin).BorderAround(ExcelLineStyle.Medium)
                oSheet(iRowSTC, iColBegin1, iRowSTC, iColBegin).CellStyle.Color = HeaderBackgroundColor
                ' Moves the cursor one past this block, so the next subtest starts in the next
                ' column.
                iColBegin = iColBegin + 1

                If bHasBenchmark Then
                    If bShowPercentSection Then
                        'add header for response chart
                        oSheet(iRowGrade - 1, iScoreCol).HorizontalAlignment = ExcelHAlign.HAlignRight
                        ' The benchmark label and value go one row above the subtest name, in the
                        ' percent and bar columns. They appear only when a benchmark exists and
                        ' the Percent section is shown.
                        oSheet(iRowGrade - 1, iScoreCol).Text = My.Resources.Benchmark & ": "
                        oSheet(iRowGrade - 1, iScoreCol).AutofitColumns()
                        oSheet(iRowGrade - 1, iScoreCol + 1).Number = Benchmark
                        oSheet(iRowGrade - 1, iScoreCol + 1).NumberFormat = My.Resources.NumberFormatDecimal
                        oSheet(iRowGrade - 1, iScoreCol + 1).HorizontalAlignment = ExcelHAlign.HAlignLeft
                    End If
                End If
            Next X

            report_name = My.Resources.ReportTitleStudentStats
            ' After the loop the cursor is one past the last block, so iColBegin - 1 is the
            ' rightmost used column and sets the title width.
            PrintTitle(report_name, 1, oSheet, iColBegin - 1)


            ' Freezing at column 2 of row 1 keeps column A with the student IDs visible while
            ' scrolling right through the subtest blocks.
            oSheet(1, 2).FreezePanes()

            oSheet.AutofitColumn(1)

            ExportStudentStatistics = True

        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            ExportStudentStatistics = False
        End Try
    End Function
    ''' <summary>
    ''' The following function prints all the frequency distributions from the
    ''' teststats and creates a chart from each.
    ''' </summary>
    Private Function ExportFrequencyDistribution(ByRef oSheet As IWorksheet, ByRef oAnswerkey As AnswerKey.Key, ByRef oConneciton As OleDb.OleDbConnection) As Boolean
        ' Each subtest gets a 9-column table: Grade, a 3-column percent range, a 3-column
        ' raw-score range, Frequency and Percent. One spacer column follows it, so blocks are 10
        ' columns apart. The cursor only advances for subtests that are printed, so skipped
        ' subtests leave no gap.
        Dim iColBegin As Integer
        Dim oRowStartDis As Integer
        Dim iRowSTC As Integer
        Dim iCurrentRow As Integer
        Dim oCounter As Integer
        Dim oPercent As Double
        Dim iPossible As Double
        Dim oMean As Double
        Dim oGradeItem As AnswerKey.GradeScaleItem
        Dim iFrequency As Integer
        Dim X As Integer
        Dim oChart As IChartSerie
        ' Quotes are doubled because the data set name is placed inside double-quoted SQL
        ' literals.
        Dim sDataSet As String = Replace(DataSet, """", """""")

        Try
            ' The thrown exception is caught below, so this reaches the caller as a False return.
            If IsTest = False Then
                Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ReportTitleClassFreqDistr))
            End If

            iRowSTC = 1

            iColBegin = 1
            'add title
            Dim report_name As String = My.Resources.ReportTitleClassFreqDistr
            PrintTitle(report_name, iRowSTC, oSheet, 12)

            'name tabsheet
            oSheet.Name = My.Resources.ReportTitleClassFreqDistr

            'append data
            oRowStartDis = iRowSTC
            For X = 1 To _NumSubtests
                ' oPercent is the upper bound of the current grade band. It starts at 100 for the
                ' first band of each subtest.
                oPercent = 100
                iPossible = getRowFromQuery(oConneciton, "Select [Total Possible Points] from TestStats where [data set] = """ & sDataSet & """ and subtest = " & X).Item(0)
                oMean = getRowFromQuery(oConneciton, "Select [Mean] from TestStats where [data set] = """ & sDataSet & """ and subtest = " & X).Item(0)
                ' A subtest with no possible points gets no table or chart. This also keeps the
                ' mean and raw-score divisions below from dividing by zero.
                If iPossible = 0 Then
                    'Skip the current sub test.
                    'Do not print a frequency distribution for a section with 0 Possible questions
                Else
                    'add test name
                    iRowSTC = oRowStartDis
                    ' oCounter holds the block's first column. The cursor is reset to it for every
                    ' row, and the borders and chart are placed from it.
                    oCounter = iColBegin

                    oSheet(iRowSTC, iColBegin).Text = GetObjectFromQuery(oConneciton, "Select [Subtest Name] from subtests where subtest = " & X)

                    oSheet(iRowSTC, iColBegin + 7).Text = My.Resources.MeanScore & ":"
                    ' The mean is shown as a percent of possible points: a mean of 30 with 40
                    ' possible gives 75.
                    oSheet(iRowSTC, iColBegin + 8).Number = (oMean / iPossible) * 100
                    oSheet(iRowSTC, iColBegin + 8).NumberFormat = My.Resources.NumberFormatDecimal

                    'add column order titles
                    iRowSTC = iRowSTC + 1
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.Grade
                    iColBegin += 1
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.PercentScore
                    iColBegin += 3
                    oSheet(iRowSTC, iColBegin, iRowSTC, iColBegin + 2).Merge()
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.RawScore
                    iColBegin = iColBegin + 3
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.Frequency
                    iColBegin += 1
                    oSheet(iRowSTC, iColBegin).Text = My.Resources.Percent

                    ' The header band spans oCounter through oCounter + 8, which is the Grade
                    ' column to the Percent column.
                    oSheet(iRowSTC, oCounter, iRowSTC, iColBegin).BorderAround()
                    oSheet(iRowSTC, oCounter, iRowSTC, iColBegin).CellStyle.Color = HeaderBackgroundColor
                    oSheet(iRowSTC, oCounter, iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter

                    'The upper percentage is the lower percentage of the previous row
                    '100% is the upper grade scale for the first row
                    iCurrentRow = iRowSTC + 1
                    'create grade scale rows in table
                    For Each oGradeItem In oAnswerkey.Objectives.Item(X - 1).GradeScale
                        iColBegin = oCounter
                        iRowSTC = iRowSTC + 1
                        'grade
                        oSheet(iRowSTC, iColBegin).Text = oGradeItem.Grade
                        iColBegin = iColBegin + 1
                        'raw percent score
                        oSheet(iRowSTC, iColBegin).Number = oGradeItem.MinScore
                        oSheet(iRowSTC, iColBegin).NumberFormat = My.Resources.NumberFormatDecimal
                        iColBegin = iColBegin + 1
                        oSheet(iRowSTC, iColBegin).Text = My.Resources.DataInvalidChar
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        iColBegin = iColBegin + 1
                        ' The upper bound is the previous band's minimum minus 0.01. With minimums
                        ' 90 and 80, the rows read 90–100 and 80–89.99.
                        oSheet(iRowSTC, iColBegin).Number = oPercent
                        oSheet(iRowSTC, iColBegin).NumberFormat = My.Resources.NumberFormatDecimal
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignLeft
                        'raw score
                        iColBegin = iColBegin + 1
                        ' Raw-score bounds scale the percent bounds by possible points. With 50
                        ' possible points, the band 90–100 becomes 45–50.
                        oSheet(iRowSTC, iColBegin).Number = oGradeItem.MinScore / 100 * iPossible
                        oSheet(iRowSTC, iColBegin).NumberFormat = My.Resources.NumberFormatDecimal
                        iColBegin = iColBegin + 1
                        oSheet(iRowSTC, iColBegin).Text = My.Resources.DataInvalidChar
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignCenter
                        iColBegin = iColBegin + 1
                        oSheet(iRowSTC, iColBegin).Number = iPossible * oPercent / 100
                        oSheet(iRowSTC, iColBegin).NumberFormat = My.Resources.NumberFormatDecimal
                        oSheet(iRowSTC, iColBegin).HorizontalAlignment = ExcelHAlign.HAlignLeft
                        'Add to avoid setting at exactly boundaries such as 39-40 and 40-41
                        oPercent = oGradeItem.MinScore - 0.01
                        'frequency
                        iColBegin = iColBegin + 1
                        ' The frequency counts respondents whose stored Grade text equals this
                        ' scale item's grade. Quotes in the grade are doubled for the SQL literal.
                        iFrequency = GetObjectFromQuery(oConneciton, "Select count(*) from RespondentStats as r where " &
                            "[data set] = """ & sDataSet & """ and " &
                            "r.[Grade] = """ & Replace(oGradeItem.Grade, """", """""") & """ and subtest = " & X)
                        oSheet(iRowSTC, iColBegin).Number = iFrequency
                        oSheet(iRowSTC, iColBegin).NumberFormat = My.Resources.NumberFormatDecimal
                        iColBegin = iColBegin + 1
                        ' The total number of respondents for the subtest is queried again for
                        ' each grade row. With 6 of 24 respondents, the row shows 25.
                        oSheet(iRowSTC, iColBegin).Number = iFrequency / CDbl(GetObjectFromQuery(oConneciton, "select count(*) from RespondentStats where [data set] = """ & sDataSet & """ and subtest = " & X)) * 100
                        oSheet(iRowSTC, iColBegin).NumberFormat = My.Resources.NumberFormatDecimal
                    Next

                    iColBegin = oCounter
                    ' Medium borders frame the data rows of each column group separately: Grade,
                    ' percent range, raw range, Frequency and Percent.
                    oSheet(iCurrentRow, iColBegin, iRowSTC, iColBegin).BorderAround(ExcelLineStyle.Medium)
                    iColBegin = iColBegin + 1
                    oSheet(iCurrentRow, iColBegin, iRowSTC, iColBegin + 2).BorderAround(ExcelLineStyle.Medium)
                    iColBegin = iColBegin + 3
                    oSheet(iCurrentRow, iColBegin, iRowSTC, iColBegin + 2).BorderAround(ExcelLineStyle.Medium)
                    iColBegin = iColBegin + 3
                    oSheet(iCurrentRow, iColBegin, iRowSTC, iColBegin).BorderAround(ExcelLineStyle.Medium)
                    iColBegin = iColBegin + 1
                    oSheet(iCurrentRow, iColBegin, iRowSTC, iColBegin).BorderAround(ExcelLineStyle.Medium)
                    iColBegin = iColBegin + 1

                    Dim chart As IChartShape = oSheet.Charts.Add()

                    oChart = chart.Series.Add()
                    ' The chart is bound to the Grade column, and its series values are the
                    ' Percent column at oCounter + 8. The value axis is capped at 100 to match.
                    chart.DataRange = oSheet(iCurrentRow, oCounter, iRowSTC, oCounter)
                    oChart.Values = oSheet(iCurrentRow, oCounter + 8, iRowSTC, oCounter + 8)
                    chart.ChartType = ExcelChartType.Column_Clustered
                    chart.HasLegend = False
                    oChart.SerieFormat.CommonSerieOptions.IsVaryColor = True
                    chart.PrimaryValueAxis.MaximumValue = 100

                    ' The chart fills the ten rows below the table and spans the block's columns
                    ' through the spacer column.
                    chart.TopRow = iRowSTC + 1
                    chart.BottomRow = iRowSTC + 10
                    chart.LeftColumn = oCounter
                    chart.RightColumn = iColBegin

                    ' Skips the spacer column so the next subtest block starts 10 columns after
                    ' this one.
                    iColBegin = iColBegin + 1

                End If
            Next X

            report_name = My.Resources.ReportTitleClassFreqDistr
            ' The title is printed again after all blocks, with the same width of 12 as at the
            ' start.
            PrintTitle(report_name, 1, oSheet, 12)
            oSheet.UsedRange.AutofitColumns()
            ExportFrequencyDistribution = True

        Catch ex As Exception
            ' Any failure is logged with this method's name and code 9000, and the method returns
            ' False instead of rethrowing.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            ExportFrequencyDistribution = False
        End Try
    End Function
End Class
