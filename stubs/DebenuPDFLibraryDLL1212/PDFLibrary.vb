' Stand-in for the Debenu Quick PDF Library 12.12 (DebenuPDFLibraryDLL1212.dll with its PDFLibrary
' wrapper class), which is not in the repository. It holds only the members the overprint part
' calls. Fonts are System.Drawing families (fontconfig finds an installed face for the PDF standard
' font names), text is measured in points with System.Drawing and wrapped at word breaks, and the
' installed fonts of a character set are those whose glyphs cover it, looked up with SixLabors.Fonts.
' The library counts as loaded when its DLL is at the path given. UnlockKey can verify no licence
' key, so it refuses every key: Unlocked() stays 0.
Imports System.Drawing
Imports System.Drawing.Text
Imports System.IO
Imports SixLabors.Fonts.Unicode

Namespace Zalbevio.Remark.Overprint.DebenuPDFLibraryDLL1212

    Public Class PDFLibrary

        ' Standard font ids 0..13: Courier, Helvetica and Times in regular, bold, bold oblique and
        ' oblique (Times: roman, bold, italic, bold italic), then Symbol and ZapfDingbats.
        Private Shared ReadOnly StandardNames As String() = {"Courier", "Helvetica", "Times"}
        Private Shared ReadOnly StandardStyles As FontStyle() = {FontStyle.Regular, FontStyle.Bold, FontStyle.Bold Or FontStyle.Italic, FontStyle.Italic}
        Private Shared ReadOnly TimesStyles As FontStyle() = {FontStyle.Regular, FontStyle.Bold, FontStyle.Italic, FontStyle.Bold Or FontStyle.Italic}

        ' Characters a font must have to be listed for a character set, by the library's character
        ' set number (1 ANSI .. 19 Baltic); empty means every font.
        Private Shared ReadOnly CharSetSamples As String() = {"", "Aé", "", "∀∑", "あア", "한글", "国语", "國語", "░│", "한글",
            "אב", "عب", "Ωα", "ğş", "ươđ", "กข", "řő", "Жя", "Aé", "ąė"}

        Private ReadOnly _loaded As Boolean
        Private _unlocked As Integer
        Private _document As Integer = 1
        Private ReadOnly _fonts As New List(Of Tuple(Of String, FontStyle))
        Private _font As Integer
        Private _textSize As Double = 12
        Private _underline As Integer
        Private _align As Integer

        Public Sub New(dllFileName As String)
            _loaded = File.Exists(dllFileName)
        End Sub

        Public Function LibraryLoaded() As Boolean
            Return _loaded
        End Function

        Public Function UnlockKey(licenseKey As String) As Integer
            Return _unlocked
        End Function

        Public Function Unlocked() As Integer
            Return _unlocked
        End Function

        Public Function SelectedDocument() As Integer
            Return _document
        End Function

        Public Function RemoveDocument(documentId As Integer) As Integer
            If documentId = 0 OrElse documentId <> _document Then Return 0
            _fonts.Clear()
            _font = 0
            _document += 1 ' A new blank document takes the removed one's place.
            Return 1
        End Function

        Public Function AddStandardFont(standardFontId As Integer) As Integer
            Select Case standardFontId
                Case 0 To 11 : Return AddFont(StandardNames(standardFontId \ 4), If(standardFontId < 8, StandardStyles, TimesStyles)(standardFontId Mod 4))
                Case 12 : Return AddFont("Symbol", FontStyle.Regular)
                Case 13 : Return AddFont("ZapfDingbats", FontStyle.Regular)
                Case Else : Return 0
            End Select
        End Function

        Public Function AddCJKFont(cjkFontId As Integer) As Integer
            If cjkFontId < 1 OrElse cjkFontId > 8 Then Return 0
            ' Ids 1..4 are HeiseiKakuGo-W5, 5..8 HYGoThic-Medium, each regular, bold, bold italic, italic:
            ' the first installed family holding Japanese (4) or Korean (5) glyphs stands for them.
            Dim family = InstalledFamilies(If(cjkFontId <= 4, 4, 5)).FirstOrDefault()
            Return AddFont(If(family, FontFamily.GenericSansSerif.Name), StandardStyles((cjkFontId - 1) Mod 4))
        End Function

        Public Function AddTrueTypeFont(fontName As String, embed As Integer) As Integer
            Return AddInstalledFont(fontName)
        End Function

        Public Function AddTrueTypeSubsettedFont(fontName As String, subsetChars As String, options As Integer) As Integer
            Return AddInstalledFont(fontName)
        End Function

        Public Function AddFormFont(fontId As Integer) As Integer
            Return If(fontId >= 1 AndAlso fontId <= _fonts.Count, 1, 0)
        End Function

        ''' <summary>Installed font family names holding the character set's glyphs, one a line.</summary>
        Public Function GetInstalledFontsByCharset(charSet As Integer, options As Integer) As String
            If charSet < 1 OrElse charSet >= CharSetSamples.Length Then Return String.Empty
            Return String.Join(vbCrLf, InstalledFamilies(charSet))
        End Function

        Public Function SelectFont(fontId As Integer) As Integer
            If fontId < 1 OrElse fontId > _fonts.Count Then Return 0
            _font = fontId
            Return 1
        End Function

        Public Function SetTextSize(textSize As Double) As Integer
            If textSize <= 0 Then Return 0
            _textSize = textSize
            Return 1
        End Function

        Public Function SetTextUnderline(underline As Integer) As Integer
            _underline = underline
            Return 1
        End Function

        Public Function SetTextAlign(textAlign As Integer) As Integer
            If textAlign < 0 OrElse textAlign > 5 Then Return 0
            _align = textAlign
            Return 1
        End Function

        ''' <summary>Width of the text in points in the selected font and size.</summary>
        Public Function GetTextWidth(text As String) As Double
            If _font = 0 OrElse String.IsNullOrEmpty(text) Then Return 0
            Using font = SelectedFont(), bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp), format = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
                ' Measured in pixels, which every GDI+ gives alike, then turned into points.
                g.PageUnit = GraphicsUnit.Pixel
                format.FormatFlags = format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
                Return g.MeasureString(text, font, PointF.Empty, format).Width * 72 / g.DpiX
            End Using
        End Function

        ''' <summary>Line height in points of the selected font and size.</summary>
        Public Function GetTextHeight() As Double
            If _font = 0 Then Return 0
            Using font = SelectedFont()
                Return _textSize * font.FontFamily.GetLineSpacing(font.Style) / font.FontFamily.GetEmHeight(font.Style)
            End Using
        End Function

        Public Function GetWrappedTextHeight(width As Double, text As String) As Double
            Return WrapLines(width, text).Count * GetTextHeight()
        End Function

        ''' <summary>The text broken into lines no wider than width, joined by the delimiter.</summary>
        Public Function GetWrappedText(width As Double, delimiter As String, text As String) As String
            Return String.Join(delimiter, WrapLines(width, text))
        End Function

        ' Each paragraph is filled word by word; a word wider than the width is broken between characters.
        Private Function WrapLines(width As Double, text As String) As List(Of String)
            Dim lines As New List(Of String)
            For Each paragraph In If(text, String.Empty).Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
                Dim line As String = Nothing
                For Each word In paragraph.Split(" "c)
                    Dim candidate = If(line Is Nothing, word, line & " " & word)
                    If line IsNot Nothing AndAlso GetTextWidth(candidate) > width Then
                        lines.Add(line)
                        candidate = word
                    End If
                    While candidate.Length > 1 AndAlso GetTextWidth(candidate) > width
                        Dim fit = candidate.Length - 1
                        While fit > 1 AndAlso GetTextWidth(candidate.Substring(0, fit)) > width
                            fit -= 1
                        End While
                        lines.Add(candidate.Substring(0, fit))
                        candidate = candidate.Substring(fit)
                    End While
                    line = candidate
                Next
                lines.Add(line)
            Next
            Return lines
        End Function

        ' A TrueType font name is "Family" or "Family [Bold]", "[Italic]", "[BoldItalic]"; it must be installed.
        Private Function AddInstalledFont(fontName As String) As Integer
            Dim bracket = fontName.IndexOf(" [", StringComparison.Ordinal)
            Dim family = If(bracket < 0, fontName, fontName.Substring(0, bracket)).Trim()
            Dim styleText = If(bracket < 0, String.Empty, fontName.Substring(bracket).ToUpperInvariant())
            Using installed As New InstalledFontCollection()
                If Not installed.Families.Any(Function(f) String.Equals(f.Name, family, StringComparison.OrdinalIgnoreCase)) Then Return 0
            End Using
            Dim style = FontStyle.Regular
            If styleText.Contains("BOLD") Then style = style Or FontStyle.Bold
            If styleText.Contains("ITALIC") Then style = style Or FontStyle.Italic
            Return AddFont(family, style)
        End Function

        Private Function AddFont(family As String, style As FontStyle) As Integer
            _fonts.Add(Tuple.Create(family, style))
            Return _fonts.Count
        End Function

        Private Function SelectedFont() As Font
            Dim entry = _fonts(_font - 1)
            Return New Font(entry.Item1, CSng(_textSize), entry.Item2, GraphicsUnit.Point)
        End Function

        Private Shared Function InstalledFamilies(charSet As Integer) As IEnumerable(Of String)
            Dim sample = CharSetSamples(charSet)
            Return From family In SixLabors.Fonts.SystemFonts.Families
                   Let font = family.CreateFont(12, family.GetAvailableStyles().First())
                   Where sample.All(Function(c) HasGlyph(font, c))
                   Select family.Name Distinct Order By Name
        End Function

        ' A missing character maps to glyph 0, the font's "not defined" box.
        Private Shared Function HasGlyph(font As SixLabors.Fonts.Font, character As Char) As Boolean
            Dim glyphs As IReadOnlyList(Of SixLabors.Fonts.Glyph) = Nothing
            Return font.TryGetGlyphs(New CodePoint(character), glyphs) AndAlso glyphs.All(Function(glyph) glyph.GlyphMetrics.GlyphId <> 0)
        End Function

    End Class

End Namespace
