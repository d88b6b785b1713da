Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml

''' <summary>
''' A grade scale score range.
''' </summary>
Public Class GradeScaleItem

  ''' <summary>
  ''' Grade starts as an empty string, so a new item never holds Nothing. Validate still rejects it
  ''' as a missing grade until it is set.
  ''' </summary>
  Sub New()
    Grade = String.Empty
  End Sub

  ''' <summary>
  ''' Gets or sets the grade letter (or text).
  ''' </summary>
  Public Property Grade As String

  ''' <summary>
  ''' Gets or sets the start-of-range score.
  ''' </summary>
  ''' <remarks>
  ''' Stored as percent value (0=0%, 87.5=87.5%, 100=100%).
  ''' </remarks>
  Public Property StartValue As Double

End Class


''' <summary>
''' A grade scale definition.
''' </summary>
Public Class GradeScale
  Inherits Collection(Of GradeScaleItem)
  Implements IDisposable

  Sub New()
    ' _Properties stays Nothing until Properties is first read, so a scale that never uses
    ' properties has nothing to dispose.
    _Properties = Nothing
    Name = String.Empty
  End Sub


  ''' <summary>
  ''' Gets the properties for the item.
  ''' </summary>
  Public ReadOnly Property Properties As Properties
    Get
      ' Created on first read. Dispose sets the field back to Nothing, so reading Properties after
      ' Dispose creates a fresh instance.
      If _Properties Is Nothing Then _Properties = New Properties
      Return _Properties
    End Get
  End Property

  Private _Properties As Properties

  ''' <summary>
  ''' Gets or sets the friendly name for the grade scale.
  ''' </summary>
  Public Property Name As String

  ''' <summary>
  ''' Returns whether or not the grade scale is valid.
  ''' </summary>
  Public ReadOnly Property IsValid As Boolean
    Get
      Return Validate(False)
    End Get
  End Property

  ''' <summary>
  ''' Creates a copy of the grade scale.
  ''' </summary>
  ''' <returns>Returns the copied grade scale.</returns>
  Public Function Copy() As GradeScale

    Dim _CopiedGradeScale As New GradeScale With {.Name = Name}

    ' Reading Properties here creates the backing object on this scale if it did not exist yet.
    If Properties.Any Then
      _CopiedGradeScale.Properties.AddArray(Properties.Keys(), Properties.Items())
    End If

    ' AddArrays builds new GradeScaleItem objects in the same order, so editing a copied item's
    ' Grade or StartValue leaves this scale unchanged.
    If Me.Any Then
      _CopiedGradeScale.AddArrays(GradesAsArray(), StartValuesAsArray())
    End If

    Return _CopiedGradeScale
  End Function

#Region "Manage Items"

  ''' <summary>
  ''' Returns whether or the specified index is valid.
  ''' </summary>
  ''' <param name="index">The index of the item.</param>
  ''' <returns>Returns True if the index is within the allowed range; otherwise, False.</returns>
  Public Function Exists(index As Integer) As Boolean
    Return index >= 0 AndAlso index < Count
  End Function

  ''' <summary>
  ''' Adds the specified items to the grade scale.
  ''' </summary>
  ''' <param name="gradesArr">String array containing the grade values for each item.</param>
  ''' <param name="startValuesArr">Double array containing the start value for each grade.</param>
  Public Sub AddArrays(ByRef gradesArr As String(), ByRef startValuesArr As Double())
    ' Items are appended after any existing ones. Nothing is cleared or sorted, so call Validate
    ' afterwards.
    If gradesArr Is Nothing Then Throw New ArgumentNullException("gradesArr")
    If startValuesArr Is Nothing Then Throw New ArgumentNullException("startValuesArr")
    ' Only the upper bounds are compared. Both arrays are expected to share a lower bound, because
    ' startValuesArr is indexed with gradesArr's indices.
    If gradesArr.GetUpperBound(0) <> startValuesArr.GetUpperBound(0) Then
      Throw New ArgumentOutOfRangeException("gradesArr")
    End If

    For i As Integer = gradesArr.GetLowerBound(0) To gradesArr.GetUpperBound(0)
      Add(New GradeScaleItem With {.Grade = gradesArr(i), .StartValue = startValuesArr(i)})
    Next
  End Sub

  ''' <summary>
  ''' Adds the specified items to the grade scale.
  ''' </summary>
  ''' <param name="grades">String representing the tab-delimited string of grade values for each item.</param>
  ''' <param name="startValues">String representing the tab-delimited string of start values for each grade.</param>
  ''' <param name="delimiter">A string that delimits the substrings in <paramref name="grades"/> and <paramref name="startValues"/>.</param>
  ''' <exception cref="ArgumentNullException">
  ''' <para><paramref name="grades"/> is <c>Null</c>, an empty string, or contains only white space.</para>
  ''' <para>-or-</para>
  ''' <para><paramref name="startValues"/> is <c>Null</c>, an empty string, or contains only white space.</para>
  ''' <para>-or-</para>
  ''' <para>An element of <paramref name="delimiter"/> is <c>Null</c> or an empty string.</para>
  ''' </exception>
  ''' <exception cref="FormatException">
  ''' An element of <paramref name="startValues"/> cannot be parsed to a valid double value.
  ''' </exception>
  ''' <exception cref="OverflowException">
  ''' An element of <paramref name="startValues"/> is less than the <see cref="Double.MinValue"/> or greater than the <see cref="Double.MaxValue"/>.
  ''' </exception>
  ''' <exception cref="ArgumentOutOfRangeException">
  ''' <para>The number of items in <paramref name="grades"/> differs from the number of items in <paramref name="startValues"/>.</para>
  ''' </exception>
  ''' <remarks>
  ''' <para>If a substring does not exist between two delimiters, or if <paramref name="grades"/> ends with one of the delimiters, the corresponding element of the returned array contains an empty string.</para>
  ''' <para>If the delimiter is not found and <paramref name="grades"/> is provided, the method returns a single element that contains <paramref name="grades"/>.</para>
  ''' <para>It is an error to specify <c>Null</c> for the delimiter.</para>
  ''' </remarks>
  Public Sub AddDelimitedStrings(grades As String, startValues As String, Optional delimiter As String = vbTab)
    ' Whitespace-only input is rejected before any splitting. For example, grades "A<tab>B<tab>F"
    ' with start values "90<tab>80<tab>0" add three items. Differing counts reach AddArrays and
    ' throw ArgumentOutOfRangeException.
    If String.IsNullOrWhiteSpace(grades) Then Throw New ArgumentNullException("grades")
    If String.IsNullOrWhiteSpace(startValues) Then Throw New ArgumentNullException("startValues")

    ' A limit of -1 keeps every substring, including empty ones from adjacent or trailing
    ' delimiters.
    AddArrays(Split(grades, delimiter, -1), StringArrayToDoubleArray(Split(startValues, delimiter, -1)))
  End Sub

#End Region

#Region "Get Items"

  ''' <summary>
  ''' Returns the grades as a string array.
  ''' </summary>
  ''' <returns>Returns a string array containing the grades.</returns>
  Public Function GradesAsArray() As String()
    Return (From _GradeScaleItem As GradeScaleItem In Me Select _GradeScaleItem.Grade).ToArray
  End Function

  ''' <summary>
  ''' Returns the start values as an double array.
  ''' </summary>
  ''' <returns>Returns a double array containing the start values.</returns>
  Public Function StartValuesAsArray() As Double()
    Return (From _GradeScaleItem As GradeScaleItem In Me Select _GradeScaleItem.StartValue).ToArray
  End Function

  ''' <summary>
  ''' Returns the grades as a string.
  ''' </summary>
  ''' <param name="delimiter">The delimiter to use between the items. Optional. If omitted, uses a tab character.</param>
  ''' <returns>Returns a string containing the grades separated by the delimiter.</returns>
  Public Function GradesAsString(Optional delimiter As String = vbTab) As String
    Return String.Join(delimiter, GradesAsArray())
  End Function

  ''' <summary>
  ''' Returns the start values as a string.
  ''' </summary>
  ''' <param name="delimiter">The delimiter to use between the items. Optional. If omitted, uses a tab character.</param>
  ''' <returns>Returns a string containing the start values separated by the delimiter.</returns>
  Public Function StartValuesAsString(Optional delimiter As String = vbTab) As String
    ' String.Join formats each Double with the current culture, so the decimal separator may be a
    ' comma. Pick a delimiter that cannot clash with it.
    Return String.Join(delimiter, StartValuesAsArray())
  End Function

#End Region

#Region "Validate And Calculate Grade"

  ''' <summary>
  ''' Returns whether or not the grade scale is valid, throwing an exception if specified if invalid.
  ''' </summary>
  ''' <param name="throwException">Optional. Pass False to prevent an exception from being thrown. By default, an exception is thrown.</param>
  ''' <param name="invalidItemIndex">
  ''' <para>Optional. The ByRef variable used to receive the index of the invalid grade scale item.</para>
  ''' <para>If omitted, the value is discarded.</para>
  ''' </param>
  ''' <returns>
  ''' <para>Returns True if valid; otherwise, False.</para>
  ''' <para>If <paramref name="throwException"/> is omitted or <c>True</c>, returns True if the grade scale is valid.</para>
  ''' </returns>
  Public Function Validate(Optional throwException As Boolean = True, Optional ByRef invalidItemIndex As Integer = -1) As Boolean
    ' On an empty scale invalidItemIndex is not assigned, so the caller keeps whatever it passed
    ' in (-1 when omitted). With throwException True this method never returns False.
    If Not Any() Then
      If throwException Then Throw New Exception(My.Resources.ExceptionNoRangesInGradeScale)

      Return False
    End If

    ' The sentinel sits above any percent start value, so the first item only has to pass the
    ' grade check. Each later value must be strictly lower than the one before it.
    Dim _PreviousStartValue As Double = Integer.MaxValue
    For i As Integer = 0 To Count - 1
      If String.IsNullOrWhiteSpace(Me.Item(i).Grade) Then
        invalidItemIndex = i
        If throwException Then Throw New Exception(My.Resources.ExceptionMissingGradeScaleValue)

        Return False
      End If

      ' Equal start values fail too. Two grades both starting at 80 would leave the second
      ' unreachable in CalculateGrade.
      If Me.Item(i).StartValue >= _PreviousStartValue Then
        invalidItemIndex = i
        If throwException Then Throw New Exception(My.Resources.ExceptionGradeScaleStartValuesOutOfOrder)

        Return False
      End If

      _PreviousStartValue = Me.Item(i).StartValue
    Next

    ' CInt rounds to the nearest integer, so a last start value of 0.4 passes while 0.6 fails.
    If CInt(Last().StartValue) <> 0 Then
      invalidItemIndex = Count - 1
      If throwException Then Throw New Exception(My.Resources.ExceptionGradeScaleLastItemMustHaveStartValueOfZero)

      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' Returns the grade letter matching the percent score or an empty string if not found.
  ''' </summary>
  ''' <param name="percentScore">The percent score.</param>
  ''' <param name="decimalPlaces">
  ''' <para>
  ''' The maximum number of decimal places to include in the <paramref name="percentScore"/> when comparing
  ''' against the <see cref="GradeScaleItem.StartValue"/> of each item in the grade scale when determining
  ''' which grade to use. For example, if <paramref name="decimalPlaces"/> is not specified or is set to <c>3</c>,
  ''' the <paramref name="percentScore"/> value of <c>87.4565</c> is rounded (not truncated) to <c>87.457</c>.
  ''' </para>
  ''' <para>Optional. The default value is 3.</para>
  ''' </param>
  ''' <returns>Returns the grade associated with the related start value or an empty string.</returns>
  Public Function CalculateGrade(percentScore As Double, Optional decimalPlaces As Integer = 3) As String
    ' An empty string comes back only for an empty scale. Otherwise some grade is always returned.
    If Not Any() Then Return String.Empty

    Dim _Index As Integer
    ' For decimalPlaces 3 the format is "0.000", so 87.4565 becomes 87.457 before comparison. A
    ' negative decimalPlaces makes the String constructor throw ArgumentOutOfRangeException.
    Dim _Format As String = "0." & New String("0"c, decimalPlaces)

    ' Items are checked in stored order and the first with StartValue <= score wins. This picks
    ' the highest grade only when the scale descends, as Validate requires. Example: with A 90, B
    ' 80, F 0, a score of 87.457 gives B.
    For _Index = 0 To Count - 1
      If Val(percentScore.ToString(_Format)) >= Item(_Index).StartValue Then Return Item(_Index).Grade
    Next

    ' Reached when the score is below every start value, such as a negative score. The last grade
    ' is returned, not an empty string.
    Return Last().Grade
  End Function

#End Region

#Region "Load And Save"

  ''' <summary>
  ''' Exports the grade scale to an XML file.
  ''' </summary>
  ''' <param name="fileName">The file name to contain the exported data.</param>
  ''' <returns>
  ''' Returns True if the file is created; otherwise, False.
  ''' </returns>
  Public Function Export(fileName As String) As Boolean

    Dim xml As New XmlDocument

    ' Import looks for this layout: a RemarkQuickStats root with FileType "GradeScale", holding a
    ' GradeScale element of ScaleItem children. Import matches element names case-sensitively.
    Dim root As XmlElement = xml.CreateElement("RemarkQuickStats")
    root.SetAttribute("FileType", "GradeScale")
    ' Written as "10.7". Import checks FileType but does not read Version.
    root.SetAttribute("Version", CStr(10) & "." & CStr(7))
    xml.AppendChild(root)

    ' root is reused for the GradeScale element. The document element is reached again below
    ' through xml.LastChild.
    root = xml.CreateElement("GradeScale")
    root.SetAttribute("Name", Name)

    For i As Integer = 0 To Count - 1

      Dim scaleItem As XmlElement = xml.CreateElement("ScaleItem")

      scaleItem.SetAttribute("Grade", Me.Item(i).Grade)
      ' Str always uses a period as the decimal separator and prefixes non-negative numbers with a
      ' space, which Trim removes. For example, 87.5 is written as "87.5" under any culture.
      scaleItem.SetAttribute("StartValue", Trim(Str(Me.Item(i).StartValue)))

      root.AppendChild(scaleItem)
    Next

    xml.LastChild.AppendChild(root)
    root = Nothing

    ' Save throws on I/O errors rather than returning False. A False result only means the file is
    ' not found afterwards.
    xml.Save(fileName)

    Return File.Exists(fileName)
  End Function

  ''' <summary>
  ''' Imports the grade scale from an XML file.
  ''' </summary>
  ''' <param name="fileName">The XML file containing the exported grade scale information.</param>
  ''' <exception cref="FileNotFoundException">The <paramref name="fileName"/> does not exist.</exception>
  ''' <exception cref="Exception">The <paramref name="fileName"/> does not contain a grade scale, is in invalid format, or contains an invalid version.</exception>
  ''' <returns>Returns True.</returns>
  Public Function Import(fileName As String) As Boolean
    Dim xml As New XmlDocument
    ' Load throws for a missing file or malformed XML before anything in this scale changes.
    xml.Load(fileName)

    Dim root As XmlElement = xml.SelectSingleNode("RemarkQuickStats")

    If root Is Nothing Then Throw New Exception(My.Resources.ExceptionInvalidGradeScale)

    Dim attr As XmlAttribute = GetNamedAttribute(root.Attributes, "FileType")

    If attr Is Nothing Then Throw New Exception(My.Resources.ExceptionInvalidGradeScale)

    ' The FileType value is compared case-insensitively. The element names are not.
    If String.Compare(attr.Value, "GradeScale", True) <> 0 Then
      Throw New Exception(My.Resources.ExceptionInvalidGradeScale)
    End If

    Dim rootGS As XmlElement = root.SelectSingleNode("GradeScale")

    If rootGS Is Nothing Then Throw New Exception(My.Resources.ExceptionInvalidGradeScale)

    ' Name and items are reset only after the structure checks pass, so a rejected file leaves
    ' this scale as it was. Properties are never touched by Import.
    Name = String.Empty

    Clear()

    attr = GetNamedAttribute(rootGS.Attributes, "Name")

    If attr IsNot Nothing Then Name = attr.Value

    ' A GradeScale element with no children yields an empty scale, which Validate rejects.
    If rootGS.ChildNodes.Count = 0 Then Return True

    For i As Integer = 0 To rootGS.ChildNodes.Count - 1

      ' A missing Grade or StartValue attribute leaves the default, an empty grade or 0. Nothing
      ' is validated here, so call Validate after importing.
      Dim gsi As New GradeScaleItem
      attr = GetNamedAttribute(rootGS.ChildNodes(i).Attributes, "Grade")

      If attr IsNot Nothing Then gsi.Grade = attr.Value

      attr = GetNamedAttribute(rootGS.ChildNodes(i).Attributes, "StartValue")

      If attr IsNot Nothing Then gsi.StartValue = InvariantStringToDouble(attr.Value)

      Add(gsi)
    Next

    Return True
  End Function

#End Region

#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then

        ' The lazily created Properties is the only member disposed. The GradeScaleItem objects
        ' need no cleanup.
        If _Properties IsNot Nothing Then
          _Properties.Dispose()
          _Properties = Nothing
        End If

      End If
    End If
    Me.disposedValue = True
  End Sub


  ''' <summary>
  ''' This code added by Visual Basic to correctly implement the disposable pattern.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class

''' <summary>
''' A collection of grade scales.
''' </summary>
Public Class GradeScales
  Inherits CollectionBase(Of String, GradeScale)


  ''' <summary>
  ''' Raised when a grade scale is deleted.
  ''' </summary>
  ''' <param name="id">The ID of the grade scale that was deleted.</param>
  Public Shadows Event Deleted(id As String)

#Region "Manage Items"

  ''' <summary>
  ''' Deletes the specified grade scale.
  ''' </summary>
  ''' <param name="id">The ID of the grade scale to delete.</param>
  Public Shadows Sub Remove(id As Object)
    ' Deleted is raised after MyBase.Remove returns, carrying the id converted with CStr.
    MyBase.Remove(id)

    RaiseEvent Deleted(CStr(id))
  End Sub

  ''' <summary>
  ''' Clears the grade scale collection.
  ''' </summary>
  Public Shadows Sub Clear()
    ' Keys are removed one at a time, so Deleted is raised once per scale. The removed scales are
    ' not disposed here.
    For Each Id As String In Keys()
      MyBase.Remove(Id)
      RaiseEvent Deleted(Id)
    Next
  End Sub

#End Region

#Region "Find And Copy"

  ''' <summary>
  ''' Returns the ID of the first found grade scale with the specified name.
  ''' </summary>
  ''' <param name="name">The value to find.</param>
  ''' <param name="caseSensitive">Optional. <c>True</c> (default) to use case-sensitive matching; <c>False</c> for case-insensitive matching.</param>
  ''' <returns>Returns the ID of the matching grade scale is found or an empty string if not found.</returns>
  Public Function Find(name As String, Optional caseSensitive As Boolean = True) As String
    ' When nothing matches, FirstOrDefault yields a default pair with a Nothing key, which the
    ' comparison with New KeyValuePair detects. Matching is ordinal, or OrdinalIgnoreCase when
    ' caseSensitive is False.
    Dim _MatchingItem = FirstOrDefault(Function(_Item As KeyValuePair(Of String, GradeScale))
                                         Return String.Equals(_Item.Value.Name, name, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
                                       End Function)
    If Not _MatchingItem.Equals(New KeyValuePair(Of String, GradeScale)) Then
      Return _MatchingItem.Key
    End If

    Return String.Empty
  End Function

  ''' <summary>
  ''' Creates a copy of this collection of grade scales.
  ''' </summary>
  ''' <returns>Returns the copied collection.</returns>
  Public Function Copy() As GradeScales

    ' The copy keeps the same IDs, so IDs stored elsewhere, such as Group.GradeScaleID, name the
    ' same scales in it. Each scale is copied with GradeScale.Copy.
    Dim _CopiedGradeScales As New GradeScales

    For Each _ID In Keys()
      _CopiedGradeScales.Add(_ID, Me(_ID).Copy, Nothing, Nothing)
    Next

    Return _CopiedGradeScales
  End Function

#End Region

#Region "Get And Set GradeScale"

  ''' <summary>
  ''' Converts the grade scale to a string.
  ''' </summary>
  ''' <param name="gradeScale">The grade scale to convert to a string.</param>
  ''' <returns>
  ''' Returns a string containing the specified grade scale.
  ''' The string is in the format <c>Grade{T}StartValue{CR}</c> where
  ''' {T} is a tab character; {CR} is a carriage return (<c>\r\n</c>).
  ''' </returns>
  ''' <exception cref="ArgumentNullException"><paramref name="gradeScale"/> is <c>null</c>.</exception>
  Public Shared Function ToClip(gradeScale As GradeScale) As String
    If gradeScale Is Nothing Then Throw New ArgumentNullException(NameOf(gradeScale))
    ' AppendLine writes each item as one "Grade<tab>StartValue" line, in stored order. The
    ' concatenation formats StartValue with the current culture. Example: A at 90 and F at 0 give
    ' "A<tab>90" and "F<tab>0" on separate lines.
    Dim _Builder = New Text.StringBuilder
    For _Index = 0 To gradeScale.Count - 1
      _Builder.AppendLine(gradeScale(_Index).Grade & vbTab & gradeScale(_Index).StartValue)
    Next
    Return _Builder.ToString.TrimEnd(ControlChars.Cr, ControlChars.Lf)
  End Function

  ''' <summary>
  ''' Converts the specified string into a new <see cref="GradeScale"/> object named <paramref name="name"/>.
  ''' </summary>
  ''' <param name="name">The name of the new object.</param>
  ''' <param name="scaleClip">The string containing the grade scale to convert in Grade{T}StartValue{CR} format where {T} is a tab character and {CR} is a carriage return (<c>\r\n</c>).</param>
  ''' <returns>Returns a new <see cref="GradeScale"/> object containing the specified value.</returns>
  ''' <exception cref="ArgumentNullException"><paramref name="scaleClip"/> is <c>null</c>, an empty string, or contains only white space.</exception>
  ''' <exception cref="ArgumentOutOfRangeException"><paramref name="scaleClip"/> contains at least one invalid item.</exception>
  Public Shared Function ToScale(name As String, scaleClip As String) As GradeScale
    If String.IsNullOrWhiteSpace(scaleClip) Then Throw New ArgumentNullException(NameOf(scaleClip))

    ' Trailing whitespace, including a final line break, is dropped so the last line does not
    ' split into an empty item that would fail the tab check below.
    scaleClip = scaleClip.TrimEnd
    ' Lines must be separated by CR LF. A bare LF does not split.
    Dim _Items = Split(scaleClip, vbCrLf, -1)
    Dim _Components As String()
    Dim _NewGradeScale As New GradeScale With {.Name = name}

    For i = 0 To _Items.GetUpperBound(0)
      ' A limit of 2 splits only at the first tab, so the grade cannot contain a tab and any later
      ' tabs stay in the start value text. A line with no tab, including a blank line between
      ' items, throws ArgumentOutOfRangeException.
      _Components = Split(_Items(i), vbTab, 2)
      If _Components.GetUpperBound(0) < 1 Then Throw New ArgumentOutOfRangeException(NameOf(scaleClip))
      ' The "%" sign is stripped, so "87.5%" and "87.5" load the same. The resulting scale is not
      ' validated.
      _NewGradeScale.Add(New GradeScaleItem With {.Grade = _Components(0),
                                                  .StartValue = InvariantStringToDouble(Replace(_Components(1), "%", String.Empty))
                                                  })
    Next
    Return _NewGradeScale
  End Function

  ''' <summary>
  ''' Imports grade scales stored in string format.
  ''' </summary>
  ''' <param name="scales">The string containing all the grade scales.</param>
  ''' <remarks>
  ''' The string is in the format <c>Grade Scales{L}(GradeScale{D})</c> where
  ''' {L} is a vertical tab character; {D} is an ampersand (&amp;) character.
  ''' Each <c>GradeScale</c> string is in the format <c>Grade Value{I}Start Value</c> where
  ''' {I} is a tab character.
  ''' Scale items are delimited with carriage returns (\r).
  ''' If <paramref name="scales"/> is <c>null</c>, an empty string, or contains only white space, the collection is left empty.
  ''' </remarks>
  Public Sub LoadFromString(scales As String)
    ' Clear runs before the empty check, so empty input still removes every scale and raises
    ' Deleted for each.
    Clear()
    If String.IsNullOrWhiteSpace(scales) Then Return
    Dim _GradeScales = Split(scales, vbVerticalTab, -1)
    For i = _GradeScales.GetLowerBound(0) To _GradeScales.GetUpperBound(0)
      ' Every load gives each scale a new GUID key, so IDs from before the save are not kept.
      Add(Guid.NewGuid.ToString, StringToGradeScale(_GradeScales(i)), Nothing, Nothing)
    Next
  End Sub

  ''' <summary>
  ''' Returns the grade scales as a delimited string.
  ''' </summary>
  ''' <param name="delimiter">
  ''' <para>Optional. The delimiter to use between each item of the grade scale.</para>
  ''' <para>If omitted, uses the ampersand character (<c>&amp;</c>).</para>
  ''' </param>
  ''' <param name="itemDelimter">
  ''' <para>Optional. The delimiter to use between the grade name and grade start value.</para>
  ''' <para>If omitted, uses the tab character.</para>
  ''' </param>
  ''' <param name="scaleDelimiter">
  ''' <para>Optional. The delimiter to use between each grade scale.</para>
  ''' <para>If omitted, uses the vertical-tab character.</para>
  ''' </param>
  ''' <returns>
  ''' Returns a string containing all the grade scales.
  ''' The string is in the format <c>Grade Scales{L}(GradeScale{D})</c> where
  ''' {L} is a vertical tab character; {D} is an ampersand (&amp;) character.
  ''' Each <c>GradeScale</c> string is in the format <c>Grade Value{I}Start Value</c> where
  ''' {I} is a tab character.
  ''' Scale items are delimited with carriage returns (\r).
  ''' </returns>
  Public Function SaveToString(Optional delimiter As String = "&", Optional itemDelimter As String = vbTab, Optional scaleDelimiter As String = vbVerticalTab) As String
    ' Each scale is followed by scaleDelimiter, and trailing delimiter characters are trimmed at
    ' the end, so an empty collection yields an empty string. LoadFromString splits only on a
    ' vertical tab, so output with another scaleDelimiter does not load back through it.
    Dim MySB As New System.Text.StringBuilder

    For Each id As String In Keys()
      MySB.Append(GradeScaleToString(Me(id), delimiter, itemDelimter) & scaleDelimiter)
    Next

    Return MySB.ToString.TrimEnd(scaleDelimiter)
  End Function

#End Region

End Class
