Imports System.Data.SQLite
Imports AK = Zalbevio.Remark.Analysis.Definition.Interop
Imports RQSStats107

''' <summary>
''' The Excel36 analysis reports (044): the main program hands the report generator its statistics
''' objects, the response definition (a 001 key), its preferences and the responses, then exports
''' the chosen reports. Here all of them are made from a scored data set (the rows file of the
''' 040/041 reports, loaded over their schema), a test when correct answers are given (one letter
''' a question, in question order), else a survey. Report kinds are given as in excel102-export.
''' </summary>
Public Module Excel36Commands

    ''' <summary>The responses in the data set, as the main program hands them to the reports.</summary>
    Public Class HostResponses
        Private ReadOnly Rows As List(Of Dictionary(Of String, String))
        Private ReadOnly Key As AK.Key

        Public Sub New(rows As List(Of Dictionary(Of String, String)), key As AK.Key)
            Me.Rows = rows
            Me.Key = key
        End Sub

        ''' <summary>
        ''' The response of the respondent at that 1-based position to the question (by ID or by its
        ''' index in the definition); correct is 1 when it is right, 2 when wrong, 4 when blank.
        ''' </summary>
        Public Function GetResponse(respondent As Integer, question As Object, Optional ByRef correct As Integer = 0) As String
            Dim id = If(TypeOf question Is String, CStr(question), Key.Questions.KeyFromIndex(CInt(question)))
            Dim response As String = Nothing
            Rows(respondent - 1).TryGetValue(id, response)
            Dim answers = Key.Questions(id).CorrectAnswers
            correct = If(String.IsNullOrEmpty(response), 4, If(answers.Count = 0, 0, If(answers.Exists(answers.FindByValue(response)), 1, 2)))
            Return response
        End Function
    End Class

    Private Function Query(connection As SQLiteConnection, sql As String) As List(Of Dictionary(Of String, Object))
        Dim rows As New List(Of Dictionary(Of String, Object))
        Using command As New SQLiteCommand(sql, connection), reader = command.ExecuteReader()
            While reader.Read()
                rows.Add(Enumerable.Range(0, reader.FieldCount).ToDictionary(Function(i) reader.GetName(i), Function(i) If(reader.IsDBNull(i), 0, reader.GetValue(i))))
            End While
        End Using
        Return rows
    End Function

    ''' <summary>Sets each property named as a column (spaces and dashes left out) from that column.</summary>
    Private Sub Fill(target As Object, row As Dictionary(Of String, Object), ParamArray renames As String())
        For Each column In row
            Dim name = column.Key.Replace(" ", "").Replace("-", "")
            For i = 0 To renames.Length - 2 Step 2
                If column.Key = renames(i) Then name = renames(i + 1)
            Next
            Dim member = target.GetType().GetProperty(name)
            If member IsNot Nothing Then member.SetValue(target, Convert.ChangeType(column.Value, member.PropertyType))
        Next
    End Sub

    ''' <summary>
    ''' The statistics, definition and responses of a data set (a SQLite file, or a rows file loaded
    ''' over the schema), graded with those correct answers or, with none, a survey.
    ''' </summary>
    Public Function Load(dataSet As String, correct As String, ByRef key As AK.Key, ByRef responses As HostResponses) As clsRQSGroupsStats
        Using connection As New SQLiteConnection("Data Source=" & ExcelReportCommands.DataSetFile(dataSet))
            connection.Open()

            ' The definition: the main program's grade scale, the questions with their answers, one
            ' analysis group a subtest keyed by its number, and one form version.
            Dim definition As New Zalbevio.Remark.Analysis.Key()
            Dim scale As New Zalbevio.Remark.Analysis.GradeScale() With {.Name = "Default"}
            scale.AddDelimitedStrings("A" & vbTab & "B" & vbTab & "C" & vbTab & "D", "90" & vbTab & "60" & vbTab & "30" & vbTab & "0")
            definition.GradeScales.Add("1", scale)
            key = New AK.Key(definition) With {.ReportType = If(String.IsNullOrEmpty(correct), AK.Key.RQSReportType.Survey, AK.Key.RQSReportType.Grade)}
            Dim questions = Query(connection, "SELECT * FROM QuestionStats ORDER BY [Question Order]")
            Dim answerRows = Query(connection, "SELECT * FROM AnswerItemStats ORDER BY [Question ID], [Answer ID]")
            For Each subtest In Query(connection, "SELECT * FROM Subtests")
                key.Groups.Add("Subtest" & CStr(subtest("Subtest")), New AK.Group() With {.Name = CStr(subtest("Subtest Name")), .Benchmark = CDbl(subtest("Subtest Benchmark"))})
            Next
            For index = 0 To questions.Count - 1
                Dim answers = answerRows.Where(Function(r) Equals(r("Question ID"), questions(index)("Question ID"))).ToList()
                Dim question As New AK.Question() With {.Name = CStr(questions(index)("Question Name")), .IncludeGrade = Not String.IsNullOrEmpty(correct), .IncludeTally = True}
                question.Points.Correct = 1
                Dim values = String.Join(vbTab, answers.Select(Function(r) CStr(r("Answer Value"))))
                question.Answers.AddDelimitedStrings(values, values, String.Join(vbTab, answers.Select(Function(r) CStr(r("Answer Code")))))
                If Not String.IsNullOrEmpty(correct) Then question.CorrectAnswers.Add(correct(index), question.Answers(CStr(correct(index))).CopyAsCorrect())
                For Each group In Query(connection, "SELECT [Subtest] FROM QuestionSubtests WHERE [Question ID] = " & CInt(questions(index)("Question ID")))
                    question.Groups.Add("Subtest" & CStr(group("Subtest")))
                Next
                key.Items.Add(question.Name, question)
            Next
            key.AddDefaults()
            Dim version = key.Versions.FirstKey

            ' The responses, one row a respondent in record order.
            Dim rows = Query(connection, "SELECT * FROM TextData1 ORDER BY [RecordID]").Select(Function(r) r.ToDictionary(Function(c) c.Key, Function(c) CStr(c.Value))).ToList()
            responses = New HostResponses(rows, key)

            ' The statistics of each group, whole and for its one version.
            Dim stats As New clsRQSGroupsStats()
            For Each group In key.Groups.Keys
                Dim groupStats As New clsRQSGroupStats()
                Dim subtest = CInt(group.Substring("Subtest".Length))
                Dim test = Query(connection, "SELECT * FROM TestStats WHERE [Subtest] = " & subtest).First()
                Fill(groupStats.Test, test, "Standard DeviationObjective", "StandardDeviationObjective", "Standard DeviationSubjective", "StandardDeviationSubjective",
                     "Number Tests", "NumTests", "Number Graded Items", "NumGradedItems", "Number Graded Items Extra Credit", "NumGradedItemsExtraCredit",
                     "Number Graded Items Objective", "NumGradedItemsObjective", "Number Graded Items Subjective", "NumGradedItemsSubjective",
                     "Test Inter-Quartile Range", "TestInterQuartileRange", "Standard Error of Measurement", "StandardErrorOfMeasurement")
                groupStats.Test.Percent = If(groupStats.Test.TotalPossiblePoints > 0, groupStats.Test.Mean / groupStats.Test.TotalPossiblePoints * 100, 0)
                For Each respondent In Query(connection, "SELECT * FROM RespondentStats WHERE [Subtest] = " & subtest & " ORDER BY [RecordID]")
                    Dim respondentStats As New clsRQSRespondentStats()
                    Fill(respondentStats, respondent)
                    respondentStats.RespondentIDs.Add("Respondent ID", CStr(respondent("Respondent ID")))
                    groupStats.Respondents.Add(CStr(respondent("RecordID")), respondentStats, version)
                    ' Grades count up from the lowest of the scale (1).
                    Dim grade = CStr(scale.Count - Enumerable.Range(0, scale.Count).First(Function(i) scale(i).Grade = respondentStats.Grade Or i = scale.Count - 1))
                    If Not groupStats.Test.Distribution.Exists(grade) Then groupStats.Test.Distribution.Add(grade, New clsRQSCollection(Of Object))
                    groupStats.Test.Distribution(grade).Add(respondent("RecordID"), respondent("RecordID"))
                Next
                For Each question In questions
                    Dim questionStats As New clsRQSQuestionStats()
                    Fill(questionStats, question, "Number Valid", "NumValid", "Number NA", "NumNA", "Question Mean Absolute Deviation", "QuestionMeanAbsDev",
                         "Question Inter Quartile Range", "QuestionInterQuartileRange")
                    Dim definitionQuestion = key.Questions(CStr(question("Question Name")))
                    For Each answer In answerRows.Where(Function(r) Equals(r("Question ID"), question("Question ID")))
                        Dim answerStats As New clsRQSAnswerItemStats()
                        Fill(answerStats, answer, "Answer Total", "Total", "Answer Percent", "Percent", "Answer Point Biserial", "PointBiserial")
                        questionStats.Answers.Add(answerStats.AnswerValue, answerStats)
                        Dim answers = definitionQuestion.CorrectAnswers
                        If answers.Exists(answers.FindByValue(answerStats.AnswerValue)) Then questionStats.NumCorrect += answerStats.Total
                    Next
                    For Each part In {Tuple.Create(questionStats.Blank, "Blank Total"), Tuple.Create(questionStats.Multiple, "Multiple Total"), Tuple.Create(questionStats.Missing, "Missing Total")}
                        part.Item1.Total = CInt(question(part.Item2))
                        part.Item1.Percent = If(groupStats.Test.NumTests > 0, part.Item1.Total / groupStats.Test.NumTests * 100, 0)
                    Next
                    questionStats.NumMissing = questionStats.Blank.Total + questionStats.Multiple.Total + questionStats.Missing.Total
                    questionStats.NumIncorrect = questionStats.NumValid - questionStats.NumCorrect
                    questionStats.QuestionPercentCorrect = If(groupStats.Test.NumTests > 0, questionStats.NumCorrect / groupStats.Test.NumTests * 100, 0)
                    groupStats.Questions.Add(definitionQuestion.Name, questionStats)
                Next
                groupStats.Add(version, New clsRQSGroupStats() With {.Test = groupStats.Test, .Respondents = groupStats.Respondents, .Questions = groupStats.Questions})
                stats.Add(group, groupStats)
            Next
            Return stats
        End Using
    End Function

    ''' <summary>A report generator initialized as the main program does, over that data set.</summary>
    Public Function Create(dataSet As String, correct As String) As Zalbevio.Remark.Analysis.Excel36
        Dim key As AK.Key = Nothing, responses As HostResponses = Nothing
        Dim stats = Load(dataSet, correct, key, responses)
        Dim preferences As New Scripting.Dictionary()
        preferences("PreferenceUserDecimalPlacesExcel") = 2
        Dim report As New Zalbevio.Remark.Analysis.Excel36()
        report.Initialize(stats, key, preferences, responses, New HostError())
        Return report
    End Function

    Sub Register()
        ' excel36-export REPORTS OUT.xlsx DATASET [CORRECT]: e.g. All out.xlsx samples/scored-rows.sql BCA
        Add("excel36-export", Function(a)
                                  Dim report = Create(a(2), If(a.Length > 3, a(3), Nothing))
                                  Dim kinds = a(0).Split(","c).Aggregate(0, Function(all, k) all Or If(IsNumeric(k), CInt(k), CInt([Enum].Parse(GetType(Zalbevio.Remark.Analysis.Excel36.ReportType), k.Trim(), True))))
                                  Dim done = report.Export(CType(kinds, Zalbevio.Remark.Analysis.Excel36.ReportType), a(1))
                                  Using package As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(a(1)))
                                      Console.WriteLine("Export {0}: {1}", If(done, "done", "failed"), If(done, String.Join(", ", package.Workbook.Worksheets.Select(Function(s) s.Name)), "no file written"))
                                  End Using
                                  Return If(done, 0, 1)
                              End Function)
        ' excel36-reports DATASET [CORRECT]: whether it is a test, and the reports offered, each with its name.
        Add("excel36-reports", Function(a)
                                   Dim report = Create(a(0), If(a.Length > 1, a(1), Nothing))
                                   Dim available = report.GetAvailableReports()
                                   Console.WriteLine("Test: {0}", report.IsTest())
                                   For Each kind As Integer In [Enum].GetValues(GetType(Zalbevio.Remark.Analysis.Excel36.ReportType))
                                       If kind <> 0 AndAlso (kind And (kind - 1)) = 0 AndAlso (available And kind) = kind Then Console.WriteLine("{0,7}  {1}", kind, report.ReportName(CType(kind, Zalbevio.Remark.Analysis.Excel36.ReportType)))
                                   Next
                                   Return 0
                               End Function)
    End Sub

End Module
