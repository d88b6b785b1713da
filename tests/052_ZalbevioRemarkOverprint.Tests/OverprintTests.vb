Imports System.Reflection

Public Class OverprintTests

    ''' <summary>
    ''' These flags reach the private instance fields that the tests set by reflection.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Twelve copies of a 44-character sentence joined by spaces. This wraps to many lines at 150
    ''' points and spans several pages.
    ''' </summary>
    Private Shared ReadOnly LongText As String = String.Join(" ", Enumerable.Repeat("The quick brown fox jumps over the lazy dog.", 12))

    ''' <summary>
    ''' A document whose utility library has passed its unlock check: the test sets the unlocked
    ''' state that a passed UnlockKey leaves, and hands that library to the document.
    ''' </summary>
    Private Shared Function UnlockedDocument() As Document
        Dim library As New PDFLibrary(GetType(PDFLibrary).Assembly.Location)
        ' 1 is the value the test treats as unlocked.
        GetType(PDFLibrary).GetField("_unlocked", Flags).SetValue(library, 1)
        Dim document As New Document()
        ' The document's private field now holds this library, so document.UtilityPdfLibrary
        ' returns it.
        GetType(Document).GetField("_utilityPdfLibrary", Flags).SetValue(document, library)
        Return document
    End Function

    Private Shared Function SplitLines(text As String) As String()
        ' CRLF is turned into LF and trailing LFs are dropped before splitting, so a final newline
        ' adds no empty line: "a" & vbLf & "b" & vbLf gives two lines.
        Return text.Replace(vbCrLf, vbLf).TrimEnd(ControlChars.Lf).Split(ControlChars.Lf)
    End Function

    <Fact>
    Public Sub LongTextWrapsToTheWidthAndPagesWhereTheHeightEnds()
        Dim document = UnlockedDocument()
        Dim element As New TextElement(document, LongText, New Font("Arial", 10), 150)
        Dim library = document.UtilityPdfLibrary
        Dim measuring As New TextMeasuring(document)

        Dim lines = SplitLines(measuring.GetWrappedText(LongText, 150))
        Assert.True(lines.Length > 6)
        ' Every wrapped line is at most the 150-point width and holds some text.
        Assert.All(lines, Sub(line) Assert.InRange(library.GetTextWidth(line), 1, 150))
        Assert.InRange(element.Size.Width, 100, 150)
        ' The element's height is the line count times the line height, rounded up. For example, 7
        ' lines of 11.5 points give 80.5, stored as 81.
        Assert.Equal(CInt(Math.Ceiling(lines.Length * library.GetTextHeight())), element.Size.Height)

        ' Two lines fit on the first page, three on each page after it.
        Dim lineHeight = CInt(library.GetTextHeight())
        ' Each height is one point more than two or three whole line heights, so exactly that many
        ' lines fit. The last argument is the first page's height.
        Dim pages = measuring.GetPagedTextList(New DocumentFonts(), New Dictionary(Of String, Size), element, LongText, 150, lineHeight * 3 + 1, lineHeight * 2 + 1)
        Dim pageLines = pages.Select(AddressOf SplitLines).ToList()
        Assert.Equal(2, pageLines(0).Length)
        ' Only the middle pages are checked; the last page may hold fewer than three lines.
        Assert.All(pageLines.Skip(1).Take(pageLines.Count - 2), Sub(page) Assert.Equal(3, page.Length))
        ' Joined back together, the pages equal the single wrap, so paging neither loses nor
        ' repeats a line.
        Assert.Equal(lines, pageLines.SelectMany(Function(page) page))
    End Sub

    <Fact>
    Public Sub BoundTextEndsWithAnEllipsisWhenMoreTextFollows()
        Dim document = UnlockedDocument()
        Dim element As New TextElement(document, LongText, New Font("Arial", 10), 150)
        Dim lineHeight = CInt(document.UtilityPdfLibrary.GetTextHeight())

        Dim bound = New TextMeasuring(document).GetBoundText(New DocumentFonts(), New Dictionary(Of String, Size), element, LongText, 150, lineHeight * 2 + 1)
        Assert.Equal(2, SplitLines(bound).Length)
        ' The ellipsis marks that the text was cut at the second line.
        Assert.EndsWith("...", bound)
    End Sub

    <Fact>
    Public Sub TextThatDoesNotWrapIsMeasuredOnItsFirstLine()
        Dim document = UnlockedDocument()
        Dim wrapped As New TextElement(document, "First line" & vbLf & "Second line", New Font("Arial", 10))
        Dim oneLine As New TextElement(document, "First line" & vbLf & "Second line", New Font("Arial", 10)) With {.WrapText = False}

        ' With WrapText off, the height is one line height rounded up, even though the text holds
        ' two lines.
        Assert.Equal(CInt(Math.Ceiling(document.UtilityPdfLibrary.GetTextHeight())), document.GetTextSize(oneLine).Height)
        Assert.True(wrapped.Size.Height > document.GetTextSize(oneLine).Height)
    End Sub

    <Fact>
    Public Sub FontsArePickedByCharacterSetOncePerDocument()
        Dim library = UnlockedDocument().UtilityPdfLibrary
        Dim fonts As New DocumentFonts()
        Dim arial As New Font("Arial", 10, FontStyle.Bold)
        Dim installed = New Text.InstalledFontCollection().Families.First().Name

        Dim latin = fonts.AddFont(library, DocumentFonts.GetFontKey("Hello", arial), "Hello", True)
        Dim greek = fonts.AddFont(library, installed, "Ελληνικά", True)
        Assert.NotEqual(0, latin)
        Assert.NotEqual(0, greek)
        Assert.NotEqual(latin, greek)
        ' "Grüße" is Latin-1 text in the same font as "Hello", so it gets the font already added
        ' rather than a new one.
        Assert.Equal(latin, fonts.AddFont(library, DocumentFonts.GetFontKey("Grüße", arial), "Grüße", True))
        ' Text beyond Latin-1 needs an installed font to subset.
        Assert.Equal(0, fonts.AddFont(library, "No Such Font", "Ελληνικά", True))
    End Sub

    <Fact>
    Public Sub TheLibraryIsNotHandedOnUnlessItUnlocks()
        ' pdfLibraryLocation is a shared setting. Pointed at this managed assembly, the unlock
        ' fails, and the error says so.
        pdfLibraryLocation = GetType(PDFLibrary).Assembly.Location
        Dim ex = Assert.Throws(Of Exception)(Function() DocumentFonts.GetInstalledFontsByCharSet(1))
        Assert.Contains("could not be unlocked", ex.Message)

        pdfLibraryLocation = Path.Combine(Path.GetTempPath(), "missing", "DebenuPDFLibraryDLL1212.dll")
        ' With a path that does not exist, building a TextElement throws, and the message names
        ' that path.
        ex = Assert.Throws(Of Exception)(Function() New TextElement(New Document(), "Overprint"))
        Assert.Contains(pdfLibraryLocation, ex.Message)
    End Sub

    <Fact>
    Public Sub TextElementRendersToABitmapOnItsBackground()
        Dim element As New TextElement(UnlockedDocument(), "Overprint", New Font("Arial", 12)) With {.BackColor = Color.Yellow}
        Using image = CType(TextToImage(element), Bitmap)
            ' The bitmap's width is the element's width times PointsPerPixel, truncated, plus one
            ' pixel.
            Assert.Equal(CInt(element.Size.Width * PointsPerPixel) + 1, image.Width)
            Assert.Equal(Color.Yellow.ToArgb(), image.GetPixel(0, 0).ToArgb())
            ' At least one pixel darker than brightness 0.3 shows that text was drawn over the
            ' yellow background.
            Dim dark = Enumerable.Range(0, image.Width).Any(Function(x) Enumerable.Range(0, image.Height).Any(Function(y) image.GetPixel(x, y).GetBrightness() < 0.3))
            Assert.True(dark)
        End Using
    End Sub

    <Fact>
    Public Sub HebrewTextKeepsItsNumbersWordsAndLinesWhenMeasuredAndDrawn()
        Dim document = UnlockedDocument()
        Dim text = "שלום 123 Page" & vbCrLf & "עולם"
        Dim hebrew As New TextElement(document, text, New Font("Arial", 10))
        Dim latin As New TextElement(document, "Hello 123 Page" & vbCrLf & "World", New Font("Arial", 10))

        ' DrawString orders the right-to-left runs itself, so it is handed the text as typed.
        Assert.Equal(text, hebrew.Data)
        ' Both texts have two lines, so the Hebrew is measured to the same height as the Latin.
        Assert.Equal(latin.Size.Height, hebrew.Size.Height)
    End Sub

    <Fact>
    Public Sub DeepCloneSharesNoNestedObjects()
        Dim original As New TextElement(UnlockedDocument(), "שלום abc", New Font("Arial", 10))
        original.Fill.Style = FillableElement.FillStyles.SingleSelection
        original.Fill.Fields.Add(New FormFieldElement())
        original.PrintPages.Add(1)

        Dim clone = original.DeepClone()
        Assert.Equal(original.Data, clone.Data)
        ' Each field is copied as a new object, not shared with the original.
        Assert.NotSame(original.Fill.Fields(0), clone.Fill.Fields(0))
        clone.Fill.Style = FillableElement.FillStyles.TextEntry
        clone.Fill.Fields.Add(New FormFieldElement())
        clone.PrintPages.Add(2)

        Assert.Equal(FillableElement.FillStyles.SingleSelection, original.Fill.Style)
        Assert.Single(original.Fill.Fields)
        ' Changing the clone's fill style, fields and pages leaves the original's values as they
        ' were.
        Assert.Equal({1}, original.PrintPages)
    End Sub

    <Fact>
    Public Sub AnInvariantThatLeavesOutAWritablePropertyThrowsOnEnforce()
        Dim invariant As New DeepCloneInvariant(Of FillableElement)({"BubbleShape", "Fields", "LocationOffset", "Orientation", "SchemaLength", "SizeOffset", "Style"})
        Dim ex = Assert.Throws(Of InvalidOperationException)(AddressOf invariant.Enforce)
        ' The list leaves out IsPresluggable, a writable FillableElement property, so Enforce
        ' throws and names it.
        Assert.Contains("FillableElement.DeepClone does not copy over the following properties: IsPresluggable.", ex.Message)
    End Sub

    <Fact>
    Public Sub PreviewOpens()
        ' Using disposes the shown form at the end of the test.
        Using preview As New frmPrintPreview()
            preview.Show()
            Assert.True(preview.Visible)
            Assert.Equal(Windows.Forms.DockStyle.Fill, preview.webPreview.Dock)
        End Using
    End Sub

    <Fact>
    Public Sub JapaneseTextGetsTheLibrarysJapaneseFont()
        Dim library = UnlockedDocument().UtilityPdfLibrary
        Dim text = "こんにちは"
        ' A nonzero id means a font was found for the Japanese text even though the key was built
        ' from Arial.
        Assert.NotEqual(0, New DocumentFonts().AddFont(library, DocumentFonts.GetFontKey(text, New Font("Arial", 10)), text, True))
    End Sub

End Class
