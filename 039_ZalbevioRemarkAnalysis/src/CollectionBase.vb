Imports Open.Collections

''' <summary>
''' Keys are always strings, whatever TKey is. Through Item, Remove, IsFirst, IsLast, Exists(Object)
''' and Add's position arguments, a numeric-looking argument is read as a zero-based index. An item
''' whose ID looks numeric therefore cannot be reached by its ID through those members.
''' </summary>
Public MustInherit Class CollectionBase(Of TKey, TValue)
    Inherits OrderedDictionary(Of String, TValue)

#Region "Info"
    ''' <summary>
    ''' Does collection include any items.
    ''' </summary>
    Public ReadOnly Property HasAny As Boolean
        Get
            Return Me.Any()
        End Get
    End Property

    ''' <summary>
    ''' Does collection have more than one item.
    ''' </summary>
    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return Me.Count > 1
        End Get
    End Property

    ''' <summary>
    ''' Return first collection item.
    ''' </summary>
    Public ReadOnly Property First() As TValue
        Get
            ' Throws on an empty collection, unlike FirstKey and LastKey, which return an empty
            ' string.
            Return Enumerable.First(Me).Value
        End Get
    End Property

    ''' <summary>
    ''' Return last collection item.
    ''' </summary>
    Public ReadOnly Property Last() As TValue
        Get
            Return Enumerable.Last(Me).Value
        End Get
    End Property

    ''' <summary>
    ''' Return ID of first collection item.
    ''' </summary>
    Public ReadOnly Property FirstKey() As String
        Get
            If Not Me.Any() Then Return String.Empty
            Return Keys()(0)
        End Get
    End Property

    ''' <summary>
    ''' Return ID of last collection item.
    ''' </summary>
    Public ReadOnly Property LastKey() As String
        Get
            If Not Me.Any() Then Return String.Empty
            Return Keys()(Me.Count - 1)
        End Get
    End Property

    ''' <summary>
    ''' Return ID of item based on index.
    ''' </summary>
    Public Function KeyFromIndex(ByVal index As Integer) As String
        ' An index outside 0 to Count - 1 throws from the array access.
        Return Keys()(index)
    End Function

#End Region

#Region "Access/Edit"
    ''' <summary>
    ''' Return/define collection value based on ID, which may be an ID value (Note: Numeric will be index) or index number (zero-based).
    ''' </summary>
    ''' <param name="id">ID of item (Note: Numeric will be index) or index number (zero-based).</param>
    Default Public Property Item(ByVal id As Object) As TValue
        Get
            ' For example, with keys a, b and c, both Item(1) and Item("1") return the value of b.
            Return MyBase.Item(GetID(id))
        End Get
        Set(ByVal value As TValue)
            Dim _Key = GetID(id)
            ' An existing key is removed and reinserted at the same index, so its position is
            ' kept.
            If MyBase.ContainsKey(_Key) Then
                Dim _Index = MyBase.IndexOfKey(_Key)
                MyBase.Remove(_Key)
                MyBase.Insert(_Index, _Key, value)
            Else
                If IsNumeric(CStr(id)) Then Throw New KeyNotFoundException
                ' A new non-numeric ID is appended at the end.
                Me.Add(_Key, value, Nothing, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Does item exist based on index (zero-based).
    ''' </summary>
    Public Function Exists(ByVal index As Integer) As Boolean
        Try
            ' An out-of-range index throws and is reported as False. A blank key also counts as
            ' absent.
            Return Not String.IsNullOrWhiteSpace(KeyFromIndex(index))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does item exist based on ID value.
    ''' </summary>
    Public Function Exists(ByVal id As String) As Boolean
        If String.IsNullOrWhiteSpace(id) Then Return False
        Try
            Return MyBase.ContainsKey(id)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does item exist based on ID, which may be an ID value or index number (zero-based).
    ''' </summary>
    Public Function Exists(ByVal id As Object) As Boolean
        Dim _Key = String.Empty
        Try
            ' GetID throws for an index past the end, and that is reported as False rather than
            ' raised.
            _Key = GetID(id)
        Catch ex As Exception
            Return False
        End Try
        Return Exists(_Key)
    End Function
#End Region

#Region "Add Hooks"
    ''' <summary>
    ''' Add array of ids and array of values.
    ''' </summary>
    Public Sub AddArray(ByVal ids As String(), ByVal values As TValue())
        If ids Is Nothing Then Throw New ArgumentNullException("ids")
        If values Is Nothing Then Throw New ArgumentNullException("values")
        ' The arrays must share the same upper bound. Entries added before a failing Add stay in
        ' the collection.
        If ids.GetUpperBound(0) <> values.GetUpperBound(0) Then Throw New ArgumentOutOfRangeException("values")

        For index As Integer = ids.GetLowerBound(0) To ids.GetUpperBound(0)
            Me.Add(ids(index), values(index), Nothing, Nothing)
        Next
    End Sub
#End Region

#Region "Info"
    ''' <summary>
    ''' Is Item First based on ID value.
    ''' </summary>
    Public Function IsFirst(ByVal id As Object) As Boolean
        ' The comparison ignores case. Nothing maps to an empty ID, so on an empty collection
        ' IsFirst(Nothing) is True.
        Return [String].Equals(FirstKey, GetID(id), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Is Item Last based on ID value.
    ''' </summary>
    Public Function IsLast(ByVal id As Object) As Boolean
        Return [String].Equals(LastKey, GetID(id), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Return items as array.
    ''' </summary>
    Public Function Items() As TValue()
        Dim _Items As List(Of TValue) = New List(Of TValue)

        For Each nextID As String In Keys()
            _Items.Add(MyBase.Item(nextID))
        Next

        Return _Items.ToArray
    End Function

    ''' <summary>
    ''' Return keys as array.
    ''' </summary>
    Public Function Keys() As String()
        Return MyBase.Keys.ToArray
    End Function
#End Region

#Region "Add and Remove"
    '''<summary>
    ''' Add a tuple to the collection.
    ''' </summary>
    ''' <param name="ID">A string containing the ID of the item (non-numeric).</param>
    ''' <param name="Value">Value to store.</param>
    ''' <param name="beforeKey">An ID used to prepend the item before it. ID can be a string or a numeric value (index).</param>
    ''' <param name="afterKey">An ID used to append the item after it. ID can be a string or a numeric value (index).</param>
    ''' <remarks>If a beforeKey or afterKey is used, then the value of the key cannot equal the ID. This code will raise an error if BeforeKey or AfferKey equals ID.</remarks>
    Public Overloads Sub Add(ByVal id As String, ByVal Value As TValue, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        Select Case True
            ' beforeKey takes precedence when both are given, and afterKey is then ignored.
            Case beforeKey IsNot Nothing
                ' A numeric beforeKey is taken as an index and replaced by that item's ID.
                ' Inserting at that index moves the item and everything after it back by one.
                If IsNumeric(CStr(beforeKey)) Then beforeKey = KeyFromIndex(CInt(beforeKey))
                If Not Me.Exists(beforeKey) Then Throw New KeyNotFoundException("beforeKey")
                Dim _Index = MyBase.IndexOfKey(CStr(beforeKey))
                MyBase.Insert(_Index, id, Value)
            Case afterKey IsNot Nothing
                If IsNumeric(CStr(afterKey)) Then afterKey = KeyFromIndex(CInt(afterKey))
                If Not Me.Exists(afterKey) Then Throw New KeyNotFoundException("afterKey")
                ' For example, with keys a, b and c, afterKey 1 (b) gives index 2, so the new item
                ' goes between b and c. An item placed after c is appended instead.
                Dim _Index = MyBase.IndexOfKey(CStr(afterKey)) + 1
                If _Index >= MyBase.Count Then
                    MyBase.Add(id, Value)
                Else
                    MyBase.Insert(_Index, id, Value)
                End If
            Case Else 'Neither afterKey or Beforekey
                MyBase.Add(id, Value)
        End Select
    End Sub

    ''' <summary>
    ''' Remove an item from collection.
    ''' </summary>
    ''' <param name="id">Identification of item to remove.</param>
    Public Overloads Sub Remove(ByVal id As Object)
        MyBase.Remove(GetID(id))
    End Sub
#End Region

#Region "Internal"
    ''' <summary>
    ''' Return ID. If ID is numeric, then the ID is treated as an Index (zero-based).
    ''' </summary>
    Friend Function GetID(ByVal id As Object) As String
        ' Nothing maps to an empty ID. A non-numeric ID is returned without checking that it
        ' exists.
        If id Is Nothing Then Return [String].Empty
        If Not IsNumeric(CStr(id)) Then Return CStr(id)

        Dim _Count = MyBase.Count
        Dim _Index As Integer = CInt(id)
        ' For example, with 3 items, 2 returns the third key and 3 throws. A negative index passes
        ' this check and fails at the array access.
        If _Count = 0 OrElse _Index > _Count - 1 Then Throw New KeyNotFoundException
        Return Keys()(_Index)
    End Function
#End Region

End Class
