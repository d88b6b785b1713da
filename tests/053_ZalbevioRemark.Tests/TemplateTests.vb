Imports System.Drawing

''' <summary>
''' The template model's jobs: save and read a template, read marks from a page image, align a
''' shifted page, save and read a batch template, search a field's bubbles, and the licence gates
''' in front of them.
''' </summary>
Public Class TemplateTests
    Inherits TempFolderTest

    ' One OMR field: 3 questions (rows) of 4 choices (columns). Page images are drawn at 96 dpi,
    ' the resolution the image library reads back from a PNG; field coordinates are in hundredths
    ' of an inch, so 24 pixels are 25 units.
    Private Const Dpi As Integer = 96
    Private Const FieldLeft As Integer = 96, FieldTop As Integer = 96, CellWidth As Integer = 48, CellHeight As Integer = 24

    ' Draws a page: every bubble outlined, the bubbles of filled (row, column) pairs filled in,
    ' the whole moved by (shiftX, shiftY) pixels.
    Private Function DrawPage(name As String, filled As (Integer, Integer)(), Optional shiftX As Integer = 0, Optional shiftY As Integer = 0) As String
        Dim file As String = Path.Combine(_Folder, name & ".png")
        Using image As New Bitmap(850, 1100)
            image.SetResolution(Dpi, Dpi)
            Using g As Graphics = Graphics.FromImage(image)
                g.Clear(Color.White)
                For row As Integer = 0 To 2
                    For col As Integer = 0 To 3
                        Dim box As New Rectangle(FieldLeft + shiftX + col * CellWidth + 14, FieldTop + shiftY + row * CellHeight + 6, 20, 12)
                        If filled.Contains((row, col)) Then g.FillEllipse(Brushes.Black, box)
                        g.DrawEllipse(New Pen(Color.Black, 2), box)
                    Next
                Next
            End Using
            image.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    Private Shared Function Units(pixels As Integer) As Short
        Return CShort(pixels * 100 \ Dpi)
    End Function

    Private Function MakeTemplate(imageFile As String) As Template
        Dim t As Template = AuthenticatedTemplate()
        Dim p As New Page()
        t.Pages.Add(p)
        p.ImageFile = imageFile
        p.XDPI = Dpi : p.YDPI = Dpi : p.ImageWidth = 850 : p.ImageHeight = 1100
        Dim f As New OMRField() With {.FieldName = "Answers", .Type = Template.OMRFieldType.Mult, .Orientation = Template.FieldOrientation.Horizontal,
            .DataType = Template.DataType.Text, .NumRows = 3, .NumCols = 4,
            .Left = Units(FieldLeft), .Top = Units(FieldTop), .Right = Units(FieldLeft + 4 * CellWidth), .Bottom = Units(FieldTop + 3 * CellHeight)}
        p.Fields.Add(f)
        For i As Integer = 1 To 3
            Dim q As New Question() With {.QuestionName = "Q" & i, .QuestionText = "Question " & i}
            q.Answers.AddDelimitedStrings("A" & vbTab & "B" & vbTab & "C" & vbTab & "D", CChar(vbTab))
            f.Questions.Add(q)
        Next
        Return t
    End Function

    ' The choices whose bubbles registration found filled, per question: in a horizontal field
    ' each row is a question and each column one of its choices.
    Private Shared Function FilledAnswers(f As OMRField) As List(Of String)
        Dim fills As Integer() = CStr(f.Attributes("SchemaFillValues")).Split(ControlChars.Tab).Select(Function(s) CInt(s)).ToArray()
        Dim result As New List(Of String)
        For row As Integer = 0 To f.NumRows - 1
            Dim q As Question = f.Questions(row)
            Dim marked = Enumerable.Range(0, f.NumCols).Where(Function(c) fills(row * f.NumCols + c) >= 50).Select(Function(c) q.Answers(c).Value)
            result.Add(q.QuestionName & "=" & String.Join("", marked))
        Next
        Return result
    End Function

    <Fact>
    Public Sub SaveThenReadGivesTheSamePagesFieldsAndQuestions()
        Dim t As Template = MakeTemplate(DrawPage("blank", {}))
        Dim templateFile As String = Path.Combine(_Folder, "test.omr")
        Dim invalid As Boolean, warning As String = Nothing
        Assert.True(t.Save(templateFile, invalid, warning))
        Assert.False(invalid, warning)

        Dim back As Template = AuthenticatedTemplate()
        Assert.True(back.Read(templateFile, True))
        Assert.Equal(1, back.Pages.Count)
        Dim f = DirectCast(back.Pages(0).Fields(0), OMRField)
        Assert.Equal("Answers", f.FieldName)
        Assert.Equal(Template.OMRFieldType.Mult, f.Type)
        Assert.Equal(New Short() {3, 4}, New Short() {f.NumRows, f.NumCols})
        Assert.Equal(t.Pages(0).Fields(0).Key, f.Key)
        Assert.Equal({"Q1", "Q2", "Q3"}, f.Questions.Values.Select(Function(q) q.QuestionName))
        Assert.Equal({"A", "B", "C", "D"}, f.Questions(2).Answers.ValuesAsArray())
        ' Saving registered the field on its page image, and the layout came back with it.
        Assert.True(f.IsRegistered())
        Assert.Equal(DirectCast(t.Pages(0).Fields(0), OMRField).Extra, f.Extra)
        Assert.True(IO.File.Exists(back.Pages(0).ImageFile))
    End Sub

    <Fact>
    Public Sub RegisteringADrawnPageFindsTheFilledBubbles()
        Dim t As Template = MakeTemplate(DrawPage("marked", {(0, 1), (1, 3), (2, 0), (2, 2)}))
        Assert.True(t.Pages(0).Register())
        Dim f = DirectCast(t.Pages(0).Fields(0), OMRField)
        Assert.Equal({"Q1=B", "Q2=D", "Q3=AC"}, FilledAnswers(f))
    End Sub

    <Fact>
    Public Sub AlignFindsAShiftedPage()
        Dim t As Template = MakeTemplate(DrawPage("blank", {}))
        Assert.True(t.Pages(0).Register())
        t.Pages(0).ImageFile = DrawPage("shifted", {(1, 2)}, 9, -7)

        Assert.True(t.Pages(0).Align())
        Dim f = DirectCast(t.Pages(0).Fields(0), OMRField)
        Assert.Equal(New Short() {Units(FieldLeft) + 9S, Units(FieldTop) - 7S}, New Short() {f.Left, f.Top})
        Assert.True(t.Pages(0).Register())
        Assert.Equal({"Q1=", "Q2=C", "Q3="}, FilledAnswers(f))
    End Sub

    <Fact>
    Public Sub ATemplateMadeFromA100DpiPngRegistersAFieldNearTheBottomRight()
        ' The image engine saves the drawn page as a 100-dpi PNG, on which a pixel is one unit.
        Dim png As String = Path.Combine(_Folder, "page100.png")
        Using images As New Zalbevio.Remark.Image.ImageCollection()
            GetType(Zalbevio.Remark.Image.ImageCollection).GetField("_Authenticated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(images, True)
            Assert.True(images.Load(DrawPage("marked", {(0, 1), (2, 3)}, 500, 800)))
            images.XDPI = 100 : images.YDPI = 100
            Assert.True(images.SavePage(png, Zalbevio.Remark.Image.ImageFileType.PNG))
        End Using
        ' As template-create makes it: the size is read from the image when the template is saved.
        Dim t As Template = MakeTemplate(png)
        t.Pages(0).XDPI = 100 : t.Pages(0).YDPI = 100 : t.Pages(0).ImageWidth = 0 : t.Pages(0).ImageHeight = 0
        Dim f = DirectCast(t.Pages(0).Fields(0), OMRField)
        f.Left = FieldLeft + 500 : f.Top = FieldTop + 800 : f.Right = f.Left + 4 * CellWidth : f.Bottom = f.Top + 3 * CellHeight

        Dim invalid As Boolean, warning As String = Nothing
        Assert.True(t.Save(Path.Combine(_Folder, "test.omr"), invalid, warning))
        Assert.False(invalid, warning)
        Assert.Equal(100, t.Pages(0).XDPI)
        Assert.Equal({"Q1=B", "Q2=", "Q3=D"}, FilledAnswers(f))
    End Sub

    ' A saved one-page template with its field named as given, its first question the page ID
    ' that every template of a batch needs.
    Private Function SaveBatchPart(fieldName As String) As String
        Dim t As Template = MakeTemplate(DrawPage(fieldName, {}))
        Dim f = t.Pages(0).Fields(0)
        f.FieldName = fieldName
        f.Questions.Values.First().IDType = Template.IDType.Page
        Dim file As String = Path.Combine(_Folder, fieldName & ".omr"), invalid As Boolean, warning As String = Nothing
        Assert.True(t.Save(file, invalid, warning), warning)
        Return file
    End Function

    <Fact>
    Public Sub ABatchTemplateReadsBackAsTheHeadersOverTheForm()
        Dim form As String = SaveBatchPart("Answers"), header As String = SaveBatchPart("Header")
        Dim batch As String = Path.Combine(_Folder, "batch.rbt")
        Assert.True(Template.SaveBatch(batch, form, {header}))

        Dim t As Template = AuthenticatedTemplate()
        Assert.True(t.ReadBatch(batch))
        Assert.Equal({"Header", "Answers"}, t.Pages.Values.Select(Function(p) p.Fields(0).FieldName))
        Assert.Equal(1, t.HeaderCount)
        Assert.Equal(1, t.HeaderPageCount)
        Assert.Equal({"Q1", "Q2", "Q3"}, t.Pages(1).Fields(0).Questions.Values.Select(Function(q) q.QuestionName))
    End Sub

    <Fact>
    Public Sub BubbleSearchCountsTheBubblesInAFieldsBox()
        Dim f = DirectCast(MakeTemplate(DrawPage("search", {})).Pages(0).Fields(0), OMRField)
        Dim cols, rows, result As Short
        Assert.True(f.BubbleSearch(cols, rows, result))
        Assert.Equal(New Short() {4, 3, 0}, New Short() {cols, rows, result})

        ' A box with no bubbles in it finds none.
        f.Left = 500 : f.Right = 700
        Assert.False(f.BubbleSearch(cols, rows, result))
        Assert.Equal(New Short() {0, 0, 7}, New Short() {cols, rows, result})
    End Sub

    <Fact>
    Public Sub AFieldOutsideItsBubblesFailsToRegister()
        Dim t As Template = MakeTemplate(DrawPage("blank", {}))
        Dim f = DirectCast(t.Pages(0).Fields(0), OMRField)
        f.Left = Units(FieldLeft + CellWidth * 4)
        f.Right = Units(FieldLeft + CellWidth * 8)
        Dim failed As Integer = -1
        Assert.False(t.Pages(0).Register(failed))
        Assert.Equal(0, failed)
        Assert.False(f.IsRegistered())
    End Sub

    <Fact>
    Public Sub SavedTimingMarksReadBackUnchanged()
        Dim t As Template = MakeTemplate(DrawPage("blank", {}))
        t.Pages(0).TimingMarks.Add(New TimingMark() With {.Left = 10, .Top = 20, .Width = 5, .Height = 8})
        Dim templateFile As String = Path.Combine(_Folder, "marks.omr")
        Assert.True(t.Save(templateFile))

        Dim back As Template = AuthenticatedTemplate()
        Assert.True(back.Read(templateFile, True))
        Dim mark As TimingMark = back.Pages(0).TimingMarks.Single()
        Assert.Equal(New Short() {10, 20, 5, 8}, New Short() {mark.Left, mark.Top, mark.Width, mark.Height})
    End Sub

    <Fact>
    Public Sub QuestionNamesWithNoRangeListEveryQuestion()
        Assert.Equal({"Q1", "Q2", "Q3"}, MakeTemplate(DrawPage("blank", {})).GetQuestionNames())
    End Sub

    <Fact>
    Public Sub ANotApplicableChoicePastTheAnswersLeavesOtherFieldsAlone()
        Dim t As Template = MakeTemplate(DrawPage("blank", {}))
        Dim first = DirectCast(t.Pages(0).Fields(0), OMRField)
        t.Pages(0).Fields.Add(first.Copy())
        first.Questions(0).NAChoice = 2
        Assert.False(t.Pages(0).Fields(1).Questions(0).SetNAChoiceAll(5))
        Assert.Equal(2, first.Questions(0).NAChoice)
    End Sub

    <Fact>
    Public Sub TheLicenceGatesRefuse()
        Dim t As New Template()
        Assert.False(t.Authenticate("12345678", New String("A"c, 32)))
        Assert.False(t.Authenticated)
        Assert.Throws(Of ArgumentException)(Function() Template.Get("12345678", New String("A"c, 32)))
        Assert.Throws(Of InvalidOperationException)(Function() t.Read(Path.Combine(_Folder, "none.omr")))

        ' Adding to a page of an unauthenticated template is refused by CheckAuthentication.
        Dim p As New Page()
        t.Pages.Add(p)
        Assert.Throws(Of InvalidOperationException)(Sub() p.Fields.Add(New OMRField()))
    End Sub

End Class
