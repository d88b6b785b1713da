''' <summary>
''' Ordered set of correct answers keyed by ID. Each entry has a value, a code and points. Lookups
''' return the first match in collection order.
''' </summary>
Public Class CorrectAnswers
    Inherits CollectionBase(Of String, CorrectAnswer)
    ''' <summary>
    ''' Answer DataTypes
    ''' </summary>
    Public ReadOnly Property DataType As Key.RQSDataType
        Get
            ' The values are passed in collection order. An empty collection passes an empty list.
            Return GetDataType((From _Item In Items()
                                Select _Item.Value).ToList)
        End Get
    End Property

    ''' <summary>
    ''' Return ID based on Value.
    ''' </summary>
    ''' <returns>Returns ID. Returns empty string if value is not found.</returns>
    Public Function FindByValue(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        ' When values repeat, only the ID of the first matching entry is returned.
        Dim _Item = (From _Item1 In Me
                     Where String.Equals(_Item1.Value.Value, value, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
                     Select _Item1).FirstOrDefault

        ' FirstOrDefault gives an empty KeyValuePair when nothing matches. The pair is a structure
        ' and cannot be Nothing, so comparing against an empty one is how a miss is detected.
        If Not _Item.Equals(New KeyValuePair(Of String, CorrectAnswer)) Then
            Return _Item.Key
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Return ID based on code.
    ''' </summary>
    ''' <returns>Returns ID. Returns empty string if code is not found.</returns>
    Public Function FindByCode(ByVal code As String, Optional ByVal caseSensitive As Boolean = True) As String
        Dim _Item = (From _Item1 In Me
                     Where String.Equals(_Item1.Value.Code, code, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
                     Select _Item1).FirstOrDefault

        If Not _Item.Equals(New KeyValuePair(Of String, CorrectAnswer)) Then
            Return _Item.Key
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Return ID based on evaluation of Value as a number.
    ''' </summary>
    ''' <returns>Returns ID. Returns empty string if value is not found.</returns>
    Public Function FindByNumber(ByVal value As Double) As String
        'Round so that Double rounding errors don't interfere with the comparison
        value = Math.Round(value, 10)

        ' After the input and each entry are rounded, equality must be exact. For example, 0.1 + 0.2 gives
        ' 0.30000000000000004, which rounds to 0.3 and so matches an entry whose value evaluates
        ' to 0.3. Entries are evaluated one by one until one matches.
        Dim _Item = (From _Item1 In Me
                     Where Math.Round(EvaluateExpression(_Item1.Value.Value), 10) = value
                     Select _Item1).FirstOrDefault

        If Not _Item.Equals(New KeyValuePair(Of String, CorrectAnswer)) Then
            Return _Item.Key
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Return Correct Answers
    ''' </summary>
    Public Shadows Function Items() As CorrectAnswer()
        ' Shadows the base Items. Only callers holding the collection as CorrectAnswers reach this
        ' version. It returns a new array, so rearranging it does not change the collection.
        Return MyBase.Values.ToArray
    End Function

#Region "Add Hooks"
    ''' <summary>
    ''' Add arrays of data.
    ''' </summary>
    ''' <param name="ids">Array of IDs to add.</param>
    ''' <param name="values">Array of values to add.</param>
    ''' <param name="codes">Array of codes to add.</param>
    ''' <param name="points">Array of points to add.</param>
    ''' <remarks></remarks>
    Public Sub AddArray(ByRef id() As String, ByRef value() As String, ByRef code() As String, ByRef points() As Double)
        ' All four arrays are required and must share the same upper bound. For example, four IDs
        ' need exactly four values, four codes and four points. The exception names the array that
        ' differs.
        If id Is Nothing Then Throw New ArgumentNullException("id")
        If value Is Nothing Then Throw New ArgumentNullException("value")
        If code Is Nothing Then Throw New ArgumentNullException("code")
        If points Is Nothing Then Throw New ArgumentNullException("points")
        If id.GetUpperBound(0) <> value.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("value")
        If id.GetUpperBound(0) <> code.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("code")
        If id.GetUpperBound(0) <> points.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("points")

        ' Entries are appended in array order. Nothing is rolled back, so if an Add throws part
        ' way, the entries before it stay in the collection.
        For _Index = id.GetLowerBound(0) To id.GetUpperBound(0)
            Add(id(_Index), New CorrectAnswer With {.Value = value(_Index), .Code = code(_Index), .Points = points(_Index)})
        Next
    End Sub

    ''' <summary>
    ''' Add answers to collection as delimited strings. 
    ''' </summary>
    ''' <param name="ids">Delimited string of IDs.</param>
    ''' <param name="values">Delimited string of values.</param>
    ''' <param name="codes">Delimited string of codes.</param>
    ''' <param name="points">Delimited string of points.</param>
    ''' <param name="delimiter">Delimiter that breaks string into items.</param>
    ''' <remarks></remarks>
    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, codes As String, ByVal points As String, Optional ByVal delimiter As String = vbTab)
        ' Whitespace-only input is rejected with the same exception as Nothing.
        If ids Is Nothing OrElse String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If values Is Nothing OrElse String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")
        If codes Is Nothing OrElse String.IsNullOrWhiteSpace(codes) Then Throw New ArgumentNullException("codes")
        If points Is Nothing OrElse String.IsNullOrWhiteSpace(points) Then Throw New ArgumentNullException("points")

        ' Split keeps empty fields, so two adjacent delimiters yield an empty entry between them.
        Dim _IDs = Split(ids, delimiter)
        Dim _Values = Split(values, delimiter)
        Dim _Codes = Split(codes, delimiter)
        Dim _Points = Split(points, delimiter)

        'Convert points array to double array for add method.
        Dim _Points_Array(_Points.GetUpperBound(0)) As Double
        ' Every points field is evaluated before AddArray checks that the four lists have equal
        ' counts.
        For _Index = _Points.GetLowerBound(0) To _Points.GetUpperBound(0)
            _Points_Array(_Index) = EvaluateExpression(_Points(_Index))
        Next

        AddArray(_IDs, _Values, _Codes, _Points_Array)
    End Sub

#End Region

    ''' <summary>
    ''' Return Correct Answers IDs as a delimited string.
    ''' </summary>
    Public Function IDsAsString(Optional ByVal delimiter As String = vbTab) As String
        Return Join(Keys, delimiter)
    End Function

    ''' <summary>
    ''' Return Correct Answers values as a delimited string.
    ''' </summary>
    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Dim _Response = Join(Values.Select(Function(_Answer) _Answer.Value).ToArray, delimiter)
        ' Parentheses are added only for two or more entries. Values 1 and 2 give
        ' "(1<delimiter>2)", a single value is returned bare, and an empty collection gives an
        ' empty string.
        If includeParens AndAlso Me.Count > 1 Then _Response = "(" & _Response & ")"
        Return _Response
    End Function

    ''' <summary>
    ''' Return Correct Answers codes as a delimited string.
    ''' </summary>
    Public Function CodesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Dim _Response = Join(Values.Select(Function(_Answer) _Answer.Code).ToArray, delimiter)
        If includeParens AndAlso Me.Count > 1 Then _Response = "(" & _Response & ")"
        Return _Response
    End Function

    ''' <summary>
    ''' Return Correct Answers points as a delimited string.
    ''' </summary>
    Public Function PointsAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        ' CStr formats with the current culture, so the decimal separator in the output follows
        ' it.
        Dim _Response = Join((From _Item In Items()
                              Select CStr(_Item.Points)).ToArray, delimiter)

        If includeParens AndAlso Me.Count > 1 Then _Response = "(" & _Response & ")"
        Return _Response
    End Function

    ''' <summary>
    ''' Return Correct Answers ID as new Array.
    ''' </summary>
    Public Function IDsAsArray() As String()
        ' This is a new array, so changing it does not alter the collection's keys.
        Return Keys()
    End Function

    ''' <summary>
    ''' Return Correct Answers values as new Array.
    ''' </summary>
    Public Function ValuesAsArray() As String()
        Return Values.Select(Function(_Answer) _Answer.Value).ToArray
    End Function

    ''' <summary>
    ''' Return Correct Answers codes as new Array.
    ''' </summary>
    Public Function CodesAsArray() As String()
        Return Values.Select(Function(_Answer) _Answer.Code).ToArray
    End Function

    ''' <summary>
    ''' Return Correct Answers points as new Array.
    ''' </summary>
    Public Function PointsAsArray() As Double()
        Return Items.Select(Function(_Answer) _Answer.Points).ToArray
    End Function

    ''' <summary>
    ''' Copy CorrectAnswers collection.
    ''' </summary>
    Public Function Copy() As CorrectAnswers
        Dim _Answers As New CorrectAnswers

        ' Only ID, value, code and points are rebuilt. Each item's Properties are not carried
        ' over, unlike CorrectAnswer.Copy.
        _Answers.AddArray(Keys, ValuesAsArray, CodesAsArray, PointsAsArray)

        Return _Answers
    End Function

    ''' <summary>
    ''' Return highest numeric code evaluation.
    ''' </summary>
    Public Function HighCode(Optional ByRef codeIndex As Integer = Nothing) As Double
        ' The index is passed on by reference, so the caller sees any index the helper writes. The
        ' same holds for LowCode, HighValue and LowValue.
        Return ReturnHighestNumericValue((From _Item In Items()
                                          Select _Item.Code).ToList, codeIndex)
    End Function

    ''' <summary>
    ''' Return lowest numeric code evaluation.
    ''' </summary>
    Public Function LowCode(Optional ByRef codeIndex As Integer = Nothing) As Double
        Return ReturnLowestNumericValue((From _Item In Me.Items()
                                         Select _Item.Code).ToList, codeIndex)
    End Function

    ''' <summary>
    ''' Return highest numeric value evaluation.
    ''' </summary>
    Public Function HighValue(Optional ByRef valueIndex As Integer = Nothing) As Double
        Return ReturnHighestNumericValue((From _Item In Items()
                                          Select _Item.Value).ToList, valueIndex)
    End Function

    ''' <summary>
    ''' Return lowest numeric value evaluation.
    ''' </summary>
    Public Function LowValue(Optional ByRef valueIndex As Integer = Nothing) As Double
        Return ReturnLowestNumericValue((From _Item In Items()
                                         Select _Item.Value).ToList, valueIndex)
    End Function

End Class
