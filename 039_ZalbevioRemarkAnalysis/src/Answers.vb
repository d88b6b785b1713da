''' <summary>
''' Ordered set of possible answers keyed by ID. Each entry has a value and a reporting code but no
''' points. Lookups return the first match in collection order.
''' </summary>
Public Class Answers
    Inherits CollectionBase(Of String, Answer)
    ''' <summary>
    ''' Answer DataTypes
    ''' </summary>
    Public ReadOnly Property DataType As Key.RQSDataType
        Get
            Return GetDataType((From _Item In Items()
                                Select _Item.Value).ToList)
        End Get
    End Property

#Region "Lookups"
    ''' <summary>
    ''' Return ID based on Value.
    ''' </summary>
    ''' <returns>Returns ID. Returns empty string if value is not found.</returns>
    Public Function FindByValue(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        Dim _Item = (From _Item1 In Me
                     Where String.Equals(_Item1.Value.Value, value, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
                     Select _Item1).FirstOrDefault

        ' FirstOrDefault gives an empty KeyValuePair on a miss, and comparing against one detects
        ' it.
        If Not _Item.Equals(New KeyValuePair(Of String, Answer)) Then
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

        If Not _Item.Equals(New KeyValuePair(Of String, Answer)) Then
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
        value = Math.Round(value, Key.RQSValue.RoundDecimals)

        ' The evaluation is given 10 here, matching the rounding of the input to 10 places.
        ' Equality is still exact. For example, an input of 0.30000000000000004 becomes 0.3.
        Dim _Item = (From _Item1 In Me
                     Where EvaluateExpression(_Item1.Value.Value, Key.RQSValue.RoundDecimals) = value
                     Select _Item1).FirstOrDefault

        If Not _Item.Equals(New KeyValuePair(Of String, Answer)) Then
            Return _Item.Key
        Else
            Return String.Empty
        End If
    End Function
#End Region

    ''' <summary>
    ''' Return Answers
    ''' </summary>
    Public Shadows Function Items() As Answer()
        ' Shadows the base Items, so only callers holding the type as Answers reach this version.
        ' It returns a new array.
        Return MyBase.Values.ToArray
    End Function

#Region "Add Hooks"
    ''' <summary>
    ''' Add arrays of data.
    ''' </summary>
    ''' <param name="id">Array of IDs to add.</param>
    ''' <param name="value">Array of values to add.</param>
    ''' <param name="code">Array of codes to add.</param>
    Public Sub AddArray(ByRef id() As String, ByRef value() As String, ByRef code() As String)
        ' All three arrays are required and must share the same upper bound. The exception names
        ' the array that differs.
        If id Is Nothing Then Throw New ArgumentNullException("id")
        If value Is Nothing Then Throw New ArgumentNullException("value")
        If code Is Nothing Then Throw New ArgumentNullException("code")
        If id.GetUpperBound(0) <> value.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("value")
        If id.GetUpperBound(0) <> code.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("code")

        For _Index = id.GetLowerBound(0) To id.GetUpperBound(0)
            ' Passing Nothing for both position arguments appends each entry at the end, which
            ' keeps array order. Entries added before a failing Add stay in the collection.
            Add(id(_Index), New Answer With {.Value = value(_Index), .Code = code(_Index)}, Nothing, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Add answers to collection as delimited strings. 
    ''' </summary>
    ''' <param name="ids">Delimited string of IDs.</param>
    ''' <param name="values">Delimited string of values.</param>
    ''' <param name="codes">Delimited string of codes.</param>
    ''' <param name="delimiter">Delimiter that breaks string into items.</param>
    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, ByVal codes As String, Optional ByVal delimiter As String = vbTab)
        ' IsNullOrWhiteSpace also covers Nothing, so whitespace-only input is rejected as if it
        ' were missing.
        If String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")

        If String.IsNullOrWhiteSpace(codes) Then Throw New ArgumentNullException("codes")

        ' A limit of -1 means the number of fields is not limited. Empty fields between adjacent
        ' delimiters are kept.
        Dim _IDs = Split(ids, delimiter, -1)
        Dim _Values = Split(values, delimiter, -1)
        Dim _Codes = Split(codes, delimiter, -1)

        ' The counts of the three lists are compared only here, after splitting.
        AddArray(_IDs, _Values, _Codes)
    End Sub

#End Region

    ''' <summary>
    ''' Return Answers as a delimited string.
    ''' </summary>
    Public Function IDsAsString(Optional ByVal delimiter As String = vbTab) As String
        Return String.Join(delimiter, Keys)
    End Function

    ''' <summary>
    ''' Return Answers as a delimited string.
    ''' </summary>
    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Dim _Response = String.Join(delimiter, Values.Select(Function(_Answer) _Answer.Value).ToArray)
        ' Parentheses are added only for two or more entries. A single value is returned bare.
        If includeParens AndAlso Me.Count > 1 Then _Response = "(" & _Response & ")"
        Return _Response
    End Function

    ''' <summary>
    ''' Return Answers codes as a delimited string.
    ''' </summary>
    Public Function CodesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Dim _Response = String.Join(delimiter, Values.Select(Function(_Answer) _Answer.Code).ToArray)
        If includeParens AndAlso Me.Count > 1 Then _Response = "(" & _Response & ")"
        Return _Response
    End Function

    ''' <summary>
    ''' Return Answers as a new Array.
    ''' </summary>
    Public Function IDsAsArray() As String()
        ' This is a new array, so changing it does not alter the keys.
        Return Keys()
    End Function

    ''' <summary>
    ''' Return Answers as a new Array.
    ''' </summary>
    Public Function ValuesAsArray() As String()
        Return Values.Select(Function(_Answer) _Answer.Value).ToArray
    End Function

    ''' <summary>
    ''' Return Answers as a new Array.
    ''' </summary>
    Public Function CodesAsArray() As String()
        Return Values.Select(Function(_Answer) _Answer.Code).ToArray
    End Function

    ''' <summary>
    ''' Copy Answers collection.
    ''' </summary>
    Public Function Copy() As Answers
        Dim _Answers As New Answers

        ' Only ID, value and code are rebuilt. Each item's Properties are not copied, unlike
        ' Answer.Copy.
        _Answers.AddArray(Keys, ValuesAsArray, CodesAsArray)

        Return _Answers
    End Function

    ''' <summary>
    ''' Return highest numeric code evaluation.
    ''' </summary>
    Public Function HighCode(Optional ByRef codeIndex As Integer = Nothing) As Double
        ' The index is passed on by reference, so any index the helper writes reaches the caller.
        Return ReturnHighestNumericValue((From _Item In Items()
                                          Select _Item.Code).ToList, codeIndex)
    End Function

    ''' <summary>
    ''' Return lowest numeric code evaluation.
    ''' </summary>
    Public Function LowCode(Optional ByRef codeIndex As Integer = Nothing) As Double
        Return ReturnLowestNumericValue((From _Item In Items()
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
