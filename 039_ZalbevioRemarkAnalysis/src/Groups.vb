''' <summary>
''' A group definition.
''' </summary>
Public Class Group
  Inherits ItemBase

  ''' <summary>
  ''' The text properties start empty, so a new group never holds Nothing in them. Benchmark starts
  ''' at -999, not 0.
  ''' </summary>
  Sub New()
    Benchmark = Key.RQSValue.Undefined
    Name = String.Empty
    Description = String.Empty
    GradeScaleID = String.Empty
    ScaledScoreID = String.Empty
  End Sub

  ''' <summary>
  ''' Gets or sets this group's benchmark.
  ''' </summary>
  Public Property Benchmark As Double

  ''' <summary>
  ''' Gets or sets this group's name.
  ''' </summary>
  Public Property Name As String

  ''' <summary>
  ''' Gets or sets the description for an item.
  ''' </summary>
  ''' <returns>Returns the group description.</returns>
  Public Property Description As String
  ''' <summary>
  ''' Gets or sets the group-level ID of the grade scale to use for scoring for this score.
  ''' </summary>
  Public Property GradeScaleID As String

  ''' <summary>
  ''' Gets or sets the ID of the item-level scaled score to use for the score if you are doing a dual-pass assessment and using this as an item-level scaled score
  ''' </summary>
  Public Property ScaledScoreID As String

  ''' <summary>
  ''' Creates a copy of the group.
  ''' </summary>
  ''' <returns>Returns the copied group.</returns>
  Public Shadows Function Copy() As Group
    ' GradeScaleID and ScaledScoreID are copied as plain strings, so the copy refers to the same
    ' grade scale and scaled score IDs.
    Dim CopiedGroup As New Group With {.Benchmark = Benchmark, .Description = Description, .GradeScaleID = GradeScaleID, .Name = Name, .ScaledScoreID = ScaledScoreID}
    ' Reading Properties creates the backing object on this group if it did not exist yet.
    If Properties.Any Then
      CopiedGroup.Properties.AddArray(Properties.Keys, Properties.Items)
    End If
    Return CopiedGroup
  End Function


End Class

''' <summary>
''' A collection of groups.
''' </summary>
Public Class Groups : Inherits CollectionBase(Of String, Group)

  ''' <summary>
  ''' Raised when a group is deleted.
  ''' </summary>
  ''' <param name="id">The ID of the group that was deleted.</param>
  Public Shadows Event Deleted(id As String)

  ''' <summary>
  ''' Deletes the specified group.
  ''' </summary>
  ''' <param name="id">The ID of the group to delete.</param>
  Public Shadows Sub Remove(id As Object)
    ' Deleted is raised after MyBase.Remove returns, carrying the id converted with CStr.
    MyBase.Remove(id)
    RaiseEvent Deleted(CStr(id))
  End Sub

  ''' <summary>
  ''' Clears the group collection.
  ''' </summary>
  Public Shadows Sub Clear()
    ' Keys are removed one by one, so Deleted is raised for every group. The groups themselves are
    ' not disposed.
    For Each Id As String In Keys()
      MyBase.Remove(Id)
      RaiseEvent Deleted(Id)
    Next
  End Sub

  ''' <summary>
  ''' Returns the ID of the first found group with the specified name.
  ''' </summary>
  ''' <param name="name">The value to find.</param>
  ''' <param name="caseSensitive">Optional. <c>True</c> (default) to use case-sensitive matching; <c>False</c> for case-insensitive matching.</param>
  ''' <returns>Returns the ID of the matching group is found or an empty string if not found.</returns>
  Public Function Find(name As String, Optional caseSensitive As Boolean = True) As String
    ' A default pair with a Nothing key from FirstOrDefault means no match. Comparison is ordinal,
    ' or OrdinalIgnoreCase when caseSensitive is False.
    Dim _MatchingItem = FirstOrDefault(Function(_Item As KeyValuePair(Of String, Group))
                                         Return String.Equals(_Item.Value.Name, name, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
                                       End Function)
    If Not _MatchingItem.Equals(New KeyValuePair(Of String, Group)) Then
      Return _MatchingItem.Key
    End If

    Return String.Empty
  End Function

  ''' <summary>
  ''' Creates a copy of this collection of groups.
  ''' </summary>
  ''' <returns>Returns the copied collection.</returns>
  Public Function Copy() As Groups

    Dim _CopiedGroups As New Groups

    ' Each group keeps its ID in the copy and is copied with Group.Copy.
    For Each _ID In Keys()
      _CopiedGroups.Add(_ID, Me(_ID).Copy, Nothing, Nothing)
    Next

    Return _CopiedGroups
  End Function

End Class
