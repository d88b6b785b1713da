Imports System.Drawing
Imports iTextSharp.text.pdf

''' <summary>
''' The fillable-PDF generator: a template saved and read back becomes a PDF with one form field
''' per field and bubble at its place, over the supplied PDF when that fits; a template read
''' without a passed licence check is refused.
''' </summary>
Public Class FillableFormTests
    Inherits TempFolderTest

    ' One OMR field of 2 rows by 3 bubbles and one OCR field; the page image is drawn at 100 dpi,
    ' so pixels are the template's hundredths of an inch.
    Private Const Cell As Integer = 50

    Private Function MakeTemplate() As Template
        Dim image As String = Path.Combine(_Folder, "page.png")
        Using b As New Bitmap(850, 1100)
            b.SetResolution(100, 100)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White)
                For row As Integer = 0 To 1
                    For col As Integer = 0 To 2
                        ' Each circle is 20 pixels across, inset 15 pixels in its 50-pixel cell,
                        ' so row 2, column 3 spans x 215 to 235 and y 265 to 285.
                        g.DrawEllipse(New Pen(Color.Black, 2), 100 + col * Cell + 15, 200 + row * Cell + 15, 20, 20)
                    Next
                Next
            End Using
            b.Save(image, Imaging.ImageFormat.Png)
        End Using

        Dim t As Template = AuthenticatedTemplate()
        Dim p As New Page() With {.ImageFile = image, .XDPI = 100, .YDPI = 100, .ImageWidth = 850, .ImageHeight = 1100}
        t.Pages.Add(p)
        ' The field box runs from 100 to 250 across and 200 to 300 down, covering the 2 by 3 cells
        ' the circles were drawn in.
        Dim f As New OMRField() With {.FieldName = "Answers", .Type = Template.OMRFieldType.Mult, .Orientation = Template.FieldOrientation.Horizontal,
            .DataType = Template.DataType.Text, .NumRows = 2, .NumCols = 3, .Left = 100, .Top = 200, .Right = 100 + 3 * Cell, .Bottom = 200 + 2 * Cell}
        p.Fields.Add(f)
        For i As Integer = 1 To 2
            Dim q As New Question() With {.QuestionName = "Q" & i}
            q.Answers.AddDelimitedStrings("A,B,C", ","c)
            f.Questions.Add(q)
        Next
        Dim name As New OCRField() With {.FieldName = "Name", .DataType = Template.DataType.Text, .Left = 100, .Top = 100, .Right = 500, .Bottom = 140}
        p.Fields.Add(name)
        name.Questions.Add(New Question() With {.QuestionName = "Name"})
        Return t
    End Function

    Private Function SaveAndReadBack(t As Template) As Template
        Dim file As String = Path.Combine(_Folder, "exam.omr")
        Dim invalid As Boolean, warning As String = Nothing
        ' invalid and warning come back by reference from Save; the warning becomes the failure
        ' message if the template is flagged invalid.
        Assert.True(t.Save(file, invalid, warning))
        Assert.False(invalid, warning)
        Dim back As Template = AuthenticatedTemplate()
        Assert.True(back.Read(file, True))
        Return back
    End Function

    ' The field's page and place in the PDF: page, left, bottom, right, top (points).
    Private Shared Function Position(pdf As PdfReader, name As String) As Single()
        ' Rounding this and Points to two places lets Assert.Equal compare the float arrays
        ' exactly.
        Return pdf.AcroFields.GetFieldPositions(name).Select(Function(v) CSng(Math.Round(v, 2))).ToArray()
    End Function

    Private Shared Function Points(left As Integer, top As Integer, right As Integer, bottom As Integer) As Single()
        ' Uses 0.72 points per hundredth of an inch, with y measured up from a 792-point page: the
        ' Name box 100, 100, 500, 140 gives 1, 72, 691.2, 360, 720.
        Return {1, left * 0.72F, 792 - bottom * 0.72F, right * 0.72F, 792 - top * 0.72F}.Select(Function(v) CSng(Math.Round(v, 2))).ToArray()
    End Function

    <Fact>
    Public Sub AReadTemplateGivesOneFieldPerFieldAndBubbleAtItsPlace()
        Dim t As Template = SaveAndReadBack(MakeTemplate())
        Dim omr = DirectCast(t.Pages(0).Fields(0), OMRField)
        ' Registration is checked only on the read-back template; the second test uses
        ' MakeTemplate's own template, whose bubbles share the box evenly.
        Assert.True(omr.IsRegistered())
        Dim output As String = Path.Combine(_Folder, "exam-fillable.pdf")
        ' used starts True so that the False after Generate shows that the method cleared it.
        Dim used As Boolean = True

        ' Given an empty base path, Generate returns the output path it wrote.
        Assert.Equal(output, Utility.Generate(t, String.Empty, output, used))
        Assert.False(used)

        Dim pdf As New PdfReader(output)
        Assert.Equal(1, pdf.NumberOfPages)
        ' Bubble fields are named field_row_column, counted from 1; the ordinal sort gives a
        ' stable order to compare.
        Assert.Equal(New String() {"Answers_1_1", "Answers_1_2", "Answers_1_3", "Answers_2_1", "Answers_2_2", "Answers_2_3", "Name"},
                     pdf.AcroFields.Fields.Keys.Cast(Of String).OrderBy(Function(k) k, StringComparer.Ordinal))
        Assert.Equal(AcroFields.FIELD_TYPE_CHECKBOX, pdf.AcroFields.GetFieldType("Answers_2_3"))
        Assert.Equal(AcroFields.FIELD_TYPE_TEXT, pdf.AcroFields.GetFieldType("Name"))
        Assert.Equal(Points(100, 100, 500, 140), Position(pdf, "Name"))
        ' Each bubble sits where registration found it on the page image.
        Dim top, left, bottom, right As Integer
        ' The arguments 2, 1 pick the bubble that the PDF names Answers_2_3, whose left edge must
        ' land on the third circle, between 215 and 235.
        omr.LocateBubble(2, 1, top, left, bottom, right)
        Assert.InRange(left, 100 + 2 * Cell + 15, 100 + 2 * Cell + 35)
        Assert.Equal(Points(left, top, right, bottom), Position(pdf, "Answers_2_3"))
        pdf.Close()
    End Sub

    <Fact>
    Public Sub TheSuppliedPdfIsTheBaseOnlyWhenItHasTheTemplatesPageCount()
        Dim t As Template = MakeTemplate()
        ' A 1-page base matches the one-page template; a 2-page base does not.
        For Each pageCount As Integer In {1, 2}
            Dim basePdf As String = Path.Combine(_Folder, $"base{pageCount}.pdf")
            ' Letter size is 612 by 792 points, the same page height that Points assumes.
            Dim document As New iTextSharp.text.Document(iTextSharp.text.PageSize.Letter)
            Using fs As New FileStream(basePdf, FileMode.Create)
                PdfWriter.GetInstance(document, fs)
                document.Open()
                For i As Integer = 1 To pageCount
                    If i > 1 Then document.NewPage()
                    document.Add(New iTextSharp.text.Paragraph("Printed exam page " & i))
                Next
                document.Close()
            End Using

            Dim output As String = Path.Combine(_Folder, $"out{pageCount}.pdf")
            Dim used As Boolean
            Utility.Generate(t, basePdf, output, used)
            ' used reports whether the supplied PDF became the base of the output.
            Assert.Equal(pageCount = 1, used)

            Dim pdf As New PdfReader(output)
            ' The 2-page base is not used, so the output still has only the template's single
            ' page.
            Assert.Equal(1, pdf.NumberOfPages)
            Assert.Equal(7, pdf.AcroFields.Fields.Count)
            ' The page's content bytes are searched as ASCII for the paragraph text that a used
            ' base brings in.
            Dim content As String = System.Text.Encoding.ASCII.GetString(pdf.GetPageContent(1))
            Assert.Equal(used, content.Contains("Printed exam page 1"))
            ' The template was not registered, so the bubbles share the field box evenly.
            Assert.Equal(Points(100 + 2 * Cell, 200 + Cell, 100 + 3 * Cell, 200 + 2 * Cell), Position(pdf, "Answers_2_3"))
            pdf.Close()
        Next
    End Sub

    <Fact>
    Public Sub TheComUtilityReadsTheTemplateBehindTheLicenceGate()
        Dim file As String = Path.Combine(_Folder, "exam.omr")
        Dim invalid As Boolean
        MakeTemplate().Save(file, invalid)
        Dim output As String = Path.Combine(_Folder, "exam-fillable.pdf")

        ' Reading the saved template through the interop Utility throws InvalidOperationException
        ' before anything is generated.
        Assert.Throws(Of InvalidOperationException)(Function() New Interop.Utility().Generate(file, String.Empty, output, False))
        ' The refused call must leave no output file behind.
        Assert.False(IO.File.Exists(output))
    End Sub

End Class
