' Evaluates one comparison between a captured data value and a condition value that may hold
' bracketed keywords. IsConditionMet first calls ExecuteKeywordMatch, which rewrites each
' bracketed token as a question answer, or as the current date or time with an optional offset.
' Only when none of those apply does it read the whole value as flag keywords joined by one
' conjunction symbol. A flag match yields the bitwise OR of the flag constants as text plus a
' BitwiseComparison, which routes evaluation to IsBitwiseConditionMet. Other values are compared
' as numbers, dates or text. KeywordMatchResults, BitwiseComparison and DataEvaluationArgs carry
' results between these steps through read-only properties.
Imports System.Text.RegularExpressions


Public Class DataTransform


#Region "Constants and Properties"

    ''' <summary>
    ''' The prefix and postfix build the exact and offset date and time keyword patterns.
    ''' TrimKeyword tests the same bracket characters as literals.
    ''' </summary>
    Friend Const KeywordPrefix As String = "["
    Friend Const KeywordPostfix As String = "]"

    ''' <summary>
    ''' Each conjunction is a single character, so ExecuteFlagKeywordMatch can split on ToCharArray
    ''' with exactly one separator.
    ''' </summary>
    Friend Const ConjunctionOr As String = "|" ' "OR"
    Friend Const ConjunctionAnd As String = "&" ' "AND"

    ''' <summary>
    ''' Maps a keyword type to its resource text, which is the text keyword matching compares
    ''' against. The FlagImage text depends on the current template read type, so the same token can
    ''' match under one read type and not under another.
    ''' </summary>
    Friend Shared ReadOnly Property ValueKeyword(type As ValueKeywordType) As String
        Get
            Select Case type
                Case ValueKeywordType.Date
                    Return My.Resources.KeywordDate

                Case ValueKeywordType.Time
                    Return My.Resources.KeywordTime

                Case ValueKeywordType.FlagNone
                    Return My.Resources.KeywordFlagNone

                Case ValueKeywordType.FlagBarcode
                    Return My.Resources.KeywordFlagBarcode

                Case ValueKeywordType.FlagBlank
                    Return My.Resources.KeywordFlagBlank

                Case ValueKeywordType.FlagDatabase
                    Return My.Resources.KeywordFlagDatabase

                Case ValueKeywordType.FlagDuplicate
                    Return My.Resources.KeywordFlagDuplicate

                Case ValueKeywordType.FlagError
                    Return My.Resources.KeywordFlagError

                Case ValueKeywordType.FlagIcr
                    Return My.Resources.KeywordFlagIcr

                Case ValueKeywordType.FlagImage
                    ' Under keyed entry the image flag is written with the input keyword text, but
                    ' it still encodes as FLAG_IMAGE in ExecuteFlagKeywordMatch.
                    Return If(Common.TemplateReadType = Template.ReadType.KeyedEntry, My.Resources.KeywordFlagInput, My.Resources.KeywordFlagImage)

                Case ValueKeywordType.FlagMult
                    Return My.Resources.KeywordFlagMult

                Case ValueKeywordType.FlagOcr
                    Return My.Resources.KeywordFlagOcr

                Case ValueKeywordType.FlagDataValidation
                    Return My.Resources.KeywordFlagValidation

                ' Only a value cast from outside the enum reaches this branch, because every
                ' member has its own case.
                Case Else
                    Return String.Empty

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Date and Time drive value substitution; every Flag member maps to one BarcodeReturnFlags bit
    ''' in ExecuteFlagKeywordMatch.
    ''' </summary>
    Public Enum ValueKeywordType
        [Date]
        Time
        FlagNone
        FlagBarcode
        FlagBlank
        FlagDatabase
        FlagDuplicate
        FlagError
        FlagIcr
        FlagImage
        FlagMult
        FlagOcr
        FlagDataValidation
    End Enum

#End Region

#Region "Evaluation Methods"

    ''' <summary>
    ''' Returns False on an unknown operator and on any exception, which is logged rather than
    ''' rethrown. Callers therefore cannot tell a failed evaluation from an unmet condition.
    ''' </summary>
    Public Shared Function IsConditionMet(evalArgs As DataEvaluationArgs) As Boolean

        Try
            Dim value As String = evalArgs.Value
            Dim dataFromCompare As String = evalArgs.DataToCompare

            'Check for keywords 
            Dim keywordResults As KeywordMatchResults
            ' Keyword substitution happens before the type tests below, so a date keyword becomes
            ' a real date string that IsDate can then recognise.
            keywordResults = ExecuteKeywordMatch(value, evalArgs.AllData, evalArgs.AllFlags, evalArgs.TemplateRefs)
            If keywordResults.IsMatch Then
                value = keywordResults.Value
            End If

            ' If the string is a bitwise comparison then evaluate that and return
            If keywordResults.IsMatch AndAlso keywordResults.BitwiseComparison.Enabled Then
                ' A bitwise match compares against the flag string at the compare index, not the
                ' data string, and value here is the encoded flag number as text.
                IsConditionMet = IsBitwiseConditionMet(evalArgs.FlagToCompare, value, evalArgs.Operator, keywordResults.BitwiseComparison)
                Exit Function
            End If

            ' Comparing date and time
            Dim compareDates As Boolean = IsDate(dataFromCompare) AndAlso IsDate(value)

            ' Comparing numbers
            Dim compareNumbers As Boolean = IsNumeric(dataFromCompare) AndAlso IsNumeric(value)

            ' Otherwise compare the data using standard operators with all other fields
            Select Case evalArgs.Operator
                ' Numbers are tested before dates, so a string that passes both IsNumeric and
                ' IsDate compares by Val. For example, "10" > "9" is True as numbers but False as
                ' text.
                Case "="
                    Select Case True
                        Case compareNumbers
                            Return Val(dataFromCompare) = Val(value)
                        Case compareDates
                            Return DateTime.Compare(CDate(dataFromCompare), CDate(value)) = 0
                        Case Else
                            Return dataFromCompare = value
                    End Select

                Case "<>"
                    Select Case True
                        Case compareNumbers
                            Return Val(dataFromCompare) <> Val(value)
                        Case compareDates
                            Return DateTime.Compare(CDate(dataFromCompare), CDate(value)) <> 0
                        Case Else
                            Return dataFromCompare <> value
                    End Select

                Case ">"
                    Select Case True
                        Case compareNumbers
                            Return Val(dataFromCompare) > Val(value)
                        Case compareDates
                            Return DateTime.Compare(CDate(dataFromCompare), CDate(value)) > 0
                        Case Else
                            ' Text ordering and equality use the Visual Basic string operators, so
                            ' their case and culture behaviour follows the project's Option
                            ' Compare setting.
                            Return dataFromCompare > value
                    End Select

                Case ">="
                    Select Case True
                        Case compareNumbers
                            Return Val(dataFromCompare) >= Val(value)
                        Case compareDates
                            Return DateTime.Compare(CDate(dataFromCompare), CDate(value)) >= 0
                        Case Else
                            Return dataFromCompare >= value
                    End Select

                Case "<"
                    Select Case True
                        Case compareNumbers
                            Return Val(dataFromCompare) < Val(value)
                        Case compareDates
                            Return DateTime.Compare(CDate(dataFromCompare), CDate(value)) < 0
                        Case Else
                            Return dataFromCompare < value
                    End Select

                Case "<="
                    Select Case True
                        Case compareNumbers
                            Return Val(dataFromCompare) <= Val(value)
                        Case compareDates
                            Return DateTime.Compare(CDate(dataFromCompare), CDate(value)) <= 0
                        Case Else
                            Return dataFromCompare <= value
                    End Select

                ' The three pattern operators test substrings only. Unlike the operators above,
                ' they never use the number or date forms.
                Case "%x%"
                    Return dataFromCompare.Contains(value)

                Case "x%"
                    Return dataFromCompare.StartsWith(value)

                Case "%x"
                    Return dataFromCompare.EndsWith(value)

                ' LIKE delegates to Validator.Wildcard, which builds the pattern from the
                ' keyword-processed value and tests it against the data.
                Case "LIKE"
                    Dim wildcard As New Validator.Wildcard(value)
                    Return wildcard.IsMatch(dataFromCompare)

            End Select

        Catch ex As Exception
            ' Falls through to the final Return False after logging.
            Common.WriteEventLogEntry(ex)

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Both flag strings are read with Val and converted to Integer, so empty or non-numeric text
    ''' counts as 0. Only "=", "&lt;&gt;" and "%x%" use the conjunction; the ordering operators
    ''' compare the raw integers.
    ''' </summary>
    Friend Shared Function IsBitwiseConditionMet(dataFlags As String,
                                                 valueFlags As String,
                                                 [operator] As String,
                                                 bitwiseComparison As BitwiseComparison) As Boolean

        Dim result As Boolean = False

        ' Refusing a disabled comparison keeps this method from acting on values that were never
        ' flag-encoded.
        If Not bitwiseComparison.Enabled Then Return result

        Dim iData As Integer = CInt(Val(dataFlags))
        Dim iValue As Integer = CInt(Val(valueFlags))

        Select Case [operator]
            ' With AND the flags must match exactly. With OR the data may hold any subset of the
            ' listed bits: data 1 against value 5 gives (1 Or 5) = 5, True, while data 2 gives 7,
            ' False.
            Case "="
                If bitwiseComparison.IsLogicalAnd Then
                    ' AND
                    result = (iData = iValue)
                Else
                    ' OR
                    result = (iData Or iValue) = iValue
                End If

            ' This is the exact negation of the "=" rules for the same conjunction.
            Case "<>"
                If bitwiseComparison.IsLogicalAnd Then
                    ' AND
                    result = (iData <> iValue)
                Else
                    ' OR
                    result = Not ((iData Or iValue) = iValue)
                End If

            ' With AND, every listed bit must be present in the data: data 7 against value 5 gives
            ' (7 And 5) = 5, True. With OR the test is the same subset rule as "=".
            Case "%x%"
                If bitwiseComparison.IsLogicalAnd Then
                    ' AND
                    result = (iData And iValue) = iValue
                Else
                    ' OR
                    result = (iData Or iValue) = iValue
                End If

            Case ">"
                result = iData > iValue

            Case ">="
                result = iData >= iValue

            Case "<"
                result = iData < iValue

            Case "<="
                result = iData <= iValue

            ' The prefix, suffix and LIKE operators have no flag meaning, so they always fail for
            ' flag values.
            Case "x%"
                result = False

            Case "%x"
                result = False

            Case "LIKE"
                result = False

        End Select

        Return result

    End Function

#End Region

#Region "Keyword Methods"

    ''' <summary>
    ''' Strips one bracket pair only when the text both starts and ends with a bracket; "[A]"
    ''' becomes "A", while "[A" is returned unchanged.
    ''' </summary>
    Private Shared Function TrimKeyword(keyword As String) As String
        If keyword.StartsWith("[") AndAlso keyword.EndsWith("]") Then
            Return keyword.Substring(1, keyword.Length - 2)
        End If
        Return keyword
    End Function

    ''' <summary>
    ''' The parameterless constructor is the no-match result: IsMatch is False, Value is empty, the
    ''' bitwise comparison is disabled and the map is empty. Every other constructor sets IsMatch to
    ''' True.
    ''' </summary>
    Public Class KeywordMatchResults
        Public Sub New()

        End Sub
        Public Sub New(value As String)
            _IsMatch = True
            _Value = value
        End Sub

        Public Sub New(value As String, encodedValueMap As Dictionary(Of String, ValueKeywordType))
            _IsMatch = True
            _Value = value
            _EncodedValueMap = encodedValueMap
        End Sub

        Public Sub New(value As String, encodedValueMap As Dictionary(Of String, ValueKeywordType), bitwiseComparison As BitwiseComparison)
            _IsMatch = True
            _Value = value
            _EncodedValueMap = encodedValueMap
            _BitwiseComparison = bitwiseComparison
        End Sub

        Public ReadOnly Property IsMatch As Boolean
        ''' <summary>
        ''' Defaults to empty so a no-match result never returns Nothing from Value.
        ''' </summary>
        Public ReadOnly Property Value As String = String.Empty
        ''' <summary>
        ''' For a non-bitwise or failed match this is just Value. Otherwise it strips the outer
        ''' brackets and replaces the active conjunction symbol with its resource word, padded with
        ''' spaces.
        ''' </summary>
        Public ReadOnly Property DisplayValue As String
            Get
                If Not Me.IsMatch OrElse
                   Not Me.BitwiseComparison.Enabled Then Return Me.Value

                Return If(Me.BitwiseComparison.IsLogicalAnd,
                          TrimKeyword(Me.Value).Replace(ConjunctionAnd, $" {My.Resources.ConjunctionAnd} "),
                          TrimKeyword(Me.Value).Replace(ConjunctionOr, $" {My.Resources.ConjunctionOr} "))
            End Get
        End Property
        ''' <summary>
        ''' The default instance is disabled, so results built without a bitwise argument never
        ''' enter the bitwise path of IsConditionMet.
        ''' </summary>
        Public ReadOnly Property BitwiseComparison As New BitwiseComparison
        ''' <summary>
        ''' Keys are keyword texts and values their types. Callers can read which date, time or flag
        ''' keywords were recognised.
        ''' </summary>
        Public ReadOnly Property EncodedValueMap As New Dictionary(Of String, ValueKeywordType)

    End Class

    ''' <summary>
    ''' Enabled marks a value as a flag encoding; IsLogicalAnd selects whether the flags were joined
    ''' by the AND or OR symbol.
    ''' </summary>
    Public Class BitwiseComparison
        Public Sub New()
        End Sub
        Public Sub New(isEnabled As Boolean, isLogicalAnd As Boolean)
            _Enabled = isEnabled
            _IsLogicalAnd = isLogicalAnd
        End Sub

        Public ReadOnly Property Enabled As Boolean
        ''' <summary>
        ''' Defaults to AND, matching the default conjunction in ExecuteFlagKeywordMatch when only
        ''' one flag is given.
        ''' </summary>
        Public ReadOnly Property IsLogicalAnd As Boolean = True

    End Class

    ' Comparison args for the evaluation of complex transformation data
    Public Class DataEvaluationArgs
        Public ReadOnly Property AllData As New List(Of String)
        Public ReadOnly Property AllFlags As New List(Of String)
        ''' <summary>
        ''' The default of -1 leaves DataToCompare and FlagToCompare empty until a constructor sets
        ''' a real cursor.
        ''' </summary>
        Public ReadOnly Property CompareIndex As Integer = -1
        Public ReadOnly Property Value As String = String.Empty
        Public ReadOnly Property [Operator] As String
        Public ReadOnly Property TemplateRefs As TemplateReferences

        ''' <summary>
        ''' The index must be non-negative and below both counts, so data and flags are always read
        ''' from the same position.
        ''' </summary>
        Private ReadOnly Property IsCompareIndexValid As Boolean
            Get
                Return Me.CompareIndex >= 0 AndAlso
                       Me.CompareIndex < Me.AllData.Count AndAlso
                       Me.CompareIndex < Me.AllFlags.Count
            End Get
        End Property
        ''' <summary>
        ''' An invalid index yields an empty string instead of an exception, so comparisons then run
        ''' against empty text.
        ''' </summary>
        Public ReadOnly Property DataToCompare As String
            Get
                If Not Me.IsCompareIndexValid Then Return String.Empty

                Return Me.AllData(Me.CompareIndex)
            End Get
        End Property
        Public ReadOnly Property FlagToCompare As String
            Get
                If Not Me.IsCompareIndexValid Then Return String.Empty

                Return Me.AllFlags(Me.CompareIndex)
            End Get
        End Property

        ''' <summary>
        ''' Built this way, the args have no data, flags or template references. Question keywords
        ''' cannot match, and the compared data is always empty.
        ''' </summary>
        Public Sub New(valueToCompare As String)
            _Value = valueToCompare
        End Sub

        ''' <summary>
        ''' The lists are stored as passed and not copied, so later changes by the caller show
        ''' through AllData and AllFlags.
        ''' </summary>
        Public Sub New(data As List(Of String),
                       flags As List(Of String),
                       cursor As Integer,
                       valueToCompare As String,
                       [operator] As String,
                       templateRefs As TemplateReferences)
            _AllData = data
            _AllFlags = flags
            _CompareIndex = cursor
            _Value = valueToCompare
            _Operator = [operator]
            _TemplateRefs = templateRefs
        End Sub

    End Class


#End Region

#Region "Value Match"

    ''' <summary>
    ''' Passing Nothing for data, flags and template references disables question keywords, leaving
    ''' only date, time and flag matching.
    ''' </summary>
    Friend Shared Function ExecuteKeywordMatch(value As String) As KeywordMatchResults
        Return ExecuteKeywordMatch(value, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns a no-match result for blank input, for input with no bracketed token, or on any
    ''' exception, which is logged. Question, date and time substitutions win over flags; flags are
    ''' tried only when no token matched one of those.
    ''' </summary>
    Friend Shared Function ExecuteKeywordMatch(value As String,
                                               data As List(Of String),
                                               flags As List(Of String),
                                               templateRefs As TemplateReferences) As KeywordMatchResults

        Dim foundKeyword As Boolean
        Try
            If String.IsNullOrWhiteSpace(value) Then
                Return New KeywordMatchResults
            End If

            ' The lazy quantifier makes each bracket pair a separate match. In "[A] and [B]" the
            ' two tokens are found separately instead of one span from the first "[" to the last
            ' "]".
            Dim regex As New Regex("\[.+?]")
            Dim matches As MatchCollection = regex.Matches(value)

            ' Exit if no alternate Date/Time format was found
            If matches.Count = 0 Then
                Return New KeywordMatchResults
            End If

            ' Collects the keyword types from every date and time substitution in the value. A
            ' repeated keyword simply overwrites its own entry.
            Dim mapEncodedValues As New Dictionary(Of String, ValueKeywordType)

            ' Supports multiple dynamic keywords with additive and/or subtractive time offsets
            ' For each keyword match check if it is a special runtime date or time instruction
            For Each match As Match In matches
                ' Match question keyword before transforming the value below 
                Dim qResults As KeywordMatchResults = ExecuteQuestionKeywordMatch(match.Value,
                                                                                  value,
                                                                                  data,
                                                                                  flags,
                                                                                  templateRefs)
                ' Question keywords are tried first, so a question named like a date or time
                ' keyword takes that token. Their substitution adds nothing to the encoded value
                ' map.
                If qResults.IsMatch Then
                    foundKeyword = True
                    ' Each substitution updates value, so later tokens are replaced within the
                    ' already-rewritten string. Replace changes every occurrence of the token, not
                    ' just this match.
                    value = qResults.Value
                    Continue For
                End If

                ' Match date keyword before transforming the value below 
                Dim dResults As KeywordMatchResults = ExecuteDateTimeKeywordMatch(type:=ValueKeywordType.Date,
                                                                                  keyword:=match.Value,
                                                                                  value:=value)
                ' Each date or time substitution replaces the token with the current date or time
                ' in short format.
                If dResults.IsMatch Then
                    foundKeyword = True
                    value = dResults.Value
                    For Each kvp As KeyValuePair(Of String, ValueKeywordType) In dResults.EncodedValueMap
                        mapEncodedValues(kvp.Key) = kvp.Value
                    Next
                    Continue For
                End If

                ' Match time keyword before transforming the value below 
                Dim tResults As KeywordMatchResults = ExecuteDateTimeKeywordMatch(type:=ValueKeywordType.Time,
                                                                                  keyword:=match.Value,
                                                                                  value:=value)
                If tResults.IsMatch Then
                    foundKeyword = True
                    value = tResults.Value
                    For Each kvp As KeyValuePair(Of String, ValueKeywordType) In tResults.EncodedValueMap
                        mapEncodedValues(kvp.Key) = kvp.Value
                    Next
                    Continue For
                End If
            Next

            ' The result keeps the rewritten value with no bitwise comparison, so IsConditionMet
            ' compares it as a number, date or text.
            If foundKeyword Then
                Return New KeywordMatchResults(value, mapEncodedValues)
            End If

            ' The whole value, not a single token, goes to flag matching, so a flag condition must
            ' be one bracketed group such as "[A|B]".
            Return ExecuteFlagKeywordMatch(value)

        Catch ex As Exception
            Common.WriteEventLogEntry(ex)

        End Try

        Return New KeywordMatchResults
    End Function

#End Region

#Region "Value Keyword Match"

    ''' <summary>
    ''' Replaces a token naming a template question with the captured answer at that question's
    ''' template-based index. Any missing input, an unknown question or an index outside the data
    ''' gives no match.
    ''' </summary>
    Private Shared Function ExecuteQuestionKeywordMatch(keyword As String,
                                                         value As String,
                                                         data As List(Of String),
                                                         flags As List(Of String),
                                                         templateRefs As TemplateReferences) As KeywordMatchResults
        If String.IsNullOrWhiteSpace(keyword) Then Return New KeywordMatchResults

        If String.IsNullOrWhiteSpace(value) Then Return New KeywordMatchResults

        If templateRefs Is Nothing Then Return New KeywordMatchResults

        If data Is Nothing OrElse Not data.Any Then Return New KeywordMatchResults

        If flags Is Nothing OrElse Not flags.Any Then Return New KeywordMatchResults

        ' The question is looked up by name with the brackets removed.
        Dim q As Question = templateRefs.FindQuestion(Of String)(TrimKeyword(keyword), TemplateReferences.SearchType.ByName)
        If q Is Nothing Then Return New KeywordMatchResults

        Dim index As Integer = q.ReturnTemplateBasedIndex
        ' An answer index outside the captured data gives no match, so the keyword falls through to
        ' the date and time tests.
        If index < 0 OrElse index >= data.Count Then Return New KeywordMatchResults

        ' Unlike the date and time paths, this result carries no encoded value map.
        Return New KeywordMatchResults(value.Replace(keyword, data(index)))
    End Function

    Private Shared Function ExecuteDateTimeKeywordMatch(type As ValueKeywordType,
                                                        keyword As String,
                                                        value As String) As KeywordMatchResults

        ' Both the exact and offset forms are built from the same resource text, so a token
        ' matches only the keyword of the requested type.
        Dim keywordText As String = ValueKeyword(type)
        ' The exact form is compared case-sensitively, while the offset form below ignores case.
        Dim keywordExact As Boolean = keyword.Equals($"{KeywordPrefix}{keywordText}{KeywordPostfix}")
        ' Every match of this type reports a single map entry, keyed by the keyword text.
        Dim encodedValueMap As New Dictionary(Of String, ValueKeywordType) From {
            {ValueKeyword(type), type}
        }

        If keywordExact Then
            ' replace value with current date or time
            If type = ValueKeywordType.Date Then
                Return New KeywordMatchResults(value.Replace(keyword, DateTime.Now.ToShortDateString), encodedValueMap)
            Else
                Return New KeywordMatchResults(value.Replace(keyword, DateTime.Now.ToShortTimeString), encodedValueMap)
            End If
        End If

        ' Replace value with current date or time plus x days or minutes
        Dim plusMinusPattern As String = $"{Regex.Escape(KeywordPrefix)}{keywordText}{"[+-]\d+"}{Regex.Escape(KeywordPostfix)}"
        ' Tokens that are neither the exact keyword nor keyword plus sign plus digits give no
        ' match. The caller then goes on to the next test or the next token.
        If Not Regex.IsMatch(keyword, plusMinusPattern, RegexOptions.IgnoreCase) Then Return New KeywordMatchResults

        ' The sign sits right after the prefix and keyword text, so the index comes from their
        ' combined length. The case-insensitive pattern match leaves that length unchanged.
        Dim tempMatchIndex As Integer = ($"{KeywordPrefix}{keywordText}").Length
        Dim tempPlusMinusValue As String = keyword.Substring(tempMatchIndex, 1)
        tempMatchIndex += 1
        ' Val reads the leading digits and stops at the closing bracket; "3]" gives 3, so a "+3"
        ' date token becomes today plus three days.
        Dim tempOffset As Double = Val(keyword.Substring(tempMatchIndex))

        ' Date offsets are counted in days and time offsets in minutes; a minus sign negates the
        ' same offset.
        Select Case tempPlusMinusValue
            Case "+"
                If type = ValueKeywordType.Date Then
                    Return New KeywordMatchResults(value.Replace(keyword, DateTime.Now.AddDays(tempOffset).ToShortDateString), encodedValueMap)
                Else
                    Return New KeywordMatchResults(value.Replace(keyword, DateTime.Now.AddMinutes(tempOffset).ToShortTimeString), encodedValueMap)
                End If

            Case "-"
                If type = ValueKeywordType.Date Then
                    Return New KeywordMatchResults(value.Replace(keyword, DateTime.Now.AddDays(-tempOffset).ToShortDateString), encodedValueMap)
                Else
                    Return New KeywordMatchResults(value.Replace(keyword, DateTime.Now.AddMinutes(-tempOffset).ToShortTimeString), encodedValueMap)
                End If
        End Select

        ' Reached only if the sign is neither "+" nor "-", which the pattern above already
        ' excludes.
        Return New KeywordMatchResults

    End Function

#End Region

#Region "Flags Keyword Match"

    ''' <summary>
    ''' Reads a value as flag keywords joined by one conjunction and encodes them as the OR of their
    ''' BarcodeReturnFlags bits. If any item is not an exact flag keyword, the whole value gives no
    ''' match.
    ''' </summary>
    Private Shared Function ExecuteFlagKeywordMatch(value As String) As KeywordMatchResults

        ' AND is the default, so a single flag with no conjunction is treated as an AND
        ' comparison.
        Dim conjunction As String = ConjunctionAnd
        Dim dataChanged As Boolean
        Dim encodedValueMap As New Dictionary(Of String, ValueKeywordType)

        Do
            dataChanged = False

            ' Only the outer bracket pair is removed, so "[A|B]" becomes "A|B".
            value = TrimKeyword(value)

            ' Check for conflicting keywords
            Dim idxOr As Integer = value.IndexOf(ConjunctionOr)
            Dim idxAnd As Integer = value.IndexOf(ConjunctionAnd)
            Dim hasOr As Boolean = idxOr <> -1
            Dim hasAnd As Boolean = idxAnd <> -1

            ' When both symbols appear, the one found first wins and replaces every occurrence of
            ' the other. The loop then runs once more to record that conjunction. For example,
            ' "A|B&C" becomes "A|B|C" and the conjunction becomes OR.
            Select Case True
                Case hasOr AndAlso hasAnd
                    ' Compare positions
                    If idxOr < idxAnd Then
                        value = value.Replace(ConjunctionAnd, ConjunctionOr)
                    Else
                        value = value.Replace(ConjunctionOr, ConjunctionAnd)
                    End If
                    dataChanged = True

                Case hasOr
                    conjunction = ConjunctionOr

                Case hasAnd
                    conjunction = ConjunctionAnd
            End Select

        Loop While dataChanged

        ' Empty entries are dropped, so "A||B" yields two items. Spaces are kept, so items must
        ' equal the keyword text exactly.
        Dim evalList As List(Of String) = value.Split(conjunction.ToCharArray, StringSplitOptions.RemoveEmptyEntries).ToList
        ' A value made only of conjunction symbols leaves nothing to encode and gives no match.
        If Not evalList.Any Then Return New KeywordMatchResults

        ' Find flags and encode value
        Dim encodedValue As Integer

        For Each item As String In evalList
            ' Cases compare against resource text read at run time, so the image flag follows the
            ' current template read type. Repeated flags OR the same bit and leave the value
            ' unchanged.
            Select Case item
                Case ValueKeyword(ValueKeywordType.FlagNone)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_NONE
                    encodedValueMap(item) = ValueKeywordType.FlagNone

                Case ValueKeyword(ValueKeywordType.FlagBarcode)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_BARCODE
                    encodedValueMap(item) = ValueKeywordType.FlagBarcode

                Case ValueKeyword(ValueKeywordType.FlagBlank)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_BLANK
                    encodedValueMap(item) = ValueKeywordType.FlagBlank

                Case ValueKeyword(ValueKeywordType.FlagDatabase)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_DATABASE
                    encodedValueMap(item) = ValueKeywordType.FlagDatabase

                Case ValueKeyword(ValueKeywordType.FlagDuplicate)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_DUPLICATE
                    encodedValueMap(item) = ValueKeywordType.FlagDuplicate

                Case ValueKeyword(ValueKeywordType.FlagError)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_ERROR
                    encodedValueMap(item) = ValueKeywordType.FlagError

                Case ValueKeyword(ValueKeywordType.FlagIcr)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_ICR
                    encodedValueMap(item) = ValueKeywordType.FlagIcr

                Case ValueKeyword(ValueKeywordType.FlagImage)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_IMAGE
                    encodedValueMap(item) = ValueKeywordType.FlagImage

                Case ValueKeyword(ValueKeywordType.FlagMult)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_MULT
                    encodedValueMap(item) = ValueKeywordType.FlagMult

                Case ValueKeyword(ValueKeywordType.FlagOcr)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_OCR
                    encodedValueMap(item) = ValueKeywordType.FlagOcr

                Case ValueKeyword(ValueKeywordType.FlagDataValidation)
                    encodedValue = encodedValue Or BarcodeReturnFlags.FLAG_VALIDATION
                    encodedValueMap(item) = ValueKeywordType.FlagDataValidation

                ' One unknown item rejects the whole value, so partial flag lists never produce a
                ' bitwise comparison.
                Case Else
                    Return New KeywordMatchResults
            End Select
        Next

        Dim isLogicalAnd As Boolean = conjunction = ConjunctionAnd
        ' The encoded integer is returned as text. IsBitwiseConditionMet reads it back with Val,
        ' and IsLogicalAnd tells it which conjunction joined the flags.
        Return New KeywordMatchResults(CStr(encodedValue), encodedValueMap, New BitwiseComparison(True, isLogicalAnd))

    End Function

#End Region

End Class
