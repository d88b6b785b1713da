' Converts numbers, booleans and delimited strings without depending on the user's culture, and
' rebuilds answer keys in place from text key files or from generic-grade keys.
' Culture-independent parsing (InvariantStringToDouble, Val, EvaluateExpression) underlies
' grade-scale strings, expression checks and text-key answer parsing. The property and dictionary
' converters pair with the XML escape helpers for saving and loading. Each merge routine saves the
' first group's benchmark, clears groups and correct answers, trims versions to the first, fills
' questions in graded order, adds any further versions, and ends with Validate or RemoveUnused.
' Helpers named like VB runtime functions (Split, Instr, Val, Replace, Left, Mid and others) are
' members of this module, so unqualified calls here reach them, and they treat null strings as
' empty.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Xml
Imports Zalbevio.Remark.Security
Imports Ionic.Zip
Imports Jace

''' <summary>
''' A public module, so its members can be called without qualification anywhere in the project; the
''' brackets let the reserved word Shared serve as its name.
''' </summary>
Public Module [Shared]

    ''' <summary>
    ''' Looks up the attribute by its exact name and, failing that, by its lower-case form, so
    ''' asking for "ID" also finds an "id" attribute such as the one SaveProperties writes. Returns
    ''' Nothing when neither form exists.
    ''' </summary>
    Public Function GetNamedAttribute(attributes As XmlAttributeCollection, attributeName As String) As XmlNode
        Dim node As XmlNode = attributes.GetNamedItem(attributeName)
        If node Is Nothing Then
            node = attributes.GetNamedItem(attributeName.ToLowerInvariant())
        End If
        Return node
    End Function

    ''' <summary>
    ''' Converts element by element with InvariantStringToDouble, keeping positions; an empty array
    ''' gives an empty result.
    ''' </summary>
    Public Function StringArrayToDoubleArray(valueArr As String()) As Double()
        Dim output(valueArr.Length - 1) As Double
        For i As Integer = 0 To valueArr.Length - 1
            output(i) = InvariantStringToDouble(valueArr(i))
        Next
        Return output
    End Function

    ''' <summary>
    ''' Parses a number written with either the invariant '.' or the current culture's decimal
    ''' separator. Under a culture whose separator is ',', "1,5" is rewritten to "1.5" and parses to
    ''' 1.5. If Convert rejects the text, the module's Val returns the longest parseable leading
    ''' number instead, so "12abc" gives 12 rather than an exception.
    ''' </summary>
    Public Function InvariantStringToDouble(value As String) As Double
        Try
            value = ReplaceCurrentCultureDecimalWithInvariantDecimal(value)
            ' A culture built from the invariant LCID reads '.' as the decimal point and ',' as
            ' the group separator.
            Dim culture As New CultureInfo(CultureInfo.InvariantCulture.LCID)
            Return System.Convert.ToDouble(value, culture)
        Catch ex As System.Exception
            ' Val parses with the current culture, not the invariant one.
            Return Val(value)
        End Try
    End Function

    ''' <summary>
    ''' Formats with invariant conventions. The culture is a new instance because the shared
    ''' InvariantCulture is read-only and its NumberFormat cannot be changed.
    ''' </summary>
    Public Function DoubleToInvariantString(value As Double) As String
        Dim culture As New CultureInfo(CultureInfo.InvariantCulture.LCID)
        culture.NumberFormat.NumberGroupSeparator = String.Empty
        Return value.ToString(culture)
    End Function

    ''' <summary>
    ''' Swaps the current culture's decimal separator for '.', but only when the text has no '.'
    ''' yet. Under a ',' culture "2,5" becomes "2.5" while "1,500.25" is left alone; when the
    ''' current culture already uses '.', nothing changes.
    ''' </summary>
    Private Function ReplaceCurrentCultureDecimalWithInvariantDecimal(value As String) As String
        If value Is Nothing Then
            Return Nothing
        ElseIf value.Contains(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) AndAlso Not value.Contains(NumberFormatInfo.InvariantInfo.NumberDecimalSeparator) Then
            Return Replace(value, NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, NumberFormatInfo.InvariantInfo.NumberDecimalSeparator)
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' Returns the largest parsed value and, through valueIndex, its position. Ties keep the
    ''' earlier index because the comparison is strict. For {"3", "7", "5"} the result is 7 with
    ''' index 1; an empty list returns Key.RQSValue.Undefined with index 0.
    ''' </summary>
    Public Function ReturnHighestNumericValue(values As List(Of String), Optional ByRef valueIndex As Integer = 0) As Double
        Dim maximum As Double = Key.RQSValue.Undefined

        If values.Any Then : maximum = InvariantStringToDouble(values.First) : End If
        ' The index is reset before the scan so an empty list or a winning first element reports
        ' position 0.
        valueIndex = 0
        For index As Integer = 1 To values.Count - 1
            If InvariantStringToDouble(values(index)) > maximum Then
                maximum = InvariantStringToDouble(values(index))
                valueIndex = index
            End If
        Next

        Return maximum
    End Function

    ''' <summary>
    ''' Mirror of ReturnHighestNumericValue with a strict less-than: {"3", "-1", "0"} gives -1 with
    ''' index 1, and an empty list gives Key.RQSValue.Undefined with index 0.
    ''' </summary>
    Public Function ReturnLowestNumericValue(values As List(Of String), Optional ByRef valueIndex As Integer = 0) As Double
        Dim minimum As Double = Key.RQSValue.Undefined

        If values.Any Then : minimum = InvariantStringToDouble(values.First) : End If
        valueIndex = 0
        For index As Integer = 1 To values.Count - 1
            If InvariantStringToDouble(values(index)) < minimum Then
                minimum = InvariantStringToDouble(values(index))
                valueIndex = index
            End If
        Next

        Return minimum
    End Function

    ''' <summary>
    ''' Numeric only when every value passes IsNumericExpression. The first failure returns Text at
    ''' once, and an empty list counts as Numeric.
    ''' </summary>
    Public Function GetDataType(values As List(Of String)) As Key.RQSDataType

        For Each value In values
            If Not IsNumericExpression(value) Then
                Return Key.RQSDataType.Text
            End If
        Next

        Return Key.RQSDataType.Numeric
    End Function

    ''' <summary>
    ''' Plain numbers are accepted through a current-culture TryParse. Other text, such as "1/2+3",
    ''' is tried as a formula, and only an exception escaping that evaluation makes the result
    ''' False.
    ''' </summary>
    Public Function IsNumericExpression(expression As String) As Boolean
        If IsNumeric(expression) Then
            Return True
        Else
            Try
                ' The value is discarded; the call matters only for whether it throws.
                EvaluateExpression(expression, Key.RQSValue.RoundDecimals)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Turns a mixed number "whole numerator/denominator" into an improper fraction: "3 1/2" gives
    ''' 3 × 2 + 1 = 7, so "7/2". Text without exactly one space and one slash, parts that are not
    ''' integers, or an overflow land in the catch and come back unchanged.
    ''' </summary>
    Public Function SimplifyFraction(value As String) As String
        Try
            Dim parts = Split(value, " ")
            If parts.GetUpperBound(0) <> 1 Then : Return value : End If
            Dim wholeNumber = CInt(parts.First)
            Dim fractionParts = Split(parts.Last, "/")
            If fractionParts.GetUpperBound(0) <> 1 Then : Return value : End If
            Dim numerator = CInt(fractionParts.First)
            Dim denominator = CInt(fractionParts.Last)
            ' The product is computed in Integer before CLng widens it, so an overflow there
            ' throws and is caught.
            Return CStr(CLng(wholeNumber * denominator) + numerator) + "/" + CStr(denominator)
        Catch
            Return value
        End Try
    End Function

    ''' <summary>
    ''' Rewrites each mixed number inside an expression so the formula engine sees a division rather
    ''' than two numbers separated by a space; "1 3/4*2" becomes "7/4*2".
    ''' </summary>
    Public Function SimplifyFractions(value As String) As String
        Try
            ' Static keeps one Regex for all calls. The pattern needs digits, one whitespace
            ' character, then digits/digits, so signs and decimals are not part of a match.
            Static regex As New Text.RegularExpressions.Regex("\d+\s\d+\/\d+")
            Dim result = value
            result = regex.Replace(result, Function(regexMatch As Text.RegularExpressions.Match) SimplifyFraction(regexMatch.Value))
            Return result
        Catch ex As Exception
            Return value
        End Try
    End Function

    ''' <summary>
    ''' Evaluates a formula with the Jace engine and rounds to roundToDecimals places; "1 1/2*2" is
    ''' simplified to "3/2*2" and gives 3. When the engine throws, the leading number read by the
    ''' module's Val is used instead, so "5 apples" gives 5.
    ''' </summary>
    Public Function EvaluateExpression(formula As String, roundToDecimals As Integer) As Double
        ' The engine is created once and reused, and it parses with en-US conventions, so formulas
        ' must use '.' decimals whatever the user's culture.
        Static calculationEngine As New CalculationEngine(New CultureInfo("en-US"))
        Try
            Return Math.Round(calculationEngine.Calculate(SimplifyFractions(formula)), roundToDecimals)
        Catch ex As Exception
            ' Math.Round accepts only 0 to 15 decimals; other values throw out of this catch
            ' block.
            Return Math.Round(Val(formula), roundToDecimals)
        End Try
    End Function

    ''' <summary>
    ''' Joins the dictionary in key order, skipping blank keys. With bReturnKey True only keys are
    ''' written, for example "A", vertical tab, "B"; with False each entry becomes key,
    ''' subStringDelimiter and value, giving "A=1" and "B=2" separated by the delimiter. A null
    ''' dictionary throws.
    ''' </summary>
    Public Function DictionaryToString(orderedDictionary As Open.Collections.OrderedDictionary(Of String, String), Optional sDelimter As String = vbVerticalTab, Optional subStringDelimiter As String = "=", Optional ByVal bReturnKey As Boolean = True) As String
        If orderedDictionary Is Nothing Then
            Throw New ArgumentNullException(NameOf(orderedDictionary))
        End If
        Dim builder As New StringBuilder
        For Each itemKey In orderedDictionary.Keys
            If Not String.IsNullOrWhiteSpace(itemKey) Then
                If bReturnKey Then
                    ' Header string
                    builder.Append(itemKey & sDelimter)
                Else
                    ' Header string
                    builder.Append(itemKey & subStringDelimiter & orderedDictionary(itemKey) & sDelimter)
                End If
            End If
        Next
        ' Trailing characters equal to the first character of sDelimter are trimmed, which drops
        ' the last separator for the default single vertical tab.
        Return builder.ToString.TrimEnd(CChar(sDelimter))
    End Function

    ''' <summary>
    ''' Parses delimited text back into entries. Without subStringDelimiter each item becomes both
    ''' key and value. With one, each item splits at its first delimiter only, so "a=b=c" stores key
    ''' "a" with value "b=c", and items lacking the delimiter are skipped. Repeated keys overwrite
    ''' earlier values through the indexer.
    ''' </summary>
    Public Sub StringToDictionary(sString As String, orderedDictionary As Open.Collections.OrderedDictionary(Of String, String), Optional delimiter As String = vbVerticalTab, Optional subStringDelimiter As String = Nothing)
        If String.IsNullOrWhiteSpace(sString) Then
            Throw New ArgumentNullException(NameOf(sString))
        End If
        If String.IsNullOrWhiteSpace(delimiter) Then
            Throw New ArgumentNullException(NameOf(delimiter))
        End If
        If orderedDictionary Is Nothing Then
            orderedDictionary = New Open.Collections.OrderedDictionary(Of String, String)
        End If

        ' Split keeps empty pieces, so doubled or trailing delimiters produce empty items.
        Dim items() = Split(sString, delimiter)
        If Not String.IsNullOrWhiteSpace(subStringDelimiter) Then
            For Each item In items
                Dim keyAndValue = Split(item, subStringDelimiter, 2)
                If keyAndValue.GetUpperBound(0) = 1 Then
                    orderedDictionary(keyAndValue(0)) = keyAndValue(1)
                End If
            Next
        Else
            For Each item In items
                orderedDictionary(item) = item
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads a grade scale stored as its name followed by tab-separated "start&amp;grade" items:
    ''' "Std", tab, "0&amp;F", tab, "60&amp;D" yields name "Std" with items (0, "F") and (60, "D").
    ''' Each item splits at its first '&amp;' only, so a grade may itself contain '&amp;'; an item
    ''' without '&amp;' throws ArgumentException.
    ''' </summary>
    Public Function StringToGradeScale(gradeScaleDelimited As String) As GradeScale
        If String.IsNullOrWhiteSpace(gradeScaleDelimited) Then
            Throw New ArgumentNullException(NameOf(gradeScaleDelimited))
        End If
        Dim parts = Split(gradeScaleDelimited, vbTab)
        Dim result As New GradeScale With {.Name = parts(0)}
        For i = 1 To parts.GetUpperBound(0)
            Dim values = Split(parts(i), "&", 2)
            If values.GetUpperBound(0) < 1 Then
                Throw New ArgumentException("The grade scale string is invalid.")
            End If
            ' Start values go through InvariantStringToDouble, so either '.' or the current
            ' culture's decimal separator is accepted.
            result.Add(New GradeScaleItem With {.Grade = values(1), .StartValue = InvariantStringToDouble(values(0))})
        Next
        Return result
    End Function

    ''' <summary>
    ''' Writes a scale in the layout StringToGradeScale reads: name, then start&amp;grade items,
    ''' joined by tabs. A null scale returns an empty string, and a scale with no items returns only
    ''' its name.
    ''' </summary>
    Public Function GradeScaleToString(gradeScale As GradeScale, Optional delimiter As String = "&", Optional itemDelimter As String = vbTab) As String
        If gradeScale Is Nothing Then
            Return String.Empty
        End If
        Dim builder As New StringBuilder
        builder.Append(gradeScale.Name + itemDelimter)
        For i = 0 To gradeScale.Count - 1
            ' StartValue.ToString uses the current culture; the reader accepts that culture's
            ' decimal separator, so on a ',' culture 60.5 written as "60,5" reads back as 60.5.
            builder.Append(Trim(gradeScale.Item(i).StartValue.ToString) + delimiter + gradeScale.Item(i).Grade + itemDelimter)
        Next
        Return builder.ToString.TrimEnd(CChar(itemDelimter))
    End Function

    ''' <summary>
    ''' Creates the cipher used by Encrypt and Decrypt and refuses to return one that has not
    ''' authenticated, so callers get either a usable instance or an UnauthorizedAccessException.
    ''' </summary>
    Friend Function GetTDes() As TDes
        Dim tDes As New TDes("YOUR_TDES_AUTHORIZATION_KEY")
        If Not tDes.Authenticated Then
            Throw New UnauthorizedAccessException
        End If
        Return tDes
    End Function

    ''' <summary>
    ''' Blank input returns an empty string before the cipher is checked. Other text is padded with
    ''' spaces to a multiple of eight characters, converted by TDes.UnicodeToHex and encrypted;
    ''' Decrypt reverses these steps.
    ''' </summary>
    Friend Function Encrypt(tripleDes As TDes, value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Return String.Empty
        End If
        If tripleDes Is Nothing Then
            Throw New ArgumentNullException(NameOf(tripleDes))
        End If
        If Not tripleDes.Authenticated Then
            Throw New UnauthorizedAccessException
        End If

        ' A 13-character value gets 8 - 13 Mod 8 = 3 spaces and becomes 16 characters; a
        ' 16-character value is left as it is.
        If value.Length Mod 8 > 0 Then
            value = value + Space(8 - value.Length Mod 8)
        End If
        value = TDes.UnicodeToHex(value)
        Return tripleDes.Encrypt(value, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Decrypts, converts the hex back to text, then trims trailing null characters and whitespace.
    ''' The trim removes Encrypt's space padding, so a value that itself ended in spaces comes back
    ''' without them.
    ''' </summary>
    Friend Function Decrypt(tripleDes As TDes, value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Return String.Empty
        End If
        If tripleDes Is Nothing Then
            Throw New ArgumentNullException(NameOf(tripleDes))
        End If
        If Not tripleDes.Authenticated Then
            Throw New UnauthorizedAccessException
        End If

        Return TDes.HexToUnicode(tripleDes.Decrypt(value, Nothing, Nothing, Nothing, False)).TrimEnd(CChar(vbNullChar)).TrimEnd()
    End Function

    ''' <summary>
    ''' Removes items that no version lists. The set gathers each item key absent from every
    ''' version; removal happens in a second loop so key.Items is not changed while its keys are
    ''' enumerated.
    ''' </summary>
    Friend Sub DeleteUnusedQuestions(key As Key)
        Dim usedQuestionKeys As New HashSet(Of String)
        For Each questionKey In key.Items.Keys
            Dim questionKeyIsUsed As Boolean = False
            For Each versionKey In key.Versions.Keys
                ' One version containing the key is enough; Exit For skips the remaining versions.
                If key.Versions(versionKey).Exists(questionKey) Then
                    questionKeyIsUsed = True
                    Exit For
                End If
            Next
            If Not questionKeyIsUsed Then : usedQuestionKeys.Add(questionKey) : End If
        Next
        For Each questionKey In usedQuestionKeys
            key.Items.Remove(questionKey)
        Next
    End Sub

    ''' <summary>
    ''' Starts from a copy of all groups and strikes out each group referenced by any item, leaving
    ''' only unreferenced groups to delete from key.Groups. Using disposes the copy afterwards.
    ''' </summary>
    Friend Sub DeleteUnusedGroups(key As Key)
        Using usedGroups As Groups = key.Groups.Copy
            For Each questionKey In key.Items.Keys
                For Each groupKey In key.Items(questionKey).Groups.Keys
                    If usedGroups.Exists(groupKey) Then
                        usedGroups.Remove(groupKey)
                    End If
                Next
            Next
            For Each groupKey In usedGroups.Keys
                ' Removal goes through the live collection, guarded by Exists.
                If key.Groups.Exists(groupKey) Then
                    key.Groups.Remove(groupKey)
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Same pattern for grade scales: a scale counts as used when any remaining group's
    ''' GradeScaleID names it. Running DeleteUnusedGroups first lets scales referenced only by
    ''' deleted groups be removed as well.
    ''' </summary>
    Friend Sub DeleteUnusedGradeScales(key As Key)
        Using usedGradeScales As GradeScales = key.GradeScales.Copy
            For Each groupKey In key.Groups.Keys
                If usedGradeScales.Exists(key.Groups(groupKey).GradeScaleID) Then
                    usedGradeScales.Remove(key.Groups(groupKey).GradeScaleID)
                End If
            Next
            For Each gradeScaleKey In usedGradeScales.Keys
                If key.GradeScales.Exists(gradeScaleKey) Then
                    key.GradeScales.Remove(gradeScaleKey)
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Same pattern for scaled scores, keyed by each group's ScaledScoreID; it likewise depends on
    ''' groups already being pruned.
    ''' </summary>
    Friend Sub DeleteUnusedScaledScores(key As Key)
        Using usedScaledScores As ScaledScores = key.ScaledScores.Copy
            For Each groupKey In key.Groups.Keys
                If usedScaledScores.Exists(key.Groups(groupKey).ScaledScoreID) Then
                    usedScaledScores.Remove(key.Groups(groupKey).ScaledScoreID)
                End If
            Next
            For Each scaledScoreKey In usedScaledScores.Keys
                If key.ScaledScores.Exists(scaledScoreKey) Then
                    key.ScaledScores.Remove(scaledScoreKey)
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Reads the first four bytes and rewinds both before and after, so the caller can read the
    ''' stream from its start afterwards. A stream shorter than four bytes leaves the rest of the
    ''' buffer zero. Streams that cannot seek or read are rejected up front.
    ''' </summary>
    Public Function DetectEncodingFromByteOrderMark(stream As IO.Stream) As System.Text.Encoding
        Dim testBytes(3) As Byte
        If stream Is Nothing Then
            Throw New ArgumentNullException(NameOf(stream))
        ElseIf Not stream.CanSeek OrElse Not stream.CanRead Then
            Throw New ArgumentException("Cannot seek or read from the stream.")
        End If
        stream.Seek(0, IO.SeekOrigin.Begin)
        stream.Read(testBytes, 0, testBytes.Length)
        stream.Seek(0, IO.SeekOrigin.Begin)
        Return DetectEncodingFromByteOrderMark(testBytes)
    End Function

    ''' <summary>
    ''' Same check for a path; the file is open only long enough to read four bytes.
    ''' </summary>
    Public Function DetectEncodingFromByteOrderMark(fileName As String) As System.Text.Encoding
        Dim testBytes(3) As Byte
        Using stream As IO.Stream = IO.File.OpenRead(fileName)
            stream.Read(testBytes, 0, testBytes.Length)
        End Using
        Return DetectEncodingFromByteOrderMark(testBytes)
    End Function

    ''' <summary>
    ''' Returns the first encoding from Encoding.GetEncodings whose non-empty preamble matches the
    ''' start of the data, or Encoding.Default when none does. Because comparison stops at the
    ''' shorter array, data starting FF FE 00 00 matches both the UTF-16 and UTF-32 little-endian
    ''' preambles, and whichever the system lists first wins.
    ''' </summary>
    Public Function DetectEncodingFromByteOrderMark(dataArr() As Byte) As System.Text.Encoding
        Return If(System.Text.Encoding.GetEncodings.Select(Function(_EncodingInfo) _EncodingInfo.GetEncoding).FirstOrDefault(Function(_Encoding) DataStartsWithByteOrderMark(dataArr, _Encoding)), System.Text.Encoding.Default)
    End Function

    Public Function DataStartsWithByteOrderMark(dataArr() As Byte, fileEncoding As System.Text.Encoding) As Boolean
        Dim preambleArr() As Byte = fileEncoding.GetPreamble
        If preambleArr.Length > 0 Then
            ' Zip pairs bytes only up to the shorter length, so every preamble byte must equal the
            ' data byte at the same position for a match.
            Return dataArr.Zip(preambleArr, Function(x, y) x = y).All(Function(x) x)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens the file with the encoding its byte order mark suggests and defers to the StreamReader
    ''' overload, which tests the first line.
    ''' </summary>
    Public Function IsLegacyKeyFile(fileName As String) As Boolean
        Using streamReader As New IO.StreamReader(fileName, DetectEncodingFromByteOrderMark(fileName))
            Return IsLegacyKeyFile(streamReader)
        End Using
    End Function

    ''' <summary>
    ''' Case-insensitive prefix test on text already read, so "[report]" followed by more text on
    ''' the same line also counts.
    ''' </summary>
    Public Function IsLegacyKey(fileContents As String) As Boolean
        Return fileContents.StartsWith("[REPORT]", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Case-insensitive prefix test; any leading whitespace before "&lt;?xml" makes it return
    ''' False.
    ''' </summary>
    Public Function HasXMLHeader(fileContents As String) As Boolean
        Return fileContents.StartsWith("<?xml", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Unlike IsLegacyKey, the whole first line must equal "[REPORT]" ignoring case, so extra text
    ''' on that line returns False. An empty stream yields a Nothing line, which UCase turns into an
    ''' empty string and so False.
    ''' </summary>
    Public Function IsLegacyKeyFile(streamReader As IO.StreamReader) As Boolean

        If streamReader Is Nothing Then
            Throw New ArgumentNullException(NameOf(streamReader))
        End If

        ' Rewind to the beginning if needed
        Dim fileIsLegacyKey = UCase(streamReader.ReadLine()) = "[REPORT]"
        streamReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
        Return fileIsLegacyKey
    End Function

    ''' <summary>
    ''' Checks for a zip archive with DotNetZip without test-extracting entries (the False
    ''' argument), then rewinds because the check reads from the stream; the stream must therefore
    ''' be seekable.
    ''' </summary>
    Public Function IsZipped(stream As IO.Stream) As Boolean
        Dim result As Boolean = ZipFile.IsZipFile(stream, False)
        stream.Seek(0, IO.SeekOrigin.Begin)
        Return result
    End Function

    ''' <summary>
    ''' Converts loosely to Boolean. Numeric and Boolean values go through CBool, so any non-zero
    ''' number is True; DBNull and general objects are False. Strings, chars and the remaining types
    ''' are matched on their trimmed upper-case text: TRUE, T, YES and Y give True, FALSE, F, NO and
    ''' N give False, and anything else is True when its leading number is non-zero, so " yes " and
    ''' "2.5" are True while "abc" is False. Nothing fails at GetType, and like any exception it
    ''' returns False.
    ''' </summary>
    Public Function CBoolean(value As Object) As Boolean
        Try
            Select Case System.Type.GetTypeCode(value.GetType)
                Case TypeCode.Boolean, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal, TypeCode.DateTime
                    Return CBool(value)
                Case TypeCode.DBNull, TypeCode.Object, TypeCode.Empty
                    Return False
                Case Else
                    Select Case value.ToString.ToUpperInvariant.Trim
                        Case "TRUE"
                            Return True
                        Case "FALSE"
                            Return False
                        Case "T"
                            Return True
                        Case "F"
                            Return False
                        Case "YES"
                            Return True
                        Case "NO"
                            Return False
                        Case "Y"
                            Return True
                        Case "N"
                            Return False
                        Case Else
                            Return Not (Val(value.ToString.ToUpperInvariant.Trim) = 0)
                    End Select
            End Select
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function UnescapeXML(value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        Else
            ' Reverses EscapeXML by restoring vertical tabs from the "\vt;" marker. Replace
            ' returns Object, hence the CStr.
            Return CStr(Replace(value, "\vt;", vbVerticalTab)) ' vertical tabs are used to delimit items in a list
        End If
    End Function

    ''' <summary>
    ''' Replaces vertical tabs with "\vt;" and deletes form feeds, because XML 1.0 does not allow
    ''' either character, not even as a character reference. Form feeds are therefore lost on a save
    ''' and load round trip.
    ''' </summary>
    Public Function EscapeXML(value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        Else
            Return CStr(Replace(CStr(Replace(value, vbVerticalTab, "\vt;")), vbFormFeed, "")) ' vertical tabs are used to delimit items in a list
        End If
    End Function

    ''' <summary>
    ''' Loads the properties from the XML element into the properties.
    ''' </summary>
    Friend Sub LoadProperties(xmlElement As XmlElement, properties As Properties)
        If xmlElement Is Nothing Then
            Throw New ArgumentNullException(NameOf(xmlElement))
        End If
        If properties Is Nothing Then
            Throw New ArgumentNullException(NameOf(properties))
        End If
        ' Properties live as PY children of an optional PR child; when PR is absent the collection
        ' is left unchanged.
        Dim xmlPR = DirectCast(xmlElement.SelectSingleNode("PR"), XmlElement)
        If xmlPR IsNot Nothing Then
            Dim xmlProperties = xmlPR.SelectNodes("PY")
            If xmlProperties IsNot Nothing Then
                For Each xmlProperty As XmlElement In xmlProperties
                    ' GetNamedAttribute falls back to the lower-case name, which is how the "id"
                    ' attribute written by SaveProperties is found.
                    Dim xmlAttribute As XmlAttribute = GetNamedAttribute(xmlProperty.Attributes, "ID")
                    Dim propertyKey As String = If(xmlAttribute Is Nothing, String.Empty, xmlAttribute.Value)
                    xmlAttribute = GetNamedAttribute(xmlProperty.Attributes, "VA")
                    Dim propertyValue As String = If(xmlAttribute Is Nothing, String.Empty, UnescapeXML(xmlAttribute.Value))
                    ' Blank keys are skipped, and because existing keys are never overwritten, the
                    ' first occurrence of a repeated key wins.
                    If Not String.IsNullOrWhiteSpace(propertyKey) AndAlso Not properties.Exists(propertyKey) Then
                        properties.Add(propertyKey, propertyValue, Nothing, Nothing)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Streams the properties as raw XML text in the layout LoadProperties reads: an opening PR
    ''' tag, one PY element with id and VA attributes per property, then the closing tag. xmlDoc
    ''' only creates elements; nothing is appended to it. When there are no properties nothing is
    ''' written at all.
    ''' </summary>
    Friend Sub SaveProperties(xmlDoc As XmlDocument, stream As IO.StreamWriter, properties As Properties)
        If xmlDoc Is Nothing Then
            Throw New ArgumentNullException(NameOf(xmlDoc))
        End If
        If stream Is Nothing Then
            Throw New ArgumentNullException(NameOf(stream))
        End If
        If properties Is Nothing Then
            Throw New ArgumentNullException(NameOf(properties))
        End If
        If properties.HasAny Then
            Dim xmlNode As XmlElement = xmlDoc.CreateElement("PR")
            ' An empty element serializes as "<PR />"; replacing "/>" with ">" turns it into an
            ' opening tag that the PY elements follow, matched by the "</PR>" written after the
            ' loop.
            stream.Write(Replace(xmlNode.OuterXml, "/>", ">"))
            For Each propertyKey In properties.Keys
                Dim propertyValue As String = properties(propertyKey)
                Dim propertyValueCanBeSaved As Boolean
                Select Case System.Type.GetTypeCode(propertyValue.GetType)
                    Case TypeCode.String
                        propertyValueCanBeSaved = True
                        propertyValue = propertyValue
                    Case TypeCode.Boolean
                        propertyValueCanBeSaved = True
                        propertyValue = CStr(CInt(propertyValue))
                    Case TypeCode.DateTime
                        propertyValueCanBeSaved = True
                        propertyValue = CDate(propertyValue).ToString("yyyy-MM-dd HH:nn:ss")
                    Case TypeCode.Double, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64, TypeCode.Decimal
                        propertyValueCanBeSaved = True
                        propertyValue = propertyValue
                    Case Else
                        propertyValueCanBeSaved = False
                End Select
                If propertyValueCanBeSaved Then
                    xmlNode = xmlDoc.CreateElement("PY")
                    xmlNode.SetAttribute("id", propertyKey)
                    ' EscapeXML removes characters XML cannot hold, and OuterXml then escapes
                    ' markup characters such as '&', '<' and quotes inside the attribute.
                    xmlNode.SetAttribute("VA", EscapeXML(propertyValue))
                    stream.Write(xmlNode.OuterXml)
                End If
            Next
            stream.Write("</PR>")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds correct answers and versions from CRLF-separated rows, one per version. Each
    ''' tab-separated row starts with the version identifier, followed by one field per
    ''' graded-or-subjective question in key order, each "answers|text" where answers are choice
    ''' numbers such as "1,3" or "(2&amp;3)" and '+' marks extra credit. The first row fills the
    ''' existing first version in place; each later row gets question copies stored under new GUIDs
    ''' in key.Items and a new Version listing them. Ends with Validate.
    ''' </summary>
    Private Sub MergeTextKeyVersions(key As Key, keyData As String)
        If key Is Nothing Then
            Throw New ArgumentNullException(NameOf(key))
        End If
        If String.IsNullOrWhiteSpace(keyData) Then
            Throw New ArgumentNullException(NameOf(keyData))
        End If

        ' A multi-version text key needs the version identifier question to exist in the key.
        If Not key.Questions.Exists(key.Versions.IdentifierQuestionID) Then
            Throw New Exception(My.Resources.ExceptionTextKeyMultipleVersionsWithoutTestVersionIdentifer)
        End If
        Dim versionIDQuestion = key.Questions(key.Versions.IdentifierQuestionID)
        Dim versionIdentifierQuestionIndexForVersions As New Dictionary(Of String, Integer)

        keyData = keyData.TrimEnd(ControlChars.Cr)
        ' The first group's benchmark is saved because Groups.Clear and AddDefaults replace the
        ' groups; it is written back to the new first group just below.
        Dim benchmark As Double = If(key.Groups.HasAny, key.Groups.First.Benchmark, Key.RQSValue.Undefined)
        ' Always fall back to versions, if values are for all versions
        Dim assignKeyValuesToAllVersionsOnImport As Boolean = ((Instr(1, keyData, ",") > 0) OrElse (Instr(1, keyData, "&") > 0))

        key.Groups.Clear()
        key.AddDefaults()
        ' Clear the version list, which will be re-filled
        key.Versions.RemoveExtras()
        ' RemoveExtras keeps the first version, which the first row reuses; its identifier is
        ' cleared so the duplicate-identifier check does not find the stale value.
        key.Versions.First.Identifier = String.Empty

        ' Correct answers are cleared on every question first; only questions that receive a field
        ' below get new ones.
        For questionIndex = 0 To key.Questions.Count - 1
            key.Questions(questionIndex).CorrectAnswers.Clear()
            ' reset partial credit
            ' will be turned on if any question is successfully parsed and has partial credit configured in it
            key.Questions(questionIndex).PartialCredit = False
        Next

        If key.Groups.HasAny Then
            key.Groups.First.Benchmark = benchmark
        End If

        Dim rows() = Split(keyData, ControlChars.CrLf)
        For rowIndex = rows.GetLowerBound(0) To rows.GetUpperBound(0)

            Dim values() = Split(rows(rowIndex), ControlChars.Tab)
            ' There has to be at least the version identifier
            If values.GetUpperBound(0) < 0 Then
                Throw New ArgumentException("Invalid version.")
            End If
            ' The number of answer fields equals values' upper bound, since the identifier sits at
            ' index 0. With 10 graded-or-subjective questions and a row holding an identifier plus
            ' 8 fields, 10 - 8 = 2 questions have no data; a negative result means too many
            ' fields.
            Dim numGradedQuestionsRemaining = key.Questions.NumGradedOrSubjective(Nothing) - values.GetUpperBound(0)
            If numGradedQuestionsRemaining < 0 Then
                Throw New Exception(My.Resources.ExceptionTextKeyTooManyGradedQuestions)
            ElseIf numGradedQuestionsRemaining > 0 AndAlso rowIndex = rows.GetLowerBound(0) Then
                ' Questions with no responses
                ' Convert them to ungraded questions and flag them for subjective entry
                ' Only if they are not already flagged
                If rowIndex = rows.GetLowerBound(0) Then
                    ' Surplus questions are taken from the end: walking backwards, each
                    ' graded-or-subjective question is made ungraded and non-subjective until the
                    ' count reaches zero. The loop stops before index 0, so the first question is
                    ' never changed here.
                    For questionIndex = key.Questions.Count - 1 To 1 Step -1
                        If numGradedQuestionsRemaining <= 0 Then : Exit For : End If
                        If key.Questions(questionIndex).IsGradedOrSubjective Then
                            key.Questions(questionIndex).IncludeGrade = False
                            key.Questions(questionIndex).SubjectiveField = False
                            numGradedQuestionsRemaining -= 1
                        End If
                    Next
                ElseIf rowIndex > rows.GetLowerBound(0) Then

                    Throw New Exception(My.Resources.ExceptionTextKeyVersionsVaryingSetsOfGradedQuestions)
                End If
            End If

            ' Find returns the key of a version already carrying this identifier, so a non-empty
            ' result means an earlier row used it.
            If Len(key.Versions.Find(values(values.GetLowerBound(0)), True)) > 0 Then
                Throw New Exception(My.Resources.ExceptionTextKeyDuplicateVersionIdentifier)
            End If
            ' The first row reuses the existing first version; each later row starts a new, empty
            ' Version.
            Dim keyVersion = If(rowIndex > rows.GetLowerBound(0), New Version, key.Versions.First)
            keyVersion.Identifier = values(values.GetLowerBound(0))

            ' valueIndex walks the fields after the identifier and advances only for questions
            ' that consume one, keeping fields aligned with graded-or-subjective questions in key
            ' order.
            Dim valueIndex = values.GetLowerBound(0) + 1
            For questionIndex = 0 To key.Questions.Count - 1
                Dim questionKey = key.Questions.KeyFromIndex(questionIndex)

                ' Questions that are neither graded nor subjective, or that come after the last
                ' field, consume nothing.
                If key.Questions(questionKey).IsGradedOrSubjective AndAlso valueIndex <= values.GetUpperBound(0) Then

                    Dim questionData() = Split(values(valueIndex), "|", 2)

                    If (questionData.GetUpperBound(0) < 0) AndAlso (rowIndex = rows.GetLowerBound(0)) Then

                        ' There are no responses
                        versionIdentifierQuestionIndexForVersions.Add(questionKey, questionIndex)

                    ElseIf (questionData.GetUpperBound(0) < 0) AndAlso (rowIndex > rows.GetLowerBound(0)) Then

                        ' There are no responses
                        If Not versionIdentifierQuestionIndexForVersions.ContainsKey(questionKey) Then
                            Throw New Exception(My.Resources.ExceptionTextKeyVersionsVaryingSetsOfGradedQuestions)
                        End If

                    Else

                        ' If the question does have at least one response, even when the question exists in the base key but not in the version key,
                        ' we throw an unmatched question error.
                        If (questionData.GetUpperBound(0) > -1) AndAlso (rowIndex > rows.GetLowerBound(0)) AndAlso versionIdentifierQuestionIndexForVersions.ContainsKey(questionKey) Then

                            Throw New Exception(My.Resources.ExceptionTextKeyVersionsVaryingSetsOfGradedQuestions)
                        End If

                        Dim questionActiveAnswerValues = questionData(0)

                        ' Later rows work on a copy so the shared question keeps the first
                        ' version's answers and text.
                        Dim keyQuestion As Question = If(rowIndex > rows.GetLowerBound(0), key.Questions(questionKey).Copy, key.Questions(questionKey))
                        If rowIndex > rows.GetLowerBound(0) Then
                            keyQuestion = key.Questions(questionKey).Copy
                        Else
                            keyQuestion = key.Questions(questionKey)
                        End If
                        ' Text after '|' replaces the question text; without it the existing text
                        ' is kept.
                        If questionData.GetUpperBound(0) > 0 Then
                            keyQuestion.Text = questionData(1)
                        End If

                        ' Extra credit, once set, stays set; any '+' in the field turns it on and
                        ' is then stripped before the answers are parsed.
                        If Not keyQuestion.ExtraCredit Then
                            keyQuestion.ExtraCredit = Instr(1, questionActiveAnswerValues, "+") > 0
                        End If
                        questionActiveAnswerValues = Replace(questionActiveAnswerValues, "+", "")

                        ' Choice questions that count toward the grade take 1-based choice
                        ' positions; all other questions hand the text to AssignCorrectAnswers.
                        If keyQuestion.Answers.HasAny AndAlso keyQuestion.IncludeGrade Then
                            If String.Compare(Left(questionActiveAnswerValues, 1), "(") = 0 AndAlso String.Compare(Right(questionActiveAnswerValues, 1), ")") = 0 Then
                                ' This method forces parentheses on both sides of the correct choices when correct ands are involved
                                ' For presentation reasons, we strip the parentheses, since it will automatically be added later
                                questionActiveAnswerValues = Mid(questionActiveAnswerValues, 2, Len(questionActiveAnswerValues) - 2)
                            End If
                            ' An '&' marks every listed choice as required; afterwards '&' and ','
                            ' are treated alike as separators.
                            keyQuestion.CorrectAnd = Instr(1, questionActiveAnswerValues, "&") > 0
                            ' Always change the version values that are '&''d to the new ','
                            questionActiveAnswerValues = Replace(questionActiveAnswerValues, "&", ",")
                            ' Each piece is read with Val and the positions are sorted: "(3&1)"
                            ' becomes "3&1", then "3,1", then [1, 3]. Empty or non-numeric pieces
                            ' read as 0 and fail the range check.
                            Dim indexes() As Integer = Array.ConvertAll(Of String, Integer)(Split(questionActiveAnswerValues, ","), Function(_Input) CInt(Val(_Input)))
                            Array.Sort(indexes)

                            keyQuestion.CorrectAnswers.Clear()
                            For Each index In indexes
                                ' Positions must lie between 1 and the question's choice count;
                                ' otherwise the exception names the question index and the raw
                                ' field.
                                If index > key.Questions(questionKey).Answers.Count OrElse index < 1 Then
                                    Throw New Exception(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionTextKeyCorrectAnswersMissingInActiveKey, key.Questions.IndexOfKey(questionKey), questionData(0)))
                                End If
                                ' Each correct answer is a copy of the chosen choice marked
                                ' correct, stored under a fresh GUID key.
                                keyQuestion.CorrectAnswers.Add(Guid.NewGuid.ToString, keyQuestion.Answers.Item(index - 1).CopyAsCorrect, Nothing, Nothing)
                            Next
                        Else
                            keyQuestion.AssignCorrectAnswers(questionActiveAnswerValues, Nothing, True)
                        End If

                        ' A later row's copy goes into key.Items under a new GUID, and that key,
                        ' not the original, is listed in the row's version.
                        If rowIndex > rows.GetLowerBound(0) Then
                            ' Add new entry in the version for that question. That one has already been created there.
                            questionKey = Guid.NewGuid.ToString
                            key.Items.Add(questionKey, keyQuestion, Nothing, Nothing)
                        End If
                    End If
                    valueIndex += 1
                End If

                ' Later versions list every question; those that consumed no field are listed by
                ' their original key, so the version still covers the whole key.
                If rowIndex > rows.GetLowerBound(0) Then
                    keyVersion.Add(questionKey)
                End If
            Next

            ' The first version already belongs to the key; only versions built from later rows
            ' are added.
            If rowIndex > rows.GetLowerBound(0) Then
                key.Versions.Add(Guid.NewGuid.ToString, keyVersion, Nothing, Nothing)
            End If

        Next

        ' Questions recorded as having no responses on the first row are taken out of grading and
        ' subjective entry after all rows are read.
        For Each versionQuestionKey In versionIdentifierQuestionIndexForVersions.Keys
            If key.Questions.Exists(versionQuestionKey) Then
                key.Questions(versionQuestionKey).IncludeGrade = False
                key.Questions(versionQuestionKey).SubjectiveField = False
            End If
        Next

        ' Validate the generated key
        key.Validate(True, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Replaces the key's correct answers from a text key file. A file with tabs and an internal
    ''' CRLF is a multi-version table handed to MergeTextKeyVersions. Otherwise it is a single list
    ''' with one "answers|text" entry per graded-or-subjective question, separated by tab, CRLF, CR
    ''' or LF, applied to the first version. Throws when the file is missing, has no recognizable
    ''' delimiter or holds more entries than graded-or-subjective questions.
    ''' </summary>
    Public Sub MergeTextKey(key As Key, keyFile As String)
        If key Is Nothing Then
            Throw New ArgumentNullException(NameOf(key))
        End If
        If String.IsNullOrWhiteSpace(keyFile) Then
            Throw New ArgumentNullException(NameOf(keyFile))
        End If
        If Not IO.File.Exists(keyFile) Then
            Throw New IO.FileNotFoundException
        End If
        Dim keyFileContents As String = String.Empty
        Dim lineDelimiter As String = String.Empty

        ' The whole file is read with the encoding its byte order mark suggests.
        Using streamReader As New IO.StreamReader(keyFile, DetectEncodingFromByteOrderMark(keyFile))
            keyFileContents = streamReader.ReadToEnd
        End Using

        ' Cases are tried top to bottom, so tabs win over line breaks. A CRLF counts only when it
        ' starts before the second-to-last character, so a single trailing line break does not
        ' decide the format; with no CRLF at all, Instr returns 0 and any CR or LF selects that
        ' delimiter.
        Select Case True
            Case (Instr(1, keyFileContents, vbTab) > 0 AndAlso Instr(1, keyFileContents, vbCrLf) > 0 AndAlso Instr(1, keyFileContents, vbCrLf) < keyFileContents.Length - 1)
                MergeTextKeyVersions(key, keyFileContents)
                Exit Sub
            Case Instr(1, keyFileContents, vbTab) > 0
                lineDelimiter = vbTab
            ' For "1", CR, LF, "2", CR, LF (length 6) the first CRLF is at position 2, which is
            ' below 6 - 1, so CRLF becomes the delimiter.
            Case (Instr(1, keyFileContents, vbCrLf) > 0 AndAlso Instr(1, keyFileContents, vbCrLf) < keyFileContents.Length - 1)
                lineDelimiter = vbCrLf
            Case (Instr(1, keyFileContents, vbCr) > 0 AndAlso Instr(1, keyFileContents, vbCrLf) < keyFileContents.Length)
                lineDelimiter = vbCr
            Case (Instr(1, keyFileContents, vbLf) > 0 AndAlso Instr(1, keyFileContents, vbCrLf) < keyFileContents.Length)
                lineDelimiter = vbLf
            Case Else
                Throw New Exception(My.Resources.ExceptionTextKeyInvalidFormat)
        End Select

        ' Trailing delimiter characters are trimmed so a final line break adds no empty row; the
        ' six-character example above becomes rows "1" and "2".
        keyFileContents = keyFileContents.TrimEnd(lineDelimiter.ToCharArray())
        keyFileContents = keyFileContents.TrimEnd(ControlChars.Cr)

        Dim rows() = Split(keyFileContents, lineDelimiter)
        If rows.GetUpperBound(0) < 0 Then
            Throw New ArgumentException("No items.")
        End If
        ' Each row is one entry, so the surplus is the graded-or-subjective count minus the row
        ' count. With 10 such questions and 8 rows, the last 2 are made ungraded and
        ' non-subjective, walking backwards and never touching question 0.
        Dim numGradedQuestionsRemaining = key.Questions.NumGradedOrSubjective(Nothing) - (rows.GetUpperBound(0) + 1)
        If numGradedQuestionsRemaining < 0 Then
            Throw New Exception(My.Resources.ExceptionTextKeyTooManyGradedQuestions)
        ElseIf numGradedQuestionsRemaining > 0 Then
            For i = key.Questions.Count - 1 To 1 Step -1
                If numGradedQuestionsRemaining <= 0 Then
                    Exit For
                End If
                If key.Questions(i).IsGradedOrSubjective Then
                    key.Questions(i).IncludeGrade = False
                    key.Questions(i).SubjectiveField = False
                    numGradedQuestionsRemaining -= 1
                End If
            Next
        End If

        ' The first group's benchmark survives the group reset and is restored after AddDefaults.
        Dim benchmark As Double = If(key.Groups.HasAny, key.Groups.First.Benchmark, Key.RQSValue.Undefined)

        key.Groups.Clear()
        For questionIndex = 0 To key.Questions.Count - 1
            key.Questions(questionIndex).CorrectAnswers.Clear()
            ' reset partial credit
            ' will be turned on if any question is successfully parsed and has partial credit configured in it
            key.Questions(questionIndex).PartialCredit = False
            ' CorrectAnd is reset as well, since each entry's '&' sets it again.
            key.Questions(questionIndex).CorrectAnd = False
        Next
        ' Clear the version list, which will be re-filled
        key.Versions.RemoveExtras()

        ' AddDefaults runs on the emptied groups and trimmed versions, so the defaults exist
        ' before the saved benchmark is put back on the first group.
        key.AddDefaults()
        If key.Groups.HasAny Then
            key.Groups.First.Benchmark = benchmark
        End If

        Dim questionKey As String = String.Empty
        For rowIndex = rows.GetLowerBound(0) To rows.GetUpperBound(0)
            ' Rows are paired with graded-or-subjective questions in order; an empty starting key
            ' returns the first such question, and an empty result ends the loop.
            questionKey = key.Questions.NextGradedOrSubjective(questionKey)
            If String.IsNullOrWhiteSpace(questionKey) Then
                Exit For
            End If
            Dim values() = Split(rows(rowIndex), "|", 2)
            If values.GetUpperBound(0) < 0 Then
                key.Questions(questionKey).IncludeGrade = False
                key.Questions(questionKey).SubjectiveField = False
            Else
                Dim questionActiveAnswerValues = values(0)

                ' Unlike the multi-version path, an entry without '|text' clears the question
                ' text.
                If values.GetUpperBound(0) > 0 Then
                    key.Questions(questionKey).Text = values(1)
                Else
                    key.Questions(questionKey).Text = String.Empty
                End If

                ' Choice questions that count toward the grade get 1-based positions, with
                ' enclosing parentheses, '&' and '+' handled as in MergeTextKeyVersions; others go
                ' to AssignCorrectAnswers.
                If key.Questions(questionKey).Answers.Count > 0 AndAlso key.Questions(questionKey).IncludeGrade Then
                    If String.Compare(Left(questionActiveAnswerValues, 1), "(") = 0 AndAlso String.Compare(Right(questionActiveAnswerValues, 1), ")") = 0 Then
                        ' This method forces parentheses on both sides of the correct choices when correct ands are involved
                        ' For presentation reasons, we strip the parentheses, since it will automatically be added later
                        questionActiveAnswerValues = Mid(questionActiveAnswerValues, 2, Len(questionActiveAnswerValues) - 2)
                    End If
                    key.Questions(questionKey).CorrectAnd = Instr(1, questionActiveAnswerValues, "&") > 0
                    questionActiveAnswerValues = Replace(questionActiveAnswerValues, "&", ",")
                    If Not key.Questions(questionKey).ExtraCredit Then
                        key.Questions(questionKey).ExtraCredit = Instr(1, questionActiveAnswerValues, "+") > 0
                    End If
                    questionActiveAnswerValues = Replace(questionActiveAnswerValues, "+", "")
                    Dim indexes() As Integer = Array.ConvertAll(Of String, Integer)(Split(questionActiveAnswerValues, ","), Function(_Input) CInt(Val(_Input)))
                    Array.Sort(indexes)

                    For Each index In indexes
                        If index > key.Questions(questionKey).Answers.Count OrElse index < 1 Then
                            Throw New Exception(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionTextKeyCorrectAnswersMissingInActiveKey, key.Questions.IndexOfKey(questionKey), values(0)))
                        Else
                            ' Here each correct answer is keyed by the chosen choice's own key
                            ' rather than a new GUID.
                            key.Questions(questionKey).CorrectAnswers.Add(key.Questions(questionKey).Answers.KeyFromIndex(index - 1), key.Questions(questionKey).Answers(index - 1).CopyAsCorrect, Nothing, Nothing)
                        End If
                    Next
                    ' Multiples are permitted (1) only when all listed choices are required and
                    ' there is more than one: "1&3" gives 1, while "1,3" or "2" gives 0.
                    key.Questions(questionKey).MultiplesPermitted = If(key.Questions(questionKey).CorrectAnd AndAlso key.Questions(questionKey).NumCorrect > 1, 1, 0)
                Else
                    key.Questions(questionKey).AssignCorrectAnswers(questionActiveAnswerValues, Nothing, True)
                End If
            End If
        Next

        ' Validate the generated key
        key.Validate(True, Nothing, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Determines whether the correct answers are 1-based or 0-based.
    ''' </summary>
    Private Function IsCorrectAnswerOneBased(genericKey As Key) As Boolean
        Dim majorVersion As Integer
        Dim minorVersion As Integer
        Dim build As Integer
        Dim revision As Integer

        GetVersion(genericKey.FileVersion, majorVersion, minorVersion, build, revision)

        ' Only a file version with major 10, minor 1 and build 1 is read as 0-based: "10.1.1"
        ' returns False, while "11.6" or a blank version (all parts 0) returns True.
        Return Not (majorVersion = 10 AndAlso minorVersion = 1 AndAlso build = 1)

    End Function

    ''' <summary>
    ''' Splits a dotted version string and reads up to four parts with Val, so "10.1.1" sets major
    ''' 10, minor 1 and build 1 and leaves revision untouched. Missing parts leave their ByRef
    ''' arguments as passed, non-numeric parts read as 0, and a blank string changes nothing.
    ''' </summary>
    Private Sub GetVersion(version As String, ByRef major As Integer, Optional ByRef minor As Integer = Nothing, Optional ByRef build As Integer = Nothing, Optional ByRef revision As Integer = Nothing)
        If Not String.IsNullOrWhiteSpace(version) Then
            Dim versionData As List(Of String) = Split(version, ".").ToList
            If versionData.Any Then
                major = CInt(Val(versionData.First))
                If versionData.Count > 1 Then
                    minor = CInt(Val(versionData(1)))
                    If versionData.Count > 2 Then
                        build = CInt(Val(versionData(2)))
                        If versionData.Count > 3 Then
                            revision = CInt(Val(versionData(3)))
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the base key's scoring setup from a generic-grade key: grade scales, scaled
    ''' scores, groups and headers become copies from the generic key, and graded then subjective
    ''' base questions take the properties of the generic ones in rank order. When the generic key
    ''' has more than one version and both keys have a version identifier question, the extra
    ''' generic versions are rebuilt on the base key by standard or advanced rules. Ends with
    ''' RemoveUnused.
    ''' </summary>
    Public Sub MergeGenericKey(BaseKey As Key, GenericKey As Key)
        If BaseKey Is Nothing Then
            Throw New ArgumentNullException(NameOf(BaseKey))
        End If
        If GenericKey Is Nothing Then
            Throw New ArgumentNullException(NameOf(GenericKey))
        End If
        If GenericKey.ReportType <> Key.RQSReportType.GenericGrade Then
            Throw New ArgumentException("Invalid report type.")
        End If

        ' Versions are merged only if the generic key has more than one version and both keys hold
        ' their version identifier question.
        Dim hasVersions As Boolean = (GenericKey.Versions.Count > 1) AndAlso GenericKey.Items.Exists(GenericKey.Versions.IdentifierQuestionID) AndAlso BaseKey.Items.Exists(BaseKey.Versions.IdentifierQuestionID)

        ' Graded and subjective counts are checked separately; the generic key may have fewer of
        ' each but not more.
        Dim numGradedQuestionsRemaining = BaseKey.Questions.NumGraded(Nothing) - GenericKey.Questions.NumGraded(Nothing)
        If numGradedQuestionsRemaining < 0 Then
            Throw New Exception(My.Resources.ExceptionGenericKeyTooManyGradedQuestions)
        End If
        Dim numSubjectiveQuestionsRemaining = BaseKey.Questions.NumSubjective(Nothing) - GenericKey.Questions.NumSubjective(Nothing)
        If numSubjectiveQuestionsRemaining < 0 Then
            Throw New Exception(My.Resources.ExceptionGenericKeyTooManySubjectiveQuestions)
        End If

        ' Surplus base questions lose their graded flag starting from the last question: with 12
        ' graded base questions and 10 generic ones, the last two graded questions stop counting.
        ' Subjective flags are trimmed the same way below.
        If numGradedQuestionsRemaining > 0 Then
            For i = BaseKey.Questions.Count - 1 To 0 Step -1
                If numGradedQuestionsRemaining <= 0 Then
                    Exit For
                End If
                If BaseKey.Questions(i).IncludeGrade Then
                    BaseKey.Questions(i).IncludeGrade = False
                    numGradedQuestionsRemaining -= 1
                End If
            Next
        End If

        If numSubjectiveQuestionsRemaining > 0 Then
            For i = BaseKey.Questions.Count - 1 To 0 Step -1
                If numSubjectiveQuestionsRemaining <= 0 Then
                    Exit For
                End If
                If BaseKey.Questions(i).SubjectiveField Then
                    BaseKey.Questions(i).SubjectiveField = False
                    numSubjectiveQuestionsRemaining -= 1
                End If
            Next
        End If

        ' Scales, scaled scores and groups are replaced wholesale, so their keys match the group
        ' keys CopyGenericQuestionProperties copies into each paired question.
        BaseKey.GradeScales.Clear()
        For Each gradeScaleKey In GenericKey.GradeScales.Keys
            BaseKey.GradeScales.Add(gradeScaleKey, GenericKey.GradeScales(gradeScaleKey).Copy, Nothing, Nothing)
        Next
        BaseKey.ScaledScores.Clear()
        For Each scaledScoreKey In GenericKey.ScaledScores.Keys
            BaseKey.ScaledScores.Add(scaledScoreKey, GenericKey.ScaledScores(scaledScoreKey).Copy, Nothing, Nothing)
        Next
        BaseKey.Groups.Clear()
        For Each groupKey In GenericKey.Groups.Keys
            BaseKey.Groups.Add(groupKey, GenericKey.Groups(groupKey).Copy, Nothing, Nothing)
        Next

        ' After AddDefaultGroup, the first group's key is attached to every base question.
        BaseKey.AddDefaultGroup()
        Dim groupKeyForAllQuestions = BaseKey.Groups.FirstKey

        For Each questionKey In BaseKey.Questions.Keys
            ' Unpaired questions keep this group; paired ones have their groups replaced by the
            ' generic question's groups during copying.
            BaseKey.Questions(questionKey).Groups.Add(groupKeyForAllQuestions, New QuestionGroup, Nothing, Nothing)
            ' Remove both sets of correct answers -- they will be populated by the generic key's first version later
            BaseKey.Questions(questionKey).CorrectAnswers.Clear()
            ' reset partial credit
            ' will be turned on if any question is successfully parsed and has partial credit configured in it
            BaseKey.Questions(questionKey).PartialCredit = False
            BaseKey.Questions(questionKey).CorrectAnd = False
        Next

        BaseKey.Headers.Clear()
        For Each sHeaderKey In GenericKey.Headers.Keys()
            BaseKey.Headers(sHeaderKey) = GenericKey.Headers(sHeaderKey)
        Next

        ' Clear the version list, which will be re-filled at the end
        BaseKey.Versions.RemoveExtras()

        BaseKey.RemoveUnusedQuestions()

        Dim baseQuestionKey As String = BaseKey.Questions.NextGraded(Nothing)
        Dim genericQuestionKey As String = GenericKey.Questions.NextGraded(Nothing)
        ' Decided once from the generic key's file version and applied to every copied correct
        ' answer.
        Dim correctAnswerIndexIsOneBased As Boolean = IsCorrectAnswerOneBased(GenericKey)
        ' Records which generic question each base question was paired with;
        ' MergeGenericAdvancedVersion uses it to map generic positions back to base keys.
        Dim mapOfBaseQuestionKeysToFirstVersionGenericQuestionKeys As New Dictionary(Of String, String)

        ' Pairs graded questions by rank and stops as soon as either key has no further graded
        ' question.
        While Not String.IsNullOrWhiteSpace(baseQuestionKey) AndAlso Not String.IsNullOrWhiteSpace(genericQuestionKey)
            mapOfBaseQuestionKeysToFirstVersionGenericQuestionKeys.Add(baseQuestionKey, genericQuestionKey)

            ' The result is a copy of the base question carrying generic properties, written back
            ' under the base key.
            BaseKey.Questions(baseQuestionKey) = CopyGenericQuestionProperties(GenericKey.Questions(genericQuestionKey), BaseKey.Questions(baseQuestionKey), correctAnswerIndexIsOneBased)

            baseQuestionKey = BaseKey.Questions.NextGraded(baseQuestionKey)
            genericQuestionKey = GenericKey.Questions.NextGraded(genericQuestionKey)
        End While

        ' The subjective pass pairs subjective questions the same way and adds them to the same
        ' map.
        baseQuestionKey = BaseKey.Questions.NextSubjective(Nothing)
        genericQuestionKey = GenericKey.Questions.NextSubjective(Nothing)
        While Not String.IsNullOrWhiteSpace(baseQuestionKey) AndAlso Not String.IsNullOrWhiteSpace(genericQuestionKey)
            mapOfBaseQuestionKeysToFirstVersionGenericQuestionKeys.Add(baseQuestionKey, genericQuestionKey)
            BaseKey.Questions(baseQuestionKey) = CopyGenericQuestionProperties(GenericKey.Questions(genericQuestionKey), BaseKey.Questions(baseQuestionKey), correctAnswerIndexIsOneBased)
            baseQuestionKey = BaseKey.Questions.NextSubjective(baseQuestionKey)
            genericQuestionKey = GenericKey.Questions.NextSubjective(genericQuestionKey)
        End While

        If hasVersions Then
            'prepare key version
            'first version
            'now key version 1
            BaseKey.Versions.First.Identifier = GetIdentifierFromGenericVersion(BaseKey, GenericKey, GenericKey.Versions.First)

            'now key versions (all but first)
            For Each versionKey In GenericKey.Versions.Keys
                ' The generic first version is already reflected in the paired base questions, so
                ' only the other versions create new base versions.
                If Not GenericKey.Versions.IsFirst(versionKey) Then

                    ' Version types other than Standard and Advanced add no version.
                    Select Case GenericKey.Versions.VersionType
                        Case Key.RQSVersionType.Standard
                            MergeGenericStandardVersion(BaseKey, GenericKey, GenericKey.Versions(versionKey), correctAnswerIndexIsOneBased)
                        Case Key.RQSVersionType.Advanced
                            MergeGenericAdvancedVersion(BaseKey, GenericKey, GenericKey.Versions(versionKey), mapOfBaseQuestionKeysToFirstVersionGenericQuestionKeys)
                    End Select
                End If
            Next
        End If

        ' Update and remove unused objects
        BaseKey.RemoveUnused()
    End Sub


    ''' <summary>
    ''' Chooses the identifier for a base version. When both keys hold a version identifier
    ''' question, the generic identifier is looked up among the base identifier question's answers
    ''' with FindByValue and, if an answer is found, that base answer's Value is returned; in every
    ''' other case the generic identifier is used unchanged.
    ''' </summary>
    Private Function GetIdentifierFromGenericVersion(baseKey As Key, genericKey As Key, genericVersion As Version) As String

        Dim baseVersionIDQuestion As Question = If(baseKey.Items.Exists(baseKey.Versions.IdentifierQuestionID), baseKey.Items.Item(baseKey.Versions.IdentifierQuestionID), Nothing)
        Dim genericVersionIDQuestion As Question = If(genericKey.Items.Exists(genericKey.Versions.IdentifierQuestionID), genericKey.Items.Item(genericKey.Versions.IdentifierQuestionID), Nothing)

        If baseVersionIDQuestion Is Nothing OrElse genericVersionIDQuestion Is Nothing Then

            Return genericVersion.Identifier
        Else
            ' Now check if the identifier needs to be mapped to the base version identifies
            Dim activeGenericVersionAnswerKey As String = baseVersionIDQuestion.Answers.FindByValue(genericVersion.Identifier, True)
            If Not baseVersionIDQuestion.Answers.Exists(activeGenericVersionAnswerKey) Then

                ' Just use the generic version identifier
                Return genericVersion.Identifier

            Else
                ' The found answer is fetched again by its zero-based position, and its Value is
                ' returned only when an answer exists there.
                Dim impliedGenericVersionAnswerIndexZeroBased As Integer = baseVersionIDQuestion.Answers.IndexOfKey(activeGenericVersionAnswerKey)
                If baseVersionIDQuestion.Answers.Exists(impliedGenericVersionAnswerIndexZeroBased) Then
                    Return baseVersionIDQuestion.Answers(impliedGenericVersionAnswerIndexZeroBased).Value
                Else

                    ' Just use the generic version identifier
                    Return genericVersion.Identifier
                End If
            End If
        End If

    End Function


    ''' <summary>
    ''' Builds an advanced version by reordering existing base questions. For each paired base
    ''' question, its generic partner's position in the generic first version is found, the generic
    ''' key at that position in this version is read, and the base question paired with that key is
    ''' listed. With first version [g1, g2], this version [g2, g1] and pairs b1 to g1, b2 to g2, the
    ''' new version lists b2 then b1. No questions are copied.
    ''' </summary>
    Private Sub MergeGenericAdvancedVersion(baseKey As Key, genericKey As Key, genericVersion As Version, mapOfBaseQuestionKeysToFirstVersionGenericQuestionKeys As Dictionary(Of String, String))
        ' Step 1: create the new version for the base key.
        ' Step 2: populate the version with question keys.

        ' Step 1: create the new version for the base key.
        Dim newVersion As New Version With {.Identifier = GetIdentifierFromGenericVersion(baseKey, genericKey, genericVersion)}

        ' Base questions are tied to the first version's key before any version is added.
        baseKey.Questions.VersionID = baseKey.Versions.FirstKey

        'questions  *** RQS key is odd when it comes to set questions for a version, it is defined by the versionID on the question, 
        For Each baseKeyQuestionKey In baseKey.Questions.Keys 'get keys for both graded AND subjective
            ' Add the entry with the corresponding key in the base key's first version if it exists.
            If mapOfBaseQuestionKeysToFirstVersionGenericQuestionKeys.ContainsKey(baseKeyQuestionKey) Then
                ' IndexOfKey gives the partner's position within the generic first version.
                Dim firstVersionIndex = genericKey.Versions.First.IndexOfKey(mapOfBaseQuestionKeysToFirstVersionGenericQuestionKeys(baseKeyQuestionKey))
                Dim genericVersionKey = From genericVersionMap In mapOfBaseQuestionKeysToFirstVersionGenericQuestionKeys
                                        Where genericVersionMap.Value = genericVersion(firstVersionIndex)
                                        Select genericVersionMap.Key
                ' When no base question is paired with the generic key at that position,
                ' FirstOrDefault yields Nothing and that is what is added.
                newVersion.Add(genericVersionKey.FirstOrDefault)
            Else
                newVersion.Add(baseKeyQuestionKey) 'this key only exists in the base key (all questions in base key) **** RQS key is odd when it comes to set questions for a version, it is defined by the versionID on the question, so version has all questions in the key.  If we just add first version questions, then base/generic question will not be updated. 
            End If
        Next
        ' The new version is stored under a fresh GUID key.
        baseKey.Versions.Add(Guid.NewGuid.ToString, newVersion, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Builds a standard version by giving each graded or subjective base question, in base order,
    ''' the next graded or subjective question of this generic version. Each pairing is merged into
    ''' a copy of the base question, stored under a new GUID and listed in the version; other
    ''' questions are listed by their original keys. Throws when the generic version runs short of
    ''' graded or subjective questions.
    ''' </summary>
    Private Sub MergeGenericStandardVersion(baseKey As Key, genericKey As Key, genericVersion As Version, correctAnswerIndexIsOneBased As Boolean)
        ' Step 1: create the new version for the base key.
        ' Step 2: populate the version with question keys.

        ' Step 1: create the new version for the base key.
        Dim newVersion As New Version With {.Identifier = GetIdentifierFromGenericVersion(baseKey, genericKey, genericVersion)}

        ' Step 2: populate the version with question keys.
        ' The first generic graded question goes to all base key questions.
        ' The next question goes to all base key questions, and so on.
        Dim genericGradedQuestionKey As String = String.Empty
        Dim genericSubjectiveQuestionKey As String = String.Empty
        Dim questionKey As String
        Dim mergedQuestion As Question

        ' As in the advanced merge, base questions are tied to the first version's key first.
        baseKey.Questions.VersionID = baseKey.Versions.FirstKey

        'questions  *** RQS key is odd when it comes to set questions for a version, it is defined by the versionID on the question, 
        For Each baseKeyQuestionKey In baseKey.Questions.Keys()
            ' Create a new entry in the version and add it to the base key.
            If baseKey.Questions(baseKeyQuestionKey).IsGradedOrSubjective Then
                Dim genericKeyQuestion As Question = Nothing
                ' IncludeGrade is tested first, so a question that is both graded and subjective
                ' takes the next graded generic question.
                Select Case True
                    Case baseKey.Questions(baseKeyQuestionKey).IncludeGrade
                        ' An empty starting key returns the version's first graded question; each
                        ' call moves one further.
                        genericGradedQuestionKey = genericVersion.NextGraded(genericKey, genericGradedQuestionKey)
                        ' A returned key missing from genericKey.Items means the version has no
                        ' more graded questions.
                        If Not genericKey.Items.Exists(genericGradedQuestionKey) Then
                            Throw New Exception("The generic standard test version does not contain enough graded questions.")
                        End If
                        genericKeyQuestion = genericKey.Items(genericGradedQuestionKey)
                    Case baseKey.Questions(baseKeyQuestionKey).SubjectiveField
                        genericSubjectiveQuestionKey = genericVersion.NextSubjective(genericKey, genericSubjectiveQuestionKey)
                        If Not genericKey.Items.Exists(genericSubjectiveQuestionKey) Then
                            Throw New Exception("The generic standard test version does not contain enough subjective questions.")
                        End If
                        genericKeyQuestion = genericKey.Items(genericSubjectiveQuestionKey)
                End Select

                mergedQuestion = CopyGenericQuestionProperties(genericKeyQuestion, baseKey.Questions(baseKeyQuestionKey), correctAnswerIndexIsOneBased)
                questionKey = Guid.NewGuid.ToString
                baseKey.Items.Add(questionKey, mergedQuestion, Nothing, Nothing)
                newVersion.Add(questionKey)
            Else
                newVersion.Add(baseKeyQuestionKey)  'this key only exists in the base key (all questions in base key)   *** RQS key is odd when it comes to set questions for a version, it is defined by the versionID on the question, so version has all questions in the key.  If we just add first version questions, then base/generic question will not be updated. 
            End If
        Next
        baseKey.Versions.Add(Guid.NewGuid.ToString, newVersion, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns a copy of the base question carrying the generic question's scoring and descriptive
    ''' properties, its groups, and its correct answers translated onto the base question's choices;
    ''' the base question itself is not modified. Numeric correct answers are choice positions: with
    ''' 1-based indexing "2" selects Answers(1), with 0-based indexing "2" becomes 3 and selects
    ''' Answers(2). Non-numeric answers, and all answers when the base question has no choices, are
    ''' copied whole.
    ''' </summary>
    Private Function CopyGenericQuestionProperties(questionToCopy As Question, baseQuestion As Question, correctAnswerIndexIsOneBased As Boolean) As Question
        ' Copy attributes of the question to copy to the generic one.
        Dim result As Question = baseQuestion.Copy
        result.Benchmark = questionToCopy.Benchmark
        result.CorrectAnd = questionToCopy.CorrectAnd
        result.DataType = questionToCopy.DataType
        result.Difficulty = questionToCopy.Difficulty
        result.ExtraCredit = questionToCopy.ExtraCredit
        result.IDField = questionToCopy.IDField
        result.IncludeGrade = questionToCopy.IncludeGrade
        result.Keywords = questionToCopy.Keywords
        result.Miscellaneous = questionToCopy.Miscellaneous
        result.MissingText = questionToCopy.MissingText
        result.MissingValue = questionToCopy.MissingValue
        result.MultiplesPermitted = questionToCopy.MultiplesPermitted
        result.Notes = questionToCopy.Notes
        With result
            .Points.Correct = questionToCopy.Points.Correct
            .Points.Incorrect = questionToCopy.Points.Incorrect
            .Points.NoResponse = questionToCopy.Points.NoResponse
            .Points.RangeMax = questionToCopy.Points.RangeMax
            .Points.RangeMin = questionToCopy.Points.RangeMin
            .Text = questionToCopy.Text
            .Reference = questionToCopy.Reference
            .PartialCredit = questionToCopy.PartialCredit
            .SubjectiveField = questionToCopy.SubjectiveField
            .Topic = questionToCopy.Topic
        End With

        ' Delete all previously assigned correct answers. No default ones exist in the generic analysis schema.
        result.CorrectAnswers.Clear()
        ' Groups are replaced, not merged, so the default group MergeGenericKey added is dropped
        ' for paired questions.
        result.Groups.Clear()
        For Each groupKey In questionToCopy.Groups.Keys
            result.Groups.Add(groupKey, questionToCopy.Groups(groupKey).Copy, Nothing, Nothing)
        Next

        If questionToCopy.CorrectAnswers.HasAny Then
            If result.Answers.HasAny Then
                For Each correctAnswerKey In questionToCopy.CorrectAnswers.Keys
                    ' Correct answer index is 1-based in the genericScore.xml file (after 11.60); active answer indexes are 1-based.
                    ' Also deal with <= 11.50 keys, which are imported with the old cef converter file.
                    ' This code is also used in the GenericScore module. Keep the two in sync.
                    If IsNumeric(questionToCopy.CorrectAnswers(correctAnswerKey).Value) Then
                        ' Adding 0 or 1 turns the stored index into a 1-based position.
                        Dim correctAnswerIndex As Integer = CInt(Val(questionToCopy.CorrectAnswers.Item(correctAnswerKey).Value) + If(correctAnswerIndexIsOneBased, 0, 1))
                        ' A position outside the base question's choices throws with the question
                        ' name and all of the generic correct answers.
                        If correctAnswerIndex > result.Answers.Count OrElse correctAnswerIndex < 1 Then
                            Throw New Exception(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionGenericKeyCorrectAnswersMissingInActiveKey, result.Name, questionToCopy.CorrectAnswers.ValuesAsString(",", False)))
                        End If
                        ' The correct answer keeps the generic key but copies the base choice, and
                        ' then takes the generic answer's points.
                        result.CorrectAnswers.Add(correctAnswerKey, result.Answers(correctAnswerIndex - 1).CopyAsCorrect, Nothing, Nothing)
                        result.CorrectAnswers(correctAnswerKey).Points = questionToCopy.CorrectAnswers(correctAnswerKey).Points
                    Else
                        result.CorrectAnswers.Add(correctAnswerKey, questionToCopy.CorrectAnswers(correctAnswerKey).Copy, Nothing, Nothing)
                    End If
                Next
            Else
                For Each correctAnswerKey In questionToCopy.CorrectAnswers.Keys
                    result.CorrectAnswers.Add(correctAnswerKey, questionToCopy.CorrectAnswers(correctAnswerKey).Copy, Nothing, Nothing)
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Like the helpers after it, this shares its name with a VB runtime function, and as a module
    ''' member it is what unqualified calls here reach. Nothing is treated as empty, so the result
    ''' is never Nothing.
    ''' </summary>
    Friend Function Trim(value As String) As String
        If String.IsNullOrEmpty(value) Then
            value = String.Empty
        End If
        Return value.Trim()
    End Function

    ''' <summary>
    ''' Forwards to the 1-based overload, starting at position 1.
    ''' </summary>
    Friend Function Instr(value As String, search As String, compare As Integer) As Integer
        Return Instr(1, value, search, compare)
    End Function
    ''' <summary>
    ''' Returns the 1-based position of search, or 0 when absent, as VB's InStr does: IndexOf's -1
    ''' becomes 0, and Instr(1, "a,b", ",") gives 2. An empty value returns 0 without searching. The
    ''' default comparison is invariant-culture, not ordinal.
    ''' </summary>
    Friend Function Instr(oneBasedStartIndex As Integer, value As String, search As String, Optional compare As StringComparison = StringComparison.InvariantCulture) As Integer
        If String.IsNullOrEmpty(value) Then
            Return 0
        Else
            Return value.IndexOf(search, oneBasedStartIndex - 1, compare) + 1
        End If
    End Function

    ''' <summary>
    ''' Returns the longest leading substring that a current-culture Double.TryParse accepts:
    ''' "12abc" gives 12 after "12abc", "12ab" and "12a" fail, and "3 1/2" gives 3 because "3 "
    ''' parses. Blank input or no parseable prefix gives 0.
    ''' </summary>
    Friend Function Val(expression As String) As Double
        If String.IsNullOrWhiteSpace(expression) Then
            Return 0
        End If
        For length As Integer = expression.Length To 1 Step -1
            Dim outValue As Double
            If Double.TryParse(expression.Substring(0, length), outValue) Then
                Return outValue
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Object overload, chosen only when the argument's static type is Object: numeric text parses
    ''' directly, "True" gives -1 and "False" 0, and a date string gives its day of month. Anything
    ''' else, including Nothing, gives 0.
    ''' </summary>
    Friend Function Val(expression As Object) As Double
        If expression Is Nothing Then
            Return 0
        End If
        Dim outValue As Double
        If Double.TryParse(expression.ToString, outValue) Then
            Return outValue
        End If

        Dim outBoolean As Boolean
        If Boolean.TryParse(expression.ToString, outBoolean) Then
            Return If(outBoolean, -1, 0)
        End If

        Dim outDate As DateTime
        If DateTime.TryParse(expression.ToString, outDate) Then
            Return outDate.Day
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns the digit's value for '0' to '9' and 0 for any other character.
    ''' </summary>
    Friend Function Val(expression As Char) As Integer
        Dim outValue As Integer
        If Integer.TryParse(expression.ToString, outValue) Then
            Return outValue
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns Object, so callers wrap it in CStr. An empty or null expression gives an empty
    ''' string, an empty find returns the text unchanged, and a null replacement deletes each match.
    ''' Matching is ordinal and case-sensitive.
    ''' </summary>
    Friend Function Replace(expression As String, find As String, replacement As String) As Object
        If String.IsNullOrEmpty(expression) Then
            Return String.Empty
        ElseIf String.IsNullOrEmpty(find) Then
            Return expression
        Else
            If String.IsNullOrEmpty(replacement) Then
                replacement = String.Empty
            End If
            Return expression.Replace(find, replacement)
        End If
    End Function

    ''' <summary>
    ''' Splits on the whole delimiter string and keeps empty pieces. Null or empty input yields one
    ''' empty element, so the upper bound is at least 0. A positive count caps the number of pieces
    ''' and leaves the rest intact: Split("a|b|c", "|", 2) gives "a" and "b|c".
    ''' </summary>
    Friend Function Split(value As String, delimiter As String, Optional count As Integer = -1) As String()
        If String.IsNullOrEmpty(value) Then
            value = String.Empty
        End If
        If count > 0 Then
            Return value.Split(New String() {delimiter}, count, StringSplitOptions.None)
        Else
            Return value.Split(New String() {delimiter}, StringSplitOptions.None)
        End If
    End Function

    ''' <summary>
    ''' Current-culture Double.TryParse; Nothing returns False.
    ''' </summary>
    Friend Function IsNumeric(expression As String) As Boolean
        Dim outValue As Double
        Return Double.TryParse(expression, outValue)
    End Function

    ''' <summary>
    ''' A negative count throws from the String constructor.
    ''' </summary>
    Friend Function Space(count As Integer) As String
        Return New String(" "c, count)
    End Function

    ''' <summary>
    ''' Invariant upper-casing; Nothing becomes an empty string.
    ''' </summary>
    Friend Function UCase(value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        Else
            Return value.ToUpperInvariant
        End If
    End Function

    ''' <summary>
    ''' Invariant lower-casing; Nothing becomes an empty string.
    ''' </summary>
    Friend Function LCase(value As String) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        Else
            Return value.ToLowerInvariant
        End If
    End Function

    ''' <summary>
    ''' Length is clamped to the string, so Right("ab", 5) gives "ab".
    ''' </summary>
    Friend Function Right(value As String, length As Integer) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        Else
            If length > value.Length Then
                length = value.Length
            End If
            Return value.Substring(value.Length - length)
        End If
    End Function

    ''' <summary>
    ''' Length is clamped as in Right: Left("abc", 1) gives "a" and Left("abc", 9) gives "abc".
    ''' </summary>
    Friend Function Left(value As String, length As Integer) As String
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        Else
            If length > value.Length Then
                length = value.Length
            End If
            Return value.Substring(0, length)
        End If
    End Function

    ''' <summary>
    ''' The start is 1-based as in VB's Mid, but the range is not clamped: Mid("(1&amp;2)", 2, 3)
    ''' gives "1&amp;2", while a range past the end throws from Substring.
    ''' </summary>
    Friend Function Mid(value As String, oneBasedStartIndex As Integer, length As Integer) As String
        If String.IsNullOrEmpty(value) Then
            value = String.Empty
        End If
        Return value.Substring(oneBasedStartIndex - 1, length)
    End Function

    ''' <summary>
    ''' Nothing counts as length 0.
    ''' </summary>
    Friend Function Len(value As String) As Integer
        If String.IsNullOrEmpty(value) Then
            value = String.Empty
        End If
        Return value.Length
    End Function

    ''' <summary>
    ''' Uses the invariant culture, so the decimal point is '.' whatever the user's settings.
    ''' </summary>
    Friend Function Str(value As Double) As String
        Return value.ToString(CultureInfo.InvariantCulture)
    End Function

End Module
