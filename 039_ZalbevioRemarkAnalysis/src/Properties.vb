Option Explicit On 

Imports Open.Collections

''' <summary>
''' Represents file based properties object.
''' </summary>
Public Class Properties
    Inherits CollectionBase(Of String, String)

    ''' <summary>
    ''' Returns the key of the first entry whose value matches, not the value itself. Matching is
    ''' ordinal, and ignores case only when caseSensitive is False. When nothing matches it returns
    ''' an empty string, so a miss looks the same as a key that is empty.
    ''' </summary>
    Public Function Find(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        Dim kvp = Me.FirstOrDefault(Function(_Item As KeyValuePair(Of String, String)) String.Equals(_Item.Value, value, IIf(CBool(caseSensitive), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
        ' FirstOrDefault yields a pair with Nothing key and value when no entry matches, so
        ' equality with that default pair stands for not found.
        If Not kvp.Equals(New KeyValuePair(Of String, String)) Then
            Return kvp.Key
        End If
        Return String.Empty
    End Function

    ''' <summary>
    '''  Adds a 'delimited' id:value to the collection.
    ''' </summary>
    ''' <param name="ids">An delimited list of ids </param>
    ''' <param name="values">delimited list of values used in tandem with the list of ids.
    ''' </param>
    ''' <remarks> Used to add information pairings from items as defined in the ids
    '''           and values.
    '''  Example 1 --------------------------  
    '''  Att_01   Att_02    --> identified by the collection names
    '''  "Attorney Number" "Attorney Name"   --> value
    '''  ------------------------------------
    '''  This would like "Att_01" to "Attorney Number", "Att_02" to "Attorney Name"
    ''' 
    '''  Example 2 -  Delimited:
    '''  Delimter = ":" ' Do not leave blank
    '''  Att_01:Att_02   --> identified by the collection names
    '''  "Attorney Number:Attorney Name"   --> Value  
    ''' </remarks>
    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, Optional ByVal delimiter As String = vbTab)
        ' Whitespace-only input is rejected as well as Nothing or empty, and both cases raise
        ' ArgumentNullException.
        If String.IsNullOrWhiteSpace(ids) Then Throw New ArgumentNullException("ids")
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentNullException("values")
        Dim array1 As String() = [Shared].Split(ids, delimiter, -1)
        Dim array2 As String() = [Shared].Split(values, delimiter, -1)

        ' Ids and values are handed over in the same order they were split, so the first id goes
        ' with the first value.
        AddArray(array1, array2)
    End Sub


    ''' <summary>
    '''  Fetches the string containing the name = value pairs.
    ''' </summary>
    Public Function AsString(Optional ByVal delimiter As String = vbTab, Optional ByVal subStringDelimiter As String = "=") As String
        Return [Shared].DictionaryToString(Me, delimiter, subStringDelimiter, True)
    End Function


    ''' <summary>
    '''  Fills the collection with name = value pairs using the string input.
    '''  These are stored using the following format:   
    '''  Format: Name [delimiter] Value [subStringDelimiter] Name [delimiter] Value [subD...]
    ''' </summary>
    ''' <param name="stringElements"> String containing name =  value pairs </param>
    ''' <param name="delimiter">  delimits  name/value pairs from one another </param>
    ''' <param name="subStringDelimiter"> delimits  name from value </param>
    Public Sub AddDelimitedString(ByVal stringElements As String, Optional ByVal delimiter As String = vbTab, Optional ByVal subStringDelimiter As String = "=")
        [Shared].StringToDictionary(stringElements, Me, delimiter, subStringDelimiter)
    End Sub

    ''' <summary>
    ''' Returns the parameters as a string of ids separated by a delimiter
    ''' </summary>
    Public Function IDsAsString(Optional ByVal delimiter As String = vbTab) As String
        Return String.Join(delimiter, Keys())
    End Function

    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab) As String
        Return String.Join(delimiter, Items)
    End Function

    Public Function IDsAsArray() As String()
        Return Keys()
    End Function

    Public Function ValuesAsArray() As String()
        Return Items
    End Function

    ''' <summary>
    ''' Keys and values are strings, which are immutable, so the new collection shares nothing that
    ''' can change with this one.
    ''' </summary>
    Public Function Copy() As Properties
        Dim obj As New Properties
        obj.AddArray(Keys(), Items)
        Return obj
    End Function

End Class
