' Holds string values under string keys and converts them to and from delimited text. Parallel key
' and value lists are split and added in pairs. Key=value text is read and written through
' Utilities, and Copy builds a new collection with the same pairs in the same order.
Imports System.Linq

<Serializable()> _
Public Class Elements
    Inherits CollectionBase(Of String, String)

    Public Function Find(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String

        ' The ordinal comparison is chosen from caseSensitive; the stored value is returned, not
        ' its key.
        Dim match As String = Me.FirstOrDefault(Function(_Item) String.Equals(_Item.Value, value, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
        ' A matched value that is blank is reported the same as no match.
        If Not String.IsNullOrWhiteSpace(match) Then Return match
        Return String.Empty

    End Function

    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, Optional ByVal delimiter As String = ControlChars.Tab)

        If String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")
        ' Both strings are split with the same delimiter, so "a\tb" and "1\t2" add a=1 and b=2;
        ' differing piece counts make AddArray throw.
        AddArray(Split(ids, delimiter), Split(values, delimiter))

    End Sub

    Public Function AsString(Optional ByVal delimiter As String = ControlChars.Tab, Optional ByVal subStringDelimiter As String = "=") As String

        Return Utilities.DictionaryToString(Me, delimiter, subStringDelimiter, True)

    End Function
    Public Sub AddDelimitedString(ByVal stringElements As String, Optional ByVal delimiter As String = ControlChars.Tab, Optional ByVal subStringDelimiter As String = "=")

        Utilities.StringToDictionary(stringElements, Me, delimiter, subStringDelimiter)

    End Sub

    Public Function ValuesAsString(Optional ByVal delimiter As String = ControlChars.Tab) As String

        Return String.Join(delimiter, Values)

    End Function

    Public Function Copy() As Elements

        Dim clone As New Elements
        ' Keys and values are taken in the same order, so the copy keeps each pair and the
        ' original ordering.
        clone.AddArray(MyBase.Keys.ToArray(), Me.Values.ToArray())
        Return clone

    End Function

End Class
