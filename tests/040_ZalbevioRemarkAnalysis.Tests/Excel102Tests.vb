Imports OfficeOpenXml
Imports OfficeOpenXml.ConditionalFormatting
Imports System.Reflection
Imports Syncfusion.XlsIO

' The Excel102 generator over the host's sample data set (4 respondents, questions Q1-Q3 with
' choices A-D). A survey needs no answer key, so these exports run through Export itself; a
' graded test loads its key file, whose key the licence check of 045 guards (see the last test).
Public Class Excel102Tests
    Inherits ScoredDataSet

    Private Function Export(kinds As ReportType, Optional connection As String = Nothing) As ExcelPackage
        Dim target = Path.Combine(_Folder, kinds.ToString().Replace(", ", "_") & ".xlsx")
        Assert.True(New Excel102().Export(kinds, target, If(connection, _Connection)))
        Return New ExcelPackage(New FileInfo(target))
    End Function

    <Fact>
    Public Sub ItemAnalysesShowEachAnswersShareWithChartsAndDataBars()
        Using book = Export(ReportType.DetailedItemAnalysisSurvey Or ReportType.ItemAnalysisGraph Or ReportType.CondensedItemAnalysis)
            Dim detailed = book.Workbook.Worksheets("Detailed Item Analysis")
            Dim cells = detailed.Cells.Where(Function(c) Equals(c.Value, "B")).ToList()
            ' Q1's answer B: value 2, chosen by 2 of 4, 50 percent.
            Assert.Equal(2.0, CDbl(detailed.Cells(cells(0).Start.Row, 3).Value))
            Assert.Equal(50.0, CDbl(detailed.Cells(cells(0).Start.Row, 4).Value))
            Assert.Equal("Which is the largest planet?", detailed.Cells(cells(0).Start.Row - 3, 1).Text)
            Assert.Equal(3, detailed.Drawings.Count)
            Assert.Equal(3, book.Workbook.Worksheets("Item Analysis Graph").Drawings.Count)
            Dim condensed = book.Workbook.Worksheets("Condensed Item Analysis")
            Assert.Equal(12, condensed.ConditionalFormatting.Where(Function(f) f.Type = eExcelConditionalFormattingRuleType.DataBar).Count())
        End Using
    End Sub

    <Fact>
    Public Sub StatisticsReportsReadTheQuestionStatistics()
        Using book = Export(ReportType.ItemStatistics Or ReportType.QuestionMean Or ReportType.AnalysisGroup)
            Dim means = book.Workbook.Worksheets("Question Mean")
            Dim q2 = means.Cells.First(Function(c) Equals(c.Value, "Which gas do plants take in?"))
            ' Q2's mean from QuestionStats, and the same figure in the item statistics.
            Assert.Contains(means.Cells(q2.Start.Row, 1, q2.Start.Row, 8).Select(Function(c) c.Value), Function(v) Equals(v, 3.25))
            Dim items = book.Workbook.Worksheets("Item Statistics")
            Dim row = items.Cells.First(Function(c) Equals(c.Value, "Q2")).Start.Row
            Assert.Contains(items.Cells(row, 1, row, 16).Select(Function(c) c.Value), Function(v) Equals(v, 3.25))
            Assert.NotNull(book.Workbook.Worksheets("Analysis Group").Cells.FirstOrDefault(Function(c) Equals(c.Value, "Overall")))
        End Using
    End Sub

    <Fact>
    Public Sub AllStandsForTheSurveySetOnASurvey()
        Using book = Export(ReportType.All)
            Assert.Equal({"Detailed Item Analysis", "Item Analysis Graph", "Condensed Item Analysis", "Condensed Item Analysis Stats",
                          "Basic Item Analysis", "Basic Item Analysis Statistics", "Item Statistics", "Question Mean", "Analysis Group"},
                         book.Workbook.Worksheets.Select(Function(s) s.Name).ToArray())
        End Using
        Dim report As New Excel102()
        Assert.Equal(CInt(ReportType.AllTest), report.GetAvailableReports(True))
        Assert.Equal(CInt(ReportType.AllSurvey), report.GetAvailableReports(False))
        Assert.Equal("101 - Student Statistics", report.ReportName(ReportType.StudentStats))
        Assert.Equal("Multiple Reports", report.ReportName(ReportType.All))
    End Sub

    <Fact>
    Public Sub TestReportOnASurveyIsLeftOut()
        ' A test-only report asked for on a survey gives no sheet; the rest are written.
        Using book = Export(ReportType.StudentStats Or ReportType.QuestionMean)
            Assert.Equal({"Question Mean"}, book.Workbook.Worksheets.Select(Function(s) s.Name).ToArray())
        End Using
    End Sub

    Private Shared Function Run(report As Excel102, name As String, ParamArray arguments() As Object) As Object
        Return GetType(Excel102).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(report, arguments)
    End Function

    <Fact>
    Public Sub TestReportsReadEachSubtestsOwnStatistics()
        ' A second subtest whose statistics were stored before the whole test's (subtest 1).
        Change("INSERT INTO Subtests VALUES (2, 'Part Two', 60); " &
               "CREATE TEMP TABLE Whole AS SELECT * FROM TestStats; DELETE FROM TestStats; " &
               "INSERT INTO TestStats ([Data Set], [Subtest], [Number Graded Items], [Number Graded Items Objective], [Total Possible Points], " &
               "[Possible Objective Points], [Mean], [Mean Objective], [Standard Deviation], [Standard DeviationObjective]) VALUES ('Primary', 2, 1, 1, 1, 1, 0.5, 0.5, 0.4, 0.4); " &
               "INSERT INTO TestStats SELECT * FROM Whole;")
        ' A graded test's reports, run as Export runs them once the key file is loaded.
        Dim report As New Excel102() With {.IsTest = True}
        GetType(Excel102).GetField("_NumSubtests", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(report, 2)
        Dim connection = Activator.CreateInstance(GetType(Excel102).Assembly.GetType("System.Data.OleDb.OleDbConnection"), _Connection)
        Dim target = Path.Combine(_Folder, "test.xlsx")
        connection.Open()
        Using engine As New ExcelEngine
            Dim book = engine.Excel.Workbooks.Create(2)
            Assert.True(Run(report, "ExportTestStatistics", book.Worksheets(0), connection))
            Assert.True(Run(report, "ExportStudentAchievement", book.Worksheets(1), connection, Run(report, "BuildBenchmark", connection)))
            book.SaveAs(target)
        End Using
        connection.Close()
        Using book = New ExcelPackage(New FileInfo(target))
            ' The objective column holds the whole test's 3 items, mean 2 and deviation 0.8165.
            Dim stats = book.Workbook.Worksheets("Test Statistics")
            Dim row = Function(label As String) stats.Cells.First(Function(c) Equals(c.Value, label)).Start.Row
            Assert.Equal({3.0, 2.0, 0.8165}, {"Number of Graded Items", "Mean Score", "Standard Deviation"}.Select(Function(l) CDbl(stats.Cells(row(l), 4).Value)))
            ' Subtest 1, Overall, is measured against its own benchmark of 70.
            Dim achievement = book.Workbook.Worksheets("Student Achievement")
            Dim overall = achievement.Cells.First(Function(c) Equals(c.Value, "Overall"))
            Assert.Equal(70.0, CDbl(achievement.Cells(overall.Start.Row, overall.Start.Column + 2).Value))
        End Using
    End Sub

    <Fact>
    Public Sub MissingDataSetOrKeyWritesNoFile()
        Dim target = Path.Combine(_Folder, "none.xlsx")
        Assert.False(New Excel102().Export(ReportType.All, target, "Data Source=" & Path.Combine(_Folder, "missing.db") & ";FailIfMissing=True"))
        ' A graded test without its key file stops before any sheet.
        Assert.False(New Excel102() With {.IsTest = True}.Export(ReportType.All, target, _Connection, Path.Combine(_Folder, "missing.key")))
        Assert.False(File.Exists(target))
    End Sub

End Class
