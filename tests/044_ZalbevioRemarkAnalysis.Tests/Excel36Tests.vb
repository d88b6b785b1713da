Imports OfficeOpenXml

' The Excel36 generator initialized as the host does it, from the host's sample data set
' (4 respondents, questions Q1-Q3 with choices A-D): a test graded with the key B, C, A, or a survey.
Public Class Excel36Tests
    Implements IDisposable

    Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
    Private ReadOnly _Rows As String = Path.Combine(_Folder, "scored-rows.sql")

    Public Sub New()
        Directory.CreateDirectory(_Folder)
        File.Copy(ScoredDataSet.SampleRows, _Rows)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        Directory.Delete(_Folder, True)
    End Sub

    Private Function Export(kinds As Excel36.ReportType, Optional correct As String = "BCA") As ExcelPackage
        Dim target = Path.Combine(_Folder, CInt(kinds) & ".xlsx")
        Assert.True(Excel36Commands.Create(_Rows, correct).Export(kinds, target))
        Return New ExcelPackage(New FileInfo(target))
    End Function

    <Fact>
    Public Sub StudentReportsScoreEachRespondentAgainstTheBenchmarkAndGrades()
        Using book = Export(Excel36.ReportType.StudentStats Or Excel36.ReportType.ClassFrequency Or Excel36.ReportType.StudentAchievement)
            Dim students = book.Workbook.Worksheets("Student Statistics")
            ' R2 scored 2 of 3, grade B; the benchmark of the Overall subtest is 70.
            Assert.Equal({"R2", "B", "2.00", "3.00", "66.67"}, {"A10", "B10", "C10", "E10", "F10"}.Select(Function(a) students.Cells(a).Text))
            Assert.Equal("70.00%", students.Cells("G6").Text)
            ' One A, two B, one C on the grade scale A 90, B 60, C 30, D 0.
            Dim frequency = book.Workbook.Worksheets("Class Frequency Distribution")
            Assert.Equal({1.0, 2.0, 1.0, 0.0}, {"H8", "H9", "H10", "H11"}.Select(Function(a) CDbl(frequency.Cells(a).Value)))
            Assert.Equal(50.0, CDbl(frequency.Cells("I9").Value))
            ' The gap is the percent score less the benchmark.
            Assert.Equal(-36.67, CDbl(book.Workbook.Worksheets("Student Achievement").Cells("D11").Value), 2)
        End Using
    End Sub

    <Fact>
    Public Sub TestReportsShowTheTestAndItemStatistics()
        Using book = Export(Excel36.ReportType.TestStatistics Or Excel36.ReportType.TestItemStatistics Or Excel36.ReportType.CondensedTest)
            Dim test = book.Workbook.Worksheets("Test Statistics")
            Assert.Equal({"Mean Score", "2.00"}, {"A13", "B13"}.Select(Function(a) test.Cells(a).Text))
            Assert.Equal({"KR-20", "0.60"}, {"A30", "B30"}.Select(Function(a) test.Cells(a).Text))
            ' Q2 (key C): three chose C, one D.
            Dim items = book.Workbook.Worksheets("Test Item Statistics")
            Assert.Equal({"Q2", "3", "1", "75.00"}, {"A9", "D9", "E9", "H9"}.Select(Function(a) items.Cells(a).Text))
            Dim condensed = book.Workbook.Worksheets("Condensed Test Report")
            Assert.Equal({"Q3", "A", "75.00", "25.00", "CD"}, {"B14", "C14", "D14", "E14", "H14"}.Select(Function(a) condensed.Cells(a).Text))
        End Using
    End Sub

    <Fact>
    Public Sub TestItemAnalysisCountsMissingAnswersUnderFrequency()
        ' One respondent left Q2 unmarked and another marked two answers.
        File.AppendAllText(_Rows, "UPDATE QuestionStats SET [Missing Total] = 1, [Multiple Total] = 1 WHERE [Question ID] = 2;")
        Using book = Export(Excel36.ReportType.DetailedItemAnalysisGrade)
            Dim sheet = book.Workbook.Worksheets("Detailed Item Analysis")
            Dim missing = sheet.Cells.First(Function(c) Equals(c.Value, "Number Missing")).Start.Row
            ' Both are counted under Frequency and Percent, as in the Total row below.
            Assert.Equal({"2", "50.00"}, {2, 3}.Select(Function(c) sheet.Cells(missing, c).Text))
            Assert.Equal({"Total", "4", "100.00"}, {1, 2, 3}.Select(Function(c) sheet.Cells(missing + 1, c).Text))
        End Using
    End Sub

    <Fact>
    Public Sub StudentResponseMarksEachResponseRightOrWrong()
        Using book = Export(Excel36.ReportType.StudentResponse)
            Dim sheet = book.Workbook.Worksheets("Student Response")
            ' R2 answered B, D, A against the key B, C, A.
            Assert.Equal({"B", "D", "A"}, {"E9", "F9", "G9"}.Select(Function(a) sheet.Cells(a).Text))
            Assert.Equal("FFC6EFCE", sheet.Cells("E9").Style.Fill.BackgroundColor.Rgb)
            Assert.Equal("FFFFC7CE", sheet.Cells("F9").Style.Fill.BackgroundColor.Rgb)
            Assert.Equal({50.0, 75.0, 75.0}, {"E12", "F12", "G12"}.Select(Function(a) CDbl(sheet.Cells(a).Value)))
        End Using
    End Sub

    <Fact>
    Public Sub SurveyItemAnalysesCountEachAnswer()
        Dim kinds = Excel36.ReportType.DetailedItemAnalysisSurvey Or Excel36.ReportType.ItemAnalysisGraph Or Excel36.ReportType.BallotResults Or Excel36.ReportType.BasicItemAnalysis
        Using book = Export(kinds, Nothing)
            Dim detailed = book.Workbook.Worksheets("Detailed Item Analysis")
            ' Q2: C (value 3) chosen by 3 of 4; its mean 3.25.
            Assert.Equal({"C", "3.00", "3", "75.00"}, {"A25", "B25", "C25", "D25"}.Select(Function(a) detailed.Cells(a).Text))
            Assert.Equal(3.25, CDbl(detailed.Cells("F21").Value))
            Assert.Equal(3, book.Workbook.Worksheets("Item Analysis Graph").Drawings.Count)
            ' The ballot lists the answers most chosen first.
            Dim ballot = book.Workbook.Worksheets("Ballot Results")
            Assert.Equal({"C", "D", "A", "B"}, {"A16", "A17", "A18", "A19"}.Select(Function(a) ballot.Cells(a).Text))
            Assert.Equal("75.00%", book.Workbook.Worksheets("Basic Item Analysis").Cells("C10").Text)
        End Using
    End Sub

    <Fact>
    Public Sub SurveyStatisticsReportsReadTheQuestionStatistics()
        Dim kinds = Excel36.ReportType.ItemStatistics Or Excel36.ReportType.QuestionMean Or Excel36.ReportType.AnalysisGroup Or Excel36.ReportType.BasicItemAnalysisStatistics Or Excel36.ReportType.CondensedItemAnalysisStatistics
        Using book = Export(kinds, Nothing)
            Dim items = book.Workbook.Worksheets("Item Statistics")
            Assert.Equal({"Q2", "4", "0", "3.25", "0.50", "13.00"}, {"A9", "B9", "C9", "D9", "F9", "J9"}.Select(Function(a) items.Cells(a).Text))
            ' The mean sits between the lowest and highest answer codes, 1 and 4: Q2 at 75 percent.
            Assert.Equal({"Q2", "3.25", "75.00"}, {"A8", "D8", "F8"}.Select(Function(a) book.Workbook.Worksheets("Question Mean").Cells(a).Text))
            Assert.Equal({"Overall", "Q3", "1.25"}, {"A6", "A10", "B10"}.Select(Function(a) book.Workbook.Worksheets("Analysis Group").Cells(a).Text))
            Assert.Equal({"4", "3.00", "0.50"}, {"F9", "H9", "I9"}.Select(Function(a) book.Workbook.Worksheets("Basic Item Analysis Statistics").Cells(a).Text))
            ' Q2's header row gives its mean 3.25, median 3 and standard deviation 0.5.
            Dim condensed = book.Workbook.Worksheets("Condensed Item Analysis Stats")
            Dim header = condensed.Cells.First(Function(c) Equals(c.Value, "Q2")).Start.Row + 1
            Assert.Equal({"Mean:", "3.25", "Median:", "3.00", "0.50"}, {4, 5, 6, 7, 9}.Select(Function(c) condensed.Cells(header, c).Text))
        End Using
    End Sub

    <Fact>
    Public Sub TestsAndSurveysOfferTheirOwnReports()
        Dim test = Excel36Commands.Create(_Rows, "BCA"), survey = Excel36Commands.Create(_Rows, Nothing)
        Assert.True(test.IsTest())
        Assert.Equal(CInt(Excel36.ReportType.AllTest), test.GetAvailableReports())
        Assert.False(survey.IsTest())
        Assert.Equal(CInt(Excel36.ReportType.AllSurvey), survey.GetAvailableReports())
        Assert.Equal("118 - Detailed Item Analysis", survey.ReportName(Excel36.ReportType.DetailedItemAnalysisSurvey))
        Assert.Equal("Multiple Reports", survey.ReportName(Excel36.ReportType.All))
        ' A test report asked of a survey is left out; All gives the survey set.
        Using book = Export(Excel36.ReportType.StudentStats Or Excel36.ReportType.QuestionMean, Nothing)
            Assert.Equal({"Question Mean"}, book.Workbook.Worksheets.Select(Function(s) s.Name))
        End Using
        Using book = Export(Excel36.ReportType.All, Nothing)
            Assert.Equal(10, book.Workbook.Worksheets.Count)
        End Using
    End Sub

    <Fact>
    Public Sub NothingRunsBeforeInitialize()
        Dim report As New Excel36()
        Assert.Equal(0, report.GetAvailableReports())
        Assert.Equal(String.Empty, report.ReportName(Excel36.ReportType.StudentStats))
        Assert.False(report.Export(Excel36.ReportType.All, Path.Combine(_Folder, "none.xlsx")))
        Assert.Throws(Of Exception)(Sub() report.IsTest())
    End Sub

End Class
