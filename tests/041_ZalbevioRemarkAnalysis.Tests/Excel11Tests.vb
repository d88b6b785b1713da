Imports OfficeOpenXml
Imports OfficeOpenXml.ConditionalFormatting
Imports RQSReportType = Zalbevio.Remark.AnswerKey.Key.RQSReportType

' The Excel11 generator over the host's sample data set (4 respondents, questions Q1-Q3 with
' choices A-D, key B, C, A). Its report sheets are formulas over a hidden Data sheet; the tests
' let EPPlus calculate them.
Public Class Excel11Tests
    Inherits ScoredDataSet

    ' The state Key's constructor and a passed licence check leave, as 045's tests build it
    ' (see AnswerKeyState), graded with the key B, C, A.
    Private Shared Function NewKey(type As RQSReportType) As Key
        Return AnswerKeyState.AddQuestions(AnswerKeyState.AuthenticatedKey(type), "BCA")
    End Function

    Private Function Export(kinds As ReportType, type As RQSReportType) As ExcelPackage
        Dim target = Path.Combine(_Folder, kinds.ToString().Replace(", ", "_") & ".xlsx")
        Assert.True(New Excel11().Export(kinds, target, _Connection, NewKey(type)))
        Return New ExcelPackage(New FileInfo(target))
    End Function

    <Fact>
    Public Sub AllOnATestWritesTheTestSet()
        Using book = Export(ReportType.All, RQSReportType.Grade)
            Dim names = book.Workbook.Worksheets.Select(Function(s) s.Name).ToList()
            Assert.Equal("Data", names(0))
            Assert.Equal(12, names.Count)
            Assert.DoesNotContain("Question Mean", names)
            ' The Data sheet holds the key and every respondent row, and goes on past the
            ' objective's grade scale (it has none) to the totals and benchmark the reports name.
            Dim data = book.Workbook.Worksheets("Data")
            Assert.Equal({"Answer Key", "B", "C", "A"}, data.Names("AnswerKey").Select(Function(c) c.Text))
            Assert.Equal({"R1 B C A", "R2 B D A", "R3 A C A", "R4 C C B"}, data.Names("Respondent").Select(Function(c) String.Join(" ", data.Cells(c.Start.Row, 1, c.Start.Row, 4).Select(Function(x) x.Text))))
            Assert.Equal(3.0, data.Names("Possible_Points_Overall").Value)
            Assert.Equal("AVERAGE(Overall)/(Possible_Points_Overall)*100", data.Names("Benchmark_Overall").Formula)
        End Using
    End Sub

    <Fact>
    Public Sub ItemAnalysesCountTheResponses()
        Using book = Export(ReportType.DetailedItemAnalysisGrade Or ReportType.ItemAnalysisGraph Or ReportType.CondensedItemAnalysis, RQSReportType.Grade)
            Dim condensed = book.Workbook.Worksheets("Condensed Item Analysis")
            ' Q1's answer B (its second choice) is counted over Q1's responses on the Data sheet.
            Dim first = condensed.Cells.First(Function(c) c.Formula = "INDEX(Data!Possible_QUESTION1,2)")
            Assert.Equal("COUNTIF(Data!QUESTION1,INDEX(Data!Possible_QUESTION1,2))", condensed.Cells(first.Start.Row, first.Start.Column + 1).Formula)
            Dim data = book.Workbook.Worksheets("Data")
            Assert.Equal(2, data.Names("QUESTION1").Count(Function(c) Equals(c.Value, "B")))
            Assert.Equal(12, condensed.ConditionalFormatting.Where(Function(f) f.Type = eExcelConditionalFormattingRuleType.DataBar).Count())
            Assert.Equal(3, book.Workbook.Worksheets("Item Analysis Graph").Drawings.Count)
            Assert.Equal(3, book.Workbook.Worksheets("Detailed Item Analysis").Drawings.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AllOnASurveyWritesTheSurveySet()
        Using book = Export(ReportType.All, RQSReportType.SextantNotGraded)
            Dim names = book.Workbook.Worksheets.Select(Function(s) s.Name).ToList()
            Assert.Contains("Question Mean", names)
            Assert.DoesNotContain("Student Statistics", names)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnansweredQuestionLeavesItsDataCellEmpty()
        Change("UPDATE TextData1 SET Q2 = NULL WHERE RecordID = 4")
        Using book = Export(ReportType.CondensedItemAnalysis, RQSReportType.Grade)
            Dim data = book.Workbook.Worksheets("Data")
            ' The sheet goes on past R4's empty answer to the last respondent and the totals.
            Dim r4 = data.Names("Respondent").Last().Start.Row
            Assert.Equal({"R4", "C", "", "B"}, Enumerable.Range(1, 4).Select(Function(c) data.Cells(r4, c).Text))
            Assert.Equal("AVERAGE(Overall)/(Possible_Points_Overall)*100", data.Names("Benchmark_Overall").Formula)
        End Using
    End Sub

    <Fact>
    Public Sub ASecondDataSetIsLeftOut()
        ' The file also holds a data set "Second", ahead of Primary, worth 5 points.
        For Each name In {"TestStats", "RespondentStats", "TextData1"}
            Change("CREATE TEMP TABLE c AS SELECT * FROM " & name & "; UPDATE " & name & " SET [Data Set] = 'Second'; INSERT INTO " & name & " SELECT * FROM c")
        Next
        Change("UPDATE TestStats SET [Total Possible Points] = 5 WHERE [Data Set] = 'Second'")
        Using book = Export(ReportType.CondensedItemAnalysis, RQSReportType.Grade)
            Dim data = book.Workbook.Worksheets("Data")
            Assert.Equal(3.0, data.Names("Possible_Points_Overall").Value)
            Assert.Equal(4, data.Names("Respondent").Count())
        End Using
        Using book = Export(ReportType.QuestionMean, RQSReportType.SextantNotGraded)
            Assert.Equal(4, book.Workbook.Worksheets("Data").Names("Respondent").Count())
        End Using
    End Sub

    <Fact>
    Public Sub SurveyValueFormulasAreWellFormed()
        Using book = Export(ReportType.QuestionMean, RQSReportType.SextantNotGraded)
            Dim values = book.Workbook.Worksheets("Data").Names("SurveyValues_QUESTION2")
            Dim formula = values.Worksheet.Cells(values.Start.Row, values.Start.Column).Formula
            ' A response equal to the question's multiple marker gets no value, like missing and blank.
            Assert.Contains("=Multiple_QUESTION2,", formula)
            Assert.Equal(formula.Count(Function(c) c = "("c), formula.Count(Function(c) c = ")"c))
        End Using
    End Sub

    <Fact>
    Public Sub MissingDataSetWritesNoFile()
        Dim target = Path.Combine(_Folder, "none.xlsx")
        Assert.False(New Excel11().Export(ReportType.All, target, "Data Source=" & Path.Combine(_Folder, "missing.db") & ";FailIfMissing=True", NewKey(RQSReportType.Grade)))
        Assert.False(File.Exists(target))
    End Sub

End Class
