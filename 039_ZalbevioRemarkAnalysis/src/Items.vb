''' <summary>
''' A collection of questions.
''' </summary>
Public Class Items
  Inherits CollectionBase(Of String, Question)

  ''' <summary>
  ''' Raised when a question is deleted.
  ''' </summary>
  ''' <param name="id">The ID of the question that was deleted.</param>
  Public Shadows Event Deleted(id As String)

  ''' <summary>
  ''' Deletes the specified question.
  ''' </summary>
  ''' <param name="id">The ID of the question to delete.</param>
  Public Shadows Sub Remove(id As Object)
    ' GetID converts the id before removal, and Deleted receives that converted value, not the
    ' argument as passed.
    id = GetID(id)
    MyBase.Remove(id)
    RaiseEvent Deleted(CStr(id))
  End Sub

  ''' <summary>
  ''' Clears the question collection.
  ''' </summary>
  Public Shadows Sub Clear()
    ' Keys are removed one by one, so Deleted is raised once per question. The questions
    ' themselves are not disposed.
    For Each Id As String In Keys()
      MyBase.Remove(Id)
      RaiseEvent Deleted(Id)
    Next
  End Sub

  ''' <summary>
  ''' Returns the ID of the first found question with the specified name.
  ''' </summary>
  ''' <param name="name">The value to find.</param>
  ''' <param name="caseSensitive">Optional. <c>True</c> (default) to use case-sensitive matching; <c>False</c> for case-insensitive matching.</param>
  ''' <returns>Returns the ID of the matching question if found or an empty string if not found.</returns>
  Public Function Find(name As String, Optional caseSensitive As Boolean = True) As String
    ' FirstOrDefault returns a default pair when nothing matches, detected by comparing with New
    ' KeyValuePair. Question.Name is compared ordinally, or with OrdinalIgnoreCase.
    Dim _MatchingItem = FirstOrDefault(Function(_Item As KeyValuePair(Of String, Question))
                                         Return String.Equals(_Item.Value.Name, name, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
                                       End Function)
    If Not _MatchingItem.Equals(New KeyValuePair(Of String, Question)) Then
      Return _MatchingItem.Key
    End If

    Return String.Empty
  End Function

  ''' <summary>
  ''' Creates a copy of this collection of items.
  ''' </summary>
  ''' <returns>Returns the copied collection.</returns>
  Public Function Copy() As Items

    Dim _CopiedItems As New Items

    ' The copy keeps each question's ID and copies each question with Question.Copy.
    For Each _ID In Keys()
      _CopiedItems.Add(_ID, Me(_ID).Copy, Nothing, Nothing)
    Next

    Return _CopiedItems
  End Function

End Class
