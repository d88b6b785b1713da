' Stand-in for the Open.Collections library's OrderedDictionary(Of TKey, TValue), which is not in
' the repository. A dictionary that keeps its entries in the order they were added or inserted,
' with only the members the parts call. The parts cast their collections to DisposableBase, so it
' derives from it; disposing it clears it.
Imports System.Collections.ObjectModel
Imports Open.Disposable

Namespace Open.Collections

    Public Class OrderedDictionary(Of TKey, TValue)
        Inherits DisposableBase
        Implements IDictionary(Of TKey, TValue)

        Private ReadOnly _Values As New Dictionary(Of TKey, TValue)
        Private ReadOnly _Keys As New List(Of TKey)

        ' Setting an existing key replaces its value in place; a new key is appended.
        Default Public Property Item(ByVal key As TKey) As TValue Implements IDictionary(Of TKey, TValue).Item
            Get
                Return _Values(key)
            End Get
            Set(ByVal value As TValue)
                If Not _Values.ContainsKey(key) Then _Keys.Add(key)
                _Values(key) = value
            End Set
        End Property

        ' The value at a zero-based position.
        Default Public Property Item(ByVal index As Integer) As TValue
            Get
                Return _Values(_Keys(index))
            End Get
            Set(ByVal value As TValue)
                _Values(_Keys(index)) = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Count
            Get
                Return _Keys.Count
            End Get
        End Property

        ' Keys and values in entry order.
        Public ReadOnly Property Keys As ICollection(Of TKey) Implements IDictionary(Of TKey, TValue).Keys
            Get
                Return _Keys.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property Values As ICollection(Of TValue) Implements IDictionary(Of TKey, TValue).Values
            Get
                Return New ReadOnlyCollection(Of TValue)(_Keys.ConvertAll(Function(k) _Values(k)))
            End Get
        End Property

        Public Function ContainsKey(ByVal key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).ContainsKey
            Return _Values.ContainsKey(key)
        End Function

        Public Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean Implements IDictionary(Of TKey, TValue).TryGetValue
            Return _Values.TryGetValue(key, value)
        End Function

        ' -1 when the key is absent.
        Public Function IndexOfKey(ByVal key As TKey) As Integer
            If Not _Values.ContainsKey(key) Then Return -1
            Return _Keys.IndexOf(key)
        End Function

        ' Throws ArgumentException when the key is already present.
        Public Sub Add(ByVal key As TKey, ByVal value As TValue) Implements IDictionary(Of TKey, TValue).Add
            _Values.Add(key, value)
            _Keys.Add(key)
        End Sub

        ' Puts a new entry at a zero-based position; the entries from there on move back by one.
        Public Sub Insert(ByVal index As Integer, ByVal key As TKey, ByVal value As TValue)
            If index < 0 OrElse index > _Keys.Count Then Throw New ArgumentOutOfRangeException("index")
            _Values.Add(key, value)
            _Keys.Insert(index, key)
        End Sub

        Public Function Remove(ByVal key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).Remove
            If Not _Values.Remove(key) Then Return False
            _Keys.Remove(key)
            Return True
        End Function

        Public Sub RemoveAt(ByVal index As Integer)
            _Values.Remove(_Keys(index))
            _Keys.RemoveAt(index)
        End Sub

        Public Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
            _Values.Clear()
            _Keys.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
            Return _Keys.Select(Function(k) New KeyValuePair(Of TKey, TValue)(k, _Values(k))).ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private Sub AddPair(ByVal item As KeyValuePair(Of TKey, TValue)) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Add
            Add(item.Key, item.Value)
        End Sub

        Private Function ContainsPair(ByVal item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Contains
            Return _Values.Contains(item)
        End Function

        Private Sub CopyTo(ByVal array() As KeyValuePair(Of TKey, TValue), ByVal arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo
            For Each pair In Me
                array(arrayIndex) = pair
                arrayIndex += 1
            Next
        End Sub

        Private Function RemovePair(ByVal item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Remove
            If Not ContainsPair(item) Then Return False
            Return Remove(item.Key)
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Clear()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
