' Helpers for OMR templates: aligning and linking OMR fields, loading template files, making file
' backups and detecting text encodings. Linking runs LinkOMR, which checks the range with
' AllowLink, takes a new group number from NextLink and renumbers answer codes through ResetCodes.
' Loading goes from a path, stream or byte array into one private line parser that hands each
' bracketed section to its section processor. A path may name a plain template or a
' password-protected Ionic.Zip archive, which is unpacked into temporary folders that are removed
' afterwards.
Imports System.IO
Imports System.Text
Imports Zalbevio.Remark.My.Resources
Imports Ionic.Zip

Partial Friend Module Utilities

	Private Const TemplateFileExtension As String = ".omr"

	''' <summary>
	''' Calls Externs.CAlignOMRField up to four times, raising largestWhite after each failed
	''' attempt. It returns True only when the last attempt made returns 0. xOffset and yOffset are
	''' handed to every attempt.
	''' </summary>
	Private Function AlignOMRField(resolution As Integer, field As OMRField, ByRef xOffset As Short, ByRef yOffset As Short) As Boolean
		Dim retCode As Short
		Dim largestWhite As Short

		If field Is Nothing Then Throw New ArgumentNullException("field")
		If field.RecognitionType <> RecognitionType.OMR Then Throw New InvalidOperationException

		' The statistics array is sized columns first, then rows, matching the argument order the
		' external call receives.
		Dim Stats(field.NumCols - 1, field.NumRows - 1) As rooReadMark
		Dim FieldExtra() As Short = field.Extra.ToArray
		' The first attempt runs with largestWhite at its default of 0.
		retCode = Externs.CAlignOMRField(field.NumRows, field.NumCols, field.Left, field.Top, field.Right, field.Bottom, largestWhite, xOffset, yOffset, Stats, FieldExtra)

		If (retCode <> 0) Then
			' Each retry starts from a fresh copy of field.Extra, so anything written into the
			' array by a failed attempt is not carried over.
			FieldExtra = field.Extra.ToArray
			' The retry widths grow from resolution / 8. For example, at 200 the attempts use 0,
			' 25, 50 and 100. CShort rounds half to even, so 300 / 8 = 37.5 becomes 38.
			largestWhite = CShort(resolution / 8)
			retCode = Externs.CAlignOMRField(field.NumRows, field.NumCols, field.Left, field.Top, field.Right, field.Bottom, largestWhite, xOffset, yOffset, Stats, FieldExtra)
			If (retCode <> 0) Then
				FieldExtra = field.Extra.ToArray
				largestWhite = CShort(largestWhite + largestWhite)
				retCode = Externs.CAlignOMRField(field.NumRows, field.NumCols, field.Left, field.Top, field.Right, field.Bottom, largestWhite, xOffset, yOffset, Stats, FieldExtra)
				If (retCode <> 0) Then
					FieldExtra = field.Extra.ToArray
					largestWhite = CShort(largestWhite + largestWhite)
					retCode = Externs.CAlignOMRField(field.NumRows, field.NumCols, field.Left, field.Top, field.Right, field.Bottom, largestWhite, xOffset, yOffset, Stats, FieldExtra)
				End If
			End If
		End If

		Return retCode = 0
	End Function

	''' <summary>
	''' Each edge is converted through Val to Double, shifted, then narrowed with CShort. For
	''' example, Left 100 with xOffset -5 becomes 95, and a result outside the Short range raises an
	''' OverflowException.
	''' </summary>
	Public Sub ApplyOffsets(field As Field, xOffset As Integer, yOffset As Integer)
		field.Left = CShort(Val(field.Left) + xOffset)
		field.Top = CShort(Val(field.Top) + yOffset)
		field.Right = CShort(Val(field.Right) + xOffset)
		field.Bottom = CShort(Val(field.Bottom) + yOffset)
	End Sub

	''' <summary>
	''' Returns 0 for an unlinked field. For a linked field it counts the OMR fields in field.Fields
	''' whose LinkGroup equals this field's group.
	''' </summary>
	Friend Function LinkCount(field As OMRField) As Integer
		If field Is Nothing Then Throw New ArgumentNullException("field")

		GetPage(field, True)
		Dim count As Integer
		If field.IsLinked Then
			Dim linkGroup As Integer = field.LinkGroup
			count = (From f In field.Fields.Values Where f.RecognitionType = RecognitionType.OMR Select linkField = CType(f, OMRField) Where linkField.LinkGroup = linkGroup).Count
		End If
		Return count
	End Function

	''' <summary>
	''' Never returns False: any rule the range breaks raises an ArgumentException. Both indexes
	''' must exist, and the end must be strictly after the start, so at least two fields are needed.
	''' </summary>
	Friend Function AllowLink(page As Page, startFieldIndex As Integer, endFieldIndex As Integer) As Boolean
		Dim startField As OMRField
		If (Not page.Fields.Exists(startFieldIndex) OrElse Not page.Fields.Exists(endFieldIndex)) _
         Then Throw New ArgumentException(ExceptionInvalidFieldIndex)
		If (endFieldIndex <= startFieldIndex) Then Throw New ArgumentException(ExceptionInvalidFieldIndex)

		If (page.Fields.Item(startFieldIndex).RecognitionType <> RecognitionType.OMR) Then Throw New ArgumentException(ExceptionInvalidLinkRecognitionType)
		startField = CType(page.Fields.Item(startFieldIndex), OMRField)

		' The start field is compared with itself on the first pass. This means a Boolean start
		' field is rejected at once, and every field must match it in data type, field type and
		' read state.
		For fieldIndex As Integer = startFieldIndex To endFieldIndex
			Dim field As OMRField

			If (page.Fields.Item(fieldIndex).RecognitionType <> RecognitionType.OMR) Then Throw New ArgumentException(ExceptionInvalidLinkRecognitionType)

			field = CType(page.Fields.Item(fieldIndex), OMRField)
			If (startField.DataType <> field.DataType) Then Throw New ArgumentException(ExceptionInvalidLinkDataType)
			If (startField.Type <> field.Type) Then Throw New ArgumentException(ExceptionInvalidLinkFieldType)
			If (startField.Read <> field.Read) Then Throw New ArgumentException(ExceptionInvalidLinkFieldReadState)

			Select Case startField.Type
				' Only Mult, List and Rank need equal question counts. Other types, such as Grid,
				' skip that check.
				Case OMRFieldType.Mult, OMRFieldType.List, OMRFieldType.Rank
					If (startField.Questions.Count <> field.Questions.Count) Then Throw New ArgumentException(ExceptionInvalidLinkQuestionCount)
				Case OMRFieldType.Boolean
					Throw New ArgumentException(ExceptionInvalidLinkBooleanFieldType)
			End Select
		Next

		Return True
	End Function

	''' <summary>
	''' Joins the fields from startFieldIndex to endFieldIndex on one page into a new link group and
	''' returns its number. Every field takes the start field's name, and only the first is marked
	''' LinkStart.
	''' </summary>
	Friend Function LinkOMR(template As Template, pageIndex As Integer, startFieldIndex As Integer, endFieldIndex As Integer) As Integer
		Dim nextLinkGroup As Integer
		Dim clearNAChoice As Boolean
		Dim delimStr() As String

		Dim naChoiceFieldIndex As Integer = -1
		Dim naChoiceQuestionIndex As Integer = -1
		If (AllowLink(template.Pages.Item(pageIndex), startFieldIndex, endFieldIndex)) Then
			nextLinkGroup = NextLink(template)
			Dim startField As OMRField = CType(template.Pages.Item(pageIndex).Fields.Item(startFieldIndex), OMRField)
			Dim codeString(startField.Questions.Count - 1) As String

			For fieldIndex As Integer = startFieldIndex To endFieldIndex
				Dim field As OMRField = CType(template.Pages.Item(pageIndex).Fields.Item(fieldIndex), OMRField)

				field.LinkGroup = nextLinkGroup
				field.LinkStart = (fieldIndex = startFieldIndex)
				field.FieldName = startField.FieldName
				For questionIndex As Integer = 0 To field.Questions.Count - 1
					' SelectBest is kept only on Grid fields. Linked fields of any other type fall
					' back to None.
					If (field.Questions(questionIndex).MultsAllowed = OMRMultipleResponses.SelectBest) Then
						field.Questions(questionIndex).MultsAllowed = If(field.Type = OMRFieldType.Grid, field.Questions(questionIndex).MultsAllowed, OMRMultipleResponses.None)
					End If
					' Records the first question in the range whose NAChoice points at an
					' existing answer (1 to Answers.Count).
					If (naChoiceFieldIndex = -1 AndAlso naChoiceQuestionIndex = -1 AndAlso field.Questions(questionIndex).NAChoice > 0 AndAlso field.Questions(questionIndex).NAChoice <= field.Questions(questionIndex).Answers.Count) Then
						naChoiceFieldIndex = fieldIndex
						naChoiceQuestionIndex = questionIndex
					End If
				Next

				Select Case field.Type
					Case OMRFieldType.Mult, OMRFieldType.Boolean, OMRFieldType.List, OMRFieldType.Rank
						If (field.DataType = DataType.Text) Then
							For questionIndex As Integer = 0 To field.Questions.Count - 1
								' For Text data, the codes for question N of every linked field
								' are joined into codeString(N), separated by tabs. This lets
								' duplicates be found across the whole link.
								codeString(questionIndex) = codeString(questionIndex) & field.Questions(questionIndex).Answers.CodesAsString(vbTab, False) & vbTab
							Next
						End If
				End Select
			Next

			Select Case startField.Type
				Case OMRFieldType.Mult, OMRFieldType.Boolean, OMRFieldType.List, OMRFieldType.Rank
					If (startField.DataType = DataType.Text) Then
						For questionIndex As Integer = 0 To startField.Questions.Count - 1
							If (codeString(questionIndex).Length > 0) Then
								Dim codeIndex As Integer = 1
								Dim duplicate As Boolean = False
								' The trailing tab added after the last field is removed, so Split
								' does not produce an extra empty entry.
								codeString(questionIndex) = codeString(questionIndex).TrimEnd(New Char() {CChar(vbTab)})

								delimStr = Split(codeString(questionIndex), vbTab)
								For i As Integer = 0 To delimStr.GetUpperBound(0)
									For j As Integer = i + 1 To delimStr.GetUpperBound(0)
										' The comparison ignores case and skips empty codes. For
										' example, "Y" in one field and "y" in another count as
										' duplicates, while two empty codes do not.
										If (String.Compare(delimStr(i), delimStr(j), StringComparison.InvariantCultureIgnoreCase) = 0 AndAlso delimStr(i) <> String.Empty) Then
											duplicate = True
											Exit For
										End If
									Next
									If (duplicate) Then
										Exit For
									End If
								Next

								' On a duplicate, every answer of this question across the linked
								' fields is numbered again in one sequence. For example, two
								' fields with two answers each get codes 1, 2, 3, 4.
								If (duplicate) Then
									For fieldIndex As Integer = startFieldIndex To endFieldIndex
										codeIndex += ResetCodes(template.Pages(pageIndex).Fields(fieldIndex).Questions(questionIndex), codeIndex)
									Next
								End If
							End If

							' After the field holding the recorded NAChoice question, later fields
							' in the range have NAChoice set to 0 at that question index. Fields
							' before it, and the recorded field itself, keep theirs.
							clearNAChoice = False
							For fieldIndex As Integer = startFieldIndex To endFieldIndex
								If (clearNAChoice) Then
									template.Pages(pageIndex).Fields(fieldIndex).Questions(questionIndex).NAChoice = 0
								End If
								If (fieldIndex = naChoiceFieldIndex AndAlso questionIndex = naChoiceQuestionIndex) Then
									clearNAChoice = True
								End If
							Next
						Next
					End If
			End Select
		End If
		Return nextLinkGroup
	End Function

	''' <summary>
	''' Returns one more than the highest LinkGroup of any OMR field on any page, or 1 when none is
	''' set. For example, groups 0, 2 and 3 give 4.
	''' </summary>
	Friend Function NextLink(template As Template) As Integer
		Dim nextLinkGroup As Integer = 1
		Dim linkGroup As Integer

		For Each page As Page In template.Pages.Values
			For Each field As Field In page.Fields.Values
				If (field.RecognitionType = RecognitionType.OMR AndAlso CType(field, OMRField).LinkGroup > linkGroup) Then
					linkGroup = CType(field, OMRField).LinkGroup
				End If
			Next
		Next
		If (linkGroup >= nextLinkGroup) Then nextLinkGroup = linkGroup + 1
		Return nextLinkGroup
	End Function

	''' <summary>
	''' Numbers the answers in collection order, starting at codeIndex, and returns how many were
	''' numbered so the caller can continue the sequence. For example, codeIndex 3 with two answers
	''' assigns 3 and 4 and returns 2.
	''' </summary>
	Private Function ResetCodes(question As Question, codeIndex As Integer) As Integer

		For Each answer As Answer In question.Answers.Values
			answer.Code = codeIndex
			codeIndex += 1
		Next

		Return question.Answers.Count
	End Function

	''' <summary>
	''' Parses an in-memory template with the reader's default encoding handling and forEdit set to
	''' False.
	''' </summary>
	Friend Function ReadTemplate(byteArr() As Byte, template As Template) As Boolean
		Dim success As Boolean
		Using memStream As New MemoryStream(byteArr)
			Using streamReader As New StreamReader(memStream)
				success = ReadTemplate(streamReader, template, False)
			End Using
		End Using
		Return success
	End Function

	Friend Function ReadTemplate(stream As Stream, template As Template, forEdit As Boolean) As Boolean
		Dim success As Boolean
		' Disposing the reader also closes the stream passed in, so the caller cannot reuse it
		' afterwards.
		Using streamReader As StreamReader = New StreamReader(stream)
			success = ReadTemplate(streamReader, template, forEdit)
		End Using
		Return success
	End Function

	''' <summary>
	''' Reads the template line by line. Each section processor reads further lines from the same
	''' reader. A processor returning False ends the loop, but the checks after the loop still run.
	''' The method either returns True or throws.
	''' </summary>
	Private Function ReadTemplate(streamReader As StreamReader, template As Template, forEdit As Boolean) As Boolean
		Dim lastLinkGroup As Integer
		Dim linkGroup As Integer
		Dim linkFieldCount As Integer
		Dim insideLink As Boolean
		Dim includeQuestionSection As Boolean

		If streamReader Is Nothing Then Throw New ArgumentNullException("streamReader")
		If template Is Nothing Then Throw New ArgumentNullException("template")

		template.Clear()
		' Version and CompatibleVersion start at "0", so a template with no version set is
		' rejected as unsupported below.
		template.Version = CStr(0)
		template.CompatibleVersion = CStr(0)
		While Not streamReader.EndOfStream
			Dim templateLine As String = streamReader.ReadLine
			If (templateLine Is Nothing OrElse String.IsNullOrWhiteSpace(templateLine)) Then
				Continue While
			End If
			' Section headers are matched after trimming and upper-casing, so "[field]" is read
			' the same as "[FIELD]". Lines that are not recognised headers are ignored here.
			Select Case templateLine.Trim.ToUpperInvariant
				Case "[FORM]"
					If Not ProcessFormSection(streamReader, template, forEdit) Then
						Exit While
					End If
				Case "[PAGE]"
					If Not ProcessPageSection(streamReader, template) Then
						Exit While
					End If
				Case "[LINK]", "[JOIN]"
					If Not ProcessLinkSection(streamReader, template, linkFieldCount) Then
						Exit While
					End If
					' Each link header takes the next group number in file order (1, 2, ...).
					' insideLink is True only for the first field after the header, because every
					' field section resets it.
					insideLink = (linkFieldCount > 1)
					lastLinkGroup += 1
					linkGroup = lastLinkGroup
				Case "[FIELD]"
					If Not ProcessFieldSection(streamReader, template, insideLink, linkGroup, forEdit, includeQuestionSection) Then
						Exit While
					End If
					' The field receives linkGroup before the count is lowered. For example, after
					' a link with a count of 3, the next three fields get the group and the fourth
					' gets 0.
					If (linkFieldCount > 0) Then
						linkFieldCount -= 1
					Else
						linkGroup = 0
					End If
					' linkGroup returns to 0 once the link's field count is used up.
					If (linkFieldCount = 0) Then
						linkGroup = 0
					End If
					insideLink = False
				Case "[QUESTION]"
					' Question sections are skipped unless includeQuestionSection, which is handed
					' to ProcessFieldSection, is True.
					If (includeQuestionSection AndAlso Not ProcessQuestionSection(streamReader, template)) Then
						Exit While
					End If
			End Select
		End While

		' Val reads the leading number, so "1.5" passes here and "0.9" fails. Empty pages, fields
		' or items are accepted only when forEdit is True.
		If (Val(template.Version) < 1.0) Then Throw New NotSupportedException(ExceptionUnsupportedTemplate)
		If (template.Pages.Count = 0 AndAlso Not forEdit) Then Throw New Exception(ExceptionNoTemplatePages)
		If (template.FieldCount = 0 AndAlso Not forEdit) Then Throw New Exception(ExceptionNoTemplateFields)
		If (template.ItemCount(Page.rooItemAttribute.None) = 0 AndAlso Not forEdit) Then Throw New Exception(ExceptionNoTemplateItems)
		If Val(template.CompatibleVersion) > 9.0 Then Throw New NotSupportedException(ExceptionIncompatibleTemplate)

		Return True
	End Function

	''' <summary>
	''' Compares the file's folder, plus a trailing separator and cut to the temp path's length,
	''' with the temp path, ignoring case. Files in subfolders of the temp folder therefore count as
	''' temporary.
	''' </summary>
	Private Function IsTempFile(fileName As String) As Boolean
		Dim tempFolderPath As String
		Dim fileFolderPath As String

		tempFolderPath = Path.GetTempPath
		fileFolderPath = Left(Path.GetDirectoryName(fileName) & Path.DirectorySeparatorChar, tempFolderPath.Length)
		Return String.Compare(tempFolderPath, fileFolderPath, StringComparison.InvariantCultureIgnoreCase) = 0
	End Function


	''' <summary>
	''' Copies sourceFile to "&lt;name&gt;.old", or to the first of "&lt;name&gt;.old1",
	''' "&lt;name&gt;.old2" and so on that is not taken. It returns the copy's path, or an empty
	''' string when the source is missing or in the temp folder.
	''' </summary>
	Friend Function FileBackup(sourceFile As String, Optional deleteSource As Boolean = False, Optional retryMax As Integer = 20) As String
		Dim destinationFile As String = String.Empty
		Dim exception As Exception
		Dim itteration As Integer
		Dim backupPath As String
		Dim fileNumber As Integer

		If File.Exists(sourceFile) Then
			exception = Nothing
			If Not IsTempFile(sourceFile) Then
				backupPath = Path.Combine(Path.GetDirectoryName(sourceFile), Path.GetFileName(sourceFile) & ".old")
				destinationFile = backupPath
				While File.Exists(destinationFile) Or Directory.Exists(destinationFile)
					fileNumber += 1
					destinationFile = backupPath & CStr(fileNumber)
				End While
				' A failed copy is retried every 100 ms. After retryMax retries, the first
				' exception seen is thrown. The default of 20 allows 21 attempts, about two
				' seconds in total.
				While True
					Try
						File.Copy(sourceFile, destinationFile, True)
					Catch ex As Exception
						If (exception Is Nothing) Then exception = ex
						itteration += 1
						If (itteration > retryMax) Then Throw exception
						Threading.Thread.Sleep(100)
						Continue While
					End Try
					Exit While
				End While
			End If

			' The source is deleted with the same retry rule, even when no backup copy was made.
			If (deleteSource) Then
				itteration = 0
				exception = Nothing
				While True
					Try
						File.Delete(sourceFile)
					Catch ex As Exception
						If (exception Is Nothing) Then exception = ex
						itteration += 1
						If (itteration > retryMax) Then Throw exception
						Threading.Thread.Sleep(100)
						Continue While
					End Try
					Exit While
				End While
			End If
		End If

		Return destinationFile
	End Function

	''' <summary>
	''' Reads at most the first four bytes. A shorter file leaves the remaining bytes as zero.
	''' </summary>
	Friend Function DetectEncodingFromByteOrderMark(fileName As String) As Encoding
		Dim dataArr As Byte() = New Byte(4 - 1) {}

		Using fileStream As Stream = File.OpenRead(fileName)
			fileStream.Read(dataArr, 0, dataArr.Length)
		End Using

		Return DetectEncodingFromByteOrderMark(dataArr)
	End Function

	Friend Function DetectEncodingFromByteOrderMark(dataArr() As Byte) As Encoding
		' Takes the first encoding in Encoding.GetEncodings order whose preamble matches, and
		' falls back to Encoding.Default. When one preamble is a prefix of another, whichever
		' encoding is listed first wins.
		Dim encode As Encoding = (From _EncodingInfo As EncodingInfo In Encoding.GetEncodings() Select _EncodingInfo.GetEncoding()).FirstOrDefault(Function(d) DataStartsWithByteOrderMark(dataArr, d))
		If (encode Is Nothing) Then encode = Encoding.Default
		Return encode
	End Function

	Friend Function DataStartsWithByteOrderMark(dataArr() As Byte, encoding As Encoding) As Boolean
		Dim bytesStartWithMarker As Boolean
		Dim preambleBytesArr As Byte() = encoding.GetPreamble()

		If (preambleBytesArr.Length > 0) Then
			' Zip stops at the shorter array, so only as many bytes as both arrays hold are
			' compared. Encodings with no preamble never match.
			bytesStartWithMarker = dataArr.Zip(preambleBytesArr, Function(x As Byte, y As Byte) x = y).All(Function(x As Boolean) x)
		Else
			bytesStartWithMarker = False
		End If
		Return bytesStartWithMarker
	End Function


	''' <summary>
	''' Keeps drawing random names under the temp path until one is used by neither a file nor a
	''' folder, then creates that folder.
	''' </summary>
	Private Function CreateRandomTempDirectory() As String
		Dim folderPath As String
		Dim directoryInfo As DirectoryInfo

		Do
			folderPath = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
		Loop While Directory.Exists(folderPath) OrElse File.Exists(folderPath)

		directoryInfo = Directory.CreateDirectory(folderPath)
		If (directoryInfo Is Nothing) Then Throw New Exception(ExceptionCreateTempDirectory)

		Return folderPath
	End Function


	''' <summary>
	''' Returns True only when the template text, or the first .omr file extracted from a zip
	''' template, starts with the Encoding.Unicode byte order mark. A missing file gives False.
	''' </summary>
	Friend Function IsUnicodeTemplate(templateFile As String) As Boolean
		Dim isUnicode As Boolean

		If Not File.Exists(templateFile) Then
			isUnicode = False
		ElseIf Not ZipFile.IsZipFile(templateFile) Then
			isUnicode = (DetectEncodingFromByteOrderMark(templateFile) Is Encoding.Unicode)
		Else
			Dim sourceDirectory As String = CreateRandomTempDirectory()
			' The archive is opened from a temporary copy rather than the original file. Both the
			' copy and the extraction folder are deleted in the Finally block.
			Dim sourceTemplateFile As String = Path.GetTempFileName
			Try
				Dim templateTextFile As String
				File.Copy(templateFile, sourceTemplateFile, True)

				Using sourceArchive As New ZipFile(sourceTemplateFile)
					sourceArchive.Encryption = EncryptionAlgorithm.PkzipWeak
					sourceArchive.Password = TemplateKeyCode
					sourceArchive.ExtractSelectedEntries(String.Format("name = *{0}", TemplateFileExtension), Nothing, sourceDirectory, ExtractExistingFileAction.OverwriteSilently)
				End Using

				templateTextFile = Directory.GetFiles(sourceDirectory, String.Format("*{0}", TemplateFileExtension)).FirstOrDefault
				If Not File.Exists(templateTextFile) Then
					isUnicode = False
				Else
					isUnicode = (DetectEncodingFromByteOrderMark(templateTextFile) Is Encoding.Unicode)
				End If
			Finally
				TryDeleteFileSystemPath(sourceDirectory)
				TryDeleteFileSystemPath(sourceTemplateFile)
			End Try
		End If
		Return isUnicode
	End Function

	''' <summary>
	''' Loads a template from a plain file or a zip archive and returns True on success.
	''' template.FileName is set to the original path, not to any temporary copy. When editing a
	''' zip, page images are attached from the extracted files.
	''' </summary>
	<Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining Or Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
	Friend Function ReadTemplate(fileName As String, template As Template, forEdit As Boolean) As Boolean
		Dim success As Boolean
		Dim templateFile As String = String.Empty
		Dim expandFolder As String = String.Empty

		Try
			If (Not File.Exists(fileName)) Then
				Throw New ArgumentException(ExceptionTemplateDoesNotExist)
			End If
			If (template Is Nothing) Then
				Throw New ArgumentNullException("template")
			End If

			Dim sourceFile As String = fileName
			' Parsing works on a temporary copy, so clearing the read-only attribute below never
			' touches the caller's file.
			templateFile = Path.GetTempFileName
			File.Copy(fileName, templateFile, True)

			Dim isZip As Boolean = ZipFile.IsZipFile(templateFile)

			If (isZip) Then
				fileName = String.Empty
				expandFolder = CreateRandomTempDirectory()
				Using archive As New ZipFile(templateFile)
					archive.Encryption = EncryptionAlgorithm.PkzipWeak
					archive.Password = TemplateKeyCode
					' When editing, every entry is extracted so page images are available.
					' Otherwise only .omr entries are extracted, and the first one found is
					' parsed.
					archive.ExtractSelectedEntries(If(forEdit, "name = *.*", String.Format("name = *{0}", TemplateFileExtension)), Nothing, expandFolder, ExtractExistingFileAction.OverwriteSilently)
					fileName = Directory.GetFiles(expandFolder, String.Format("*{0}", TemplateFileExtension)).FirstOrDefault
				End Using
			Else
				' If the file is not a zip then it should be a .omr file (A general text/encoded file)
				' and it is ready to read into the template object
				fileName = templateFile
			End If

			If (Not File.Exists(fileName)) Then
				Throw New ArgumentException(ExceptionTemplateDoesNotExist)
			End If

			template.Clear()
			Try
				' Failure to clear the read-only attribute is ignored, and reading goes ahead.
				If ((GetAttr(fileName) And FileAttribute.ReadOnly) = FileAttribute.ReadOnly) Then
					SetAttr(fileName, FileAttribute.Normal)
				End If
			Catch exception As Exception
			End Try

			' The reader uses the encoding found from the file's byte order mark, with
			' Encoding.Default when none matches.
			Using streamReader As New StreamReader(fileName, DetectEncodingFromByteOrderMark(fileName))
				If (ReadTemplate(streamReader, template, forEdit)) Then
					template.FileName = sourceFile
					template.Editable = forEdit
					success = True
					If (forEdit) AndAlso isZip Then
						For Each sourcePath As String In Directory.EnumerateFiles(expandFolder)
							Dim pageIndex As Integer

							' An extracted file's numeric extension selects its page. For example,
							' ".2" maps to page index 1. A non-numeric extension gives -1 and is
							' kept only if that page exists.
							pageIndex = CInt(Val(Path.GetExtension(sourcePath).Replace(".", String.Empty))) - 1
							If template.Pages.Exists(pageIndex) Then
								Dim tempFile As String

								tempFile = Path.GetTempFileName
								' Each image is copied to its own temp file, because expandFolder
								' is deleted in the Finally block below.
								File.Copy(Path.Combine(expandFolder, sourcePath), tempFile, True)
								template.Pages.Item(pageIndex).ImageFile = tempFile
							End If
						Next
					End If
				End If
			End Using
		Finally
			' Both temporary paths are removed whether parsing succeeded or threw. The per-page
			' image copies are left in place.
			TryDeleteFileSystemPath(expandFolder)
			TryDeleteFileSystemPath(templateFile)
		End Try
		Return success
	End Function

End Module
