Imports System.Drawing

''' <summary>
''' A batch template (a form's template under header templates, saved as the list of their files
''' and read back merged), and the bubble search that sizes a field drawn on a page image.
''' </summary>
Public Class BatchTemplateTests
    Inherits TempFolderTest

    ' A page at 96 dpi with 3 rows of 4 bubbles, 48 x 24 pixels apart from (96, 96); field
    ' coordinates are in hundredths of an inch, so 24 pixels are 25 units.
    Private Function DrawPage(name As String) As String
        Dim file As String = Path.Combine(_Folder, name & ".png")
        Using image As New Bitmap(850, 1100)
            image.SetResolution(96, 96)
            Using g As Graphics = Graphics.FromImage(image)
                g.Clear(Color.White)
                For row As Integer = 0 To 2
                    For col As Integer = 0 To 3
                        g.DrawEllipse(New Pen(Color.Black, 2), 96 + col * 48 + 14, 96 + row * 24 + 6, 20, 12)
                    Next
                Next
            End Using
            image.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    ' A one-page template whose field lies over the drawn bubbles, its first question the page ID
    ' that every template of a batch needs; saved, or only made when file is Nothing.
    Private Function MakeTemplate(fieldName As String, Optional file As String = Nothing) As Template
        Dim t As Template = AuthenticatedTemplate()
        Dim p As New Page()
        t.Pages.Add(p)
        p.ImageFile = DrawPage(fieldName)
        p.XDPI = 96 : p.YDPI = 96 : p.ImageWidth = 850 : p.ImageHeight = 1100
        Dim f As New OMRField() With {.FieldName = fieldName, .Type = Template.OMRFieldType.Mult, .Orientation = Template.FieldOrientation.Horizontal,
            .DataType = Template.DataType.Text, .NumRows = 3, .NumCols = 4, .Left = 100, .Top = 100, .Right = 300, .Bottom = 175}
        p.Fields.Add(f)
        For i As Integer = 1 To 3
            Dim q As New Question() With {.QuestionName = fieldName & i, .IDType = If(i = 1, Template.IDType.Page, Template.IDType.None)}
            q.Answers.AddDelimitedStrings("A,B,C,D", ","c)
            f.Questions.Add(q)
        Next
        If file IsNot Nothing Then
            Dim invalid As Boolean, warning As String = Nothing
            Assert.True(t.Save(file, invalid, warning), warning)
        End If
        Return t
    End Function

    <Fact>
    Public Sub ABatchTemplateReadsBackAsTheHeadersOverTheForm()
        Dim form As String = Path.Combine(_Folder, "form.omr"), header As String = Path.Combine(_Folder, "header.omr")
        MakeTemplate("Answers", form)
        MakeTemplate("Header", header)
        Dim batch As String = Path.Combine(_Folder, "batch.rbt")
        Assert.True(Template.SaveBatch(batch, form, {header}))

        Dim t As Template = AuthenticatedTemplate()
        Assert.True(t.ReadBatch(batch))
        Assert.Equal({"Header", "Answers"}, t.Pages.Values.Select(Function(p) p.Fields(0).FieldName))
        Assert.Equal(1, t.HeaderCount)
        Assert.Equal(1, t.HeaderPageCount)
        Assert.Equal({"Answers1", "Answers2", "Answers3"}, t.Pages(1).Fields(0).Questions.Values.Select(Function(q) q.QuestionName))
    End Sub

    <Fact>
    Public Sub BubbleSearchCountsTheBubblesInAFieldsBox()
        Dim f = DirectCast(MakeTemplate("Search").Pages(0).Fields(0), OMRField)
        Dim cols, rows, result As Short
        Assert.True(f.BubbleSearch(cols, rows, result))
        Assert.Equal(New Short() {4, 3, 0}, New Short() {cols, rows, result})

        ' A box with no bubbles in it finds none.
        f.Left = 500 : f.Right = 700
        Assert.False(f.BubbleSearch(cols, rows, result))
        Assert.Equal(New Short() {0, 0, 7}, New Short() {cols, rows, result})
    End Sub

End Class
