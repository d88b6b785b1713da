Imports System.Text
Imports Zalbevio.Remark.Overprint.DebenuPDFLibraryDLL1212
Imports Zalbevio.Remark.DeepCloning

''' <summary>
''' Defines a text element.
''' </summary>
<Serializable()>
Public Class TextElement
	Inherits Element
	Implements IDeepCloneable(Of TextElement)

	Public Enum CharSet As Byte
		ANSI = 0
		eDEFAULT = 1
		SYMBOL = 2
		SHIFTJIS = 128
		HANGEUL = 129
		HANGUL = 129
		GB2312 = 134
		CHINESEBIG5 = 136
		OEM = 255
		JOHAB = 130
		HEBREW = 177
		ARABIC = 178
		GREEK = 161
		TURKISH = 162
		VIETNAMESE = 163
		THAI = 222
		EASTEUROPE = 238
		RUSSIAN = 204
		MAC = 77
		BALTIC = 186
	End Enum

	Public Enum HorizontalAlign
		Left = 0
		Center = 1
		Right = 2
		Justified = 3
		ForceJustified = 4
		LastLineJustified = 5
	End Enum

	Public Enum TextDecoration
		None = 0
		Underline = 1
		[Strikeout] = 3
	End Enum

	Public Enum VerticalAlign
		Center = 0
		Top = 1
		Bottom = 2
	End Enum

	Private Enum QPLCharSet
		ANSI = 1
		eDEFAULT = 2
		SYMBOL = 3
		SHIFTJIS = 4
		HANGEUL = 5
		GB2312 = 6
		CHINESEBIG5 = 7
		OEM = 8
		JOHAB = 9
		HEBREW = 10
		ARABIC = 11
		GREEK = 12
		TURKISH = 13
		VIETNAMESE = 14
		THAI = 15
		EASTEUROPE = 16
		RUSSIAN = 17
		MAC = 18
		BALTIC = 19
	End Enum

	Private _transparency As Integer
	Private _rightToLeftText As String = String.Empty
	Private _data As String = String.Empty
	Public ReadOnly Property MaxWidth As Integer
	Public Property Color As Color = Color.Black
	Public Property Font As Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
	Public Property HAlign As HorizontalAlign = HorizontalAlign.Left
	Public Property VAlign As VerticalAlign = VerticalAlign.Center
	Public Property CharacterSpacing As Integer
	Public Property BackColor As Color = Color.Empty
	Public Property BorderColor As Color = Color.Black
	Public Property BorderWidth As Double = 0

	Private Shared _DeepCloneInvariant As New DeepCloneInvariant(Of TextElement)(New String() {
		"BackColor",
		"BorderColor",
		"BorderWidth",
		"CharacterSpacing",
		"Color",
		"Data",
		"Fill",
		"Font",
		"HAlign",
		"IsDebugElement",
		"Location",
		"MaxSize",
		"PrintPages",
		"Size",
		"Transparency",
		"VAlign",
		"WrapText"
	})

	Public Sub New(document As Document, text As String)
		Me.New(document, text, Nothing, Nothing, Nothing)
	End Sub

	Public Sub New(document As Document, text As String, maxWidth As Integer)
		Me.New(document, text, Nothing, maxWidth, Nothing)
	End Sub

	Public Sub New(document As Document, text As String, font As Font)
		Me.New(document, text, font, Nothing, Nothing)
	End Sub

	Public Sub New(document As Document, text As String, font As Font, maxWidth As Integer)
		Me.New(document, text, font, maxWidth, Nothing)
	End Sub

	Public Sub New(document As Document, text As String, font As Font, maxWidth As Integer, bubbleSpacing As Integer?)
		Me.New(text, font, maxWidth, bubbleSpacing, Nothing)
		'compute and save the size; client can call document.GetTextSize, but this makes the code easier to write / less error prone
		Me.Size = document.GetTextSize(Me)
	End Sub

	Private Sub New(text As String, font As Font, maxWidth As Integer, bubbleSpacing As Integer?, size As Size?)
		MyBase.New(String.Empty, ElementType.Text)
		Me.Data = text
		If font IsNot Nothing Then
			Me._Font = DirectCast(font.Clone(), Drawing.Font)
		End If
		If bubbleSpacing IsNot Nothing Then
			Me.CharacterSpacing = bubbleSpacing.Value
		End If
		Me._MaxWidth = maxWidth
		If size IsNot Nothing Then
			Me.Size = size.Value
		End If
	End Sub

	''' <summary>
	''' Returns a transparency percentage; limits to a range of {0,.. 100}
	''' </summary>
	Public Property Transparency As Integer
		Get
			Return Me._transparency
		End Get
		Set
			If Value < 0 Then
				Me._transparency = 0
			ElseIf Value > 100 Then
				Me._transparency = 100
			Else
				Me._transparency = Value
			End If
		End Set
	End Property

	Private ReadOnly Property RightToLeftText As String
		Get
			Return Me._rightToLeftText
		End Get
	End Property

	Public Overrides Property Data As String
		Get
			'right-to-left text is held as typed in RightToLeftText.
			If Not String.IsNullOrWhiteSpace(Me.RightToLeftText) Then
				Return Me.RightToLeftText
			End If
			Return Me._data
		End Get
		Set
			If Value Is Nothing Then
				Me._data = String.Empty
				Me._rightToLeftText = String.Empty
				Exit Property
			End If
			Value = FormatNewLineCharacters(Value)
			If StringContainsRightToLeftCharacter(Value) Then
				'right-to-left text is kept in the order it was typed: DrawString orders its runs itself.
				Me._rightToLeftText = Value
			Else
				Me._rightToLeftText = String.Empty
			End If
			Me._data = Value
		End Set
	End Property

	Friend Shared Function GetDistinctCharacters(Data As String) As String
		Return New String(Data.Distinct().ToArray())
	End Function

	Private Shared Function IsRightToLeftCharacter(codepoint As Integer) As Boolean

		If codepoint = Convert.ToInt32("05BE", 16) Then Return True ' HEBREW PUNCTUATION MAQAF
		If codepoint = Convert.ToInt32("05C0", 16) Then Return True ' HEBREW PUNCTUATION PASEQ
		If codepoint = Convert.ToInt32("05C3", 16) Then Return True ' HEBREW PUNCTUATION SOF PASUQ

		' Non-combining Hebrew letters
		If codepoint >= Convert.ToInt32("05D0", 16) AndAlso codepoint <= Convert.ToInt32("05EA", 16) Then Return True

		' Non-combining EXTRA Hebrew letters
		If codepoint >= Convert.ToInt32("05F0", 16) AndAlso codepoint <= Convert.ToInt32("05F4", 16) Then Return True

		If codepoint = Convert.ToInt32("061B", 16) Then Return True ' ARABIC SEMICOLON
		If codepoint = Convert.ToInt32("061F", 16) Then Return True ' ARABIC QUESTION MARK
		If codepoint >= Convert.ToInt32("0621", 16) AndAlso codepoint <= Convert.ToInt32("063A", 16) Then Return True
		If codepoint >= Convert.ToInt32("0640", 16) AndAlso codepoint <= Convert.ToInt32("064A", 16) Then Return True
		If codepoint >= Convert.ToInt32("066D", 16) AndAlso codepoint <= Convert.ToInt32("066F", 16) Then Return True ' ARABIC FIVE POINTED STAR through ARABIC LETTER DOTLESS QAF
		If codepoint >= Convert.ToInt32("0671", 16) AndAlso codepoint <= Convert.ToInt32("06D5", 16) Then Return True ' ARABIC LETTER ALEF WASLA through ARABIC LETTER AE
		If codepoint = Convert.ToInt32("06DD", 16) Then Return True ' ARABIC END OF AYAH
		If codepoint >= Convert.ToInt32("06E5", 16) AndAlso codepoint <= Convert.ToInt32("06E6", 16) Then Return True ' ARABIC SMALL WAW through ARABIC SMALL YEH
		If codepoint >= Convert.ToInt32("06FA", 16) AndAlso codepoint <= Convert.ToInt32("06FE", 16) Then Return True ' ARABIC LETTER SHEEN WITH DOT BELOW through ARABIC SIGN SINDHI POSTPOSITION MEN

		If codepoint >= Convert.ToInt32("0700", 16) AndAlso codepoint <= Convert.ToInt32("070D", 16) Then Return True ' SYRIAC END OF PARAGRAPH through SYRIAC HARKLEAN ASTERISCUS
		If codepoint = Convert.ToInt32("0710", 16) Then Return True ' SYRIAC LETTER ALAPH
		If codepoint >= Convert.ToInt32("0712", 16) AndAlso codepoint <= Convert.ToInt32("072C", 16) Then Return True ' SYRIAC LETTER BETH through SYRIAC LETTER TAW
		If codepoint >= Convert.ToInt32("0780", 16) AndAlso codepoint <= Convert.ToInt32("07A5", 16) Then Return True ' THAANA LETTER HAA through THAANA LETTER WAAVU

		If codepoint = Convert.ToInt32("07B1", 16) Then Return True ' THAANA LETTER NAA

		If codepoint = Convert.ToInt32("200F", 16) Then Return True ' RIGHT-TO-LEFT MARK (single char control code)

		If codepoint = Convert.ToInt32("FB1D", 16) Then Return True ' HEBREW LETTER YOD WITH HIRIQ
		If codepoint >= Convert.ToInt32("FB1F", 16) AndAlso codepoint <= Convert.ToInt32("FB28", 16) Then Return True ' HEBREW LIGATURE YIDDISH YOD YOD PATAH through HEBREW LETTER WIDE TAV
		If codepoint >= Convert.ToInt32("FB2A", 16) AndAlso codepoint <= Convert.ToInt32("FB36", 16) Then Return True ' HEBREW LETTER SHIN WITH SHIN DOT through HEBREW LETTER ZAYIN WITH DAGESH
		If codepoint >= Convert.ToInt32("FB38", 16) AndAlso codepoint <= Convert.ToInt32("FB3C", 16) Then Return True ' HEBREW LETTER TET WITH DAGESH through HEBREW LETTER LAMED WITH DAGESH
		If codepoint = Convert.ToInt32("FB3E", 16) Then Return True ' HEBREW LETTER MEM WITH DAGESH
		If codepoint >= Convert.ToInt32("FB40", 16) AndAlso codepoint <= Convert.ToInt32("FB41", 16) Then Return True ' HEBREW LETTER NUN WITH DAGESH through HEBREW LETTER SAMEKH WITH DAGESH
		If codepoint >= Convert.ToInt32("FB43", 16) AndAlso codepoint <= Convert.ToInt32("FB44", 16) Then Return True ' HEBREW LETTER FINAL PE WITH DAGESH through HEBREW LETTER PE WITH DAGESH
		If codepoint >= Convert.ToInt32("FB46", 16) AndAlso codepoint <= Convert.ToInt32("FBB1", 16) Then Return True ' HEBREW LETTER TSADI WITH DAGESH through ARABIC LETTER YEH BARREE WITH HAMZA ABOVE
		If codepoint >= Convert.ToInt32("FBD3", 16) AndAlso codepoint <= Convert.ToInt32("FD3D", 16) Then Return True ' ARABIC LETTER NG ISOLATED FORM through ARABIC LIGATURE ALEF WITH FATHATAN ISOLATED FORM

		If codepoint >= Convert.ToInt32("FD50", 16) AndAlso codepoint <= Convert.ToInt32("FD8F", 16) Then Return True ' ARABIC LIGATURE TEH WITH JEEM WITH MEEM INITIAL FORM through ARABIC LIGATURE MEEM WITH KHAH WITH MEEM INITIAL FORM
		If codepoint >= Convert.ToInt32("FD92", 16) AndAlso codepoint <= Convert.ToInt32("FDC7", 16) Then Return True ' ARABIC LIGATURE MEEM WITH JEEM WITH KHAH INITIAL FORM through ARABIC LIGATURE NOON WITH JEEM WITH YEH FINAL FORM
		If codepoint >= Convert.ToInt32("FDF0", 16) AndAlso codepoint <= Convert.ToInt32("FDFC", 16) Then Return True ' ARABIC LIGATURE SALLA USED AS KORANIC STOP SIGN ISOLATED FORM through ARABIC LIGATURE RIAL SIGN ISOLATED FORM

		If codepoint >= Convert.ToInt32("FE70", 16) AndAlso codepoint <= Convert.ToInt32("FE74", 16) Then Return True ' ARABIC FATHATAN ISOLATED FORM through ARABIC KASRATAN ISOLATED FORM
		If codepoint >= Convert.ToInt32("FE76", 16) AndAlso codepoint <= Convert.ToInt32("FEFC", 16) Then Return True ' ARABIC FATHA ISOLATED FORM through ARABIC LIGATURE LAM WITH ALEF FINAL FORM

		Return False
	End Function

	Friend Shared Function StringContainsRightToLeftCharacter(text As String) As Boolean
		Dim i = 0
		While i < text.Length
			Dim codepoint As Integer = Char.ConvertToUtf32(text, i)
			If IsRightToLeftCharacter(codepoint) Then Return True
			i += If(Char.IsSurrogatePair(text, i), 2, 1)
		End While
		Return False
	End Function

	Friend Shared Function ReverseText(text As String) As String
		Dim elements As New List(Of String)
		Dim enumerator = System.Globalization.StringInfo.GetTextElementEnumerator(text)
		While enumerator.MoveNext()
			elements.Add(enumerator.GetTextElement())
		End While
		elements.Reverse()
		Return String.Concat(elements)
	End Function

	Friend Shared Function ApplyTextOrder(text As String) As String

		If String.IsNullOrWhiteSpace(text) Then Return text

		Dim result As New StringBuilder
		Dim buffer As New StringBuilder
		Dim i As Integer = 0, charWidth As Integer = 0, codepoint As Integer = 0, surrogatePair As Boolean = False
		Dim rightToLeft As Boolean = False

		While i < text.Length

			codepoint = Char.ConvertToUtf32(text, i)
			surrogatePair = Char.IsSurrogatePair(text, i)

			If IsRightToLeftCharacter(codepoint) Then
				If Not rightToLeft Then
					result.Append(buffer.ToString())
					buffer.Clear()
				End If
				rightToLeft = True
			Else
				If rightToLeft Then
					' right-to-left text needs these lines to be reversed to display the language correctly.
					result.Append(ReverseText(buffer.ToString()))
					buffer.Clear()
				End If
				rightToLeft = False
			End If

			charWidth = If(surrogatePair, 2, 1)
			buffer.Append(text.Substring(i, charWidth))

			i += charWidth

		End While

		If buffer.Length = 0 Then
			Return result.ToString()
		End If

		If rightToLeft Then
			' right-to-left text needs these lines to be reversed to display the language correctly.
			result.Append(ReverseText(buffer.ToString()))
		Else
			result.Append(buffer.ToString())
		End If

		Return result.ToString()

	End Function

	''' <summary>
	''' Returns the PDF library character set constant associated with a specified font.
	''' </summary>
	Friend Shared Function GetCharSet(ByRef font As Font) As Integer

		Select Case font.GdiCharSet
			Case CharSet.ANSI : Return QPLCharSet.ANSI
			Case CharSet.SYMBOL : Return QPLCharSet.SYMBOL
			Case CharSet.SHIFTJIS : Return QPLCharSet.SHIFTJIS
			Case CharSet.HANGEUL : Return QPLCharSet.HANGEUL
			Case CharSet.GB2312 : Return QPLCharSet.GB2312
			Case CharSet.CHINESEBIG5 : Return QPLCharSet.CHINESEBIG5
			Case CharSet.OEM : Return QPLCharSet.OEM
			Case CharSet.JOHAB : Return QPLCharSet.JOHAB
			Case CharSet.HEBREW : Return QPLCharSet.HEBREW
			Case CharSet.ARABIC : Return QPLCharSet.ARABIC
			Case CharSet.GREEK : Return QPLCharSet.GREEK
			Case CharSet.TURKISH : Return QPLCharSet.TURKISH
			Case CharSet.VIETNAMESE : Return QPLCharSet.VIETNAMESE
			Case CharSet.THAI : Return QPLCharSet.THAI
			Case CharSet.EASTEUROPE : Return QPLCharSet.EASTEUROPE
			Case CharSet.RUSSIAN : Return QPLCharSet.RUSSIAN
			Case CharSet.MAC : Return QPLCharSet.MAC
			Case CharSet.BALTIC : Return QPLCharSet.BALTIC
			Case Else : Return QPLCharSet.eDEFAULT
		End Select

	End Function

#Region "IDeepCloneable Interface"

	Private Shared ReadOnly Property DeepCloneInvariant As DeepCloneInvariant(Of TextElement)
		Get
			Return _DeepCloneInvariant
		End Get
	End Property

	Public Function DeepClone() As TextElement Implements IDeepCloneable(Of TextElement).DeepClone
		DeepCloneInvariant.Enforce()
		Dim originalRightToLeftData = Me.RightToLeftText
		Me._rightToLeftText = String.Empty
		Try
			Dim clone = New TextElement(Me.Data, Me.Font, Me.MaxWidth, Me.CharacterSpacing, Me.Size) With {
				.BackColor = Me.BackColor,
				.BorderColor = Me.BorderColor,
				.BorderWidth = Me.BorderWidth,
				.Color = Me.Color,
				.Fill = Me.Fill.DeepClone(),
				.HAlign = Me.HAlign,
				.IsDebugElement = Me.IsDebugElement,
				.Location = Me.Location,
				.MaxSize = Me.MaxSize,
				.PrintPages = New List(Of Integer)((From pg In Me.PrintPages Select pg)),
				.Transparency = Me.Transparency,
				.VAlign = Me.VAlign,
				.WrapText = Me.WrapText
			}

			Return clone
		Finally
			Me._rightToLeftText = originalRightToLeftData
		End Try
	End Function

#End Region

	Public ReadOnly Property IsBubbleElement As Boolean
		Get
			Return Me.Font.Name.StartsWith("omr", StringComparison.OrdinalIgnoreCase)
		End Get
	End Property

	Friend ReadOnly Property BackgroundStyle As Integer
		Get
			If Not (Me._BorderWidth > 0) Then
				Return 1
			End If

			Return 2
		End Get
	End Property


End Class
