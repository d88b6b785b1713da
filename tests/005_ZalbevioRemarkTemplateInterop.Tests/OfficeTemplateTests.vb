''' <summary>
''' The macro job: open a saved template through OfficeTemplate, walk its pages, fields, questions
''' and answers by one-based positions, change an answer and save.
''' </summary>
Public Class OfficeTemplateTests
    Inherits TempFolderTest

    ' A saved template: one page, one OMR field of two questions with choices A to C.
    Private Function SavedTemplate() As String
        Dim t As Template = AuthenticatedTemplate()
        Dim p As New Page()
        t.Pages.Add(p)
        Dim f As New OMRField() With {.FieldName = "Answers", .Type = Template.OMRFieldType.Mult, .Orientation = Template.FieldOrientation.Horizontal,
            .DataType = Template.DataType.Text, .NumRows = 2, .NumCols = 3, .Left = 100, .Top = 100, .Right = 250, .Bottom = 150}
        p.Fields.Add(f)
        For i As Integer = 1 To 2
            Dim q As New Question() With {.QuestionName = "Q" & i}
            q.Answers.AddDelimitedStrings("A,B,C", ","c)
            f.Questions.Add(q)
        Next
        Dim file As String = Path.Combine(_Folder, "form.omr")
        ' If writing the file fails, the test stops here instead of reading a missing file later.
        Assert.True(t.Save(file, False, Nothing, False, False))
        Return file
    End Function

    Private Shared Function Opened(file As String) As OfficeTemplate
        Dim ot As New OfficeTemplate()
        ' The wrapped template is put past the licence check before Read, which otherwise throws,
        ' as the last test shows.
        Authenticated(ot.Base)
        Assert.True(ot.Read(file, True))
        Return ot
    End Function

    <Fact>
    Public Sub OpenWalkChangeAndSave()
        Dim file As String = SavedTemplate()
        Dim ot As OfficeTemplate = Opened(file)
        Assert.Equal(1, ot.Pages.Count)
        ' Pages, Fields and Questions are indexed from 1, so this is the only page and its only
        ' field.
        Dim field As OfficeField = ot.Pages(1).Fields(1)
        Assert.Equal("Answers", field.FieldName)
        Assert.Equal(2, field.Questions.Count)
        Dim q2 As OfficeQuestion = field.Questions.Item(2)
        Assert.Equal("Q2", q2.QuestionName)
        Assert.Equal({"A", "B", "C"}, q2.Answers.Items().Select(Function(a) a.Value))
        Assert.Equal("A", q2.Answers.Item(1).Value)

        ' Changing the third answer through the wrapper is enough for the change to reach the
        ' saved file.
        q2.Answers.Item(3).Value = "Z"
        Dim saved As String = Path.Combine(_Folder, "changed.omr")
        Assert.True(ot.Save(saved, registerFields:=False, includeImages:=False))

        Dim back As OfficeTemplate = Opened(saved)
        ' ValuesAsString joins the values with tabs. Q2 carries the change, and Q1 is untouched.
        Assert.Equal("A" & vbTab & "B" & vbTab & "Z", back.Pages(1).Fields(1).Questions.Item(2).Answers.ValuesAsString())
        Assert.Equal("A" & vbTab & "B" & vbTab & "C", back.Pages(1).Fields(1).Questions.Item(1).Answers.ValuesAsString())
    End Sub

    <Fact>
    Public Sub AnAnswersKeyIsFrozenInsideItsCollection()
        Dim answers As OfficeAnswers = Opened(SavedTemplate()).Pages(1).Fields(1).Questions.Item(1).Answers
        ' Setting Key on an answer that belongs to a collection throws, and the exception carries
        ' a message.
        Dim ex = Assert.Throws(Of InvalidOperationException)(Sub() answers.Item(1).Key = "new")
        Assert.False(String.IsNullOrEmpty(ex.Message))

        ' A loose answer takes a key, and Add gives a clashing one a new key.
        Dim loose As New OfficeAnswer() With {.Value = "D", .Key = answers.Item(1).Key}
        answers.Add(loose)
        Assert.Equal(4, answers.Count)
        ' The added answer comes after the three read from the file, as item 4.
        Assert.NotEqual(answers.Item(1).Key, answers.Item(4).Key)
        Assert.Equal("D", answers.Item(4).Value)
    End Sub

    <Fact>
    Public Sub PagesGoToTheOneBasedPositionGiven()
        Dim pages As OfficePages = Opened(SavedTemplate()).Pages
        Dim first As String = pages(1).Key
        Dim inserted As New OfficePage(), added As New OfficePage()
        ' Insert(1, ...) moves the read page to position 2, and Add with beforeKey:=2 puts the
        ' second new page before it, giving inserted, added, first.
        pages.Insert(1, inserted)
        pages.Add(added, beforeKey:=2)
        Assert.Equal({inserted.Key, added.Key, first}, pages.Keys.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub ReadingIsRefusedWithoutAuthentication()
        Dim file As String = SavedTemplate()
        Dim ot As New OfficeTemplate()
        Assert.False(ot.Authenticate("12345678", New String("A"c, 32)))
        ' A failed Authenticate leaves Read throwing InvalidOperationException.
        Assert.Throws(Of InvalidOperationException)(Function() ot.Read(file))
    End Sub

End Class
