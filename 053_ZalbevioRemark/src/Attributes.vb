Imports Open.Collections

''' <summary>
''' String keys with Object values, which can be rendered as delimited text and copied.
''' </summary>
<Serializable()>
Public Class Attributes
    Inherits CollectionBase(Of String, Object)

    Public Sub New()

    End Sub

#Region " Properties "

    Public Function AsDictionary() As Dictionary(Of String, String)
        ' Every value must be non-Nothing, because ToString is called on each value.
        Return Me.ToDictionary(Function(_Item) _Item.Key, Function(_Item) _Item.Value.ToString)

    End Function

#End Region

#Region " Insert / Replace Methods "

    ''' <summary>
    ''' Matches on the value's text, ordinally. A blank or missing result is returned as
    ''' String.Empty, never Nothing.
    ''' </summary>
    Public Function [Find](ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String

        Dim comparison = If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
        Dim foundValue As String = Me.Find(Function(_Item) String.Equals(_Item.Value.ToString, value, comparison))
        If Not String.IsNullOrWhiteSpace(foundValue) Then Return foundValue

        Return String.Empty

    End Function
#End Region

    Public Shadows Sub AddRange(ByVal items As Attributes)
        If (items Is Nothing) Then Throw New ArgumentNullException("items")

        For Each _item As KeyValuePair(Of String, Object) In items
            Add(_item.Key, _item.Value)
        Next
    End Sub

    Public Shadows Sub AddRange(ByVal items As IDictionary(Of String, String))
        If (items Is Nothing) Then Throw New ArgumentNullException("items")

        For Each _item As KeyValuePair(Of String, String) In items
            Add(_item.Key, _item.Value)
        Next

    End Sub
    Public Shadows Sub AddRange(ByVal items As IDictionary(Of String, Object))
        If (items Is Nothing) Then Throw New ArgumentNullException("items")

        For Each _item As KeyValuePair(Of String, Object) In items
            Add(_item.Key, _item.Value)
        Next

    End Sub


    ''' <summary>
    ''' Both lists are split on the same delimiter. Blank or whitespace-only input throws
    ''' ArgumentNullException.
    ''' </summary>
    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, Optional ByVal delimiter As String = vbTab)

        If String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")

        AddArray(Split(ids, delimiter), Split(values, delimiter))

    End Sub

    Public Function AsString(Optional ByVal delimiter As String = vbTab, Optional ByVal subStringDelimiter As String = "=") As String

        Return Utilities.DictionaryToString(Me, delimiter, subStringDelimiter, True)

    End Function

    Public Sub AddDelimitedString(ByVal stringItems As String, Optional ByVal delimiter As String = vbTab, Optional ByVal subStringDelimiter As String = "=")

        Utilities.StringToDictionary(stringItems, Me, delimiter, subStringDelimiter)

    End Sub

    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab) As String

        ' Concatenates all values using the delimiter
        Return String.Join(delimiter, Array.ConvertAll(Of Object, String)(Me.Values.ToArray, AddressOf Convert.ToString))

    End Function

    ''' <summary>
    ''' Values are added as they are, so reference-type values are shared between the original and
    ''' the copy.
    ''' </summary>
    Public Function Copy() As Attributes
        Dim t As Attributes = New Attributes

        For Each pair As KeyValuePair(Of String, Object) In Me
            t.Add(pair.Key, pair.Value)
        Next

        Return t
    End Function

End Class
