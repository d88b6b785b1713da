Public Class Questions
  Inherits CollectionBase(Of String, Question)

  Friend Event GetParent(ByRef parent As Field)

  Public ReadOnly Property Field() As Field
    Get
      ' Stays Nothing when no handler is attached to GetParent.
      Dim parent As Field = Nothing
      RaiseEvent GetParent(parent)
      Return parent
    End Get
  End Property

  ''' <summary>
  ''' Create a DEEP copy of this object
  ''' </summary>
  Public Function Copy(Optional ByVal keepKey As Boolean = True) As Questions
    Dim result As New Questions

    For Each item As Question In Me.Values
      result.Add(item.Copy(keepKey), Nothing, Nothing)
    Next

    Return result
  End Function

  ''' <summary>
  ''' Insert
  ''' </summary>
  Public Overloads Sub Insert(ByVal index As Integer, ByVal question As Question)
    ' Passes the key now at index as beforeKey, so the question lands in front of that one.
    Dim key As String = KeyFromIndex(index)
    Add(question, key, Nothing)
  End Sub

  Public Overloads Sub AddRange(ByVal questions As Questions)
    If questions Is Nothing Then Throw New ArgumentNullException("questions")
    For Each item As Question In questions.Values
      Add(item.Copy(True), Nothing, Nothing)
    Next
  End Sub

  Public Overloads Sub Add(ByVal question As Question, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
    If question Is Nothing Then Throw New ArgumentNullException("question")

    Utilities.CheckAuthentication(Me)

    ' If both keys are given, beforeKey wins and afterKey is ignored.
    Select Case True
      Case beforeKey IsNot Nothing
        ' IsNumeric also accepts numeric strings, so a key such as "3" is read as an index, not
        ' a key.
        If IsNumeric(beforeKey) Then
          beforeKey = KeyFromIndex(CInt(beforeKey))
        End If
        If Not Exists(beforeKey) Then
          Throw New KeyNotFoundException("beforeKey")
        End If
        Dim index As Integer = IndexOf(CStr(beforeKey))
        MyBase.Insert(index, question.Key, question)
      Case afterKey IsNot Nothing
        If IsNumeric(afterKey) Then
          afterKey = KeyFromIndex(CInt(afterKey))
        End If
        If Not Exists(afterKey) Then
          Throw New KeyNotFoundException("afterKey")
        End If
        ' After the last item there is nothing to insert before, so the question is appended.
        Dim index As Integer = IndexOf(CStr(afterKey)) + 1
        If index >= Count Then
          Add(question.Key, question)
        Else
          MyBase.Insert(index, question.Key, question)
        End If
      Case Else
        Add(question.Key, question)
    End Select

    ' Lets the question find this collection as its parent. The Remove overloads detach it
    ' again.
    AddHandler question.GetParent, AddressOf Item_GetParent
  End Sub

  Public Overloads Sub Remove(ByVal index As Integer)
    RemoveHandler Me.Item(index).GetParent, AddressOf Item_GetParent

    MyBase.Remove(index)
  End Sub

  Public Overloads Sub Remove(ByVal key As String)
    RemoveHandler Me.Item(key).GetParent, AddressOf Item_GetParent

    MyBase.Remove(key)
  End Sub

  Public Overloads Sub Remove(ByVal id As Object)
    Dim item As Question = Me(id)

    RemoveHandler item.GetParent, AddressOf Item_GetParent

    MyBase.Remove(item.Key)
  End Sub

  Public Overloads Sub Clear()
    ' Takes a snapshot of the keys first because Remove changes the collection while it is being
    ' walked.
    For Each key As String In Me.Keys.ToArray
      Remove(key)
    Next
  End Sub

  Public Function Update() As Boolean
    Dim parentField As Field = Utilities.GetField(Me, True)

    ' Update Questions
    Dim updatedQuestion As Integer = parentField.ItemCount(True)
    If updatedQuestion < Me.Count Then
      ' remove the extra questions
      For idx As Integer = Me.Count - 1 To updatedQuestion Step -1
        RemoveHandler Me.Item(idx).GetParent, AddressOf Item_GetParent
        MyBase.RemoveAt(idx)
      Next
    ElseIf updatedQuestion > Me.Count Then
      ' if we do not have enough questions, add them
      Dim lastQuestion As Question
      If Me.Count > 0 Then
        lastQuestion = Me.Item(Me.Count - 1)
      Else
        lastQuestion = New Question
      End If

      ' The bounds are fixed when the loop starts. With 3 questions and a target of 5, it runs
      ' for 4 and 5 and adds two copies.
      For idx As Integer = Me.Count + 1 To updatedQuestion
        Me.Add(lastQuestion.Copy(False), Nothing, Nothing)
      Next
    End If

    If parentField.RecognitionType = Template.RecognitionType.OMR Then
      ' Update answers
      Dim updatedChoice As Integer = DirectCast(parentField, OMRField).ChoiceCount()
      For idxQuestion As Integer = 0 To Me.Count - 1
        If updatedChoice < Me.Item(idxQuestion).Answers.Count Then
          ' remove the extra choices
          For idxChoice As Integer = Me.Item(idxQuestion).Answers.Count - 1 To updatedChoice Step -1
            Me.Item(idxQuestion).Answers.Remove(idxChoice)
          Next
        ElseIf updatedChoice > Me.Item(idxQuestion).Answers.Count Then
          ' add the missing choices
          For idxChoice As Integer = Me.Item(idxQuestion).Answers.Count + 1 To updatedChoice
            Me.Item(idxQuestion).Answers.Add(New Answer)
          Next
        End If
      Next
    End If

    ' True when the question count now matches the field's item count.
    Return (updatedQuestion = Me.Count)
  End Function

  Private Sub Item_GetParent(ByRef parent As Questions)
    parent = Me
  End Sub

End Class
