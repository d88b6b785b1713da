Imports System.Reflection
Imports Zalbevio.Remark.Security
Imports AK = Zalbevio.Remark.Analysis.Definition.Interop

Public Class AnswerKeyTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance has a folder of its own, which Dispose removes recursively.
    ''' </summary>
    Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)

    Public Sub New()
        Directory.CreateDirectory(_Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Folder, True)
    End Sub

    ' A graded key: one question per letter of correct, choices A-D worth 1 point each.
    Private Shared Function NewKey(correct As String) As Key
        Dim key As New Key With {.Name = "Quiz"}
        For index = 0 To correct.Length - 1
            ' The question's name and its item key are the same "Q" + position, so Items("Q2")
            ' finds the second question.
            Dim question As New Question With {.Name = "Q" & (index + 1), .IncludeGrade = True}
            question.Points.Correct = 1
            ' The three tab-separated lists give choices A to D, with the same text and values 1
            ' to 4. Genericize later turns "DCBA" into "4,3,2,1" through these values.
            question.Answers.AddDelimitedStrings("A" & vbTab & "B" & vbTab & "C" & vbTab & "D", "A" & vbTab & "B" & vbTab & "C" & vbTab & "D", "1" & vbTab & "2" & vbTab & "3" & vbTab & "4")
            ' correct(index) is a Char; CStr makes it the choice key. The correct answer is a copy
            ' of that choice marked correct.
            question.CorrectAnswers.Add(CStr(correct(index)), question.Answers(CStr(correct(index))).CopyAsCorrect, Nothing, Nothing)
            key.Items.Add("Q" & (index + 1), question, Nothing, Nothing)
        Next
        ' Later tests use key.Versions.First without adding a version, so the defaults added here
        ' include one.
        key.AddDefaults()
        Return key
    End Function

    Private Shared Function CorrectValues(key As Key) As String
        ' Within a question the values are joined with no separator. Questions are joined with
        ' commas, as in "C,D".
        Return String.Join(",", key.Questions.Items().Select(Function(q) q.CorrectAnswers.ValuesAsString("")))
    End Function

    ' The state a passed licence check leaves on the key's TDes.
    Private Shared Sub OpenTDes(key As Key)
        ' A new TDes with its private _Authenticated flag set is put into the key's private _TDes
        ' field, the state a passed licence check leaves.
        Dim tdes = New TDes()
        GetType(TDes).GetField("_Authenticated", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(tdes, True)
        GetType(Key).GetField("_TDes", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(key, tdes)
    End Sub

    <Fact>
    Public Sub SavedKeyOpensWithItsQuestionsAndAnswers()
        Dim file = Path.Combine(_Folder, "quiz.xml")
        Using key As New AK.Key(NewKey("BACD"))
            ' The angle brackets must come back unchanged after the save and open round trip.
            key.Notes = "Unit 3 <final>"
            Assert.True(key.SaveFile(file, False))
        End Using
        Using opened As New AK.Key()
            Assert.True(opened.OpenFile(file))
            Assert.Equal("Unit 3 <final>", opened.Notes)
            Assert.Equal(4, opened.Questions.Count)
            ' Each question's correct answers in order, one per question for this key.
            Assert.Equal("B,A,C,D", String.Join(",", opened.Questions.Items().Select(Function(q) q.CorrectAnswers.ValuesAsString(","))))
            Assert.True(opened.IsValid)
        End Using
    End Sub

    <Fact>
    Public Sub EncryptedSaveIsRefusedWithoutLicence()
        Using key As New AK.Key(NewKey("AB"))
            ' Without the licence state on the key, an encrypted save throws instead of writing.
            Assert.Throws(Of UnauthorizedAccessException)(Function() key.SaveFile(Path.Combine(_Folder, "quiz.key"), True))
        End Using
    End Sub

    <Fact>
    Public Sub EncryptedKeyIsZippedAndOpensBehindTheLicence()
        Dim file = Path.Combine(_Folder, "quiz.key")
        Dim key = NewKey("CD")
        OpenTDes(key)
        key.SaveFile(file, True)
        ' The key's name is not readable in the encrypted file, which is zipped.
        Assert.DoesNotContain("Quiz", IO.File.ReadAllText(file))
        Using stream = IO.File.OpenRead(file)
            Assert.True([Shared].IsZipped(stream))
        End Using
        Dim locked As New Key
        ' A key without the licence state cannot open the encrypted file.
        Assert.Throws(Of UnauthorizedAccessException)(Function() locked.OpenFile(file))
        Dim opened As New Key
        OpenTDes(opened)
        opened.OpenFile(file)
        Assert.Equal("Quiz", opened.Name)
        Assert.Equal("C,D", CorrectValues(opened))
    End Sub

    <Fact>
    Public Sub LegacyKeyOpensThroughTheLegacyReader()
        Dim file = Path.Combine(_Folder, "old.key")
        IO.File.WriteAllLines(file, {"[REPORT]", "TemplateName=quiz.omr",
            "[GRADESCALE]", "ScaleName=Letter", "Grades=A" & vbTab & "F", "StartValues=60" & vbTab & "0",
            "[SUBTEST]", "SubtestName=Overall", "[SUBTEST]", "SubtestName=Algebra",
            "[QUESTION]", "QuestionName=Q1", "IncludeGrade=1", "CorrectPoints=1", "AnswerValues=A" & vbTab & "B" & vbTab & "C", "CorrectAnswers=B", "Subtests=1" & vbTab & "2",
            "[QUESTION]", "QuestionName=Q2", "IncludeGrade=1", "CorrectPoints=3", "PartialCredit=1", "AnswerValues=A" & vbTab & "B" & vbTab & "C",
            "CorrectAnswers=(A,C)", "CorrectAnswerPoints=2,1", "Subtests=1",
            "[QUESTION]", "QuestionName=Q3", "AnswerValues=A" & vbTab & "B", "CorrectAnswers=A", "Subtests=" & vbTab & "1"})
        Using key As New AK.Key()
            Assert.True(key.OpenFile(file))
            Assert.Equal("quiz.omr", key.Template)
            ' Q2's "(A,C)" gives two correct answers, so four values come from three questions.
            Assert.Equal("B,A,C,A", String.Join(",", key.Questions.Items().Select(Function(q) q.CorrectAnswers.ValuesAsString(","))))
            Assert.Equal("Overall,Algebra", key.Groups.First.Name & "," & key.Groups.Last.Name)
            ' The key's scale goes to the first subtest; Q1 weighs 2 in the second, Q2 is not in it,
            ' Q3 is in the second only.
            Assert.Equal("Letter", key.GradeScales(key.Groups.First.GradeScaleID).Name)
            Assert.Equal(2.0, key.Questions.First.Groups(key.Groups.LastKey).Weight)
            Assert.False(key.Questions.Items().ElementAt(1).Groups.Exists(key.Groups.LastKey))
            ' Q3's Subtests value starts with an empty field before the tab, so its only group is
            ' the second one.
            Assert.Equal(key.Groups.LastKey, key.Questions.Last.Groups.KeyFromIndex(0))
            Assert.Equal(1, key.Questions.Last.Groups.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LegacyKeyFailsThroughTheLegacyReader()
        Dim file = Path.Combine(_Folder, "old.key")
        ' The file has none of the QUESTION or SUBTEST sections seen in the working legacy file
        ' above. The wrapper reports the failure with this message.
        IO.File.WriteAllText(file, "[REPORT]" & vbCrLf & "Name=Old" & vbCrLf)
        Using key As New AK.Key()
            Dim ex = Assert.Throws(Of Exception)(Function() key.OpenFile(file))
            Assert.Equal("The legacy answer key could not be loaded.", ex.Message)
        End Using
        ' Without a handler for LoadLegacyKey the model alone cannot open it.
        Assert.False(New Key().OpenFile(file))
    End Sub

    <Fact>
    Public Sub FileThatIsNoKeyIsRejected()
        Dim file = Path.Combine(_Folder, "notes.txt")
        IO.File.WriteAllText(file, "just text")
        ' Text that is no key format is rejected with its own message.
        Dim ex = Assert.Throws(Of Exception)(Function() New Key().OpenFile(file))
        Assert.Equal("The file is not an answer key.", ex.Message)
    End Sub

    <Fact>
    Public Sub ValidationNamesTheFailingQuestion()
        Dim key = NewKey("AB")
        ' Q2 is graded but has no correct answer left. The non-throwing form returns False and
        ' names Q2 through questionID; the throwing form raises with the message below.
        key.Items("Q2").CorrectAnswers.Clear()
        Dim questionID As String = Nothing
        Assert.False(key.Validate(False, questionID, Nothing, Nothing))
        Assert.Equal("Q2", questionID)
        Dim ex = Assert.Throws(Of Exception)(Function() key.Validate(True, Nothing, Nothing, Nothing))
        Assert.Equal("A graded question has no correct answer.", ex.Message)

        key = NewKey("AB")
        ' A subjective field on a graded question also fails validation.
        key.Items("Q1").SubjectiveField = True
        Assert.Throws(Of Exception)(Function() key.Validate(True, Nothing, Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub VersionsMustCarryDistinctIdentifiers()
        Dim key = NewKey("ABC")
        ' Q1 becomes the version identifier question, so it is made ungraded and left with no
        ' correct answer.
        key.Items("Q1").IncludeGrade = False
        key.Items("Q1").CorrectAnswers.Clear()
        key.Versions.IdentifierQuestionID = "Q1"
        key.Versions.First.Identifier = "A"
        ' The copy keeps identifier "A", which produces the duplicate.
        Dim second = key.Versions.First.Copy
        key.Versions.Add("v2", second, Nothing, Nothing)
        Assert.Equal("Two test versions have the same version identifier.", Assert.Throws(Of Exception)(Function() key.ValidateVersions(True, Nothing, Nothing, True)).Message)
        second.Identifier = "B"
        Assert.True(key.ValidateVersions(True, Nothing, Nothing, True))
        key.Versions.IdentifierQuestionID = String.Empty
        ' With no identifier question and two versions, validation fails.
        Assert.False(key.ValidateVersions(False, Nothing, Nothing, True))
    End Sub

    <Fact>
    Public Sub QuestionCountsFollowTheSelectedVersion()
        Dim key = NewKey("ABCD")
        Dim shortVersion As New Zalbevio.Remark.Analysis.Version
        ' The short version lists only Q1 and Q3.
        shortVersion.Add("Q1")
        shortVersion.Add("Q3")
        key.Versions.Add("short", shortVersion, Nothing, Nothing)
        key.Items("Q3").ExtraCredit = True
        Assert.Equal(4, key.Questions.NumGraded(Nothing))
        Assert.Equal(4.0, key.CalculateTotalPossibleScore(Nothing, Nothing, True))
        ' The third argument decides whether extra credit counts toward the total. Q3 is extra
        ' credit, so the total is 4 with it and 4 - 1 = 3 without it.
        Assert.Equal(3.0, key.CalculateTotalPossibleScore(Nothing, Nothing, False))
        key.Questions.VersionID = "short"
        Assert.Equal(2, key.Questions.NumGraded(Nothing))
        ' Q2 is not in the short version, so the next graded question after Q1 is Q3.
        Assert.Equal("Q3", key.Questions.NextGraded("Q1"))
        Assert.Equal(2.0, key.CalculateTotalPossibleScore("short", Nothing, True))
        ' The percent is 2 of 4 points: 2 / 4 × 100 = 50.
        Assert.Equal(50.0, key.CalculatePercentScore(2, 4))
    End Sub

    <Fact>
    Public Sub TextKeySetsCorrectAnswersByPosition()
        Dim file = Path.Combine(_Folder, "key.txt")
        ' There is one row per question, in order, holding answer values. 3 means C; "1&2" means A
        ' and B, both required; 4 means D.
        IO.File.WriteAllText(file, "3" & vbCrLf & "1&2" & vbCrLf & "4" & vbCrLf)
        Using key As New AK.Key(NewKey("AAAA"))
            key.MergeText(file)
            Dim questions = key.Questions.Items()
            Assert.Equal("C", questions(0).CorrectAnswers.ValuesAsString(","))
            Assert.Equal("A,B", questions(1).CorrectAnswers.ValuesAsString(","))
            Assert.True(questions(1).CorrectAnd)
            ' Three rows for four graded questions: the last one is no longer graded.
            Assert.False(questions(3).IncludeGrade)
        End Using
        IO.File.WriteAllText(file, "1" & vbCrLf & "9" & vbCrLf)
        ' 9 matches none of the values 1 to 4, so the merge throws.
        Assert.Throws(Of Exception)(Sub() NewKey("AB").MergeText(file))
    End Sub

    <Fact>
    Public Sub GenericKeyMergesItsCorrectAnswers()
        Dim generic = NewKey("DCBA")
        ' Genericize replaces each correct letter by its value: D→4, C→3, B→2, A→1.
        generic.Genericize()
        Assert.Equal("4,3,2,1", CorrectValues(generic))
        Using key As New AK.Key(NewKey("AAAA")), genericKey As New AK.Key(generic)
            ' Merging maps the values back to this key's letters, so "4,3,2,1" becomes D, C, B, A.
            key.MergeGeneric(genericKey)
            Assert.Equal("D,C,B,A", String.Join(",", key.Questions.Items().Select(Function(q) q.CorrectAnswers.ValuesAsString(","))))
        End Using
        ' A key that is not generic is refused.
        Assert.Throws(Of ArgumentException)(Sub() NewKey("AB").MergeGeneric(NewKey("AB")))
        ' More graded questions in the generic key than in the key.
        Dim tooMany = NewKey("ABC")
        tooMany.Genericize()
        Assert.Throws(Of Exception)(Sub() NewKey("AB").MergeGeneric(tooMany))
    End Sub

    <Fact>
    Public Sub RemoveUnusedDropsQuestionsNoVersionLists()
        Dim key = NewKey("AB")
        ' Q9 goes into Items but not into any version list, which is why RemoveUnused drops it.
        key.Items.Add("Q9", New Question With {.Name = "Q9"}, Nothing, Nothing)
        key.RemoveUnused()
        Assert.False(key.Items.Exists("Q9"))
        Assert.True(key.Items.Exists("Q1"))
        ' The copy is separate from the original. Removing Q1 from the copy's items also removes
        ' it from the copy's version, while the original keeps it.
        Dim copy = key.Copy
        copy.Items.Remove("Q1")
        Assert.False(copy.Versions.First.Exists("Q1"))
        Assert.True(key.Versions.First.Exists("Q1"))
    End Sub

    <Fact>
    Public Sub GradeScaleGivesTheGradeOfAScore()
        ' The scale string is its name followed by tab-separated StartValue&Grade pairs.
        Dim scale = [Shared].StringToGradeScale("Letter" & vbTab & "90&A" & vbTab & "80&B" & vbTab & "0&F")
        Assert.True(scale.Validate(False))
        ' The score is rounded to three decimals before the lookup.
        Assert.Equal("A", scale.CalculateGrade(89.9996))
        Assert.Equal("B", scale.CalculateGrade(89.9996, 4))
        Assert.Equal("F", scale.CalculateGrade(12))
        scale.Add(New GradeScaleItem With {.Grade = "Z", .StartValue = 50})
        ' Adding a Z band that starts at 50 makes the scale fail validation.
        Assert.False(scale.Validate(False))
    End Sub

    <Fact>
    Public Sub ExpressionsAreEvaluatedAsNumbers()
        ' "1 1/2" is read as a mixed number: 1 + 0.5 = 1.5.
        Assert.Equal(1.5, [Shared].EvaluateExpression("1 1/2", 10))
        Assert.Equal(0.75, [Shared].EvaluateExpression("3/4", 10))
        ' The leading number is kept and the trailing word ignored, giving 3.
        Assert.Equal(3.0, [Shared].EvaluateExpression("3 apples", 10))
    End Sub

End Class
