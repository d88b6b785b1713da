#Region "Namespaces"

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports System.Text

Imports Zalbevio.Remark.Overprint.DebenuPDFLibraryDLL1212

#End Region ' Namespaces

''' <summary>
''' Measures text through the document's utility PDF library and keeps a text size cache for performance.
''' The first time a text measure is needed the text is measured by the library; after that point,
''' subsequent calls with the same text properties are served from the cache.
''' 
''' NOTE: 
'''    Wrapped text height is returned when calling GetTextSize so this should be used when
'''             needing to measure text height.
''' </summary>
Friend Class TextMeasuring
    ' A reference to the parent document.
    Private Property Document() As Document

    ' Create references that point to internal Document data that simplify code below
    Private ReadOnly Property UtilityPdfLibrary() As PDFLibrary
        Get
            ' Fonts set through this property stay set on the document's utility library after
            ' the call returns.
            Return Document.UtilityPdfLibrary
        End Get
    End Property

    ' Construct the class
    Public Sub New(ByVal sourceDocument As Document)
        Document = sourceDocument
    End Sub


#Region " Requests "

    ''' <summary>
    ''' Returns the size of a single character (font height and average width), not including character spacing.
    ''' </summary>
    Friend Function GetSingleCharacterSize(ByVal documentFonts As DocumentFonts, ByVal textSizeCache As IDictionary(Of String, Size), ByVal textElement As TextElement) As Size
        ' This entry is keyed on the font and the element kind, so every element of the same
        ' kind using the same font shares it.
        Dim textKey As String = GetPropertyStateCache(textElement.Font, textElement.IsBubbleElement)
        If textSizeCache.ContainsKey(textKey) Then
            Return textSizeCache(textKey)
        Else
            ' A failed font setting is not cached, so it is retried on the next call.
            If Not SetFont(UtilityPdfLibrary, documentFonts, textElement, False) Then Return Drawing.Size.Empty

            ' Determine Width of that font:
            If textElement.IsBubbleElement Then
                ' IMPORTANT: WORKAROUND FOR OLD CODE & LIBRARY THAT GOT THIS VALUE DIFFERENTLY
                '               -> To support Legacy `Options` this value differs from `NumericStyle.Size` on BubbleElements
                '               -> Their width should equal the element font's size
                textSizeCache(textKey) = New Size(CInt(textElement.Font.Size), CInt(UtilityPdfLibrary.GetTextHeight()))
            Else
                ' NOTE: NO SPACE IN CHARACTER-WIDTH LOOP B/C WE NEED THE AVG CHARACTER WIDTH
                ' WITHOUT SPACE (KEEP `A` CHARACTER NOT `A ` CHARACTER)
                textSizeCache(textKey) = New Size(CInt(UtilityPdfLibrary.GetTextWidth("A")), CInt(UtilityPdfLibrary.GetTextHeight()))
            End If


            Return textSizeCache(textKey)
        End If
    End Function


    ''' <summary>
    ''' Returns a flag indicating whether the TextElement has wrapped text - i.e. it is larger than a single line.
    ''' </summary>
    Friend Function IsTextWrapped(ByVal documentFonts As DocumentFonts, ByVal textSizeCache As IDictionary(Of String, Size), ByVal textElement As TextElement) As Boolean
        Dim singleCharSize As Size = GetSingleCharacterSize(documentFonts, textSizeCache, textElement)
        If textElement.WrapText AndAlso textElement.Data.Contains(vbCrLf) Then
            ' Is wrapped already b/c it has manual line breaks
            Return True
        Else
            ' Is wrapped if bigger than a single line
            Return textElement.Size.Height > singleCharSize.Height
        End If
    End Function


    ''' <summary>
    ''' Calculates the rectangle necessary to contain the text data.
    ''' </summary>
    Friend Function GetTextSize(ByVal documentFonts As DocumentFonts, ByVal textSizeCache As IDictionary(Of String, Size), ByVal textElement As TextElement, ByVal maxWidth As Integer) As Size
        Dim textKey As String = GetPropertyStateCache(maxWidth, textElement.Font, textElement.Data, textElement.CharacterSpacing, textElement.WrapText, textElement.IsBubbleElement)
        If textSizeCache.ContainsKey(textKey) Then
            Return textSizeCache(textKey)
        Else
            ' The library measures with its current font, so the font must be set before any
            ' measurement below.
            If Not SetFont(UtilityPdfLibrary, documentFonts, textElement, False) Then Return Drawing.Size.Empty

            Dim maxElementWidth As Integer = 0
            Dim textHeight As Integer

            ' The font size is the minimum width, so an empty line is still as wide as the
            ' font is tall.
            Dim elementHeight As Integer = CInt(textElement.Font.Size)
            Dim textData = GetWrappedText(textElement.Data, maxWidth)
            ' StringSplitOptions.None keeps blank lines, so they count toward the height.
            Dim lines As New List(Of String)(textData.Split(New String() {vbCrLf}, StringSplitOptions.None).ToList())

            ' Remove anything extra only when not wrapping.
            If Not textElement.WrapText AndAlso lines.Count > 1 Then
                ' Without wrapping, only the first line is measured.
                lines.RemoveRange(1, lines.Count - 1)
            End If

            ' If not character spacing, use lines reported by PDF library. This works best when centering text.
            If Not textElement.IsBubbleElement OrElse textElement.CharacterSpacing <= 0 Then
                For Each line In lines
                    ' Each line's width is rounded up and is never less than the font size.
                    maxElementWidth = Math.Max(Math.Max(CInt(Math.Ceiling(UtilityPdfLibrary.GetTextWidth(line))), elementHeight), maxElementWidth)
                Next
            Else
                ' Use width of single character + adjusted for character spacing.
                maxElementWidth = Math.Max(GetSingleCharacterSize(documentFonts, textSizeCache, textElement).Width, elementHeight) * textElement.Data.Length +
                                  textElement.CharacterSpacing * (textElement.Data.Length - 1)
            End If

            ' A single line uses the font's line height. Several lines are measured by the
            ' library at the widest line's width.
            If lines.Count <= 1 Then
                ' Use default height.
                textHeight = CInt(Math.Ceiling(UtilityPdfLibrary.GetTextHeight()))
            Else
                ' Get total text height using wrapped text.
                textHeight = CInt(Math.Ceiling(UtilityPdfLibrary.GetWrappedTextHeight(maxElementWidth, textData)))
            End If

            ' Use default line height per line if the wrapped text height could not be measured.
            If textHeight = 0 AndAlso Not String.IsNullOrWhiteSpace(textData) Then
                ' Example: 3 lines at a 12-point line height give 36. Whitespace-only text
                ' keeps a height of 0.
                textHeight = CInt(Math.Ceiling(UtilityPdfLibrary.GetTextHeight())) * lines.Count
            End If

            textSizeCache(textKey) = New Size(Math.Max(elementHeight, maxElementWidth), textHeight)
            Return textSizeCache(textKey)
        End If
    End Function

    ''' <summary>
    ''' Returns the text wrapped by the document's PDF library to the passed in max width,
    ''' without trailing white space and new-lines.
    ''' </summary>
    Friend Function GetWrappedText(ByVal text As String, ByVal maxWidth As Double) As String
        ' Null or whitespace text and a non-positive width are returned unchanged and
        ' untrimmed, and no wrapping is done.
        If String.IsNullOrWhiteSpace(text) OrElse maxWidth <= 0 Then Return text
        ' Trailing blanks are trimmed first so they cannot produce empty trailing lines.
        text = text.TrimEnd()
        ' A single trailing vbCrLf is removed. With two trailing vbCrLf, one remains, because
        ' Lf is trimmed before Cr.
        Return UtilityPdfLibrary.GetWrappedText(maxWidth, vbCrLf, text).TrimEnd(ControlChars.Lf).TrimEnd(ControlChars.Cr)
    End Function

    ''' <summary>
    ''' Returns the first line of the element text wrapped to the element width, with an ellipsis when more text follows.
    ''' </summary>
    Friend Function GetNonWrappingText(ByVal documentFonts As DocumentFonts, ByVal textSizeCache As IDictionary(Of String, Size), ByVal textElement As TextElement) As String
        ' A height of 0 limits the result to one line. The ellipsis is applied because only
        ' one page is allowed.
        Return GetBoundText(documentFonts, textSizeCache, textElement, textElement.Data, textElement.Size.Width, 0)
    End Function

    ''' <summary>
    ''' Returns the text bound to the passed in width and height.
    ''' </summary>
    Friend Function GetBoundText(ByVal documentFonts As DocumentFonts, ByVal textSizeCache As IDictionary(Of String, Size), ByVal textElement As TextElement, ByVal text As String, ByVal maxWidth As Double, ByVal maxHeight As Integer) As String
        ' Returns Nothing when the font cannot be set or measuring throws, since the list is
        ' then empty.
        Return GetPagedTextList(documentFonts, textSizeCache, textElement, text, maxWidth, maxHeight, maxHeight, maxPageCount:=1).FirstOrDefault
    End Function

    ''' <summary>
    ''' Returns list of text pages given a document text, a constant page element height, and the height of the first page element.
    ''' </summary>
    Friend Function GetPagedTextList(ByVal documentFonts As DocumentFonts, ByVal textSizeCache As IDictionary(Of String, Size), ByVal textElement As TextElement, ByVal text As String, ByVal maxWidth As Double, ByVal maxHeight As Integer, ByVal heightAvailable As Integer) As List(Of String)
        ' NOTE: FOR NOW, SETTING MAXPAGECOUNT TO 0 TO RETURN ALL CONTENT LINES
        Return GetPagedTextList(documentFonts, textSizeCache, textElement, text, maxWidth, maxHeight, heightAvailable, 0)
    End Function

    ''' <summary>
    ''' Returns list of text pages given a document text, a constant page element height, and the height of the first page element.
    ''' </summary>
    Private Function GetPagedTextList(ByVal documentFonts As DocumentFonts, ByVal textSizeCache As IDictionary(Of String, Size), ByVal textElement As TextElement, ByVal text As String, ByVal maxWidth As Double, ByVal maxHeight As Integer, ByVal initialMaxHeight As Integer, ByVal maxPageCount As Integer) As List(Of String)
        ' Any exception yields an empty list instead of partial pages.
        Try
            Dim fontIsSet = SetFont(UtilityPdfLibrary, documentFonts, textElement, False)
            If Not fontIsSet Then
                Return New List(Of String)
            End If

            Dim textDimension As Size = GetSingleCharacterSize(documentFonts, textSizeCache, textElement)
            Dim lines As List(Of String) = GetWrappedText(text, maxWidth).Split(New String() {vbCrLf}, StringSplitOptions.None).ToList()

            Dim pages As New List(Of String)
            Dim page As New StringBuilder

            Dim lineHeight As Integer = textDimension.Height
            ' Example: initialMaxHeight 50 with line height 12 gives Floor(4.17) = 4 lines,
            ' capped at the number of wrapped lines. A non-positive height means one line.
            Dim maxLineCount As Integer = If(initialMaxHeight <= 0, 1, Math.Min(CInt(Math.Floor(initialMaxHeight / lineHeight)), lines.Count))

            Dim lineCount As Integer = 0
            Dim pageContent As String

            ' Text that does not wrap is bound to a single line on a single page.
            If Not textElement.WrapText Then
                If maxLineCount > 1 Then
                    maxLineCount = 1
                End If
                ' Text that does not wrap always produces a single page, whatever limit was
                ' passed.
                maxPageCount = 1
            End If

            For Each line In lines
                lineCount = lineCount + 1
                If lineCount > maxLineCount Then
                    ' Once page reaches maximum lines, save page text...
                    If maxPageCount > 0 AndAlso pages.Count + 1 >= maxPageCount Then
                        Exit For
                    End If
                    pages.Add(page.ToString)

                    ' ...and begin appending to next page.
                    maxLineCount = If(maxHeight <= 0, 1, Math.Min(CInt(Math.Floor(maxHeight / lineHeight)), lines.Count))
                    page.Clear()
                    lineCount = 1
                End If

                ' The last line of a page gets no trailing line break, so the page does not
                ' end with an empty line.
                If lineCount < maxLineCount Then
                    page.AppendLine(line)
                Else
                    page.Append(line)
                End If
            Next

            ' Save last page.
            pageContent = page.ToString

            ' Append ellipsis only if text paging is enabled and total pages reaches or exceeds max pages.
            If maxPageCount > 0 Then
                ' maxLineCount is used as the index of the first line that did not fit on the
                ' page.
                pageContent = AutoEllipsePagedText(pageContent, maxWidth, maxLineCount, lines)
            End If

            pages.Add(pageContent)

            Return pages

        Catch ex As Exception
            Return New List(Of String)
        End Try
    End Function

    Private Function AutoEllipsePagedText(ByVal text As String, ByVal maxWidth As Double, ByVal boundLineCount As Integer, ByVal allLines As List(Of String)) As String
        ' No ellipsis when the page already holds every line or the next line is blank.
        ' Otherwise the last three characters are replaced by "...", and text of three
        ' characters or fewer is returned as is.
        If boundLineCount >= allLines.Count OrElse String.IsNullOrWhiteSpace(allLines(boundLineCount)) Then Return text
        Try
            ' Add as many characters from the second line as will fit on the current line.
            Dim remainingCharacters As New StringBuilder
            ' The leading space means the text carried onto the current line starts at a word
            ' boundary.
            Dim nextLine = allLines(boundLineCount).Insert(0, " ") ' Add a space to the next line to avoid adding partial words.
            ' Characters from the next line are added only while their summed widths fit in
            ' the width left after the last kept line.
            Dim remainingWidth As Double = (maxWidth - UtilityPdfLibrary.GetTextWidth(allLines(boundLineCount - 1)))
            For Each character In nextLine
                Dim characterSize = UtilityPdfLibrary.GetTextWidth(CStr(character))
                If characterSize > remainingWidth Then
                    Exit For
                Else
                    remainingCharacters.Append(character)
                    remainingWidth -= characterSize
                End If
            Next
            text += remainingCharacters.ToString.TrimEnd
        Catch ex As Exception
            ' Do nothing.
        End Try
        ' Now add appropriate number of characters to accomodate ellipsis.
        Return If(text.Length > 3, text.Substring(0, text.Length - 3) & "...", text)
    End Function

#End Region ' Requests

End Class
