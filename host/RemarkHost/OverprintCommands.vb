Imports Zalbevio.Remark.Overprint

''' <summary>
''' 052: the overprint document's text layout, fonts and preview. Measuring needs the PDF library,
''' which the document loads and unlocks first; a refusal ends the job with its message.
''' </summary>
Module OverprintCommands

    Sub Register()
        ' overprint-measure text width [pageHeight [firstPageHeight]]: the text's size in Arial 10pt
        ' wrapped to width (points), then its pages when a page height is given
        Add("overprint-measure", Function(a)
                                     Dim document As New Document()
                                     Dim element As New TextElement(document, a(0), CInt(a(1)))
                                     Console.WriteLine("Size: " & element.Size.Width & " x " & element.Size.Height & " points")
                                     If a.Length > 2 Then
                                         Dim pages = New TextMeasuring(document).GetPagedTextList(New DocumentFonts(), New Dictionary(Of String, Drawing.Size), element, element.Data, CInt(a(1)), CInt(a(2)), CInt(a(a.Length - 1)))
                                         For i = 0 To pages.Count - 1
                                             Console.WriteLine("Page " & (i + 1) & ":" & Environment.NewLine & pages(i).TrimEnd())
                                         Next
                                     End If
                                     Return 0
                                 End Function)
        ' overprint-fonts charset: the installed fonts of a PDF library character set (1 ANSI .. 19 Baltic)
        Add("overprint-fonts", Function(a)
                                   For Each name In DocumentFonts.GetInstalledFontsByCharSet(CInt(a(0)))
                                       Console.WriteLine(name)
                                   Next
                                   Return 0
                               End Function)
        ' overprint-render text out.png: the text element in Arial 10pt drawn to a bitmap
        Add("overprint-render", Function(a)
                                    Dim element As New TextElement(New Document(), a(0))
                                    Using image = TextToImage(element)
                                        image.Save(a(1), Drawing.Imaging.ImageFormat.Png)
                                        Console.WriteLine(image.Width & "x" & image.Height & " bitmap saved to " & a(1))
                                    End Using
                                    Return 0
                                End Function)
        ' overprint-preview file [seconds]: the print preview window showing the file, closed after seconds when given
        Add("overprint-preview", Function(a)
                                     Using preview As New frmPrintPreview()
                                         preview.webPreview.Navigate(Path.GetFullPath(a(0)))
                                         If a.Length > 1 Then
                                             Dim timer As New Windows.Forms.Timer() With {.Interval = CInt(a(1)) * 1000}
                                             AddHandler timer.Tick, Sub() preview.Close()
                                             timer.Start()
                                         End If
                                         preview.ShowDialog()
                                         Console.WriteLine("Preview of " & a(0) & " closed")
                                     End Using
                                     Return 0
                                 End Function)
    End Sub

End Module
