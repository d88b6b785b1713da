Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Namespace Global.Zalbevio.Remark.Office.Fillable.Form

    ''' <summary>
    ''' Turns a template into a fillable PDF: a text box for each of its fields and a check box for
    ''' each bubble of its OMR fields, at their places on the page. The supplied PDF is the base
    ''' when it has the template's page count; otherwise each page shows the template's page image
    ''' (or stays blank when there is none). 014's generator and 029's COM Utility call it.
    ''' </summary>
    Public NotInheritable Class Utility

        ' Template coordinates are hundredths of an inch; PDF points are 72 to the inch.
        Private Const PointsPerUnit As Single = 0.72F

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Reads the template file behind Template's licence gate: a template that has not passed
        ''' Authenticate refuses the read with InvalidOperationException. A template older than the
        ''' current structure throws NotSupportedException, which 014 answers by converting it. It is
        ''' read as for editing, the way its page images come along.
        ''' </summary>
        Public Shared Function Generate(templateFile As String, templatePdf As String, fillablePdf As String, ByRef suppliedTemplatePDFUsed As Boolean) As String
            Dim template As New Template()
            If Not template.Read(templateFile, True) Then Throw New InvalidDataException(templateFile)
            Return Generate(template, templatePdf, fillablePdf, suppliedTemplatePDFUsed)
        End Function

        ''' <summary>
        ''' Writes fillablePdf for a template already read and returns its path.
        ''' suppliedTemplatePDFUsed tells whether templatePdf was the base.
        ''' </summary>
        Public Shared Function Generate(template As Template, templatePdf As String, fillablePdf As String, ByRef suppliedTemplatePDFUsed As Boolean) As String
            Dim pages As List(Of Page) = template.Pages.Values.ToList()
            Dim names As New HashSet(Of String)(StringComparer.Ordinal)
            Dim reader As PdfReader = If(File.Exists(templatePdf), New PdfReader(templatePdf), Nothing)
            suppliedTemplatePDFUsed = reader IsNot Nothing AndAlso reader.NumberOfPages = pages.Count

            Using output As New FileStream(fillablePdf, FileMode.Create)
                If suppliedTemplatePDFUsed Then
                    Dim stamper As New PdfStamper(reader, output)
                    For i As Integer = 0 To pages.Count - 1
                        Dim pageNumber As Integer = i + 1
                        AddFields(pages(i), stamper.Writer, reader.GetCropBox(pageNumber), names, Sub(f) stamper.AddAnnotation(f, pageNumber))
                    Next
                    stamper.Close()
                Else
                    Dim box As New Rectangle(CSng(template.PageWidth * 72), CSng(template.PageHeight * 72))
                    Dim document As New Document(box, 0, 0, 0, 0)
                    Dim writer As PdfWriter = PdfWriter.GetInstance(document, output)
                    document.Open()
                    For Each page As Page In pages
                        If page IsNot pages(0) Then document.NewPage()
                        ' A page with only form fields still counts as a page.
                        writer.PageEmpty = False
                        If File.Exists(page.ImageFile) Then
                            Dim pageImage As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(page.ImageFile)
                            pageImage.ScaleAbsolute(box.Width, box.Height)
                            pageImage.SetAbsolutePosition(0, 0)
                            writer.DirectContentUnder.AddImage(pageImage)
                        End If
                        AddFields(page, writer, box, names, AddressOf writer.AddAnnotation)
                    Next
                    document.Close()
                End If
            End Using
            reader?.Close()

            Return fillablePdf
        End Function

        Private Shared Sub AddFields(page As Page, writer As PdfWriter, box As Rectangle, names As HashSet(Of String), add As Action(Of PdfFormField))
            For Each field As Field In page.Fields.Values
                Dim omr As OMRField = TryCast(field, OMRField)
                If omr Is Nothing Then
                    Dim text As New TextField(writer, Place(box, field.Left, field.Top, field.Right, field.Bottom), UniqueName(names, field.FieldName)) With {
                        .BorderColor = BaseColor.Gray}
                    add(text.GetTextField())
                    Continue For
                End If

                For row As Integer = 0 To omr.NumRows - 1
                    For col As Integer = 0 To omr.NumCols - 1
                        Dim top, left, bottom, right As Integer
                        If omr.IsRegistered() Then
                            omr.LocateBubble(col, row, top, left, bottom, right)
                        Else
                            ' Without a registered layout the bubbles share the field box evenly.
                            left = omr.Left + omr.Width * col \ omr.NumCols
                            right = omr.Left + omr.Width * (col + 1) \ omr.NumCols
                            top = omr.Top + omr.Height * row \ omr.NumRows
                            bottom = omr.Top + omr.Height * (row + 1) \ omr.NumRows
                        End If
                        Dim bubble As New RadioCheckField(writer, Place(box, left, top, right, bottom), UniqueName(names, $"{omr.FieldName}_{row + 1}_{col + 1}"), "Yes") With {
                            .CheckType = RadioCheckField.TYPE_CIRCLE,
                            .BorderColor = BaseColor.Gray}
                        add(bubble.CheckField)
                    Next
                Next
            Next
        End Sub

        ''' <summary>A box in template units, measured from the page's top left, as a PDF rectangle.</summary>
        Private Shared Function Place(box As Rectangle, left As Integer, top As Integer, right As Integer, bottom As Integer) As Rectangle
            Return New Rectangle(box.Left + left * PointsPerUnit, box.Top - bottom * PointsPerUnit, box.Left + right * PointsPerUnit, box.Top - top * PointsPerUnit)
        End Function

        ''' <summary>Linked fields share a name, and a PDF field name must be unique.</summary>
        Private Shared Function UniqueName(names As HashSet(Of String), name As String) As String
            Dim unique As String = name
            Dim n As Integer = 1
            While Not names.Add(unique)
                n += 1
                unique = $"{name}_{n}"
            End While
            Return unique
        End Function

    End Class

End Namespace
