''' <summary>028's Generator on the host's IO settings, grid and error object.</summary>
Public Class GeneratorTests

    ' One page: an ID field, a test-version field, and three questions of choices 1 to 4, the
    ' third not graded. Template items 0 to 4 are grid columns 1 to 5.
    Private Shared Function SavedTemplate() As String
        Dim t As Template = AuthenticatedTemplate()
        t.Editable = True
        Dim p As New Page()
        t.Pages.Add(p)
        For Each name In {"ID", "Version", "Answers"}
            ' Answers gets 3 rows, one per question, while ID and Version get 1; every field has 4
            ' columns for the choices 1 to 4.
            Dim f As New OMRField() With {.FieldName = name, .Type = Template.OMRFieldType.Mult, .Orientation = Template.FieldOrientation.Horizontal, .NumRows = If(name = "Answers", 3S, 1S), .NumCols = 4}
            p.Fields.Add(f)
            For i = 1 To If(name = "Answers", 3, 1)
                Dim q As New Question() With {.QuestionName = If(name = "Answers", "Q" & i, name),
                    .RespondentID = name = "ID", .IsTestVersionIdentifier = name = "Version", .IsGradedObjective = name = "Answers" AndAlso i < 3}
                q.Answers.AddDelimitedStrings("1,2,3,4", ","c)
                f.Questions.Add(q)
            Next
        Next
        Dim file As String = Path.GetTempFileName()
        ' Saved without registering fields or including images, so no page image is needed.
        Assert.True(t.Save(file, registerFields:=False, includeImages:=False))
        Return file
    End Function

    <Fact>
    Public Sub SaveWritesIDVersionAndLetteredAnswers()
        ' Declared As Object, so the Columns(c) members used below are bound late, at run time.
        Dim oIO As Object = New HostIO With {.TemplateName = SavedTemplate(), .FileName = Path.GetTempFileName(), .LastRow = 2}
        Dim oGrid As New HostGrid()
        ' Row 1 traces to 1001,A,,B,A C: Q1's 2 becomes B, and Q2's (1,3) becomes A and C joined
        ' by a space; row 2's empty Q2 is written as a single space.
        Dim rows = {({"1001", "A", "2", "(1,3)", "1"}), ({"1002", "E", "4", "", "2"})}
        For c = 1 To 5
            oIO.Columns(c).FieldName = {"ID", "Version", "Q1", "Q2", "Q3"}(c - 1)
            oIO.Columns(c).FieldInclude = True
            For Each answer In {"1", "2", "3", "4"}
                oIO.Columns(c).AnswerList.Add(answer)
            Next
            For r = 1 To 2
                ' SetText takes the column first and then the row, both counted from 1.
                oGrid.SetText(c, r, rows(r - 1)(c - 1))
            Next
        Next
        Dim generator As New Generator()
        generator.SetError(New HostError With {.Silent = True})

        Assert.True(generator.Save(oIO, oGrid, AuthenticatedTemplate()))
        ' The ungraded Q3 is left out; version E is not A to D and is written empty.
        Assert.Equal({"1001,A,,B,A C", "1002,,,D, "}, File.ReadAllLines(oIO.FileName))
    End Sub

    <Fact>
    Public Sub ACommaInTheIDStaysInTheIDField()
        Dim oIO As Object = New HostIO With {.TemplateName = SavedTemplate(), .FileName = Path.GetTempFileName(), .LastRow = 1}
        Dim oGrid As New HostGrid()
        For c = 1 To 3
            oIO.Columns(c).FieldName = {"ID", "Version", "Q1"}(c - 1)
            oIO.Columns(c).FieldInclude = True
            For Each answer In {"1", "2", "3", "4"}
                oIO.Columns(c).AnswerList.Add(answer)
            Next
            ' The ID 10,01 contains the output's own separator character.
            oGrid.SetText(c, 1, {"10,01", "A", "2"}(c - 1))
        Next
        Dim generator As New Generator()
        generator.SetError(New HostError With {.Silent = True})

        Assert.True(generator.Save(oIO, oGrid, AuthenticatedTemplate()))
        ' The comma in the ID is written as a dash, which keeps the line at its four
        ' comma-separated fields.
        Assert.Equal({"10-01,A,,B"}, File.ReadAllLines(oIO.FileName))
    End Sub

End Class
