Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' String helpers the importers, exporters and the transformer share: quoting, key/value lines,
''' quoted items and comments in VB source lines, and the VBLM GET=/SKIP= position lists.
''' </summary>
Friend Module Common

  ''' <summary>Text worth translating: not blank, not a number, holding at least one letter.</summary>
  Public Function IsTranslatable(value As String) As Boolean
    Return Not String.IsNullOrWhiteSpace(value) AndAlso Not IsNumeric(value) AndAlso value.Any(AddressOf Char.IsLetter)
  End Function

  ''' <summary>True for text that, spaces aside, starts and ends with a double quote, e.g. "OK" with its quotes.</summary>
  Public Function IsQuoted(value As String) As Boolean
    Dim text = If(value, String.Empty).Trim()
    Return text.Length >= 2 AndAlso text.StartsWith("""") AndAlso text.EndsWith("""")
  End Function

  ''' <summary>The text inside the surrounding double quotes; unquoted text is returned as it is.</summary>
  Public Function RemoveQuotes(value As String) As String
    Return If(IsQuoted(value), value.Trim().Substring(1, value.Trim().Length - 2), value)
  End Function

  ''' <summary>The text as an SQL string literal: single quotes around it, inner ones doubled.</summary>
  Public Function CQuote(value As String) As String
    Return "'" & value.Replace("'", "''") & "'"
  End Function

  ''' <summary>
  ''' Splits "key = value" at the first separator: key keeps its spacing, value is trimmed. False
  ''' when the line has no separator or nothing before it.
  ''' </summary>
  Public Function GetKeyValuePairFromString(line As String, ByRef key As String, ByRef value As String, separator As String) As Boolean
    Dim position = If(line, String.Empty).IndexOf(separator, StringComparison.Ordinal)
    If position <= 0 Then Return False
    key = line.Substring(0, position)
    value = line.Substring(position + separator.Length).Trim()
    Return Not String.IsNullOrWhiteSpace(key)
  End Function

  ''' <summary>The text after the first "=" of a Name=Value line, or an empty string.</summary>
  Public Function GetValueFromKeyValuePairString(line As String) As String
    Dim position = line.IndexOf("="c)
    Return If(position < 0, String.Empty, line.Substring(position + 1))
  End Function

  ''' <summary>
  ''' The next item between opener and closer at or after searchIndex. itemStart and itemEnd get
  ''' the opener's and closer's positions and searchIndex moves past the closer; with no further
  ''' item, searchIndex becomes -1 and Nothing is returned.
  ''' </summary>
  Public Function GetItemFromString(line As String, ByRef searchIndex As Integer, opener As String, closer As String, ByRef itemStart As Integer, ByRef itemEnd As Integer) As String
    itemStart = If(searchIndex < line.Length, line.IndexOf(opener, searchIndex, StringComparison.Ordinal), -1)
    itemEnd = If(itemStart < 0, -1, line.IndexOf(closer, itemStart + opener.Length, StringComparison.Ordinal))
    If itemEnd < 0 Then
      searchIndex = -1
      Return Nothing
    End If
    searchIndex = itemEnd + closer.Length
    Return line.Substring(itemStart + opener.Length, itemEnd - itemStart - opener.Length)
  End Function

  ''' <summary>
  ''' The position of the line's comment apostrophe, the first one outside a quoted item, or -1.
  ''' Items are searched from searchStart and the last one found spans itemStart to itemEnd; a
  ''' comment that starts before itemStart puts that item inside the comment.
  ''' </summary>
  Public Function GetCommentDirectiveLocation(line As String, searchStart As Integer, itemStart As Integer, itemEnd As Integer) As Integer
    Dim quoted = False
    For position = 0 To line.Length - 1
      If line(position) = """"c Then quoted = Not quoted
      If line(position) = "'"c AndAlso Not quoted Then Return position
    Next
    Return -1
  End Function

  ''' <summary>
  ''' The item positions listed after a directive, e.g. 'VBLM SKIP=1,3-4 gives 1, 3 and 4.
  ''' </summary>
  Public Function GetPattern(line As String, directive As String) As HashSet(Of Integer)
    Dim pattern As New HashSet(Of Integer)
    Dim position = line.IndexOf(directive, StringComparison.Ordinal)
    If position < 0 Then Return pattern
    Dim list = Regex.Match(line.Substring(position + directive.Length), "^[\d,\-\s]*").Value
    For Each part In list.Split(","c).Select(Function(p) p.Trim()).Where(Function(p) p <> "")
      Dim bounds = part.Split("-"c)
      Dim first, last As Integer
      If Integer.TryParse(bounds(0), first) AndAlso Integer.TryParse(bounds(bounds.Length - 1), last) Then
        For n = first To last
          pattern.Add(n)
        Next
      End If
    Next
    Return pattern
  End Function

  ''' <summary>The attribute of that name, ignoring case, or Nothing.</summary>
  Public Function GetNamedAttribute(attributes As Xml.XmlAttributeCollection, name As String) As Xml.XmlNode
    If attributes Is Nothing Then Return Nothing
    Return attributes.Cast(Of Xml.XmlAttribute)().FirstOrDefault(Function(a) String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase))
  End Function

  ''' <summary>The culture a {culture}-{name}.json file is for, e.g. "fr-FR-forms.json" gives fr-FR.</summary>
  Public Function GetCultureFromJsonFileName(fileName As String) As CultureInfo
    Dim name = IO.Path.GetFileNameWithoutExtension(fileName)
    Return GetCultureFromJsonFileNameCulture(name.Substring(0, Math.Max(name.LastIndexOf("-"c), 0)))
  End Function

  ''' <summary>The culture of that name; an unknown name throws CultureNotFoundException.</summary>
  Public Function GetCultureFromJsonFileNameCulture(cultureName As String) As CultureInfo
    Return CultureInfo.GetCultureInfo(cultureName)
  End Function

  ''' <summary>
  ''' Pseudo-translation for test locale -1: each word's leading consonants move to its end
  ''' followed by "ay"; a word starting with a vowel gets "way". "Open file" gives "Openway ilefay".
  ''' </summary>
  Public Function ConvertToPigLatin(value As String) As String
    Return Regex.Replace(value, "[A-Za-z]+",
                         Function(m)
                           Dim word = m.Value
                           Dim vowel = word.IndexOfAny("AEIOUaeiou".ToCharArray())
                           If vowel = 0 Then Return word & "way"
                           If vowel < 0 Then Return word & "ay"
                           Return word.Substring(vowel) & word.Substring(0, vowel).ToLower() & "ay"
                         End Function)
  End Function

End Module
