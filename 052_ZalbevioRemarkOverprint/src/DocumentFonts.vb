Imports Zalbevio.Remark.Overprint.DebenuPDFLibraryDLL1212
Imports System.Drawing

Friend Class DocumentFonts

	''' <summary>
	''' Values are passed straight to AddStandardFont, so renumbering them changes which font the
	''' library adds.
	''' </summary>
	Friend Enum StandardFontId
		Courier = 0
		CourierBold = 1
		CourierBoldOblique = 2
		CourierOblique = 3
		Helvetica = 4
		HelveticaBold = 5
		HelveticaBoldOblique = 6
		HelveticaOblique = 7
		TimesRoman = 8
		TimesBold = 9
		TimesItalic = 10
		TimesBoldItalic = 11
		Symbol = 12
		ZapfDingbats = 13
	End Enum

	''' <summary>
	''' Passed directly to AddCJKFont. Numbering starts at 1, unlike StandardFontId.
	''' </summary>
	Friend Enum CjkFontId
		HeiseiKakuGo_W5 = 1
		HeiseiKakuGo_W5Bold = 2
		HeiseiKakuGo_W5BoldItalic = 3
		HeiseiKakuGo_W5Italic = 4
		HYGoThic_Medium = 5
		HYGoThic_MediumBold = 6
		HYGoThic_MediumBoldItalic = 7
		HYGoThic_MediumItalic = 8
	End Enum

	Friend Enum FontFamily
		NotAvailable = -1
		Bubbles = 0
		Helvetica = 1
		Courier = 2
		Times = 3
		Japanese = 4
		Korean = 5
	End Enum

	Friend Enum FontKeyStyle
		Regular = 0 ' default font style
		Bold
		BoldOblique
		Oblique
	End Enum

	''' <summary>
	''' Cast to Short when passed to AddTrueTypeSubsettedFont. Only UnicodeCharsetAutoUpdate is used
	''' here.
	''' </summary>
	Friend Enum AddTrueTypeSubsettedFontOption As Short
		UnicodeCharset = 0
		DontCareCharset = 1
		UnicodeCharsetAllowUpdates = 2
		DontCareCharsetAllowUpdates = 3
		UnicodeCharsetAutoUpdate = 4
		DontCareCharsetAutoUpdate = 5
	End Enum

	Private Const SubsetChar As String = "+"
	Public Const QuickPdfJapaneseFontName = "HeiseiKakuGo-W5"
	Public Const QuickPdfKoreanFontName = "HYGoThic-Medium"

	''' <summary>
	''' Maps an instance key such as "Arial [Bold](2)" to the id and text of the font already added
	''' to that document.
	''' </summary>
	Private _Fonts As New Dictionary(Of String, DocumentFont)
	Private ReadOnly Property Fonts As Dictionary(Of String, DocumentFont)
		Get
			Return _Fonts
		End Get
	End Property

	Friend Function AddFont(ByRef library As PDFLibrary, fontKey As String, text As String, embed As Boolean) As Integer
		Dim fontId As Integer

		' The QuickPDF library will return HTML encoded text for chars >= 255, substituting for complex strings with a subset version. Therefore we
		' need to check to see if we need a subset font version, if the data included chars > 255
		If IsSubsettedFontRequired(text) AndAlso GetFontFamily(fontKey) <> FontFamily.Japanese AndAlso GetFontFamily(fontKey) <> FontFamily.Korean Then
			Return AddFontSubset(library, text, fontKey)
		End If

		' A key is looked up before the library is called, so repeated calls with the same key and
		' document reuse one font id.
		Dim instanceFontKey As String = GetInstanceFontKey(library, fontKey, False)
		If Fonts.ContainsKey(instanceFontKey) Then
			Return Fonts(instanceFontKey).FontId
		End If

		Select Case GetFontFamily(fontKey)
			Case FontFamily.Bubbles
				' CInt(True) is -1 in VB, so Math.Abs turns the embed flag into 1 for True and 0
				' for False.
				fontId = library.AddTrueTypeFont(fontKey, Math.Abs(CInt(embed)))
			Case FontFamily.Helvetica
				Select Case ExtractFontStyle(fontKey)
					Case FontKeyStyle.Bold
						fontId = library.AddStandardFont(StandardFontId.HelveticaBold)
					Case FontKeyStyle.Oblique
						fontId = library.AddStandardFont(StandardFontId.HelveticaOblique)
					Case FontKeyStyle.BoldOblique
						fontId = library.AddStandardFont(StandardFontId.HelveticaBoldOblique)
					Case Else
						fontId = library.AddStandardFont(StandardFontId.Helvetica)
				End Select
			Case FontFamily.Courier
				Select Case ExtractFontStyle(fontKey)
					Case FontKeyStyle.Bold
						fontId = library.AddStandardFont(StandardFontId.CourierBold)
					Case FontKeyStyle.Oblique
						fontId = library.AddStandardFont(StandardFontId.CourierOblique)
					Case FontKeyStyle.BoldOblique
						fontId = library.AddStandardFont(StandardFontId.CourierBoldOblique)
					Case Else
						fontId = library.AddStandardFont(StandardFontId.Courier)
				End Select
			Case FontFamily.Times
				Select Case ExtractFontStyle(fontKey)
					Case FontKeyStyle.Bold
						fontId = library.AddStandardFont(StandardFontId.TimesBold)
					Case FontKeyStyle.Oblique
						fontId = library.AddStandardFont(StandardFontId.TimesItalic)
					Case FontKeyStyle.BoldOblique
						fontId = library.AddStandardFont(StandardFontId.TimesBoldItalic)
					Case Else
						fontId = library.AddStandardFont(StandardFontId.TimesRoman)
				End Select
			Case FontFamily.Japanese
				Select Case ExtractFontStyle(fontKey)
					Case FontKeyStyle.Bold
						fontId = library.AddCJKFont(CjkFontId.HeiseiKakuGo_W5Bold)
					Case FontKeyStyle.Oblique
						fontId = library.AddCJKFont(CjkFontId.HeiseiKakuGo_W5Italic)
					Case FontKeyStyle.BoldOblique
						fontId = library.AddCJKFont(CjkFontId.HeiseiKakuGo_W5BoldItalic)
					Case Else
						fontId = library.AddCJKFont(CjkFontId.HeiseiKakuGo_W5)
				End Select
			Case FontFamily.Korean
				Select Case ExtractFontStyle(fontKey)
					Case FontKeyStyle.Bold
						fontId = library.AddCJKFont(CjkFontId.HYGoThic_MediumBold)
					Case FontKeyStyle.Oblique
						fontId = library.AddCJKFont(CjkFontId.HYGoThic_MediumItalic)
					Case FontKeyStyle.BoldOblique
						fontId = library.AddCJKFont(CjkFontId.HYGoThic_MediumBoldItalic)
					Case Else
						fontId = library.AddCJKFont(CjkFontId.HYGoThic_Medium)
				End Select
			' A key whose family is not recognised is loaded as a TrueType subset by that name,
			' rather than being rejected.
			Case Else
				Return AddFontSubset(library, text, fontKey)
		End Select
		' A zero id is returned without caching, so a later call with the same key tries the
		' library again.
		If fontId = 0 Then Return fontId

		Fonts.Add(instanceFontKey, New DocumentFont With {.FontId = fontId, .Contents = text})

		' To be able to access the font form the current document or from the nested forms inside the page contents
		library.AddFormFont(fontId)

		Return fontId 'return the font id
	End Function

	''' <summary>
	''' Adds a subsetted version of a font to the document that includes all of the unique characters
	''' in the text.
	''' </summary>
	Private Function AddFontSubset(ByRef library As PDFLibrary, text As String, fontKey As String) As Integer
		' The "+" suffix keeps a subset apart from the full font under the same key. Once cached,
		' later calls for this key and document get the first subset's id whatever their text.
		Dim instanceFontKey As String = GetInstanceFontKey(library, fontKey, True)
		If Fonts.ContainsKey(instanceFontKey) Then
			Return Fonts(instanceFontKey).FontId
		End If

		Dim subsetText As String = GetDistinctCharacters(text)
		' Only the distinct characters of the text are passed, which keeps the embedded subset to
		' the glyphs in use.
		Dim fontId As Integer = library.AddTrueTypeSubsettedFont(fontKey, subsetText, AddTrueTypeSubsettedFontOption.UnicodeCharsetAutoUpdate)
		If fontId = 0 Then Return 0

		Fonts.Add(instanceFontKey, New DocumentFont With {.FontId = fontId, .Contents = subsetText, .IsSubset = True})

		' To be able to access the font form the current document or from the nested forms inside the page contents
		library.AddFormFont(fontId)

		Return fontId
	End Function

	''' <summary>
	''' Null or whitespace text needs no subset. For example, "é" (233) stays below the limit, while
	''' "€" (8364) exceeds 255 and needs one.
	''' </summary>
	Friend Shared Function IsSubsettedFontRequired(value As String) As Boolean
		If String.IsNullOrWhiteSpace(value) Then Return False
		Return value.Any(Function(c) AscW(c) > 255)
	End Function

	Friend Shared Function ExtractFontStyle(fontKey As String) As FontKeyStyle

		' Select Case True runs the first case whose test is True, so a key is given exactly one
		' style.
		Select Case True
			Case IsStringFound(fontKey, "[BOLDITALIC]") : Return FontKeyStyle.BoldOblique
			Case IsStringFound(fontKey, "[BOLD]") : Return FontKeyStyle.Bold
			Case IsStringFound(fontKey, "[ITALIC]") : Return FontKeyStyle.Oblique
			Case Else : Return FontKeyStyle.Regular
		End Select
	End Function

	Friend Shared Function GetFontFamily(fontKey As String) As FontFamily
		' Tests run in order, so a key containing "OMR" is Bubbles even if it also names another
		' family. Both Arial and Helvetica keys map to the Helvetica standard fonts.
		Select Case True
			Case IsStringFound(fontKey, "OMR") : Return FontFamily.Bubbles
			Case IsStringFound(fontKey, "ARIAL") OrElse IsStringFound(fontKey, "HELVETICA") : Return FontFamily.Helvetica
			Case IsStringFound(fontKey, "COURIER") : Return FontFamily.Courier
			Case IsStringFound(fontKey, "TIMES") : Return FontFamily.Times
			Case IsStringFound(fontKey, QuickPdfJapaneseFontName) : Return FontFamily.Japanese
			Case IsStringFound(fontKey, QuickPdfKoreanFontName) : Return FontFamily.Korean
			Case Else : Return FontFamily.NotAvailable
		End Select
	End Function

	Private Function GetInstanceFontKey(library As PDFLibrary, fontKey As String, isSubset As Boolean) As String
		If isSubset Then fontKey &= SubsetChar
		' Appending the selected document makes the cache per document. For example, key "Times
		' [Bold]" in document 3 becomes "Times [Bold](3)", and its subset key becomes "Times
		' [Bold]+(3)".
		Return String.Format("{0}({1})", fontKey, library.SelectedDocument)
	End Function

	''' <summary>
	''' Bold plus italic gives " [BoldItalic]", bold alone gives " [Bold]", and a regular font gives
	''' an empty string.
	''' </summary>
	Private Shared Function FontStyleAsString(font As Font) As String
		Dim style As String = String.Empty
		If font.Bold Then style &= "Bold"
		If font.Italic Then style &= "Italic"
		If Not String.IsNullOrWhiteSpace(style) Then style = String.Format(" [{0}]", style)
		Return style
	End Function

	Friend Shared Function GetFontKey(text As String, font As Font) As String
		Dim style As String = FontStyleAsString(font)
		' When Japanese or Korean is detected in the text, the CJK font name replaces the font's
		' own name but keeps its style. For example, bold Arial with Japanese text gives
		' "HeiseiKakuGo-W5 [Bold]".
		Select Case DetectCjkLanguage(text)
			Case CjkLanguage.Japanese : Return String.Format("{0}{1}", QuickPdfJapaneseFontName, style)
			Case CjkLanguage.Korean : Return String.Format("{0}{1}", QuickPdfKoreanFontName, style)
			Case Else : Return String.Format("{0}{1}", font.Name, style)
		End Select
	End Function

	Public Shared Function GetInstalledFontsByCharSet(characterSet As Integer) As List(Of String)
		Dim fonts As String
		Dim library As PDFLibrary = CreatePdfLibrary()
		fonts = library.GetInstalledFontsByCharset(characterSet, 1)

		If String.IsNullOrWhiteSpace(fonts) Then
			Return New List(Of String)
		End If

		' The library returns one font name per CRLF-separated line, and blank lines are dropped.
		Dim instance As List(Of String) = New List(Of String)(fonts.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
		' The loop runs backwards so that RemoveAt does not shift entries that have not been
		' checked yet. Names containing "@" are removed.
		For i As Integer = instance.Count - 1 To 0 Step -1
			If instance(i).Contains("@") Then
				instance.RemoveAt(i)
			End If
		Next
		Return instance
	End Function


	''' <summary>
	''' Cached ids are valid only for the document they were added to, so the cache is emptied here
	''' before the ids are reused elsewhere.
	''' </summary>
	Friend Sub Clear()
		Fonts.Clear()
	End Sub

	Public Enum TextUnderlineStyle As Integer
		None = 0
		SingleLine = 1
		DoubleLine = 2
		Strikeout = 3
		Over = 4
	End Enum

End Class
