' Keeps values under string keys in insertion order and lets callers address each entry by key, by
' position, or by an ItemBase whose Key is used. Most lookups go through GetID, which turns the
' caller's id into a string key; a numeric id is read as a zero-based position, not as a key.
' Positional inserts go through the base Insert, and the typed Exists overloads all end in the
' string overload, which returns False instead of throwing.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports Open.Collections

Public MustInherit Class CollectionBase(Of TKey, TValue)
    Inherits OrderedDictionary(Of String, TValue)

    ' --- Properties ---

    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return Count > 1
        End Get
    End Property

    Public ReadOnly Property FirstOrDefault(ByVal match As Func(Of KeyValuePair(Of String, TValue), Boolean)) As TValue
        Get
            ' The result is compared with the default pair to tell "no match" from a real entry,
            ' because FirstOrDefault on pairs returns that empty pair rather than Nothing.
            Dim kv As KeyValuePair(Of String, TValue) = Enumerable.FirstOrDefault(Me, match)
            If Not kv.Equals(New KeyValuePair(Of String, TValue)) Then Return kv.Value
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property FirstOrDefault As TValue
        Get
            Dim kv As KeyValuePair(Of String, TValue) = Enumerable.FirstOrDefault(Me)
            If Not kv.Equals(New KeyValuePair(Of String, TValue)) Then Return kv.Value
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property First As TValue
        Get
            ' Unlike FirstOrDefault, this throws from Enumerable.First when the collection is
            ' empty.
            Return Enumerable.First(Me).Value
        End Get
    End Property
    Public ReadOnly Property LastOrDefault(ByVal match As Func(Of KeyValuePair(Of String, TValue), Boolean)) As TValue
        Get
            Dim kv As KeyValuePair(Of String, TValue) = Enumerable.LastOrDefault(Me, match)
            If Not kv.Equals(New KeyValuePair(Of String, TValue)) Then Return kv.Value
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property LastOrDefault As TValue
        Get
            Dim kv As KeyValuePair(Of String, TValue) = Enumerable.LastOrDefault(Me)
            If Not kv.Equals(New KeyValuePair(Of String, TValue)) Then Return kv.Value
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Last As TValue
        Get
            ' Throws from Enumerable.Last when the collection is empty.
            Return Enumerable.Last(Me).Value
        End Get
    End Property

    Public ReadOnly Property FirstKey As String
        Get
            ' An empty collection gives an empty string rather than Nothing, so callers can
            ' compare the result directly.
            If Not Me.Any Then Return String.Empty
            Return MyBase.Keys.ElementAtOrDefault(0)
        End Get
    End Property
    Public ReadOnly Property LastKey As String
        Get
            If Not Me.Any Then Return String.Empty
            Return MyBase.Keys.ElementAtOrDefault(MyBase.Count - 1)
        End Get
    End Property
    Public Function KeyFromIndex(ByVal index As Integer) As String
        ' An index outside the keys gives Nothing through ElementAtOrDefault, not an exception.
        Return MyBase.Keys.ElementAtOrDefault(index)
    End Function

    Public Function KeysAsString(Optional ByVal delimiter As String = ControlChars.Tab) As String

        Return String.Join(delimiter, MyBase.Keys)

    End Function

    Public Function IndexOf(ByVal id As String) As Integer

        Return MyBase.IndexOfKey(id)

    End Function


    ' --- Indexers ---

    ''' <summary>
    ''' The first value whose pair matches, or Nothing when none does.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal match As Func(Of KeyValuePair(Of String, TValue), Boolean)) As TValue
        Get
            Return FirstOrDefault(match)
        End Get
    End Property

    ''' <summary>
    ''' Both get and set resolve id through GetID, so Item(2) is the third entry while Item("b") is
    ''' the key "b".
    ''' </summary>
    Default Public Shadows Property Item(ByVal id As Object) As TValue
        Get
            Return MyBase.Item(GetID(id))
        End Get
        Set(value As TValue)
            Dim tid As String = GetID(id)
            If MyBase.ContainsKey(tid) Then
                ' Replacing an existing key removes it and inserts it again at its old index,
                ' which keeps its position: with keys a, b, c, setting "b" takes index 1, leaves
                ' a, c, then puts b back at 1.
                Dim existingIndex As Integer = MyBase.IndexOfKey(tid)
                MyBase.Remove(tid)
                MyBase.Insert(existingIndex, tid, value)
            Else
                ' A numeric id that matches no key is a position, so a new entry cannot be created
                ' from it.
                If IsNumeric(id) Then Throw New KeyNotFoundException()
                Me.Add(id:=tid, Value:=value)
            End If

        End Set
    End Property

    ' --- Methods ---

    Public Shadows Sub Add(ByVal id As String, ByVal Value As TValue, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        ' Note: 'beforeKey' and 'afterKey' are mutually exclusive. 'beforeKey' wins if both are assigned.
        Select Case True
            ' A numeric beforeKey or afterKey is a position and is turned into the key at that
            ' position before the existence check.
            Case beforeKey IsNot Nothing
                If IsNumeric(beforeKey) Then beforeKey = KeyFromIndex(CInt(beforeKey))
                If Not Me.Exists(beforeKey) Then Throw New KeyNotFoundException("beforeKey")
                Dim index As Integer = IndexOf(beforeKey)
                MyBase.Insert(index, id, Value)
            Case afterKey IsNot Nothing
                If IsNumeric(afterKey) Then afterKey = KeyFromIndex(CInt(afterKey))
                If Not Me.Exists(afterKey) Then Throw New KeyNotFoundException("afterKey")
                ' The new entry goes one slot after afterKey; with keys a, b, c and afterKey "c"
                ' the index is 3, which equals Count, so the entry is appended instead of
                ' inserted.
                Dim index As Integer = IndexOf(afterKey) + 1
                If index >= MyBase.Count Then
                    MyBase.Add(id, Value)
                Else
                    MyBase.Insert(index, id, Value)
                End If
            Case Else
                MyBase.Add(id, Value)
        End Select
    End Sub

    Public Overloads Function Exists(ByVal predicate As Func(Of TValue, Boolean)) As Boolean

        If predicate Is Nothing Then Throw New ArgumentNullException("predicate")
        Return Values.FirstOrDefault(predicate) IsNot Nothing
    End Function
    Public Overloads Function Exists(ByVal id As String) As Boolean

        ' Blank or whitespace ids never count as present, and any exception from the base lookup
        ' is reported as False.
        If String.IsNullOrWhiteSpace(id) Then Return False
        Try
            Return MyBase.ContainsKey(id)
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Overloads Function Exists(ByVal index As Integer) As Boolean

        ' An out-of-range index yields an empty string here, which the string overload turns into
        ' False.
        Dim id As String = GetIDFromIndex(index, throwExceptionIfOutOfBounds:=False)
        Return Exists(id)

    End Function
    Public Overloads Function Exists(ByVal id As Object) As Boolean

        Dim key As String
        Try
            ' GetID can throw for an out-of-range numeric id; that case is reported as absence.
            key = GetID(id)
        Catch ex As Exception
            Return False
        End Try
        Return Exists(key)

    End Function

    Public Sub AddArray(ByVal ids() As String, ByVal values() As TValue)

        If ids Is Nothing Then Throw New ArgumentNullException("ids")
        If values Is Nothing Then Throw New ArgumentNullException("values")
        ' Only the upper bounds are compared, so both arrays must hold the same number of items.
        If ids.GetUpperBound(0) <> values.GetUpperBound(0) Then Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionInvalidArgument, "values"))

        For i As Integer = ids.GetLowerBound(0) To ids.GetUpperBound(0)
            ' Each pair is appended in array order through the shadowed Add with no position.
            Me.Add(id:=ids(i), Value:=values(i))
        Next

    End Sub

    Public Function IsFirst(ByVal id As Object) As Boolean

        ' The key comparison ignores case, unlike the dictionary lookups.
        Return String.Equals(Me.FirstKey, GetID(id), StringComparison.OrdinalIgnoreCase)

    End Function
    Public Function IsLast(ByVal id As Object) As Boolean

        Return String.Equals(Me.LastKey, GetID(id), StringComparison.OrdinalIgnoreCase)

    End Function

    Public Overloads Sub Remove(ByVal index As Integer)

        MyBase.RemoveAt(index)

    End Sub
    Public Overloads Sub Remove(ByVal id As Object)

        MyBase.Remove(GetID(id))

    End Sub

    Public ReadOnly Property Values() As List(Of TValue)
        Get
            Dim result As New List(Of TValue)
            ' A fresh list is built on each call, so adding to or clearing the returned list
            ' leaves the collection unchanged.
            For Each kv As KeyValuePair(Of String, TValue) In Me
                result.Add(kv.Value)
            Next
            Return result
        End Get
    End Property

    Public Function GetID(ByVal id As Object) As String

        If id Is Nothing Then
            Return String.Empty
        ElseIf Not IsNumeric(id) Then
            If TypeOf (id) Is ItemBase Then
                Return DirectCast(id, ItemBase).Key
            Else
                Return CStr(id)
            End If
        Else
            Dim index As Integer = CInt(id)
            Return GetIDFromIndex(index)
        End If

    End Function
    Private Function GetIDFromIndex(ByVal index As Integer, Optional ByVal throwExceptionIfOutOfBounds As Boolean = True) As String

        Dim c As Integer = Me.Count
        ' Only indexes past the end are caught here; with three entries, index 3 fails this check
        ' and index 2 returns the last key.
        If c = 0 OrElse index > c - 1 Then
            If throwExceptionIfOutOfBounds Then Throw New KeyNotFoundException()
            Return String.Empty
        End If
        Return MyBase.Keys.ElementAtOrDefault(index)

    End Function

End Class
