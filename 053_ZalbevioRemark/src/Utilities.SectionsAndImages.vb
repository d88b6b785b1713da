Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Security

''' <summary>
''' The template file sections and dictionaries, the ID attribute names, encryption of the
''' database settings, and the page image helpers that feed the recognition engine (loading,
''' black-and-white conversion, registration, alignment and pixel counts).
''' </summary>
Partial Friend Module Utilities

#Region "ID attributes"

	' Page attributes that record where a page's form, page and respondent ID questions are.
	Friend Const FormIDField As String = "FormIDField"
	Friend Const FormIDQuestion As String = "FormIDQuestion"
	Friend Const FormIDIndex As String = "FormIDIndex"
	Friend Const FormIDValue As String = "FormIDValue"
	Friend Const FormIDAdd As String = "FormIDAdd"
	Friend Const PageIDField As String = "PageIDField"
	Friend Const PageIDQuestion As String = "PageIDQuestion"
	Friend Const PageIDIndex As String = "PageIDIndex"
	Friend Const PageIDValue As String = "PageIDValue"
	Friend Const PageIDAdd As String = "PageIDAdd"
	Friend Const RespondentIDField As String = "RespondentIDField"
	Friend Const RespondentIDQuestion As String = "RespondentIDQuestion"
	Friend Const RespondentIDIndex As String = "RespondentIDIndex"
	Friend Const RespondentIDAdd As String = "RespondentIDAdd"

	''' <summary>
	''' Field attribute that registration fills with each bubble's percent filled, row by row.
	''' </summary>
	Friend Const SchemaFillValuesAttribute As String = "SchemaFillValues"

	''' <summary>
	''' Serializes use of the image library by the page image import and export.
	''' </summary>
	Friend ReadOnly _ImageLock As New Object

#End Region

#Region "Sections and dictionaries"

	''' <summary>
	''' Reads the Key=Value lines of one section into section, keys upper-cased, until a blank
	''' line, the next [Section] header or the end of the stream. The header is left unread.
	''' Returns False when the section holds no setting.
	''' </summary>
	Private Function ProcessSection(stream As StreamReader, section As Dictionary(Of String, String)) As Boolean
		If stream Is Nothing OrElse section Is Nothing Then Return False

		While Not stream.EndOfStream
			If stream.Peek() = AscW("["c) Then Exit While
			Dim line As String = stream.ReadLine()
			If String.IsNullOrWhiteSpace(line) Then Exit While
			Dim pair As String() = line.Split(New Char() {"="c}, 2)
			If pair.Length = 2 Then section(pair(0).Trim().ToUpperInvariant()) = pair(1)
		End While

		Return section.Count > 0
	End Function

	''' <summary>
	''' Reads a [Question] section into a new question of the last field read.
	''' </summary>
	Private Function ProcessQuestionSection(stream As StreamReader, template As Template) As Boolean
		If stream Is Nothing Then Throw New ArgumentNullException("stream")
		If template Is Nothing Then Throw New ArgumentNullException("template")

		Dim section As New Dictionary(Of String, String)()
		If Not ProcessSection(stream, section) Then Return False
		If Not template.Pages.Any() OrElse Not template.Pages.Last.Fields.Any() Then Throw New InvalidDataException(My.Resources.ExceptionFieldMissingQuestion)

		Dim field As Field = template.Pages.Last.Fields.Last
		Dim question As New Question()
		Dim choices As String = Nothing, codes As String = Nothing

		For Each setting In section
			Dim value As String = setting.Value
			Select Case setting.Key
				Case "ATTRIBUTES" : StringToDictionary(value.Trim(), question.Attributes, vbTab, "|")
				Case "QUESTIONTEXT" : question.QuestionText = value.Trim()
				Case "QUESTIONNAME" : question.QuestionName = value.Trim()
				Case "KEY" : If Not String.IsNullOrWhiteSpace(value) Then question.Key = value.Trim()
				Case "TAG" : question.Tag = value.Trim()
				Case "CHOICES" : choices = value
				Case "CODES" : codes = value
				Case "BLANKSFLAG" : question.BlanksFlag = CType(CInt(Val(value)), Template.BlanksFlag)
				Case "BLANKSRETURN" : question.BlanksReturn = value
				Case "DUPLICATERETURN" : question.DuplicateReturn = value
				Case "ERRORRETURN" : question.ErrorReturn = value
				Case "MULTSRETURN" : question.MultsReturn = value
				Case "MINMULTSALLOWED" : question.MinMultsAllowed = CType(CInt(Val(value)), Template.OMRMultipleResponses)
				Case "MULTSALLOWED" : question.MultsAllowed = CType(CInt(Val(value)), Template.OMRMultipleResponses)
				Case "DISCRIMINATE" : question.Discriminate = Val(value) <> 0
				Case "NACHOICE" : question.NAChoice = CInt(Val(value)) - 1
				Case "IDTYPE" : question.IDType = CType(CInt(Val(value)), Template.IDType)
				Case "IDVALUE" : question.IDValue = value.Trim()
				Case "IDADD" : question.IDAdd = Val(value) <> 0
				Case "REQUIRED" : question.Required = Val(value) <> 0
				Case "TALLY" : question.IsTallied = Val(value) <> 0
				Case "GRADE" : question.IsGradedObjective = Val(value) <> 0
				Case "CORRECT" : question.Points.CorrectResponse = InvariantStringToDouble(NumericStringToInvariantNumericString(value))
				Case "INCORRECT" : question.Points.IncorrectResponse = InvariantStringToDouble(NumericStringToInvariantNumericString(value))
				Case "EXTRACREDIT" : question.IsExtraCredit = Val(value) <> 0
				Case "NORESPONSE" : question.Points.NoResponse = InvariantStringToDouble(NumericStringToInvariantNumericString(value))
				Case "RESPONDENTID" : question.RespondentID = Val(value) <> 0
				Case "RUBRIC" : question.IsGradedRubric = Val(value) <> 0
				Case "SUBJECTIVEFIELD" : question.IsGradedSubjective = Val(value) <> 0
				Case "SUBJECTIVEPOINTS" : question.Points.SubjectiveMaximum = InvariantStringToDouble(NumericStringToInvariantNumericString(value))
				Case "TESTVERSIONID" : question.IsTestVersionIdentifier = Val(value) <> 0
			End Select
		Next

		' Codes are stored only for text OMR and image fields; otherwise they run 1, 2, 3...
		If Not String.IsNullOrEmpty(choices) Then
			If Not String.IsNullOrEmpty(codes) Then
				question.Answers.AddDelimitedStrings(choices, codes, vbTab)
			Else
				question.Answers.AddDelimitedStrings(choices, CChar(vbTab))
			End If
		End If

		field.Questions.Add(question, Nothing, Nothing)
		Return True
	End Function

	''' <summary>
	''' Writes the entries as key, keyValueDelimiter, value, joined by delimiter. With includeKeys
	''' False only the values are listed. Entries with an empty key or a Nothing value are left out.
	''' </summary>
	Friend Function DictionaryToString(Of T)(dictionary As IEnumerable(Of KeyValuePair(Of String, T)), delimiter As String, keyValueDelimiter As String, Optional includeKeys As Boolean = True) As String
		If dictionary Is Nothing Then Throw New ArgumentNullException("dictionary")

		Dim items As New List(Of String)
		For Each pair In dictionary
			If String.IsNullOrEmpty(pair.Key) OrElse pair.Value Is Nothing Then Continue For
			items.Add(If(includeKeys, pair.Key & keyValueDelimiter, String.Empty) & CStr(CObj(pair.Value)))
		Next
		Return String.Join(delimiter, items)
	End Function

	''' <summary>
	''' Adds each key, keyValueDelimiter, value piece of text to dictionary; a repeated key keeps its
	''' last value and pieces without the delimiter are skipped.
	''' </summary>
	Friend Sub StringToDictionary(Of T)(text As String, dictionary As IDictionary(Of String, T), delimiter As String, keyValueDelimiter As String)
		If dictionary Is Nothing Then Throw New ArgumentNullException("dictionary")
		If String.IsNullOrEmpty(text) Then Return

		For Each piece As String In Split(text, delimiter)
			Dim pair As String() = Split(piece, keyValueDelimiter, 2)
			If pair.Length = 2 AndAlso pair(0).Length > 0 Then dictionary(pair(0)) = CType(CObj(pair(1)), T)
		Next
	End Sub

	''' <summary>
	''' The file names a barcode delimiter in words; fields hold the character itself.
	''' </summary>
	Private ReadOnly BarcodeDelimiters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
		{"Comma", ","}, {"Pipe", "|"}, {"Semicolon", ";"}, {"Space", " "}, {"Tab", vbTab}}

	Private Function SetBarcodeDelimiter(delimiter As String) As String
		If delimiter Is Nothing Then Return String.Empty
		Dim character As String = Nothing
		If BarcodeDelimiters.TryGetValue(delimiter.Trim(), character) Then Return character
		Return delimiter
	End Function

	Private Function GetBarcodeDelimiter(delimiter As String) As String
		For Each pair In BarcodeDelimiters
			If pair.Value = delimiter Then Return pair.Key
		Next
		Return delimiter
	End Function

	''' <summary>
	''' A free .omr name in directory.
	''' </summary>
	Private Function GetRandomTemplateName(directory As String) As String
		Dim name As String
		Do
			name = Path.Combine(directory, Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) & TemplateFileExtension)
		Loop While File.Exists(name)
		Return name
	End Function

#End Region

#Region "Database settings"

	' The three parts of the Triple-DES key that protects the database settings in template files.
	Private Const DBKey1 As String = "Template.Field.DB"
	Private Const DBKey2 As String = TemplateKeyCode
	Private Const DBKey3 As String = TemplateFileExtension

	''' <summary>
	''' Encrypts a database setting as hex text. Unicode text is carried as UnicodeToHex text, which
	''' the file's DBUnicode flag tells the reader. TDes works only once the licence library has
	''' accepted its key.
	''' </summary>
	Private Function Encrypt(text As String) As String
		If String.IsNullOrEmpty(text) Then Return String.Empty
		Dim des As New TDes("YOUR_PUBLIC_KEY")
		Return des.Encrypt(If(TDes.IsUnicodeInUse(), TDes.UnicodeToHex(text), text), DBKey1, DBKey2, DBKey3)
	End Function

	Private Function Decrypt(text As String) As String
		If String.IsNullOrEmpty(text) Then Return String.Empty
		Dim des As New TDes("YOUR_PUBLIC_KEY")
		Return des.Decrypt(text.Trim(), DBKey1, DBKey2, DBKey3)
	End Function

#End Region

#Region "Page images"

	''' <summary>
	''' Hands an image to the recognition engine, as 8-bit greyscale. Resolutions and sizes of 0
	''' are taken from the file.
	''' </summary>
	Friend Function LoadImage(imageFile As String, Optional xResolution As Short = 0, Optional yResolution As Short = 0, Optional imageWidth As Short = 0, Optional imageHeight As Short = 0) As Boolean
		If Not File.Exists(imageFile) Then Return False

		Dim greyFile As String = Path.GetTempFileName()
		Try
			Using source As New Bitmap(imageFile)
				If xResolution <= 0 Then xResolution = CShort(Math.Round(source.HorizontalResolution))
				If yResolution <= 0 Then yResolution = CShort(Math.Round(source.VerticalResolution))
				If imageWidth <= 0 Then imageWidth = CShort(source.Width)
				If imageHeight <= 0 Then imageHeight = CShort(source.Height)
				WriteGreyscale(source, greyFile)
			End Using
			Return Externs.CLoadImage(greyFile, xResolution, yResolution, imageWidth, imageHeight)
		Finally
			TryDeleteFileSystemPath(greyFile)
		End Try
	End Function

	' Writes the image as a binary PGM file, the form the engine reads.
	Private Sub WriteGreyscale(source As Bitmap, fileName As String)
		Using image As New Bitmap(source.Width, source.Height, PixelFormat.Format32bppArgb)
			Using g As Graphics = Graphics.FromImage(image)
				g.Clear(Color.White)
				g.DrawImage(source, 0, 0, source.Width, source.Height)
			End Using
			Dim data As BitmapData = image.LockBits(New Rectangle(0, 0, image.Width, image.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
			Dim bgra(data.Stride * image.Height - 1) As Byte
			Marshal.Copy(data.Scan0, bgra, 0, bgra.Length)
			image.UnlockBits(data)

			Dim grey(image.Width * image.Height - 1) As Byte
			For y As Integer = 0 To image.Height - 1
				For x As Integer = 0 To image.Width - 1
					Dim i As Integer = y * data.Stride + x * 4
					grey(y * image.Width + x) = CByte((CInt(bgra(i)) * 114 + CInt(bgra(i + 1)) * 587 + CInt(bgra(i + 2)) * 299) \ 1000)
				Next
			Next
			Using output As New FileStream(fileName, FileMode.Create, FileAccess.Write)
				Dim header As Byte() = System.Text.Encoding.ASCII.GetBytes(String.Format(Globalization.CultureInfo.InvariantCulture, "P5 {0} {1} 255" & vbLf, image.Width, image.Height))
				output.Write(header, 0, header.Length)
				output.Write(grey, 0, grey.Length)
			End Using
		End Using
	End Sub

	''' <summary>
	''' Saves a black-and-white copy of the page image in which the page's drop-out colour is
	''' removed, and returns its path (the caller deletes it); an empty string when the page has no
	''' image.
	''' </summary>
	Friend Function ConvertToBW(page As Page) As String
		If page Is Nothing Then Throw New ArgumentNullException("page")
		If Not File.Exists(page.ImageFile) Then Return String.Empty

		Dim result As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".png")
		Dim threshold As Integer = Math.Max(0, Math.Min(100, page.DropOutThreshold)) * 255 \ 100
		Using source As New Bitmap(page.ImageFile)
			Using image As New Bitmap(source.Width, source.Height, PixelFormat.Format32bppArgb)
				image.SetResolution(source.HorizontalResolution, source.VerticalResolution)
				Using g As Graphics = Graphics.FromImage(image)
					g.Clear(Color.White)
					g.DrawImage(source, 0, 0, source.Width, source.Height)
				End Using
				For y As Integer = 0 To image.Height - 1
					For x As Integer = 0 To image.Width - 1
						Dim c As Color = image.GetPixel(x, y)
						Dim dark As Boolean = (CInt(c.R) * 299 + CInt(c.G) * 587 + CInt(c.B) * 114) \ 1000 < 128
						' A pixel whose drop-out channel stands above the others by the
						' threshold is printed form colour, not a mark.
						If dark OrElse page.DropOutColor <> Template.DropOutColor.None Then
							If IsDropOut(c, page.DropOutColor, threshold) Then dark = False
						End If
						image.SetPixel(x, y, If(dark, Color.Black, Color.White))
					Next
				Next
				image.Save(result, ImageFormat.Png)
			End Using
		End Using
		Return result
	End Function

	Private Function IsDropOut(c As Color, colour As Template.DropOutColor, threshold As Integer) As Boolean
		If (colour And Template.DropOutColor.Red) <> 0 AndAlso CInt(c.R) - Math.Max(CInt(c.G), CInt(c.B)) > threshold Then Return True
		If (colour And Template.DropOutColor.Green) <> 0 AndAlso CInt(c.G) - Math.Max(CInt(c.R), CInt(c.B)) > threshold Then Return True
		If (colour And Template.DropOutColor.Blue) <> 0 AndAlso CInt(c.B) - Math.Max(CInt(c.R), CInt(c.G)) > threshold Then Return True
		Return False
	End Function

	''' <summary>
	''' Fills in the size and resolution of every page image that lacks them.
	''' </summary>
	Friend Sub SetTemplateImageAttributes(template As Template)
		If template Is Nothing Then Throw New ArgumentNullException("template")
		For Each page As Page In template.Pages.Values
			If (page.ImageWidth = 0 OrElse page.ImageHeight = 0 OrElse page.XDPI = 0 OrElse page.YDPI = 0) AndAlso File.Exists(page.ImageFile) Then
				Using image As New Bitmap(page.ImageFile)
					page.ImageWidth = image.Width
					page.ImageHeight = image.Height
					page.XDPI = CInt(image.HorizontalResolution)
					page.YDPI = CInt(image.VerticalResolution)
				End Using
			End If
		Next
	End Sub

	''' <summary>
	''' Counts the ink pixels of the whole loaded page image into FilledPixels; -1 when the page's
	''' size or resolution is unknown or the engine fails.
	''' </summary>
	Friend Function CalculateFilledPixels(page As Page) As Boolean
		If page Is Nothing Then Throw New ArgumentNullException("page")
		page.FilledPixels = -1
		If page.ImageWidth <= 0 OrElse page.ImageHeight <= 0 OrElse page.XDPI <= 0 OrElse page.YDPI <= 0 Then Return False

		Dim filled As Integer
		Dim width As Short = CShort(page.ImageWidth * (100 / page.XDPI))
		Dim height As Short = CShort(page.ImageHeight * (100 / page.YDPI))
		If Externs.CCheckImage(0, 0, width, height, filled) <> 0 Then Return False
		page.FilledPixels = filled
		Return True
	End Function

	''' <summary>
	''' Registers an auto-detected image field on the loaded image: FillValue becomes its ink pixel
	''' count. Returns the engine's code, 0 for success.
	''' </summary>
	Friend Function RegisterImage(field As ImageField) As Short
		If field Is Nothing Then Throw New ArgumentNullException("field")
		Dim fillValue As Integer
		Dim result As Short = Externs.CCheckImage(field.Left, field.Top, field.Right, field.Bottom, fillValue)
		If result = 0 Then field.FillValue = fillValue
		Return result
	End Function

	''' <summary>
	''' Registers an OMR field on the loaded image: its bubble layout (Extra) is measured from the
	''' marks found in each cell. With calculateFillValues, each bubble's percent filled is kept,
	''' row by row, in the field's SchemaFillValues attribute. Returns the engine's code, 0 for
	''' success; on failure the field is left as it was.
	''' </summary>
	Friend Function RegisterOMR(field As OMRField, Optional calculateFillValues As Boolean = False) As Integer
		If field Is Nothing Then Throw New ArgumentNullException("field")
		Dim extra(field.NumCols + field.NumRows + 4) As Short
		Dim result As Short
		If calculateFillValues Then
			Dim fill(field.NumRows - 1, field.NumCols - 1) As Short
			result = Externs.CCheckOMRFill(field.NumRows, field.NumCols, field.Left, field.Top, field.Right, field.Bottom, extra, fill)
			If result = 0 Then field.Attributes(SchemaFillValuesAttribute) = String.Join(vbTab, fill.Cast(Of Short)())
		Else
			result = Externs.CCheckOMR(field.NumRows, field.NumCols, field.Left, field.Top, field.Right, field.Bottom, extra)
		End If
		If result = 0 Then
			field.Extra.Clear()
			field.Extra.AddRange(extra)
		End If
		Return result
	End Function

	''' <summary>
	''' Moves the page's fields onto its scanned image. Each registered OMR field is shifted by the
	''' offset at which its bubble layout best matches the image; fields of other kinds follow the
	''' first OMR field's shift. Fields that cannot be matched stay where they are.
	''' </summary>
	Friend Function AlignPage(page As Page, xResolution As Integer, yResolution As Integer) As Boolean
		If page Is Nothing Then Throw New ArgumentNullException("page")
		If Not File.Exists(page.ImageFile) Then Throw New InvalidOperationException(String.Format(Globalization.CultureInfo.InvariantCulture, My.Resources.ExceptionInvalidTemplatePageImage, page.ReturnIndex() + 1))
		If xResolution <= 0 OrElse yResolution <= 0 Then Throw New ArgumentException(String.Format(Globalization.CultureInfo.InvariantCulture, My.Resources.ExceptionInvalidArgument, "xResolution"))

		SyncLock Template.ImageLock
			Try
				If Not LoadImage(page.ImageFile, CShort(xResolution), CShort(yResolution), CShort(page.ImageWidth), CShort(page.ImageHeight)) Then
					Throw New InvalidOperationException(String.Format(Globalization.CultureInfo.InvariantCulture, My.Resources.ExceptionInvalidTemplatePageImage, page.ReturnIndex() + 1))
				End If

				Dim pageOffsetX, pageOffsetY As Integer
				Dim pageOffsetFound As Boolean
				Dim omrFields = page.Fields.Values.OfType(Of OMRField)().Where(Function(f) f.IsRegistered()).ToList()
				For Each field As OMRField In omrFields
					Dim xOffset, yOffset As Short
					If AlignOMRField(xResolution, field, xOffset, yOffset) Then
						Dim alignX As Integer = CInt(xOffset / (xResolution / 100))
						Dim alignY As Integer = CInt(yOffset / (yResolution / 100))
						ApplyOffsets(field, alignX, alignY)
						If Not pageOffsetFound Then pageOffsetX = alignX : pageOffsetY = alignY : pageOffsetFound = True
					End If
				Next
				For Each field As Field In page.Fields.Values
					If Not omrFields.Contains(TryCast(field, OMRField)) Then ApplyOffsets(field, pageOffsetX, pageOffsetY)
				Next
			Finally
				Externs.CUnloadImage()
			End Try
		End SyncLock

		Return True
	End Function

#End Region

End Module
