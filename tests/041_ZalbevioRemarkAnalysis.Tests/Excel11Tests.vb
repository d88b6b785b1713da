Imports System.Data.SQLite
Imports System.Reflection
Imports System.Runtime.Serialization
Imports OfficeOpenXml
Imports OfficeOpenXml.ConditionalFormatting
Imports RQSReportType = Zalbevio.Remark.AnswerKey.Key.RQSReportType

' The Excel11 generator over the host's sample data set (4 respondents, questions Q1-Q3 with
' choices A-D, key B, C, A). Its report sheets are formulas over a hidden Data sheet; the tests
' let EPPlus calculate them.
Public Class Excel11Tests
    Implements IDisposable

    Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
    Private ReadOnly _Connection As String

    Public Sub New()
        Directory.CreateDirectory(_Folder)
        Dim here = AppDomain.CurrentDomain.BaseDirectory
        Dim target = Path.Combine(_Folder, "scored.db")
        Using connection As New SQLiteConnection("Data Source=" & target)
            connection.Open()
            Dim rows = Path.Combine(here, "..", "..", "..", "..", "..", "host", "RemarkHost", "samples", "scored-rows.sql")
            Using command As New SQLiteCommand(File.ReadAllText(Path.Combine(here, "ScoredDataSet.sql")) & File.ReadAllText(rows), connection)
                command.ExecuteNonQuery()
            End Using
        End Using
        _Connection = "Data Source=" & target & ";FailIfMissing=True"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SQLiteConnection.ClearAllPools()
        Directory.Delete(_Folder, True)
    End Sub

    Private Shared Sub SetField(key As Key, name As String, value As Object)
        GetType(Key).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(key, value)
    End Sub

    ' Key's constructor reads strings the original program hid, so the test builds the state the
    ' constructor leaves and the state a passed licence check leaves, as 045's tests do.
    Private Shared Function NewKey(type As RQSReportType) As Key
        Dim key = CType(FormatterServices.GetUninitializedObject(GetType(Key)), Key)
        Dim questions As New Questions
        SetField(key, "_Questions", questions)
        SetField(key, "_Versions", New Versions(questions))
        SetField(key, "_Objectives", New Objectives(questions))
        SetField(key, "_OverallGradeScale", New GradeScale)
        SetField(key, "_ObjectivesGradeScale", New GradeScale)
        SetField(key, "_OverallScaledScore", New ScaledScore)
        SetField(key, "_ObjectivesScaledScore", New ScaledScore)
        SetField(key, "_ReportHeader", New ReportHeader)
        SetField(key, "_Type", type)
        SetField(key, "_IsAuthenticated", True)
        For index = 0 To 2
            Dim question As New Question With {.Name = "Q" & (index + 1), .IsGradedObjective = True}
            question.Points.CorrectResponse = 1
            question.Answers.Add("A,B,C,D", "1,2,3,4", ","c)
            Dim choice = CStr("BCA"(index))
            question.CorrectAnswers.Add(choice, question.Answers.FindByChoice(choice).NumericValue, 0)
            key.Questions.Add(question)
        Next
        key.Objectives.AddOverallObjective()
        key.Versions.AddDefaultVersion()
        Return key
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
    Public Sub MissingDataSetWritesNoFile()
        Dim target = Path.Combine(_Folder, "none.xlsx")
        Assert.False(New Excel11().Export(ReportType.All, target, "Data Source=" & Path.Combine(_Folder, "missing.db") & ";FailIfMissing=True", NewKey(RQSReportType.Grade)))
        Assert.False(File.Exists(target))
    End Sub

End Class
