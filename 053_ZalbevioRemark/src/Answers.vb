Imports Open.Disposable
Imports Open.Collections
Imports System.Globalization

''' <summary>
'''     Представляет коллекцию объектов Answer
''' </summary>
Public Class Answers
    Inherits CollectionBase(Of String, Answer)

#Region "Events"
    ''' <summary>
    ''' The event is raised ByRef so the owner can fill itself in. Only code in this assembly
    ''' can handle it.
    ''' </summary>
    Friend Event GetParent(ByRef parent As Question)
#End Region

#Region "Properties"
    Public ReadOnly Property Question() As Question
        Get
            Dim _Question As Question = Nothing
            ' This asks the owner through GetParent; with no handler attached the result stays
            ' Nothing.
            RaiseEvent GetParent(_Question)
            Return _Question
        End Get
    End Property


    Public ReadOnly Property DataType() As Template.DataType
        Get
            ' This is recomputed from all answer texts on every read, so it follows adds and
            ' removals.
            Return Utilities.GetDataType(values.Select(Function(_Item) _Item.Value).ToList, False)
        End Get
    End Property

#End Region

#Region "Methods: Public"

    ''' <summary>
    '''     Добавляет вариант ответа в коллекцию
    ''' </summary>
    ''' <param name="choice">Текст добавляемого варианта ответа</param>
    Public Overloads Sub Add(ByVal choice As String)
        Dim index As Integer = 0
        Dim code As Double = HighCode(index)
        ' A HighCode of -999 is taken as no codes yet, so the first choice gets code 1.
        ' Otherwise the new code is one above the highest; for example, codes 1, 2 and 5 give
        ' 6.
        Add(choice, If(code <> ConstantValues.Undefined, (code + 1), 1))
    End Sub

    ''' <summary>
    '''     Добавляет вариант ответа в коллекцию
    ''' </summary>
    ''' <param name="value">Текст добавляемого варианта ответа</param>
    ''' <param name="code">Числовой код добавляемого варианта ответа</param>
    Public Overloads Sub Add(ByVal value As String, ByVal code As Double)
        ' This goes through Add(Answer), so the key comes from the new Answer and the item is
        ' appended and wired like any other.
        Add(New Answer(value, code))
    End Sub


    ''' <summary>
    '''     Добавляет вариант ответа в коллекцию
    ''' </summary>
    ''' <param name="valuesArr">Массив текстов добавляемых вариантов ответов</param>
    ''' <exception cref="ArgumentNullException">
    '''     valuesArr is Nothing
    ''' </exception>
    Public Overloads Sub Add(ByVal valuesArr As String())
        If valuesArr Is Nothing Then Throw New ArgumentNullException("valuesArr")
        Dim index As Integer = 0
        Dim code As Double = HighCode(index)
        ' All codes are worked out before anything is added and run on from the highest code.
        ' For example, highest code 3 and three texts give 4, 5 and 6. An empty array adds
        ' nothing.
        Dim highestCode As Double = If(code <> ConstantValues.Undefined, code, 0)
        Dim codes As New List(Of Double)
        For i As Integer = 0 To valuesArr.Length - 1
            highestCode += 1
            codes.Add(highestCode)
        Next
        AddArray(valuesArr, codes.ToArray)
    End Sub

    ''' <summary>
    '''     Добавляет вариант ответа в коллекцию
    ''' </summary>
    ''' <param name="valuesArr">Массив текстов добавляемых вариантов ответов</param>
    ''' <param name="codesArr">Массив числовых кодов добавляемых вариантов ответов</param>
    ''' <exception cref="ArgumentNullException">
    '''     valuesArr is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentNullException">
    '''     codesArr is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentOutOfRangeException">
    '''     The size of valuesArr does not equal the size of codesArr
    ''' </exception>
    Public Overloads Sub Add(ByVal valuesArr As String(), ByVal codesArr As Double())
        If valuesArr Is Nothing Then Throw New ArgumentNullException("valuesArr")
        If codesArr Is Nothing Then Throw New ArgumentNullException("codesArr")
        ' A length mismatch throws before any item is added. If an Add in the loop throws, the
        ' items already added stay.
        If UBound(valuesArr) <> UBound(codesArr) Then Throw New ArgumentOutOfRangeException("valuesArr")
        For i As Integer = 0 To UBound(valuesArr)
            Add(valuesArr(i), codesArr(i))
        Next
    End Sub

    ''' <summary>
    '''     Добавляет вариант ответа в коллекцию
    ''' </summary>
    ''' <param name="valuesArr">Массив текстов добавляемых вариантов ответов</param>
    ''' <param name="codesArr">Массив числовых кодов добавляемых вариантов ответов</param>
    ''' <exception cref="ArgumentNullException">
    '''     valuesArr is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentNullException">
    '''     codesArr is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentOutOfRangeException">
    '''     The size of valuesArr does not equal the size of codesArr
    ''' </exception>
    Public Overloads Sub Add(ByVal valuesArr As String(), ByVal codesArr As String())
        If valuesArr Is Nothing Then Throw New ArgumentNullException("valuesArr")
        If codesArr Is Nothing Then Throw New ArgumentNullException("codesArr")
        If UBound(valuesArr) <> UBound(codesArr) Then Throw New ArgumentOutOfRangeException("valuesArr")
        For i As Integer = 0 To UBound(valuesArr)
            ' Each code string passes through both Utilities conversions before it becomes the
            ' Double code. If either throws, earlier items stay.
            Add(valuesArr(i), Utilities.InvariantStringToDouble(Utilities.NumericStringToInvariantNumericString(codesArr(i))))
        Next
    End Sub

    ''' <summary>
    '''     Добавляет объект Answer в данную коллекцию
    ''' </summary>
    ''' <param name="item">Объект Answer</param>
    ''' <exception cref="ArgumentNullException">
    '''     item is Nothing
    ''' </exception>
    Public Overloads Sub Add(ByVal item As Answer)
        If item Is Nothing Then Throw New ArgumentNullException("item")
        Add(item, Nothing, Nothing)
    End Sub

    ''' <summary>
    '''     Добавляет объект Answer в данную коллекцию по указанной позиции
    ''' </summary>
    ''' <param name="item">Объект Answer</param>
    ''' <param name="beforeKey">Ключ, перед которым вставляется объект Answer</param>
    ''' <param name="afterKey">Ключ, после которого вставляется объект Answer</param>
    ''' <exception cref="ArgumentNullException">
    '''     item is Nothing
    ''' </exception>
    ''' <exception cref="KeyNotFoundException">
    '''     Key is not found in this collection
    ''' </exception>
    Public Overloads Sub Add(ByVal item As Answer, Optional ByVal beforeKey As Object = Nothing, Optional afterKey As Object = Nothing)
        If item Is Nothing Then Throw New ArgumentNullException("item")
        ' This runs before any change, so if it throws, the collection is left as it was.
        Utilities.CheckAuthentication(Me)

        Dim constraint As Boolean = True
        ' Because constraint is True, this only tests whether beforeKey was given. If both
        ' keys are passed, beforeKey wins and afterKey is ignored.
        If constraint = (beforeKey IsNot Nothing) Then
            ' A numeric beforeKey is read as an index and turned into that item's key. So a
            ' string key that looks like a number, such as "3", means index 3, not the key
            ' "3".
            If IsNumeric(beforeKey) Then beforeKey = Me.KeyFromIndex(CInt(beforeKey))
            If Not Me.Exists(beforeKey) Then Throw New KeyNotFoundException("beforeKey")
            Dim index As Integer = Me.IndexOf(CStr(beforeKey))
            MyBase.Insert(index, item.Key, item)
        ElseIf constraint = (afterKey IsNot Nothing) Then
            ' As with beforeKey, a numeric afterKey is read as an index, so the item goes
            ' after the item at that position.
            If IsNumeric(afterKey) Then afterKey = Me.KeyFromIndex(CInt(afterKey))
            If Not Me.Exists(afterKey) Then Throw New KeyNotFoundException("afterKey")
            Dim index As Integer = Me.IndexOf(CStr(afterKey)) + 1
            ' When afterKey names the last item, the item is appended instead of inserted. For
            ' example, with 3 items and afterKey at index 2, the target index is 3.
            If index >= MyBase.Count Then
                Me.Add(item.Key, item, Nothing, Nothing)
            Else
                MyBase.Insert(index, item.Key, item)
            End If
        Else
            Me.Add(item.Key, item, Nothing, Nothing)
        End If

        ' The handler is attached only after the item is stored, so an item whose insert threw
        ' is not wired to this collection. Every Remove overload detaches it again.
        AddHandler item.GetParent, AddressOf Me.Item_GetParent
    End Sub

    ''' <summary>
    '''     Добавляет объекты Answer в данную коллекцию
    ''' </summary>
    ''' <param name="items">Список объектов Answer</param>
    ''' <exception cref="ArgumentNullException">
    '''     items is Nothing
    ''' </exception>
    Public Sub AddRange(ByVal items As List(Of Answer))
        If items Is Nothing Then Throw New ArgumentNullException("items")
        ' Items are appended in list order through Add(Answer). A Nothing element throws
        ' partway through, and earlier items are kept.
        For Each item As Answer In items
            Me.Add(item)
        Next
    End Sub

    ''' <summary>
    '''     Добавляет объекты Answer в данную коллекцию
    ''' </summary>
    ''' <param name="items">Коллекция объектов Answer</param>
    ''' <exception cref="ArgumentNullException">
    '''     items is Nothing
    ''' </exception>
    Public Sub AddRange(ByVal items As Answers)
        If items Is Nothing Then Throw New ArgumentNullException("items")
        ' The same Answer instances are added, not copies, so each one also gets this
        ' collection's GetParent handler.
        For Each item As KeyValuePair(Of String, Answer) In items
            Me.Add(item.Value)
        Next
    End Sub

    ''' <summary>
    '''     Удаляет объект Answer по указанному индексу
    ''' </summary>
    ''' <param name="index">Индекс</param>
    ''' <exception cref="ArgumentOutOfRangeException">
    '''     index is less than 0 or index is equal to or greater than Count
    ''' </exception>
    Public Overloads Sub Remove(ByVal index As Integer)
        ' The handler is detached first, while the item can still be looked up by index.
        RemoveHandler MyBase.Item(index).GetParent, AddressOf Me.Item_GetParent
        MyBase.Remove(index)
    End Sub

    ''' <summary>
    '''     Удаляет объект Answer с указанным ключом
    ''' </summary>
    ''' <param name="key">Ключ объекта Answer</param>
    ''' <exception cref="ArgumentNullException">
    '''     key is Nothing
    ''' </exception>
    ''' <exception cref="KeyNotFoundException">
    '''     Key is not found in this collection
    ''' </exception>
    Public Overloads Sub Remove(ByVal key As String)
        RemoveHandler MyBase.Item(key).GetParent, AddressOf Me.Item_GetParent
        MyBase.Remove(key)
    End Sub

    ''' <summary>
    '''     Удаляет объект Answer по id
    ''' </summary>
    ''' <param name="id">Индекс или ключ объекта Answer</param>
    ''' <exception cref="ArgumentNullException">
    '''     id is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentOutOfRangeException">
    '''     id is less than 0 or id is equal to or greater than Count
    ''' </exception>
    ''' <exception cref="KeyNotFoundException">
    '''     Key is not found in this collection
    ''' </exception>
    Public Overloads Sub Remove(ByVal id As Object)
        ' id may be an index or a key, as the default property accepts. Removal then goes by
        ' the item's key.
        Dim item As Answer = Me(id)
        RemoveHandler item.GetParent, AddressOf Me.Item_GetParent
        MyBase.Remove(item.Key)
    End Sub

    ''' <summary>
    '''     Очищает коллекцию
    ''' </summary>
    Public Overloads Sub Clear()
        ' The keys are copied to an array so the loop does not enumerate what it removes from.
        ' Each removal goes through Remove(String), which detaches the item's handler.
        For Each _key As String In MyBase.Keys.ToArray
            Me.Remove(_key)
        Next
    End Sub

    ''' <summary>
    '''     Осуществляет поиск ключа варианта ответа по его тексту
    ''' </summary>
    ''' <param name="value">Ключевая строка поиска</param>
    ''' <param name="caseSensitive">Признак того, что поиск чувствителен к регистру</param>
    ''' <returns>Ключ найденного объекта Answer, в случае отсутствия объекта Answer - пустая строка</returns>
    Public Function FindByValue(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        ' Texts are compared ordinally, not by culture rules; caseSensitive False uses
        ' OrdinalIgnoreCase. With no match the result is String.Empty, which Copy relies on.
        Dim findAnswer As Answer = Me(Function(pair As KeyValuePair(Of String, Answer)) _
             String.Equals(pair.Value.Value, value, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
        If findAnswer IsNot Nothing Then
            Return findAnswer.Key
        End If
        Return String.Empty
    End Function

    ''' <summary>
    '''     Осуществляет поиск ключа варианта ответа по его числовому коду
    ''' </summary>
    ''' <param name="code">Числовой код варианта ответа</param>
    ''' <param name="caseSensitive">Признак того, что поиск чувствителен к регистру</param>
    ''' <returns>Ключ найденного объекта Answer, в случае отсутствия объекта Answer - пустая строка</returns>
    Public Function FindByCode(ByVal code As String, Optional ByVal caseSensitive As Boolean = True) As String
        ' The code is formatted with the invariant culture and compared as text. So "1.0" or
        ' "1,5" never match codes 1 and 1.5, which format as "1" and "1.5".
        Dim findAnswer As Answer = Me(Function(pair As KeyValuePair(Of String, Answer)) _
             String.Equals(pair.Value.Code.ToString(CultureInfo.InvariantCulture), code, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
        If findAnswer IsNot Nothing Then
            Return findAnswer.Key
        End If
        Return String.Empty
    End Function

    ''' <summary>
    '''     Осуществляет поиск ключа варианта ответа по его числовому коду ответа
    ''' </summary>
    ''' <param name="value">Числовой код варианта ответа</param>
    ''' <returns>Ключ найденного объекта Answer, в случае отсутствия объекта Answer - пустая строка</returns>
    Public Function FindByNumber(ByVal value As Double) As String
        ' Both sides are rounded to three decimals, so 2.0004 and 1.9996 both match an answer
        ' text of "2".
        value = Math.Round(value, ConstantValues.RoundDecimals)
        ' This compares the answer's text, not its code. Val reads the leading number of the
        ' text and gives 0 when the text does not start with one, so a search for 0 also
        ' matches non-numeric answers. Val always uses a period as the decimal point.
        Dim findAnswer As Answer = Me(Function(pair As KeyValuePair(Of String, Answer)) _
             Math.Round(Val(pair.Value.Value), ConstantValues.RoundDecimals) = value)
        If findAnswer IsNot Nothing Then
            Return findAnswer.Key
        End If
        Return String.Empty
    End Function

    ''' <summary>
    '''     Добавляет варианты ответов в коллекцию
    ''' </summary>
    ''' <param name="value">Массив текстов</param>
    ''' <param name="code">Массив числовых кодов</param>
    ''' <exception cref="ArgumentNullException">
    '''     value is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentNullException">
    '''     code is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentException">
    '''     The size of value does not equal the size of code
    ''' </exception>
    Public Sub AddArray(ByVal value As String(), ByVal code As Double())
        If value Is Nothing Then Throw New ArgumentNullException("value")
        If code Is Nothing Then Throw New ArgumentNullException("code")
        ' Unlike Add(String(), Double()), a length mismatch here raises ArgumentException. It
        ' is checked before any item is added.
        If value.GetUpperBound(0) <> code.GetUpperBound(0) Then _
            Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.Resources.ExceptionInvalidArgument, "value"))
        For i As Integer = 0 To UBound(value)
            Me.Add(New Answer(value(i), code(i)))
        Next
    End Sub

    ''' <summary>
    '''     Добавляет варианты ответов в коллекцию
    ''' </summary>
    ''' <param name="value">Массив текстов</param>
    ''' <param name="code">Массив числовых кодов</param>
    ''' <exception cref="ArgumentNullException">
    '''     value is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentNullException">
    '''     code is Nothing
    ''' </exception>
    ''' <exception cref="ArgumentException">
    '''     The size of value does not equal the size of code
    ''' </exception>
    Public Sub AddArray(ByRef value As String(), ByRef code As String())
        If value Is Nothing Then Throw New ArgumentNullException("value")
        If code Is Nothing Then Throw New ArgumentNullException("code")
        If value.GetUpperBound(0) <> code.GetUpperBound(0) Then _
            Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.Resources.ExceptionInvalidArgument, "value"))
        For i As Integer = 0 To UBound(value)
            Me.Add(New Answer(value(i), Utilities.InvariantStringToDouble(Utilities.NumericStringToInvariantNumericString(code(i)))))
        Next
    End Sub

    ''' <summary>
    '''     Добавляет тексты вариантов ответов в коллекцию
    ''' </summary>
    ''' <param name="values">Строка, содержащая варианты ответов, разделенные символом-разделителем</param>
    ''' <param name="delimiter">Символ-разделитель</param>
    ''' <exception cref="ArgumentException">
    '''     values is Nothing or Empty
    ''' </exception>
    Public Sub AddDelimitedStrings(ByVal values As String, ByVal delimiter As Char)
        If String.IsNullOrEmpty(values) Then _
            Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.Resources.ExceptionInvalidArgument, "values"))
        ' Split keeps empty pieces, so "a||b" gives an empty middle choice and a trailing
        ' delimiter gives an empty last one. Codes run on from the highest code; for example,
        ' highest 2 with "Yes|No" gives 3 and 4.
        Dim valuesArr As String() = Split(values, CStr(delimiter))
        Dim index As Integer = 0
        Dim code As Double = HighCode(index)
        Dim highestCode As Double = If(code <> ConstantValues.Undefined, code, 0)
        Dim codes As New List(Of Double)
        For i As Integer = 0 To valuesArr.Length - 1
            highestCode += 1
            codes.Add(highestCode)
        Next
        AddArray(valuesArr, codes.ToArray)
    End Sub

    ''' <summary>
    '''     Добавляет варианты ответов в коллекцию
    ''' </summary>
    ''' <param name="values">Строка, содержащая варианты ответов, разделенные символом-разделителем</param>
    ''' <param name="codes">Строка, содержащая числовые коды вариантов ответов, разделенные символом-разделителем</param>
    ''' <param name="delimiter">Символ-разделитель</param>
    ''' <exception cref="ArgumentException">
    '''     values or codes is Nothing or Empty
    ''' </exception>
    Public Sub AddDelimitedStrings(ByVal values As String, ByVal codes As String, Optional ByVal delimiter As String = vbTab)
        If String.IsNullOrEmpty(values) Then _
            Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.Resources.ExceptionInvalidArgument, "values"))
        If String.IsNullOrEmpty(codes) Then _
            Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.Resources.ExceptionInvalidArgument, "codes"))
        ' The two strings are split separately and must give the same number of pieces, or
        ' AddArray throws before adding any.
        Dim valuesArr As String() = Split(values, delimiter)
        Dim codesArr As String() = Split(codes, delimiter)
        AddArray(valuesArr, codesArr)
    End Sub

    ''' <summary>
    '''     Возвращает строку, содержащую тексты вариантов ответов
    ''' </summary>
    ''' <param name="delimiter">Символ-разделитель, используемый при объединении</param>
    ''' <param name="includeParens">Признак добавления круглых скобок в начале и конце строки</param>
    ''' <returns>Строка, содержащая тексты вариантов ответов, разделенные разделителем</returns>
    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        ' Texts are joined in collection order; an empty collection gives an empty string.
        Dim temp As String = String.Join(delimiter, Me.Values.Select(Function(_Answer) _Answer.Value).ToArray)
        ' surround the values with parenthesis if multiple values are found.
        If includeParens AndAlso Me.Count > 1 Then
            ' A single "Yes" stays "Yes", while Yes and No become "(Yes", tab, "No)".
            temp = "(" & temp & ")"
        End If
        Return temp
    End Function

    ''' <summary>
    '''     Возвращает строку, содержащую числовые коды ответов
    ''' </summary>
    ''' <param name="delimiter">Символ-разделитель, используемый при объединении</param>
    ''' <param name="includeParens">Признак добавления круглых скобок в начале и конце строки</param>
    ''' <returns>Строка, содержащая числовые коды ответов, разделенные разделителем</returns>
    Public Function CodesAsString(Optional delimiter As String = vbTab, Optional includeParens As Boolean = False) As String
        ' Codes use DoubleToInvariantString, the same form CodesAsArray returns and HighCode
        ' parses back.
        Dim temp As String = String.Join(delimiter, Me.Values.Select(Function(_Answer) Utilities.DoubleToInvariantString(_Answer.Code)).ToArray)
        ' surround the codes with parenthesis if multiple codes are found.
        If includeParens AndAlso Me.Count > 1 Then
            temp = "(" & temp & ")"
        End If
        Return temp
    End Function

    ''' <summary>
    '''     Возвращает массив, содержащий тексты вариантов ответов
    ''' </summary>
    ''' <returns>Массив, содержащий тексты вариантов ответов</returns>
    Public Function ValuesAsArray() As String()
        Return Me.Values.Select(Function(_Answer) _Answer.Value).ToArray
    End Function

    ''' <summary>
    '''     Возвращает массив, содержащий числовые коды ответов
    ''' </summary>
    ''' <returns>Массив, содержащий числовые коды ответов</returns>
    Public Function CodesAsArray() As String()
        Dim temp As Double() = Me.Values.Select(Function(_Answer) _Answer.Code).ToArray()
        ' Codes come back as strings, not Doubles; HighCode and LowCode parse them again.
        Return Array.ConvertAll(temp, Function(_Value) Utilities.DoubleToInvariantString(_Value))
    End Function

    ''' <summary>
    '''     Создает и возвращает новый объект Answers с теми же свойствами
    ''' </summary>
    Public Function Copy(Optional ByVal keepKeys As Boolean = True, Optional ByVal distinct As Boolean = False) As Answers
        ' Nothing here handles the copy's GetParent, so its Question is Nothing until its
        ' owner handles it.
        Dim _answers As New Answers()
        For Each item As Answer In Values
            ' With distinct, only the first answer for each exact, case-sensitive text is
            ' kept. For example, "Yes", "yes", "Yes" copy as "Yes" and "yes".
            If (Not distinct) OrElse String.IsNullOrWhiteSpace(_answers.FindByValue(item.Value, True)) Then
                ' Each copied item goes through Add, so the copy wires its own handlers;
                ' keepKeys is passed to Answer.Copy.
                _answers.Add(item.Copy(keepKeys))
            End If
        Next
        Return _answers
    End Function

    ''' <summary>
    '''     Возвращает наибольший числовой код вариантов ответов
    ''' </summary>
    ''' <returns>Наибольший числовой код</returns>
    ''' <param name="codeIndex">Индекс наибольшего варианта ответа</param>
    Public Function HighCode(Optional ByRef codeIndex As Integer = Nothing) As Double
        ' Codes are read back from their invariant text form, and codeIndex receives the
        ' position that ReturnHighestNumericValue reports. Add treats -999 as no codes.
        Return Utilities.ReturnHighestNumericValue(CodesAsArray().ToList, codeIndex)
    End Function

    ''' <summary>
    '''     Возвращает наименьший числовой код вариантов ответов
    ''' </summary>
    ''' <returns>Наименьший числовой код</returns>
    ''' <param name="codeIndex">Индекс наименьшего варианта ответа</param>
    Public Function LowCode(Optional ByRef codeIndex As Integer = Nothing) As Double
        Return Utilities.ReturnLowestNumericValue(CodesAsArray().ToList, codeIndex)
    End Function

    ''' <summary>
    '''     Возвращает наибольшее значение вариантов ответов
    ''' </summary>
    ''' <returns>Наибольшее значение</returns>
    ''' <param name="valueIndex">Индекс наибольшего ответа</param>
    Public Function HighValue(Optional ByRef valueIndex As Integer = Nothing) As Double
        ' This works on the answer texts, not the codes. How a text that is not a number
        ' counts is up to ReturnHighestNumericValue.
        Return Utilities.ReturnHighestNumericValue(ValuesAsArray().ToList, valueIndex)
    End Function

    ''' <summary>
    '''     Возвращает наименьшее значение вариантов ответов
    ''' </summary>
    ''' <returns>Наименьшее значение</returns>
    ''' <param name="valueIndex">Индекс наименьшего ответа</param>
    Public Function LowValue(Optional ByRef valueIndex As Integer = Nothing) As Double
        Return Utilities.ReturnLowestNumericValue(ValuesAsArray().ToList, valueIndex)
    End Function

#End Region

#Region "Methods: Private"

    ''' <summary>
    ''' This handles each stored Answer's GetParent by handing back this collection, so an
    ''' Answer can find its owner without holding a reference.
    ''' </summary>
    Private Sub Item_GetParent(ByRef parent As Answers)
        parent = Me
    End Sub

#End Region
End Class
