Imports System.Reflection
Imports ReportType = Zalbevio.Remark.AnswerKey.Key.RQSReportType
Imports Zalbevio.Remark.Security

Public Class AnswerKeyTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named by a fresh GUID, so tests
    ''' never read one another's files; Dispose deletes the folder with everything in it.
    ''' </summary>
    Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)

    Public Sub New()
        Directory.CreateDirectory(_Folder)
        ' Every test starts with the licence state open. Tests that close it with SetTDes(False)
        ' leave it closed, and the next test's constructor opens it again.
        SetTDes(True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Folder, True)
    End Sub

    ' The state a passed licence check leaves (or not) on the TDes the key's helpers use.
    Private Shared Sub SetTDes(open As Boolean)
        Dim tdes As New TDes()
        ' The fresh TDes gets its private _Authenticated flag set directly, so no licence check
        ' has to run.
        GetType(TDes).GetField("_Authenticated", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(tdes, open)
        ' The TDes is stored in the static _TDes field of the assembly's Utilities type. Every Key
        ' helper that reads that field in this process sees the chosen state until another call
        ' replaces it.
        GetType(Key).Assembly.GetType("Zalbevio.Remark.AnswerKey.Utilities").GetField("_TDes", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, tdes)
    End Sub

    ' The state Key's constructor and a passed licence check leave (see AnswerKeyState).
    Private Shared Function NewKey() As Key
        Return AnswerKeyState.AuthenticatedKey(ReportType.Survey)
    End Function

    ' A graded key: one question per letter of correct, choices A-D, 1 point each.
    Private Shared Function NewKey(correct As String) As Key
        Dim key = NewKey()
        key.Type = ReportType.Grade
        Return AnswerKeyState.AddQuestions(key, correct)
    End Function

    Private Shared Function Res(name As String) As String
        ' The message is looked up in the AnswerKey assembly's embedded resources under the
        ' current UI culture, so tests can compare exception text without copying it.
        Return New Resources.ResourceManager("Zalbevio.Remark.AnswerKey.Resources", GetType(Key).Assembly).GetString(name)
    End Function

    Private Shared Function Correct(key As Key, version As Integer) As String
        ' Each question's correct choices for one version are joined with commas inside that
        ' question, and the questions are concatenated. With one correct answer per question, as
        ' NewKey("BACD") builds, version 0 gives "BACD".
        Return String.Join("", key.Questions.Select(Function(q) q.CorrectAnswers.ToString(CorrectAnswers.CorrectAnswerType.Choices, version, ","c)))
    End Function

    <Fact>
    Public Sub SavedKeyLoadsBackPlainAndEncrypted()
        For Each encrypted In {False, True}
            ' The Boolean is part of the name ("quizFalse.key", "quizTrue.key"), so the plain pass
            ' and the encrypted pass write separate files.
            Dim file = Path.Combine(_Folder, "quiz" & encrypted & ".key")
            Dim key = NewKey("BACD")
            key.Notes = "Unit 3"
            Dim ex As Exception = Nothing
            Assert.True(key.Save(file, encrypted, ex, True))
            ' A plain key file is expected to begin with a zero byte, and an encrypted one with a
            ' nonzero byte.
            Assert.Equal(encrypted, IO.File.ReadAllBytes(file)(0) <> 0)

            ' The file is loaded into a fresh Survey key. So the Grade type, the notes and the
            ' answers checked below can only have come from the file.
            Dim opened = NewKey()
            Assert.True(opened.Load(file, ex))
            Assert.Equal(file, opened.FileName)
            Assert.Equal("Unit 3", opened.Notes)
            Assert.Equal(ReportType.Grade, opened.Type)
            Assert.Equal("BACD", Correct(opened, 0))
            Assert.True(opened.IsValid(ex))
        Next
    End Sub

    <Fact>
    Public Sub EncryptedKeyStaysClosedWithoutLicence()
        Dim file = Path.Combine(_Folder, "quiz.key")
        Dim ex As Exception = Nothing
        SetTDes(False)
        ' With the licence closed, an encrypted save returns False and puts an
        ' UnauthorizedAccessException in ex; it does not throw.
        Assert.False(NewKey("AB").Save(file, True, ex, True))
        Assert.IsType(Of UnauthorizedAccessException)(ex)

        SetTDes(True)
        ' The file is written while the licence is open and only then closed again. This way the
        ' Load failure below comes from the licence gate and not from a missing file.
        Assert.True(NewKey("AB").Save(file, True, ex, True))
        SetTDes(False)
        Assert.False(NewKey().Load(file, ex))
        Assert.IsType(Of UnauthorizedAccessException)(ex)
    End Sub

    <Fact>
    Public Sub LoadRefusesAFileThatIsNoKey()
        Dim file = Path.Combine(_Folder, "notes.txt")
        IO.File.WriteAllText(file, "not a key")
        Dim key = NewKey("AB")
        Dim ex As Exception = Nothing
        ' The text file cannot be parsed as a key, so Load returns False with a FormatException.
        Assert.False(key.Load(file, ex))
        Assert.IsType(Of FormatException)(ex)
        ' The failed load leaves the key as it was: its correct answers still read "AB".
        Assert.Equal("AB", Correct(key, 0))
        ' A missing path is reported as FileNotFoundException, which is distinct from the
        ' FormatException for unreadable content.
        Assert.False(key.Load(Path.Combine(_Folder, "missing.key"), ex))
        Assert.IsType(Of FileNotFoundException)(ex)
    End Sub

    <Fact>
    Public Sub ValidationNeedsACorrectAnswerInEveryVersion()
        Dim key = NewKey("ABC")
        Dim ex As Exception = Nothing
        Assert.True(key.IsValid(ex))

        ' A second version: question 2 has a correct answer for the first version only.
        key.Versions.Add(New Zalbevio.Remark.AnswerKey.Version(key.Questions(0).Answers(1)), False, False)
        ' In the three-argument Add, the last argument is the version index. Here version 1 gets C
        ' for question 1 and A for question 3. Question 2 has no version-1 answer, which is why
        ' validation fails.
        key.Questions(0).CorrectAnswers.Add("C", "3", 1)
        key.Questions(2).CorrectAnswers.Add("A", "1", 1)
        Assert.False(key.IsValid(ex))
        Assert.Equal(Res("ExceptionKeyCorrectAnswers"), ex.Message)

        ' With question 2 answered, every question has a version-1 answer. Version 1 then reads C,
        ' D, A, giving "CDA".
        key.Questions(1).CorrectAnswers.Add("D", "4", 1)
        Assert.True(key.IsValid(ex))
        Assert.Equal("CDA", Correct(key, 1))
    End Sub

    <Fact>
    Public Sub ValidationRefusesGradedTrackersAndUngradedKeys()
        Dim key = NewKey("AB")
        Dim ex As Exception = Nothing
        ' A question that is both graded and a respondent tracker is refused.
        key.Questions(1).IsRespondentTracker = True
        Assert.False(key.IsValid(ex))
        Assert.Equal(Res("ExceptionKeyGradedTracker"), ex.Message)

        For Each question In key.Questions
            ' With every question ungraded, the tracker is no longer a graded question. The
            ' remaining failure is that nothing is graded at all.
            question.IsGradedObjective = False
        Next
        Assert.False(key.IsValid(ex))
        Assert.Equal(Res("ExceptionKeyNoGradedQuestions"), ex.Message)
    End Sub

    <Fact>
    Public Sub GenericKeyGradesThisKeyAndUngradesTheSurplus()
        Dim generic = NewKey("CB")
        generic.Type = ReportType.GenericGrade
        generic.OverallGradeScale.Add("Pass,Fail", "50,0", ","c)
        ' A generic key names its correct answers by number: "3" is the third answer.
        generic.Questions(0).CorrectAnswers.Clear()
        ' In the four-argument Add, the third argument is the points and the fourth the version.
        ' The assertion below reads these 2 points back on the imported key.
        generic.Questions(0).CorrectAnswers.Add("3", "3", 2, 0)
        generic.Questions(1).CorrectAnswers.Clear()
        generic.Questions(1).CorrectAnswers.Add("2", "2", 0)

        Dim key = NewKey("AAA")
        Dim ex As Exception = Nothing
        ' The generic key has two graded questions and this key has three. Import rewrites
        ' questions 1 and 2 by answer number and ungrades question 3. Answer 3 of question 1 is C
        ' and answer 2 of question 2 is B, hence "CB".
        Assert.True(key.ImportGenericKey(generic, ex))
        Assert.Null(ex)
        Assert.Equal(2, key.Questions.Count(Questions.QuestionType.GradedObjective))
        Assert.False(key.Questions(2).IsGradedObjective)
        Assert.Equal("CB", Correct(key, 0))
        Assert.Equal(2, key.Questions(0).CorrectAnswers(0)(0).Points)
        ' The scale comes over with the import. 49.5 is below Pass's minimum of 50, so it falls to
        ' Fail at 0.
        Assert.Equal("Fail", key.OverallGradeScale.CalculateGrade(49.5))

        ' A generic key with more graded questions than this key is refused.
        Assert.False(NewKey("A").ImportGenericKey(generic, ex))
        Assert.Equal(Res("ExceptionImportKeyTooManyQuestions"), ex.Message)
    End Sub

    <Fact>
    Public Sub GenericKeyLeavesSubjectiveQuestionsGraded()
        Dim generic = NewKey("AB")
        generic.Type = ReportType.GenericGrade
        For Each question In generic.Questions
            question.CorrectAnswers.Clear()
        Next
        Dim key = NewKey("AAA")
        key.Questions.Add(New Question With {.Name = "Essay", .IsGradedSubjective = True})
        Dim ex As Exception = Nothing
        ' Clearing every correct answer in the generic key does not stop the import.
        Assert.True(key.ImportGenericKey(generic, ex))
        ' The surplus objective question is ungraded, not the essay after it.
        Assert.Equal(2, key.Questions.Count(Questions.QuestionType.GradedObjective))
        Assert.True(key.Questions(3).IsGradedSubjective)
    End Sub

    <Fact>
    Public Sub GradeScaleTakesTheFirstMinimumReachedAndChecksItsOrder()
        Dim scale As New GradeScale
        scale.Add("A,B,F", "90,80,0", ","c)
        ' Minimums are checked from the top. 85 misses A's 90 and reaches B's 80, so the result is
        ' B.
        Assert.Equal("B", scale.CalculateGrade(85))
        Assert.Equal("A", scale.CalculateGrade(90))
        ' A score below every minimum still gets F, the last grade in the list.
        Assert.Equal("F", scale.CalculateGrade(-5))
        Dim message As String = Nothing, index As Integer
        Assert.True(scale.Validate(message, index))

        ' D at 85 comes after F at 0, so the minimums no longer descend. Validate returns False
        ' with index 3 and the scale-values message.
        scale.Add("D", "85", ","c)
        Assert.False(scale.Validate(message, index))
        Assert.Equal(3, index)
        Assert.Equal(Res("ExceptionScaleValues"), message)
    End Sub

    <Fact>
    Public Sub GradeScaleFileKeepsDecimalMinimumsUnderACommaCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE uses a comma as its decimal separator, which tests whether the XML keeps 87.5
        ' independent of culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim file = Path.Combine(_Folder, "scale.xml")
            Dim scale As New GradeScale
            scale.Add("A,F", "87.5,0", ","c)
            Assert.True(scale.ExportXML(file))
            Dim loaded As New GradeScale
            Assert.True(loaded.ImportXML(file))
            ' 87 lies just below 87.5, so F shows the half point survived export and import.
            Assert.Equal("F", loaded.CalculateGrade(87))
        Finally
            ' The thread's culture is restored even if an assertion fails, so later tests on the
            ' thread are unaffected.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub ScaledScoreSettingsCarryEncryptedCredentials()
        Dim score As New ScaledScore With {.Name = "State", .Values = ScaledScore.ScaledScoreValues.Total, .CriteriaPrimary = ScaledScore.ScaledScoreCriteria.Overall}
        score.Database.Password = "s3cret"
        score.Database.ConnectionString = "Data Source=scores.db"
        ' ToString serialises the settings with the password encrypted. The plain password must
        ' not appear in the text, but the in-memory Password stays readable.
        Dim text = score.ToString()
        Assert.DoesNotContain("s3cret", text)
        Assert.Equal("s3cret", score.Database.Password)

        Dim restored = ScaledScore.FromString(text)
        Assert.Equal("State", restored.Name)
        Assert.Equal(ScaledScore.ScaledScoreCriteria.Overall, restored.CriteriaPrimary)
        Assert.Equal("s3cret", restored.Database.Password)
        Assert.Equal("Data Source=scores.db", restored.Database.ConnectionString)

        SetTDes(False)
        ' Unlike Key.Save, which reports failure through ex, ToString throws when the licence is
        ' closed.
        Assert.Throws(Of UnauthorizedAccessException)(Function() score.ToString())
    End Sub

    <Fact>
    Public Sub ScaledScoreLookupRulesAreChecked()
        Dim key = NewKey("AB")
        Dim score As New ScaledScore With {.Name = "State", .Values = ScaledScore.ScaledScoreValues.Percentile, .CriteriaPrimary = ScaledScore.ScaledScoreCriteria.Objective}
        Dim ex As Exception = Nothing
        ' Percentile values cannot be looked up by the Objective criterion.
        Assert.False(score.IsValid(key, ex))
        Assert.Equal(Res("ExceptionPercentileLookup"), ex.Message)

        score.Values = ScaledScore.ScaledScoreValues.Total
        score.CriteriaPrimary = ScaledScore.ScaledScoreCriteria.LearningObjective
        score.LearningObjectivePrimary = "Fractions"
        With score.Database
            .IsConnectionValid = True : .Type = 0 : .ConnectionString = "Data Source=scores.db"
            .ScoreField = "Scaled" : .MinFieldPrimary = "Low" : .MaxFieldPrimary = "High"
        End With
        Assert.False(score.IsValid(key, ex))
        ' The lookup names an objective the key does not have. The message is filled with the
        ' score's name and the objective's name.
        Assert.Equal(String.Format(Res("ExceptionMissingObjective"), "State", "Fractions"), ex.Message)

        key.Objectives.Add(New Objective("Fractions"))
        Assert.True(score.IsValid(key, ex))
    End Sub

End Class
