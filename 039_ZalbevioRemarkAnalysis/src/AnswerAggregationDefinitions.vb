' Defines three keyed collections built on the imported collection base: correct answers that
' carry a value, a code and points; a digest of values of any type; and string elements. Each can
' be filled from parallel arrays or from delimited strings. The string loaders split their input
' with the shared helpers and pass the arrays to the array loaders, which check that the arrays
' line up before adding entries in array order. Reverse lookups scan entries in stored order and
' return the key of the first match, or an empty string when nothing matches. The export methods
' turn keys and fields back into arrays or joined strings, and Copy rebuilds a new collection
' through the same array loaders.
Imports Open.Collections
''' <summary>
''' Keyed by answer ID, each CorrectAnswer holds a Value string, a Code string and a Double Points,
''' and each lookup or export method below works on one of these fields.
''' </summary>
Public Class CorrectAnswers
    Inherits CollectionBase(Of String, CorrectAnswer)

    Public ReadOnly Property DataType As Key.RQSDataType
        Get
            Return [Shared].GetDataType(Me.Items.Select(Function(_Item) _Item.Value).ToList) ' deduce from the stored *values*
        End Get
    End Property

    ''' <summary>
    ''' Compares the query against each answer's Value field, either ordinally or ordinally ignoring
    ''' case, so with caseSensitive False a query of "yes" matches a stored "Yes" and that answer's
    ''' ID is returned.
    ''' </summary>
    Public Function FindByValue(value As String, Optional caseSensitive As Boolean = True) As String
        'NOTE: We cannot decide to return first match or last match on repeated values. If a the same value is present multiple times with different IDs, which do we want to return??
        Dim kvpResult = Me.FirstOrDefault(Function(_Item) String.Equals(_Item.Value.Value, value, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
        ' FirstOrDefault yields an all-default pair when nothing matched, so comparing against a
        ' new default pair is how a miss is detected.
        If Not kvpResult.Equals(New KeyValuePair(Of String, CorrectAnswer)) Then Return kvpResult.Key
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same first-match scan as FindByValue, but over the Code field.
    ''' </summary>
    Public Function FindByCode(code As String, Optional caseSensitive As Boolean = True) As String
        'NOTE: We cannot decide to return first match or last match on repeated values. If a the same value is present multiple times with different IDs, which do we want to return??
        Dim kvpResult = Me.FirstOrDefault(Function(_Item) String.Equals(_Item.Value.Code, code, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
        If Not kvpResult.Equals(New KeyValuePair(Of String, CorrectAnswer)) Then Return kvpResult.Key
        Return String.Empty
    End Function

    Public Function FindByNumber(value As Double) As String
        'NOTE: We cannot decide to return first match or last match on repeated values. If a the same value is present multiple times with different IDs, which do we want to return??
        value = Math.Round(value, Key.RQSValue.RoundDecimals)
        Dim kvpResult = Me.FirstOrDefault(Function(_Item) [Shared].EvaluateExpression(_Item.Value.Value, Key.RQSValue.RoundDecimals) = value) ' already rounded, don't round again
        If Not kvpResult.Equals(New KeyValuePair(Of String, CorrectAnswer)) Then Return kvpResult.Key
        Return String.Empty
    End Function

    ''' <summary>
    ''' Adds one entry per index across four parallel arrays; the arrays are passed ByRef but are
    ''' only read here.
    ''' </summary>
    Public Sub AddArrayWithPoints(ByRef id() As String, ByRef value() As String, ByRef code() As String, ByRef points() As Double)

        If id Is Nothing Then Throw New ArgumentNullException("id")
        If value Is Nothing Then Throw New ArgumentNullException("value")
        If code Is Nothing Then Throw New ArgumentNullException("code")
        If points Is Nothing Then Throw New ArgumentNullException("points")

        ' Only upper bounds are compared, each against id: three ids with two values give bounds 2
        ' and 1, so the call throws for "value" before any entry is added.
        If Not id.GetUpperBound(0) = value.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("value")
        If Not id.GetUpperBound(0) = code.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("code")
        If Not id.GetUpperBound(0) = points.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("points")

        ' Walks from the lower bound of id, so entries are added in array order; the two trailing
        ' Nothing arguments are passed to the base Add as they are.
        For index As Integer = id.GetLowerBound(0) To id.GetUpperBound(0)
            Me.Add(id(index), New CorrectAnswer() With {.Value = value(index), .Code = code(index), .Points = points(index)}, Nothing, Nothing)
        Next
    End Sub
    ''' <summary>
    ''' Same as AddArrayWithPoints without points, so each new answer keeps whatever Points a new
    ''' CorrectAnswer starts with.
    ''' </summary>
    Public Sub AddArray(ByRef id() As String, ByRef value() As String, ByRef code() As String)

        If id Is Nothing Then Throw New ArgumentNullException("id")
        If value Is Nothing Then Throw New ArgumentNullException("value")
        If code Is Nothing Then Throw New ArgumentNullException("code")

        If Not id.GetUpperBound(0) = value.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("value")
        If Not id.GetUpperBound(0) = code.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("code")

        For index As Integer = id.GetLowerBound(0) To id.GetUpperBound(0)
            Me.Add(id(index), New CorrectAnswer() With {.Value = value(index), .Code = code(index)}, Nothing, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Whitespace-only input is rejected with ArgumentNullException, the same as null. After
    ''' splitting, the points text is converted to doubles, and the array lengths are checked inside
    ''' AddArrayWithPoints.
    ''' </summary>
    Public Sub AddDelimitedStringsWithPoints(ids As String, values As String, codes As String, points As String, Optional delimiter As String = vbTab)
        If String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")
        If String.IsNullOrWhiteSpace(codes) Then Throw New ArgumentNullException("codes")
        If String.IsNullOrWhiteSpace(points) Then Throw New ArgumentNullException("points")

        Dim arrID As String() = [Shared].Split(ids, delimiter, -1)
        Dim arrValue As String() = [Shared].Split(values, delimiter, -1)
        Dim arrCode As String() = [Shared].Split(codes, delimiter, -1)
        Dim arrPoints As Double() = [Shared].StringArrayToDoubleArray([Shared].Split(points, delimiter, -1))

        AddArrayWithPoints(arrID, arrValue, arrCode, arrPoints)

    End Sub

    Public Sub AddDelimitedStrings(ids As String, values As String, codes As String, Optional delimiter As String = vbTab)
        If String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")
        If String.IsNullOrWhiteSpace(codes) Then Throw New ArgumentNullException("codes")

        Dim arrID As String() = [Shared].Split(ids, delimiter, -1)
        Dim arrValue As String() = [Shared].Split(values, delimiter, -1)
        Dim arrCode As String() = [Shared].Split(codes, delimiter, -1)

        AddArray(arrID, arrValue, arrCode)

    End Sub


    Public Function IDsAsString(Optional delimiter As String = vbTab) As String
        Return String.Join(delimiter, Me.Keys())
    End Function

    Public Function ValuesAsString(Optional delimiter As String = vbTab, Optional includeParens As Boolean = False) As String
        Dim result As String = String.Join(delimiter, Me.Values.Select(Function(_Answer) _Answer.Value).ToArray)
        ' Parentheses are added only for two or more entries: values A and B joined with a comma
        ' give "(A,B)", a single A stays "A", and an empty collection gives an empty string.
        If includeParens AndAlso Me.Count > 1 Then
            result = "(" & result & ")"
        End If
        Return result
    End Function

    Public Function CodesAsString(Optional delimiter As String = vbTab, Optional includeParens As Boolean = False) As String
        Dim result As String = String.Join(delimiter, Me.Values.Select(Function(_Answer) _Answer.Code).ToArray)
        If includeParens AndAlso Me.Count > 1 Then
            result = "(" & result & ")"
        End If
        Return result
    End Function

    Public Function PointsAsString(Optional delimiter As String = vbTab, Optional includeParens As Boolean = False) As String
        ' String.Join(Of T) turns each Double into text with its own ToString, so the number
        ' format follows the current culture.
        Dim result As String = String.Join(Of Double)(delimiter, Me.Values.Select(Function(_Answer) _Answer.Points).ToArray)
        If includeParens AndAlso Me.Count > 1 Then
            result = "(" & result & ")"
        End If
        Return result
    End Function

    Public Function IDsAsArray() As String()
        Return Me.Keys()
    End Function

    Public Function ValuesAsArray() As String()
        Return Me.Values.Select(Function(_Answer) _Answer.Value).ToArray
    End Function

    Public Function CodesAsArray() As String()
        Return Me.Values.Select(Function(_Answer) _Answer.Code).ToArray
    End Function

    Public Function PointsAsArray() As Double()
        Return Me.Values.Select(Function(_Answer) _Answer.Points).ToArray
    End Function

    ''' <summary>
    ''' Builds new CorrectAnswer objects from the exported arrays, so changing Points on the copy
    ''' does not touch this collection's answers.
    ''' </summary>
    Public Function Copy() As CorrectAnswers
        Dim result As New CorrectAnswers()
        result.AddArrayWithPoints(Me.Keys, Me.ValuesAsArray, Me.CodesAsArray, Me.PointsAsArray)
        Return result
    End Function

    'Implement a way to find the high value/code or lowest value/code in the collection (per requests from collaboration, 3/9/2011)
    Public Function HighCode(Optional ByRef codeIndex As Integer = Nothing) As Double
        ' codeIndex is passed ByRef straight to the shared helper, so any index the helper writes
        ' reaches the caller; the codes are handed over as strings.
        Return [Shared].ReturnHighestNumericValue(Me.Items.Select(Function(_Answer) _Answer.Code).ToList, codeIndex)
    End Function
    Public Function LowCode(Optional ByRef codeIndex As Integer = Nothing) As Double
        Return [Shared].ReturnLowestNumericValue(Me.Items.Select(Function(_Answer) _Answer.Code).ToList, codeIndex)
    End Function
    Public Function HighValue(Optional ByRef valueIndex As Integer = Nothing) As Double
        ' Same as HighCode and LowCode, but over the Value field.
        Return [Shared].ReturnHighestNumericValue(Me.Items.Select(Function(_Answer) _Answer.Value).ToList, valueIndex)
    End Function
    Public Function LowValue(Optional ByRef valueIndex As Integer = Nothing) As Double
        Return [Shared].ReturnLowestNumericValue(Me.Items.Select(Function(_Answer) _Answer.Value).ToList, valueIndex)
    End Function

    ''' <summary>
    ''' Resets the points of every answer in place to the Undefined marker, leaving IDs, values and
    ''' codes unchanged.
    ''' </summary>
    Public Sub ClearPoints()
        For Each pAnswer As CorrectAnswer In Me.Values
            pAnswer.Points = Key.RQSValue.Undefined
        Next
    End Sub

End Class


''' <summary>
''' Maps IDs to values of any type, so lookups compare with Object.Equals rather than with a string
''' comparison.
''' </summary>
Public Class Digest
    Inherits CollectionBase(Of String, Object) 'return type could vary

    Public Function Find(value As Object) As String
        'NOTE: We cannot decide to return first match or last match on repeated values. If a the same value is present multiple times with different IDs, which do we want to return??
        Dim kvpResult = Me.FirstOrDefault(Function(_Item) Object.Equals(_Item.Value, value))
        ' Object.Equals defers to the stored value's own Equals, so a boxed Integer 1 does not
        ' match a Double 1.0, and a string "1" matches neither.
        If Not kvpResult.Equals(New KeyValuePair(Of String, Object)) Then Return kvpResult.Key
        Return String.Empty
    End Function

    Public Sub AddDelimitedStrings(ids As String, values As String, Optional delimiter As String = vbTab)
        If String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")

        ' The values come from a split string, so every value loaded this way is stored as a
        ' String even though the collection accepts any object.
        Me.AddArray([Shared].Split(ids, delimiter, -1), [Shared].Split(values, delimiter, -1))
    End Sub

    Public Function IDsAsString(Optional delimiter As String = vbTab) As String
        Return String.Join(delimiter, Me.Keys())
    End Function

    Public Function IDsAsArray() As String()
        Return Me.Keys()
    End Function

    Public Function ValuesAsArray() As Object()
        Return Me.Items
    End Function

End Class


''' <summary>
''' Holds string-to-string pairs that can also be written to, and read from, a single delimited
''' text.
''' </summary>
Public Class Elements
    Inherits CollectionBase(Of String, String)

    ''' <summary>
    ''' Optional before migrating from a String data-type to per-member primitive data-types.
    ''' </summary>
    ''' <remarks>
    ''' This allows un-migrated client code to still access user data without migrating, by using these methods.
    ''' </remarks>
    Public ReadOnly Property Properties As Properties
        Get
            ' Created on first read and kept afterwards, so the field stays Nothing until some
            ' code asks for Properties.
            If _Properties Is Nothing Then _Properties = New Properties
            Return _Properties
        End Get
    End Property
    Private _Properties As Properties = Nothing

    Public Function Find(value As String, Optional caseSensitive As Boolean = True) As String
        'NOTE: We cannot decide to return first match or last match on repeated values. If a the same value is present multiple times with different IDs, which do we want to return??
        Dim kvpResult = Me.FirstOrDefault(Function(_Item) String.Equals(_Item.Value, value, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
        If Not kvpResult.Equals(New KeyValuePair(Of String, String)) Then Return kvpResult.Key
        Return String.Empty
    End Function

    ''' <summary>
    ''' Exposes the base AddArray unchanged under this class; AddDelimitedStrings and Copy both call
    ''' it.
    ''' </summary>
    Public Overloads Sub AddArray(ByRef ids() As String, ByRef values() As String)
        MyBase.AddArray(ids, values)
    End Sub

    Public Sub AddDelimitedStrings(ids As String, values As String, Optional delimiter As String = vbTab)
        If String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")

        ' Both lists are split with the same delimiter and then passed to AddArray as parallel
        ' arrays.
        Dim arrID As String() = [Shared].Split(ids, delimiter, -1)
        Dim arrValue As String() = [Shared].Split(values, delimiter, -1)
        AddArray(arrID, arrValue)

    End Sub

    Public Function AsString(Optional delimiter As String = vbTab, Optional subStringDelimiter As String = "=") As String
        ' Hands the pairs to the shared DictionaryToString helper with an outer and an inner
        ' delimiter; when the text is meant to be read back through AddDelimitedString, pass the
        ' same two delimiters to both.
        Return [Shared].DictionaryToString(Me, delimiter, subStringDelimiter, True)
    End Function

    Public Sub AddDelimitedString(stringElements As String, Optional delimiter As String = vbTab, Optional subStringDelimiter As String = "=")
        ' Parses the text with the shared helper directly into this collection instead of into a
        ' new one.
        [Shared].StringToDictionary(stringElements, Me, delimiter, subStringDelimiter)
    End Sub

    Public Function IDsAsString(Optional delimiter As String = vbTab) As String
        Return String.Join(delimiter, Me.Keys())
    End Function

    Public Function ValuesAsString(Optional delimiter As String = vbTab) As String
        Return String.Join(delimiter, Me.Items)
    End Function

    Public Function IDsAsArray() As String()
        Return Me.Keys()
    End Function

    Public Function ValuesAsArray() As String()
        Return Me.Items
    End Function

    ''' <summary>
    ''' Copies keys and values into a new Elements through AddArray; because strings are immutable,
    ''' neither collection can change an entry value that the other one sees.
    ''' </summary>
    Public Function Copy() As Elements
        Dim result As New Elements()
        result.AddArray(Me.Keys(), Me.Items())
        Return result
    End Function

End Class
