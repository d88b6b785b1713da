' Builds, reads and merges batch templates, which are text files naming one base template and any
' number of header templates. SaveBatchTemplate writes the file with the headers listed in order.
' ReadBatchTemplate parses it and loads each template, adding the base template last, then calls
' MergeBatch, which depends on that order: layout comes from the last template and only the last
' may carry respondent ID fields. The rest of the module checks trigger fields, climbs from an
' answer up to its template, and converts numeric strings between the current and invariant
' cultures.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Imports Zalbevio.Remark.Common

Imports Open.Collections
Imports Open.Disposable

Imports Ionic.Zip

Imports _
    Zalbevio.Remark _
        .Cloud.Common

Partial Friend Module Utilities

	''' <summary>
	''' Attribute keys that MergeBatch strips from the merged template's attributes after copying
	''' the pages.
	''' </summary>
	Friend Const FormIDFieldsValid As String = "FormIDFieldsValid"
	Friend Const PageIDFieldsValid As String = "PageIDFieldsValid"
	Friend Const RespondentIDFieldsValid As String = "RespondentIDFieldsValid"

#Region "Methods"

	''' <summary>
	''' Removes each listed key that is present (at present only OcrFormatTemplate). A null or empty
	''' attribute set is left as it is.
	''' </summary>
	Private Sub FilterOutLegacyFieldAttributes(attributes As Attributes)
		If attributes IsNot Nothing AndAlso attributes.Any() Then
			For Each attribute As String In New String() {OcrFormatTemplate}
				If attributes.ContainsKey(attribute) Then
					attributes.Remove(attribute)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Checks that every header path and the base path exist before anything is written, so a
	''' missing file throws ArgumentException and leaves any existing batch file untouched. The
	''' content is written to a temp file first and copied over the target only after the write has
	''' finished. Returns whether the target exists afterwards.
	''' </summary>
	Friend Function SaveBatchTemplate(batchTemplate As String, templateFile As String, headerTemplatesArr As String()) As Boolean
		Dim tempFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
		Try
			For Each headerTemplate As String In headerTemplatesArr
				If Not File.Exists(headerTemplate) Then
					Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionMissingHeaderTemplate, headerTemplate))
				End If
			Next

			If Not File.Exists(templateFile) Then
				Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionMissingBaseTemplate, templateFile))
			End If

			' Writes UTF-16 text with a [Template] section holding one Name= line and then a
			' [Headers] section. [Headers] has to stay last because ReadBatchTemplate reads
			' everything after that header as header entries.
			Using rooWriter As New StreamWriter(tempFile, False, Encoding.Unicode)
				rooWriter.WriteLine("[Template]")
				rooWriter.WriteLine("Name=" & templateFile)
				rooWriter.WriteLine()
				rooWriter.WriteLine("[Headers]")
				For Each headerTemplate As String In headerTemplatesArr
					rooWriter.WriteLine("Name=" & headerTemplate)
				Next
			End Using

			' Delete the old template and move the temp file to the template (batch) location.
			If File.Exists(batchTemplate) Then
				' An existing file whose detected encoding is the same instance as
				' Encoding.Default is handed to FileBackup. Any other file is deleted before the
				' copy.
				If DetectEncodingFromByteOrderMark(batchTemplate) Is Encoding.Default Then
					FileBackup(batchTemplate, True, 20)
				Else
					File.Delete(batchTemplate)
				End If
			End If

			' On success the temp file is deleted here. If anything throws earlier, the Finally
			' block deletes it instead and ignores its own errors, so a cleanup failure cannot
			' hide the first exception.
			File.Copy(tempFile, batchTemplate, True)
			File.Delete(tempFile)

			Return File.Exists(batchTemplate)
		Finally
			Try
				If File.Exists(tempFile) Then
					File.Delete(tempFile)
				End If
			Catch ex As Exception
				' Do nothing
			End Try
		End Try
	End Function

	''' <summary>
	''' Works in two passes. The first pass finds any circular trigger chain, sets isTemplateInvalid
	''' and the message, and returns at the first hit. The second pass reports only through
	''' warningMessage and leaves isTemplateInvalid alone. If nothing is found, both ByRef outputs
	''' keep their incoming values.
	''' </summary>
	Friend Sub ValidateTriggerFields(ByVal template As Template, ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String)
		For Each page As Page In template.Pages.Values
			For Each field As Field In page.Fields.Values
				If field.IsTriggerDependencyChainCircular() Then
					isTemplateInvalid = True
					warningMessage = String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionTriggerCircularDependencies, field.FieldName)
					Return
				End If
			Next
		Next

		For Each page As Page In template.Pages.Values
			' Reset for each page, so the same trigger reference used on two different pages is
			' not reported.
			Dim triggerReferences As New HashSet(Of String)
			For Each field As Field In page.Fields.Values
				If Not field.HasTrigger Then
					Continue For
				End If

				' Only fields that merge their data with the trigger question take part. Each
				' pipe-separated trigger value is paired with the key of that trigger question.
				' Example: a field triggering on "1|2" and another on "2" against the same
				' question both produce key|2, so the second one raises the warning.
				If field.Attributes.ContainsKey("MergeDataWithTriggerQuestionWhenAnalyzing") AndAlso Cloud.Common.Methods.CBoolean(field.Attributes("MergeDataWithTriggerQuestionWhenAnalyzing")) Then
					Dim triggerValues As String() = Split(field.TriggerValue, "|")
					For Each question As Question In field.Questions.Values
						Dim triggerQuestion As Question = question.GetTriggerQuestion()

						For Each triggerValue As String In triggerValues
							Dim triggerReference As String = triggerQuestion.Key & "|" & triggerValue
							If triggerReferences.Contains(triggerReference) Then
								' The message uses the question's zero-based ReturnIndex plus one,
								' so it reads as one-based.
								warningMessage = String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionDuplicateTriggerReferencesWhenMergingForAnalysis, triggerQuestion.Questions.Field.FieldName, question.ReturnIndex() + 1, triggerValue)
								Return
							End If
							triggerReferences.Add(triggerReference)
						Next
					Next
				End If
			Next
		Next
	End Sub

	''' <summary>
	''' Passes an empty templates directory. Directory.Exists returns False for an empty string, so
	''' only the stored path and the batch file's own folder are tried.
	''' </summary>
	Friend Function ReadBatchTemplate(batchTemplate As Template, batchTemplateFile As String) As Boolean
		Return ReadBatchTemplate(batchTemplate, batchTemplateFile, String.Empty)
	End Function

	Friend Function ReadBatchTemplate(batchTemplate As Template, batchTemplateFile As String, templatesDirectory As String) As Boolean
		Dim currentLine As String = String.Empty
		Dim headerTemplateFile As String
		Dim headerTemplatesArr As New List(Of String)
		Dim baseTemplateFile As String = String.Empty
		Dim unmergedTemplates As New List(Of Template)

		If Not File.Exists(batchTemplateFile) Then
			Throw New ArgumentException(My.Resources.ExceptionTemplateDoesNotExist)
		End If

		Using rooReader As New StreamReader(batchTemplateFile, DetectEncodingFromByteOrderMark(batchTemplateFile))
			Do While Not rooReader.EndOfStream
				' When currentLine already holds a section header picked up by a later branch, no
				' new line is read, so that header is matched on the next pass. Lines are
				' upper-cased only here and in Case Else, which makes section names
				' case-insensitive while paths keep their case.
				If Not currentLine.StartsWith("[", StringComparison.InvariantCultureIgnoreCase) Then
					currentLine = rooReader.ReadLine()
					currentLine = If(String.IsNullOrWhiteSpace(currentLine), String.Empty, currentLine.Trim().ToUpperInvariant())
				End If

				Select Case currentLine
					Case "[TEMPLATE]"
						currentLine = rooReader.ReadLine()
						currentLine = If(String.IsNullOrWhiteSpace(currentLine), String.Empty, currentLine.Trim())
						' Takes the text after the first "=". When a line has no "=", IndexOf
						' returns -1 and the whole line is used.
						baseTemplateFile = currentLine.Substring(currentLine.IndexOf("="c) + 1)
						' Tries, in order, the stored path, the same file name in the batch file's
						' folder, and the same name in templatesDirectory. If none exists, the
						' stored path is kept when the templates directory exists, and the
						' batch-folder path is kept when it does not.
						If Not File.Exists(baseTemplateFile) Then
							currentLine = Path.Combine(Path.GetDirectoryName(batchTemplateFile), Path.GetFileName(baseTemplateFile))
							If Not File.Exists(currentLine) Then
								If Directory.Exists(templatesDirectory) Then
									currentLine = Path.Combine(templatesDirectory, Path.GetFileName(baseTemplateFile))
									If Not File.Exists(currentLine) Then
										currentLine = baseTemplateFile
									End If
								End If
							End If
							baseTemplateFile = currentLine
						End If
					Case "[HEADERS]"
						' Reads to the end of the file, so every later line, blank ones included,
						' becomes a header entry and goes through the same path resolution.
						Do While Not rooReader.EndOfStream
							currentLine = rooReader.ReadLine()
							currentLine = If(String.IsNullOrWhiteSpace(currentLine), String.Empty, currentLine.Trim())
							headerTemplateFile = currentLine.Substring(currentLine.IndexOf("="c) + 1)
							If Not File.Exists(headerTemplateFile) Then
								currentLine = Path.Combine(Path.GetDirectoryName(batchTemplateFile), Path.GetFileName(headerTemplateFile))
								If Not File.Exists(currentLine) Then
									If Directory.Exists(templatesDirectory) Then
										currentLine = Path.Combine(templatesDirectory, Path.GetFileName(headerTemplateFile))
										If Not File.Exists(currentLine) Then
											currentLine = headerTemplateFile
										End If
									End If
								End If
								headerTemplateFile = currentLine
							End If
							headerTemplatesArr.Add(headerTemplateFile)
						Loop
					' Any line that is neither section header, such as a stray Name= or a blank
					' line, is skipped by reading the next line upper-cased; a following
					' "[Headers]" is then matched on the next pass.
					Case Else
						If Not rooReader.EndOfStream Then
							currentLine = rooReader.ReadLine()
							currentLine = If(String.IsNullOrWhiteSpace(currentLine), String.Empty, currentLine.Trim().ToUpperInvariant())
						End If
				End Select
			Loop
		End Using

		' Header templates load in file order. A template that ReadTemplate fails to read is
		' dropped without an error. Each one is marked authenticated first, because MergeBatch
		' rejects unauthenticated templates.
		For Each headerTemplate As String In headerTemplatesArr
			Dim unmergedTemplate As New Template
			unmergedTemplate.SetAuthenticated(True)
			If ReadTemplate(headerTemplate, unmergedTemplate, False) Then
				unmergedTemplates.Add(unmergedTemplate)
			End If
		Next

		' Add the bottom template
		Dim bottomTemplate As New Template
		bottomTemplate.SetAuthenticated(True)
		' The base template is appended last. If it fails to load, the last header becomes the
		' last entry and MergeBatch takes the layout from it instead.
		If ReadTemplate(baseTemplateFile, bottomTemplate, False) Then
			unmergedTemplates.Add(bottomTemplate)
		End If

		' FileName is set only when the merge reports success.
		Dim result As Boolean = MergeBatch(unmergedTemplates, batchTemplate)
		If result Then
			batchTemplate.FileName = batchTemplateFile
		End If

		Return result
	End Function

	''' <summary>
	''' Throws ArgumentNullException when fewer than two templates are given, not only when the list
	''' is null. The checks run inside the loop, so if a later template fails, mergedTemplate
	''' already holds the pages of the earlier ones.
	''' </summary>
	Friend Function MergeBatch(unmergedTemplates As List(Of Template), mergedTemplate As Template) As Boolean
		If unmergedTemplates Is Nothing OrElse unmergedTemplates.Count <= 1 Then
			Throw New ArgumentNullException("unmergedTemplates")
		End If

		If mergedTemplate Is Nothing Then
			Throw New ArgumentNullException("mergedTemplate")
		End If

		' Clear the mergedTemplate collection
		mergedTemplate.Clear()

		' The last template supplies the reference page size, orientation and read type, and every
		' template must match them exactly.
		Dim pageHeight As Double = unmergedTemplates.Last.PageHeight
		Dim pageWidth As Double = unmergedTemplates.Last.PageWidth
		Dim orientation As Template.FormOrientation = unmergedTemplates.Last.Orientation
		Dim readType As Template.ReadType = unmergedTemplates.Last.Type

		' Add the templates to the mergedTemplate.
		For Each mergeTemplate As Template In unmergedTemplates
			If Not mergeTemplate.Authenticated Then
				Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
			End If

			If Not mergeTemplate.IDFieldsExist(Template.IDType.Page) Then
				Throw New ArgumentException(My.Resources.ExceptionMergeMissingPageID)
			End If

			' IndexOf plus one below Count means the template is not last, and only the last one
			' may define respondent ID fields. A template instance listed twice is judged by where
			' it first appears.
			If unmergedTemplates.IndexOf(mergeTemplate) + 1 < unmergedTemplates.Count AndAlso mergeTemplate.IDFieldsExist(Template.IDType.Respondent) Then
				Throw New ArgumentException(My.Resources.ExceptionMergeInvalidRespondentID)
			End If

			If pageHeight <> mergeTemplate.PageHeight OrElse pageWidth <> mergeTemplate.PageWidth OrElse orientation <> mergeTemplate.Orientation Then
				Throw New ArgumentException(My.Resources.ExceptionMergeDifferentSizes)
			End If

			If readType <> mergeTemplate.Type Then
				Throw New ArgumentException(My.Resources.ExceptionMergeDifferentTemplateTypes)
			End If

			For Each page As Page In mergeTemplate.Pages.Values
				' Pages are added in list order, so header pages come before base pages. The
				' second Copy argument is True only when no page with that key is present yet.
				mergedTemplate.Pages.Add(page.Copy(True, Not mergedTemplate.Pages.ContainsKey(page.Key)), Nothing, Nothing)
			Next
		Next

		' Remove the validation attributes.
		If mergedTemplate.Attributes.ContainsKey(FormIDFieldsValid) Then
			' Any of these validation keys present in the merged template's attributes is removed
			' here, after the pages are added.
			mergedTemplate.Attributes.Remove(FormIDFieldsValid)
		End If
		If mergedTemplate.Attributes.ContainsKey(PageIDFieldsValid) Then
			mergedTemplate.Attributes.Remove(PageIDFieldsValid)
		End If
		If mergedTemplate.Attributes.ContainsKey(RespondentIDFieldsValid) Then
			mergedTemplate.Attributes.Remove(RespondentIDFieldsValid)
		End If

		' All template-level settings come from the last template and ignore the headers.
		mergedTemplate.Columns = unmergedTemplates.Last.Columns
		mergedTemplate.ColumnWidth = unmergedTemplates.Last.ColumnWidth
		mergedTemplate.Duplex = unmergedTemplates.Last.Duplex
		mergedTemplate.Editable = unmergedTemplates.Last.Editable
		mergedTemplate.HardwareScore = unmergedTemplates.Last.HardwareScore
		mergedTemplate.Orientation = unmergedTemplates.Last.Orientation
		mergedTemplate.PageHeight = unmergedTemplates.Last.PageHeight
		mergedTemplate.PageWidth = unmergedTemplates.Last.PageWidth
		mergedTemplate.Type = unmergedTemplates.Last.Type
		mergedTemplate.RowBottomMargin = unmergedTemplates.Last.RowBottomMargin
		mergedTemplate.RowTopMargin = unmergedTemplates.Last.RowTopMargin
		mergedTemplate.Valid = unmergedTemplates.Last.Valid

		' Everything that is not in the last template counts as header. Example: headers with 1
		' and 2 pages and a base with 4 give HeaderCount 2 and HeaderPageCount 7 - 4 = 3, provided
		' all seven pages were added. HeaderItemCount works out the same way from item counts.
		mergedTemplate.HeaderCount = unmergedTemplates.Count - 1
		mergedTemplate.HeaderPageCount = mergedTemplate.Pages.Count - unmergedTemplates.Last.Pages.Count
		mergedTemplate.HeaderItemCount = mergedTemplate.ItemCount(Page.rooItemAttribute.None) - unmergedTemplates.Last.ItemCount(Page.rooItemAttribute.None)

		' Success means at least two pages were added. Two one-page templates give 2, so the
		' result is True.
		Return (mergedTemplate.Pages.Count > 1)
	End Function

	''' <summary>
	''' Val reads only the leading numeric part, so "12abc" counts as 12 and "abc" as 0. An empty
	''' list returns ConstantValues.Undefined with index 0. The strict comparison keeps the first of
	''' equal values: ["3","7","7"] returns 7 at index 1.
	''' </summary>
	Public Function ReturnHighestNumericValue(ByVal values As List(Of String), Optional ByRef valueIndex As Integer = 0) As Double
		Dim rooNum, rooStatus As Double

		rooNum = ConstantValues.Undefined ' Init value.
		If values.Any Then
			rooNum = Val(values.First())
		End If
		valueIndex = 0
		For rooIndex As Integer = 1 To values.Count - 1
			rooStatus = Val(values(rooIndex))
			If rooStatus > rooNum Then
				rooNum = Val(values(rooIndex))
				valueIndex = rooIndex
			End If
		Next

		Return rooNum
	End Function

	''' <summary>
	''' Mirrors ReturnHighestNumericValue. Because Val turns text into 0, ["5","abc","2"] returns 0
	''' at index 1.
	''' </summary>
	Public Function ReturnLowestNumericValue(ByVal values As List(Of String), Optional ByRef valueIndex As Integer = 0) As Double
		Dim rooNum, rooStatus As Double

		rooNum = ConstantValues.Undefined ' Init value.
		If values.Any Then
			rooNum = Val(values.First())
		End If
		valueIndex = 0
		For rooIndex As Integer = 1 To values.Count - 1
			rooStatus = Val(values(rooIndex))
			If rooStatus < rooNum Then
				rooNum = Val(values(rooIndex))
				valueIndex = rooIndex
			End If
		Next
		Return rooNum
	End Function

	''' <summary>
	''' Without allowAlphaNumeric, the first non-numeric value returns Text; otherwise the result is
	''' Numeric, including for an empty list. With allowAlphaNumeric, a mix gives AlphaNumeric,
	''' all-numeric gives Numeric, and all-text or empty gives Text. Example: ["1","a"] with the
	''' flag set gives AlphaNumeric.
	''' </summary>
	Public Function GetDataType(ByVal values As List(Of String), Optional ByVal allowAlphaNumeric As Boolean = False) As Template.DataType
		If values Is Nothing Then
			Throw New ArgumentNullException("values")
		End If

		Dim hasNumeric As Boolean
		Dim hasNonNumeric As Boolean

		For Each value As String In values
			If Not allowAlphaNumeric AndAlso Not IsNumeric(value) Then
				Return Template.DataType.Text
			ElseIf IsNumeric(value) Then
				hasNumeric = True
			Else
				hasNonNumeric = True
			End If
		Next

		If Not allowAlphaNumeric Then
			Return Template.DataType.Numeric
		End If

		Select Case True
			Case hasNonNumeric AndAlso hasNumeric
				Return Template.DataType.AlphaNumeric
			Case hasNumeric
				Return Template.DataType.Numeric
			Case Else
				Return Template.DataType.Text
		End Select
	End Function

	''' <summary>
	''' Nothing passes without a check. Otherwise the owning template is looked up without throwing,
	''' and the call throws only when a template is found and is not authenticated. GetAnswers still
	''' throws NotSupportedException for an object outside the hierarchy.
	''' </summary>
	Public Sub CheckAuthentication(ByVal item As Object)
		If item Is Nothing Then
			Return
		End If

		Dim template As Template = GetTemplate(item, False)
		If template IsNot Nothing AndAlso Not template.Authenticated Then
			Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
		End If
	End Sub

	''' <summary>
	''' Together with the functions below, climbs the hierarchy one level at a time. Each function
	''' returns the item when it is already its own type; otherwise it resolves the level below and
	''' reads that level's parent property. Example: an Answer goes Answer.Answers, then .Question,
	''' .Questions, .Field, .Fields, .Page, .Pages, .Template. With the flag False, a missing parent
	''' gives Nothing through ?.; with it True, an InvalidOperationException names the missing
	''' level.
	''' </summary>
	Friend Function GetTemplate(ByVal item As Object, Optional ByVal throwExceptionIfNothing As Boolean = True) As Template
		If TypeOf item Is Template Then
			Return CType(item, Template)
		End If

		Dim pages As Pages = GetPages(item, throwExceptionIfNothing)
		If pages Is Nothing Then
			If throwExceptionIfNothing Then
				Throw New InvalidOperationException(My.Resources.ExceptionMissingPages)
			End If
		End If
		Return pages?.Template
	End Function

	Friend Function GetPages(ByVal item As Object, Optional ByVal throwExceptionIfNothing As Boolean = True) As Pages
		If TypeOf item Is Pages Then
			Return CType(item, Pages)
		End If

		If TypeOf item Is Template Then
			Return CType(item, Template).Pages
		End If

		Dim page As Page = GetPage(item, throwExceptionIfNothing)
		If page Is Nothing Then
			If throwExceptionIfNothing Then
				Throw New InvalidOperationException(My.Resources.ExceptionMissingPage)
			End If
		End If
		Return page?.Pages
	End Function

	Friend Function GetPage(ByVal item As Object, Optional ByVal throwExceptionIfNothing As Boolean = True) As Page
		If TypeOf item Is Page Then
			Return CType(item, Page)
		End If

		Dim fields As Fields = GetFields(item, throwExceptionIfNothing)
		If fields Is Nothing Then
			If throwExceptionIfNothing Then
				Throw New InvalidOperationException(My.Resources.ExceptionMissingFields)
			End If
		End If
		Return fields?.Page
	End Function

	Friend Function GetFields(ByVal item As Object, Optional ByVal throwExceptionIfNothing As Boolean = True) As Fields
		If TypeOf item Is Fields Then
			Return CType(item, Fields)
		End If

		Dim field As Field = GetField(item, throwExceptionIfNothing)
		If field Is Nothing Then
			If throwExceptionIfNothing Then
				Throw New InvalidOperationException(My.Resources.ExceptionMissingField)
			End If
		End If
		Return field?.Fields
	End Function

	Friend Function GetField(item As Object, Optional throwExceptionIfNothing As Boolean = True) As Field
		If TypeOf item Is Field
			Return DirectCast(item, Field)
		End If

		Dim questions As Questions = GetQuestions(item, throwExceptionIfNothing)
		If questions Is Nothing
			If throwExceptionIfNothing
				Throw New InvalidOperationException(My.Resources.ExceptionMissingQuestions)
			End If
		End If
		Return questions?.Field
	End Function

	Friend Function GetQuestions(ByVal item As Object, Optional ByVal throwExceptionIfNothing As Boolean = True) As Questions
		If TypeOf item Is Questions Then
			Return CType(item, Questions)
		End If

		Dim question As Question = GetQuestion(item, throwExceptionIfNothing)
		If question Is Nothing Then
			If throwExceptionIfNothing Then
				Throw New InvalidOperationException(My.Resources.ExceptionMissingQuestion)
			End If
		End If
		Return question?.Questions
	End Function

	Friend Function GetQuestion(ByVal item As Object, Optional ByVal throwExceptionIfNothing As Boolean = True) As Question
		If TypeOf item Is Question Then
			Return CType(item, Question)
		End If

		Dim answers As Answers = GetAnswers(item, throwExceptionIfNothing)
		If answers Is Nothing Then
			If throwExceptionIfNothing Then
				Throw New InvalidOperationException(My.Resources.ExceptionMissingAnswers)
			End If
		End If
		Return answers?.Question
	End Function

	''' <summary>
	''' Ends the chain: only Answers or Answer is accepted. Any other type throws
	''' NotSupportedException whatever the flag says.
	''' </summary>
	Friend Function GetAnswers(ByVal item As Object, Optional ByVal throwExceptionIfNothing As Boolean = True) As Answers
		Select Case True
			Case TypeOf item Is Answers
				Return CType(item, Answers)
			Case TypeOf item Is Answer
				Dim answer As Answer = CType(item, Answer)
				If answer.Answers Is Nothing Then
					If throwExceptionIfNothing Then
						Throw New InvalidOperationException(My.Resources.ExceptionMissingAnswers)
					End If
				End If
				Return answer.Answers
			Case Else
				Throw New NotSupportedException()
		End Select
	End Function

	''' <summary>
	''' Turns both comma and apostrophe into a period, so "1,5" and "1'5" both become "1.5".
	''' </summary>
	Public Function NumericStringToInvariantNumericString(ByVal value As String) As String
		Return value.Replace(",", ".").Replace("'", ".")
	End Function

	''' <summary>
	''' Swaps the current culture's decimal separator for the invariant one and parses with the
	''' invariant culture. If that throws, it falls back to Val, so "12abc" gives 12 and "abc" gives
	''' 0.
	''' </summary>
	Public Function InvariantStringToSingle(ByVal value As String) As Single
		Try
			value = ReplaceCurrentCultureDecimalWithInvariantDecimal(value)
			' A new CultureInfo built from the invariant LCID is a separate instance.
			' DoubleToInvariantString relies on this so it can change the NumberFormat.
			Dim invariantCulture As New CultureInfo(CultureInfo.InvariantCulture.LCID)
			Return Convert.ToSingle(value, invariantCulture)
		Catch ex As Exception
			Return CSng(Val(value))
		End Try
	End Function

	''' <summary>
	''' Double version of InvariantStringToSingle, with the same separator swap and the same
	''' fallback to Val.
	''' </summary>
	Public Function InvariantStringToDouble(ByVal value As String) As Double
		Try
			value = ReplaceCurrentCultureDecimalWithInvariantDecimal(value)
			Dim invariantCulture As New CultureInfo(CultureInfo.InvariantCulture.LCID)
			Return Convert.ToDouble(value, invariantCulture)
		Catch ex As Exception
			Return Val(value)
		End Try
	End Function

	Public Function DoubleToInvariantString(ByVal value As Double) As String
		Dim invariantCulture As New CultureInfo(CultureInfo.InvariantCulture.LCID)
		invariantCulture.NumberFormat.NumberGroupSeparator = String.Empty
		Return value.ToString(invariantCulture)
	End Function

	''' <summary>
	''' Replaces the separator only when the value contains the current one and not the invariant
	''' one. With a comma culture, "3,14" becomes "3.14", but "1,000.5" is left alone because it
	''' already contains a period.
	''' </summary>
	Private Function ReplaceCurrentCultureDecimalWithInvariantDecimal(ByVal value As String) As String
		If value.Contains(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) AndAlso Not value.Contains(NumberFormatInfo.InvariantInfo.NumberDecimalSeparator) Then
			Return Replace(value, NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, NumberFormatInfo.InvariantInfo.NumberDecimalSeparator)
		Else
			Return value
		End If
	End Function

#End Region

#Region "Other"

	Public Class Methods

		''' <summary>
		''' Null or empty input becomes an empty string. Replacements run in list order, each on the
		''' previous result: with {"ab","b"} and "x", "abb" becomes "xb" and then "xx".
		''' </summary>
		Public Shared Function ReplaceAll(expression As String, findList As List(Of String), replace As String) As String
			Dim result As String = If(String.IsNullOrEmpty(expression), String.Empty, expression)

			For Each find As String In findList
				result = result.Replace(find, replace)
			Next

			Return result
		End Function

	End Class

	''' <summary>
	''' All public fields. The numeric ones are Short, so each holds values from -32768 to 32767.
	''' </summary>
	Public Structure rooReadMark
		Public TopLeft As rooReadPoint
		Public BottomRight As rooReadPoint
		Public Height, Width, PercentFilled As Short
		Public IsGrouped As Boolean
		Public LargeMark As Short
		Public NumFilledPixels As Short
		Public Group As Short
		Public Normal As Boolean
	End Structure

	''' <summary>
	''' A point whose two coordinates are both Short.
	''' </summary>
	Public Structure rooReadPoint
		Public x, y As Short
	End Structure

#End Region

End Module
