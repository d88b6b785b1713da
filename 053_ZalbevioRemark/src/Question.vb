Public Class Question
  Inherits ItemBase

#Region " Private Variables "
  Private _IsGradedObjective As Boolean
  Private _IsGradedSubjective As Boolean
  Private _IsGradedRubric As Boolean
  Private _Schema As String = String.Empty
  Private _QuestionName As String = String.Empty
  Private _QuestionText As String = String.Empty
  Private WithEvents _Answers As Answers = Nothing
  Private WithEvents _Points As QuestionPoints = Nothing
  Private _Required As Boolean
  Private _Discriminate As Boolean = True
  Private _DuplicateReturn As String = "DUP"
  Private _MultsReturn As String = "MULT"
  Private _BlanksReturn As String = "BLANK"
  Private _BlanksFlag As Template.BlanksFlag = Template.BlanksFlag.All
  Private _ErrorReturn As String = "ERROR"
  Private _IsTallied As Boolean
  ''' <summary>
  ''' -1 means no non-answer choice; the linked methods treat any value outside the answer range
  ''' the same way.
  ''' </summary>
  Private _NAChoice As Integer = -1
  Private _RespondentID As Boolean
  Private _IsExtraCredit As Boolean
  Private _MultsAllowed As Template.OMRMultipleResponses = Template.OMRMultipleResponses.NotAllowed
  Private _MinMultsAllowed As Template.OMRMultipleResponses = Template.OMRMultipleResponses.NotAllowed
  Private _Tag As String = String.Empty
  Private _IDType As Template.IDType = Template.IDType.None
  Private _IDValue As String = String.Empty
  Private _IDAdd As Boolean
  ' Flag if this question defines the test version on its page
  Private _IsTestVersionIdentifier As Boolean
#End Region
#Region " Friend Events "
  ''' <summary>
  ''' Occurs when the parent object is requested.
  ''' </summary>
  Friend Event GetParent(ByRef parent As Questions)
#End Region
#Region " Public Properties "
  ''' <summary>
  ''' Returns the parent Questions object.
  ''' </summary>
  Public ReadOnly Property Questions() As Questions
    Get
      Dim parent As Remark.Questions = Nothing
      ' With no handler attached to GetParent, parent stays Nothing, so an unattached question
      ' returns Nothing here.
      RaiseEvent GetParent(parent)
      Return parent
    End Get
  End Property
  ''' <summary>
  ''' Returns the answer collection.
  ''' </summary>
  Public ReadOnly Property Answers() As Answers
    Get
      If _Answers Is Nothing Then
        _Answers = New Answers()
      End If
      Return _Answers
    End Get
  End Property
  ''' <summary>
  ''' Gets or sets the question text.
  ''' </summary>
  Public Property QuestionText() As String
    Get
      If _QuestionText Is Nothing Then
        _QuestionText = String.Empty
      End If
      Return _QuestionText
    End Get
    Set(ByVal value As String)
      If value Is Nothing Then
        value = String.Empty
      End If
      _QuestionText = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the question name.
  ''' </summary>
  Public Property QuestionName() As String
    Get
      If _QuestionName Is Nothing Then
        _QuestionName = String.Empty
      End If
      Return _QuestionName
    End Get
    Set(ByVal value As String)
      If value Is Nothing Then
        value = String.Empty
      End If
      _QuestionName = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets if a answer is required.
  ''' </summary>
  Public Property Required() As Boolean
    Get
      Return _Required
    End Get
    Set(ByVal value As Boolean)
      _Required = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets if the question is discriminated.
  ''' </summary>
  Public Property Discriminate() As Boolean
    Get
      Return _Discriminate
    End Get
    Set(ByVal value As Boolean)
      _Discriminate = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the return value used when duplicate answers are encountered.
  ''' </summary>
  Public Property DuplicateReturn() As String
    Get
      Return _DuplicateReturn
    End Get
    Set(ByVal value As String)
      _DuplicateReturn = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the return value used when multiple answers are encountered.
  ''' </summary>
  Public Property MultsReturn() As String
    Get
      Return _MultsReturn
    End Get
    Set(ByVal value As String)
      _MultsReturn = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the return value used when blanks are encountered.
  ''' </summary>
  Public Property BlanksReturn() As String
    Get
      Return _BlanksReturn
    End Get
    Set(ByVal value As String)
      _BlanksReturn = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the blank criteria.
  ''' </summary>
  Public Property BlanksFlag() As Template.BlanksFlag
    Get
      Return _BlanksFlag
    End Get
    Set(ByVal value As Template.BlanksFlag)
      _BlanksFlag = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the return value used when an error is encountered.
  ''' </summary>
  Public Property ErrorReturn() As String
    Get
      Return _ErrorReturn
    End Get
    Set(ByVal value As String)
      _ErrorReturn = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets if the question is tallied.
  ''' </summary>
  Public Property IsTallied() As Boolean
    Get
      Return _IsTallied
    End Get
    Set(ByVal value As Boolean)
      _IsTallied = value
    End Set
  End Property
  ''' <summary>
  ''' Returns the points associated with this question.
  ''' </summary>
  Public ReadOnly Property Points() As QuestionPoints
    Get
      If _Points Is Nothing Then
        _Points = New QuestionPoints()
      End If
      Return _Points
    End Get
  End Property
  ''' <summary>
  ''' Gets or sets the key for this question.
  ''' </summary>
  Public Overloads Property Key() As String
    Get
      Return MyBase.Key
    End Get
    Set(ByVal value As String)
      ' Keys may change only before the question is attached to a Questions parent. Copy assigns
      ' the key on a fresh question that has no parent, so it does not throw there.
      If Questions IsNot Nothing Then
        Throw New InvalidOperationException(My.Resources.ExceptionCannotUpdateKey)
      End If
      MyBase.Key = value
    End Set
  End Property
  ''' <summary>
  ''' Gets the respondent schema.
  ''' </summary>
  Public Shadows ReadOnly Property Schema(Optional ByVal bRefresh As Boolean = False) As String
    Get
      ' The schema is cached after the first non-empty read. Later answer changes show only when
      ' bRefresh is True or the cache is empty; GetAllSchema always recomputes.
      If Len(_Schema) = 0 OrElse bRefresh Then
        _Schema = Answers.ValuesAsString(String.Empty, False)
      End If
      Return _Schema
    End Get
  End Property
  ''' <summary>
  ''' Gets the schema including extended fields
  ''' </summary>
  Public Function GetAllSchema() As String
    Return GetAllAnswers().ValuesAsString(String.Empty, False)
  End Function
  ''' <summary>
  ''' Gets or sets the non-answer choice.
  ''' </summary>
  Public Property NAChoice() As Integer
    Get
      Return _NAChoice
    End Get
    Set(ByVal value As Integer)
      _NAChoice = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets if this is a respondent ID.
  ''' </summary>
  Public Property RespondentID() As Boolean
    Get
      Return _RespondentID
    End Get
    Set(ByVal value As Boolean)
      _RespondentID = value
    End Set
  End Property
  ''' <summary>
  ''' Gets if this question is graded.
  ''' </summary>
  Public ReadOnly Property IsGradedOrSubjective() As Boolean
    Get
      ' Rubric grading alone does not make this True.
      Return (_IsGradedSubjective OrElse _IsGradedObjective)
    End Get
  End Property
  ''' <summary>
  ''' Gets or sets if this question is objectively graded.
  ''' </summary>
  Public Property IsGradedObjective() As Boolean
    Get
      Return _IsGradedObjective
    End Get
    Set(ByVal value As Boolean)
      ' The three grading flags are exclusive: setting one True clears the other two, while
      ' setting one False leaves the others unchanged.
      _IsGradedObjective = value
      If value AndAlso _IsGradedSubjective Then
        _IsGradedSubjective = False
      End If

      If value AndAlso _IsGradedRubric Then
        _IsGradedRubric = False

      End If
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets if this question is subjectively graded.
  ''' </summary>
  Public Property IsGradedSubjective() As Boolean
    Get
      Return _IsGradedSubjective
    End Get
    Set(ByVal value As Boolean)
      _IsGradedSubjective = value
      If value AndAlso _IsGradedObjective Then
        _IsGradedObjective = False
      End If
      If value AndAlso _IsGradedRubric Then
        _IsGradedRubric = False
      End If
    End Set
  End Property
  ''' <summary>
  ''' Get or set if this question is graded using rubric method
  ''' </summary>
  Public Property IsGradedRubric As Boolean
    Get
      Return _IsGradedRubric
    End Get
    Set(value As Boolean)
      _IsGradedRubric = value
      If value AndAlso _IsGradedObjective Then
        _IsGradedObjective = False
      End If
      If value AndAlso _IsGradedSubjective Then
        _IsGradedSubjective = False
      End If
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets if this is extra credit.
  ''' </summary>
  Public Property IsExtraCredit() As Boolean
    Get
      Return _IsExtraCredit
    End Get
    Set(ByVal value As Boolean)
      _IsExtraCredit = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the number of responses allowed for multiple response fields.
  ''' </summary>
  Public Property MultsAllowed() As Template.OMRMultipleResponses
    Get
      Return _MultsAllowed
    End Get
    Set(ByVal value As Template.OMRMultipleResponses)
      _MultsAllowed = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the minimum number of responses allowed/required for multiple response fields.
  ''' </summary>
  Public Property MinMultsAllowed() As Template.OMRMultipleResponses
    Get
      Return _MinMultsAllowed
    End Get
    Set(ByVal value As Template.OMRMultipleResponses)
      _MinMultsAllowed = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets a tag.
  ''' </summary>
  Public Property Tag() As String
    Get
      Return _Tag
    End Get
    Set(ByVal value As String)
      _Tag = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the ID type.
  ''' </summary>
  Public Property IDType() As Template.IDType
    Get
      Return _IDType
    End Get
    Set(ByVal value As Template.IDType)
      _IDType = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the ID value used (prefix, suffix, ...).
  ''' </summary>
  Public Property IDValue() As String
    Get
      Return _IDValue
    End Get
    Set(ByVal value As String)
      _IDValue = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets if the ID is used as an add value.
  ''' </summary>
  Public Property IDAdd() As Boolean
    Get
      Return _IDAdd
    End Get
    Set(ByVal value As Boolean)
      _IDAdd = value
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets if this response defines a version ID for this page
  ''' </summary>
  Public Property IsTestVersionIdentifier() As Boolean
    Get
      Return _IsTestVersionIdentifier
    End Get
    Set(value As Boolean)
      _IsTestVersionIdentifier = value
    End Set
  End Property
#End Region

#Region " Public Methods "
  ''' <summary>
  ''' Returns if this question is a DB return field of a form.
  ''' </summary>
  Public ReadOnly Property IsDBReturn() As Boolean
    Get
      Dim questions As Questions = Utilities.GetQuestions(Me, True)
      Dim field As Field = Utilities.GetField(questions, True)
      Dim idx As Integer = ReturnIndex()
      Dim dbc As Integer = If(field.DBVerify, field.DB.ReturnFields.Count, 0)
      ' The last dbc questions are return fields: with 10 questions and 2 return fields, any idx
      ' of 8 or more qualifies.
      Return dbc > 0 AndAlso questions.Count - idx <= dbc
    End Get
  End Property
  ''' <summary>
  ''' Returns if this question is the DB lookup field of a form.
  ''' </summary>
  Public ReadOnly Property IsDBLookup() As Boolean
    Get
      Dim questions As Questions = Utilities.GetQuestions(Me, True)
      Dim field As Field = Utilities.GetField(questions, True)
      Dim idx As Integer = ReturnIndex()
      Dim dbc As Integer = If(field.DBVerify, field.DB.ReturnFields.Count, 0)
      ' The lookup question sits directly before the return fields; with 10 questions and 2
      ' return fields, that is idx 7.
      Return dbc > 0 AndAlso questions.Count - idx = dbc + 1
    End Get
  End Property
  ''' <summary>
  ''' Clones the question including the answers and points.
  ''' </summary>
  Public Function Clone() As Question
    Return Copy(True)
  End Function
  ''' <summary>
  ''' Copies the question.
  ''' </summary>
  ''' <param name="keepKey">Specifies if the key is kept.</param>
  Public Overloads Function Copy(Optional ByVal keepKey As Boolean = True) As Question
    ' Assigning the WithEvents fields directly still hooks their handlers, so the copied answers
    ' report the new question as their parent.
    Dim question As New Question With {
            ._Answers = Answers.Copy(keepKey, False),
            ._Points = Points.Copy,
            .BlanksFlag = BlanksFlag,
            .BlanksReturn = BlanksReturn,
            .Discriminate = Discriminate,
            .DuplicateReturn = DuplicateReturn,
            .ErrorReturn = ErrorReturn,
            .IDAdd = IDAdd,
            .IDType = IDType,
            .IDValue = IDValue,
            .IsExtraCredit = IsExtraCredit,
            .IsGradedObjective = IsGradedObjective,
            .IsGradedRubric = IsGradedRubric,
            .IsGradedSubjective = IsGradedSubjective,
            .IsTallied = IsTallied,
            .IsTestVersionIdentifier = IsTestVersionIdentifier
        }
    ' A new GUID key is used when keepKey is False.
    question.Key = If(keepKey, Key, Guid.NewGuid.ToString)
    question.MinMultsAllowed = MinMultsAllowed
    question.MultsAllowed = MultsAllowed
    question.MultsReturn = MultsReturn
    question.NAChoice = NAChoice
    question.QuestionName = QuestionName
    question.QuestionText = QuestionText
    question.Required = Required
    question.RespondentID = RespondentID
    question.Tag = Tag
    question.Attributes.AddRange(Attributes.Copy)
    Return question
  End Function
  ''' <summary>
  ''' Sets the answers for this question.  This includes extended/linked field sets</br>
  ''' NOTE: If the size of 'answers' is larger than the total number of answers, additional answers are concatenated into the last link set</br> 
  ''' </summary>
  ''' <param name="answers">Answers to set</param>
  ''' <returns>True if all answers assigned to fields</returns>
  Public Function SetAllAnswers(answers As Answers) As Boolean
    If answers Is Nothing Then
      Throw New ArgumentNullException(NameOf(answers))
    End If

    Dim field As Field = Utilities.GetField(Me, True)
    Dim result As Boolean
    If Not field.IsLinked() Then
      ' assign all the answers to this instance
      Me.Answers.Clear()
      Me.Answers.AddRange(answers)
      result = True
    Else
      Dim expGroup As Integer = DirectCast(field, OMRField).LinkGroup
      Dim idx As Integer = ReturnIndex()
      Dim fields = Utilities.GetFields(field, True)
      Dim answerIndex As Integer = 0
      For Each group As Field In fields.Values
        ' Only existing answer slots are overwritten, and the linked questions' answer counts
        ' never change. With slots of 4 and 3 and 8 answers supplied, 7 are placed and the
        ' result is False. With fewer answers, the remaining slots keep their old values.
        If group.RecognitionType = Template.RecognitionType.OMR AndAlso expGroup = DirectCast(group, OMRField).LinkGroup AndAlso group.Questions.Exists(idx) Then
          Dim question As Question = group.Questions(idx)
          For count As Integer = 0 To question.Answers.Count - 1
            If answers.Exists(answerIndex) Then
              question.Answers(count) = answers(answerIndex)
              answerIndex += 1
            Else
              ' Once the supplied answers run out, every later group also exits at once, since
              ' answerIndex no longer advances.
              Exit For
            End If
          Next
        End If
      Next
      result = answerIndex = answers.Count
    End If
    Return result
  End Function
  ''' <summary>
  ''' Returns al answers for this question.  This includes extended/linked field sets
  ''' </summary>
  ''' <returns>Answers data</returns>
  Public Function GetAllAnswers() As Answers
    Dim field As Field = Utilities.GetField(Me, True)
    Dim answers As New Answers
    If Not field.IsLinked Then
      answers = Me.Answers.Copy(True, False)
    Else
      Dim fields = Utilities.GetFields(field, True)
      Dim idx As Integer = ReturnIndex()
      Dim expGroup As Integer = DirectCast(field, OMRField).LinkGroup
      For Each group As Field In fields.Values
        If group.RecognitionType = Template.RecognitionType.OMR AndAlso expGroup = DirectCast(group, OMRField).LinkGroup AndAlso group.Questions.Exists(idx) Then
          Dim question As Question = group.Questions(idx)
          If question.Answers.Any() Then
            answers.AddRange(question.Answers.Copy(False, False))
          End If
        End If
      Next
    End If
    Return answers
  End Function
  ''' <summary>
  ''' Returns the index of this question.
  ''' </summary>
  Public Function ReturnIndex() As Integer
    Return Utilities.GetQuestions(Me, True).IndexOf(Key)
  End Function
  ''' <summary>
  ''' Returns the trigger question.
  ''' </summary>
  ''' <returns>Question trigger</returns>
  Public Function GetTriggerQuestion() As Question
    Dim parentField As Field = Utilities.GetField(Me, True)
    If parentField Is Nothing OrElse Not parentField.HasTrigger Then
      Return Nothing
    End If
    Dim question As Question = parentField.GetTriggerQuestion
    If question IsNot Nothing Then
      Return question
    End If

    ' Without a field-level trigger question, the question at the same index in the trigger
    ' field is used.
    Dim triggerField As Field = parentField.GetTriggerField
    Dim index As Integer = ReturnIndex()
    Return triggerField.Questions(index)
  End Function
  ''' <summary>
  ''' Returns the index of this question in the page.
  ''' </summary>
  Public Function ReturnPageBasedIndex() As Integer
    Dim questions As Questions = Utilities.GetQuestions(Me, True)
    Dim field As Field = Utilities.GetField(questions, True)
    Return field.GetItemIndex(questions.IndexOf(Key))
  End Function
  ''' <summary>
  ''' Returns the index of this question in the template.
  ''' </summary>
  Public Function ReturnTemplateBasedIndex() As Integer
    Dim questions As Questions = Utilities.GetQuestions(Me, True)
    Dim field As Field = Utilities.GetField(questions, True)
    Dim page As Page = Utilities.GetPage(field, True)
    Return page.ReturnTemplateBasedIndex + field.GetItemIndex(questions.IndexOf(Key))
  End Function
  ''' <summary>
  ''' Gets the non-answer choice.  This includes extended/linked field sets
  ''' </summary>
  Public Function GetNAChoiceAll() As Integer

    Dim field As Field = Utilities.GetField(Me, True)
    Dim index As Integer

    If Not field.IsLinked() Then
      index = NAChoice
    Else

      Dim fields = Utilities.GetFields(field, True)
      Dim expGroup As Integer = DirectCast(field, OMRField).LinkGroup
      Dim idx As Integer = ReturnIndex()
      Dim answerOffset As Integer = 0
      ' Linked groups are walked in fields.Values order, the same order used by SetNAChoiceAll,
      ' GetAllAnswers and SetAllAnswers. Flattened indexes agree between these methods only
      ' while that order stays the same.
      For Each group As Field In fields.Values

        ' match answer to corresponding answer from grouped field and return the corresponding answer
        If group.RecognitionType = Template.RecognitionType.OMR AndAlso expGroup = DirectCast(group, OMRField).LinkGroup AndAlso group.Questions.Exists(idx) Then
          Dim question As Question = group.Questions(idx)
          ' An NAChoice outside 0 to Answers.Count - 1 counts as unset and only adds this
          ' group's answers to the offset. With groups of 4 and 3 answers and NAChoice 1 in the
          ' second group, the flattened index is 5.
          If question.NAChoice > -1 AndAlso question.NAChoice <= question.Answers.Count - 1 Then
            index = answerOffset + question.NAChoice
            ' Jumps past the -1 below; reaching the end of the loop means no linked group holds
            ' a choice.
            GoTo Finish
          Else
            answerOffset += question.Answers.Count
          End If
        End If
      Next
      index = -1
    End If

Finish:
    Return index
  End Function
  ''' <summary>
  ''' Sets the linked non-answer choice from a flattened representation
  ''' </summary>
  ''' <param name="index">NA index</param>
  Public Function SetNAChoiceAll(index As Integer) As Boolean
    Dim result As Boolean
    ' Any negative index clears only this question's NAChoice; linked questions keep theirs.
    If index <= -1 Then
      NAChoice = -1
      result = True
    Else
      Dim field As Field = Utilities.GetField(Me, True)
      If Not field.IsLinked() Then
        result = index < Answers.Count
        If result Then NAChoice = index
      Else

        Dim expGroup As Integer = DirectCast(field, OMRField).LinkGroup
        Dim fields = Utilities.GetFields(field, True)
        Dim idx As Integer = ReturnIndex()
        Dim totalAnswers As Integer = 0
        Dim isMatch As Boolean
        For Each group As Field In fields.Values
          ' match answer to corresponding answer from grouped field and return the corresponding answer
          If group.RecognitionType = Template.RecognitionType.OMR AndAlso expGroup = DirectCast(group, OMRField).LinkGroup AndAlso group.Questions.Exists(idx) Then
            Dim question As Question = group.Questions(idx)
            ' Every linked question outside the range is reset to -1, so at most one group holds
            ' the choice afterward. With groups of 4 and 3 answers, index 5 sets the second
            ' group to 1 and the first to -1; an index of 7 or more matches none and returns
            ' False.
            If index >= totalAnswers AndAlso index <= totalAnswers + question.Answers.Count - 1 Then
              question.NAChoice = index - totalAnswers
              isMatch = True
            Else
              question.NAChoice = -1
            End If
            totalAnswers += question.Answers.Count
          End If
        Next
        result = isMatch
      End If
    End If
    Return result
  End Function
  ''' <summary>
  ''' Outputs the answers row/column values based on the corresponding page or template.
  ''' </summary>
  ''' <param name="startRow">Start row value</param>
  ''' <param name="endRow">End row value</param>
  ''' <param name="startCol">Starting column value</param>
  ''' <param name="endCol">Ending column value</param>
  ''' <returns>Success indicator</returns>
  Public Function Plot(ByRef startRow As Integer, ByRef endRow As Integer, ByRef startCol As Integer, ByRef endCol As Integer) As Boolean
    Dim count As Integer
    Dim field As OMRField = DirectCast(Utilities.GetField(Me, True), OMRField)
    If field.RecognitionType <> Template.RecognitionType.OMR Then
      Throw New InvalidOperationException(My.Resources.ExceptionInvalidRecognitionType)
    End If
    Dim row As Integer
    Dim col As Integer
    Dim iRow As Integer
    Dim iCol As Integer
    With field
      Dim idx As Integer = ReturnIndex()
      If Not Questions.Exists(idx) Then
        Throw New InvalidOperationException(My.Resources.ExceptionInvalidQuestion)
      End If
      Select Case .Type
        Case Template.OMRFieldType.Rank, Template.OMRFieldType.Mult
          Select Case .Orientation
            Case Template.FieldOrientation.Horizontal
              startCol = .StartCol
              endCol = .StartCol + (.NumCols - 1) * .ColGap
              startRow = .StartRow
              ' With this loop, idx 0 gives StartRow, and each index above 0 adds one RowGap.
              For count = 1 To idx
                startRow += .RowGap
              Next
              endRow = startRow
            Case Template.FieldOrientation.Vertical
              startRow = .StartRow
              endRow = .StartRow + (.NumRows - 1) * .RowGap
              startCol = .StartCol
              For count = 1 To idx
                startCol += .ColGap
              Next
              endCol = startCol
          End Select
        Case Template.OMRFieldType.Boolean
          count = -1
          If .Orientation = Template.FieldOrientation.Horizontal Then
            row = .StartRow
            For iRow = 1 To .NumRows
              col = .StartCol
              For iCol = 1 To .NumCols
                count += 1
                ' count starts at -1 and rises once per cell, so the first cell matches idx 0. If
                ' no cell matches, the ByRef outputs keep the caller's values and True is still
                ' returned.
                If count = idx Then
                  startCol = col
                  endCol = col
                  startRow = row
                  endRow = row
                  Exit For
                End If
                col += .ColGap
              Next
              row += .RowGap
              ' The Exit For above leaves only the inner loop; this check stops the outer one
              ' once the cell is found.
              If count = idx Then Exit For
            Next
          Else
            col = .StartCol
            For iCol = 1 To .NumCols
              row = .StartRow
              For iRow = 1 To .NumRows
                count += 1
                If count = idx Then
                  startCol = col
                  endCol = col
                  startRow = row
                  endRow = row
                  Exit For
                End If
                row += .RowGap
              Next
              col += .ColGap
              If count = idx Then Exit For
            Next
          End If
        ' Other types report the full grid of the field, whichever question this is.
        Case Else
          startCol = .StartCol
          endCol = startCol + (.NumCols - 1) * .ColGap
          startRow = .StartRow
          endRow = startRow + (.NumRows - 1) * .RowGap
      End Select
    End With
    Return True
  End Function
  ''' <summary>
  ''' Outputs the boundary ectangle that belongs to this question.
  ''' </summary>
  ''' <param name="top">Top</param>
  ''' <param name="left">Left</param>
  ''' <param name="bottom">Bottom</param>
  ''' <param name="right">Right</param>
  ''' <returns>Success indicator</returns>
  Public Function Locate(ByRef top As Integer, ByRef left As Integer, ByRef bottom As Integer, ByRef right As Integer) As Boolean
    Dim row As Integer
    Dim col As Integer
    Dim iRow As Integer
    Dim iCol As Integer
    Dim width As Integer
    Dim height As Integer
    Dim idx As Integer
    Dim ext() As Short
    Dim field As Field = Utilities.GetField(Me, True)
    If field.RecognitionType <> Template.RecognitionType.OMR Then
      top = field.Top
      left = field.Left
      bottom = field.Bottom
      right = field.Right
      Return True
    End If
    With DirectCast(field, OMRField)
      idx = ReturnIndex()
      If Not Questions.Exists(idx) Then
        Throw New InvalidOperationException(My.Resources.ExceptionInvalidQuestion)
      End If
      ' Makes idx 1-based for the position loops below. With DBVerify on, positions past
      ' ItemCount(True) minus the return-field count move back by that count; with ItemCount 10
      ' and 2 return fields, position 9 becomes 7.
      idx += 1
      If .DBVerify AndAlso idx > .ItemCount(True) - .DB.ReturnFields.Count Then
        idx -= .DB.ReturnFields.Count
      End If
      ' Ext is read by fixed positions. Entries 5 to 4 + NumCols are added once per column, and
      ' the next NumRows entries once per row, so it must hold at least 5 + NumCols + NumRows
      ' values. With NumCols 3, the row entries start at ext(8).
      ext = .Extra.ToArray()
      Select Case True
        ' Select Case True takes the first case that holds. So a field with one question, or
        ' with NumMarks of 1 or less, gets the whole-field rectangle even when its type is Mult,
        ' Rank or Boolean.
        Case .Type = Template.OMRFieldType.Add OrElse .Type = Template.OMRFieldType.Binary OrElse .Type = Template.OMRFieldType.Grid OrElse .Type = Template.OMRFieldType.List OrElse .Questions.Count <= 1 OrElse .NumMarks <= 1
          ' ext(0) / 2 is floating division, and the Double result is rounded half to even when
          ' stored as Integer. With Top + ext(3) at 100 and ext(0) at 5, top is 97.5, which
          ' becomes 98.
          top = .Top + ext(3) - ext(0) / 2
          left = .Left + ext(4) - ext(1) / 2
          width = 0
          For col = 1 To .NumCols
            width += ext(4 + col)
          Next
          right = left + width + ext(1) + ext(1)
          height = 0
          For row = 1 To .NumRows
            height += ext(4 + .NumCols + row)
          Next
          bottom = top + height + ext(0) + ext(0)
          Return True
        Case .Type = Template.OMRFieldType.Mult OrElse .Type = Template.OMRFieldType.Rank
          Select Case .Orientation
            Case Template.FieldOrientation.Horizontal
              height = ext(3) - ext(0) / 2
              For col = 1 To idx
                height += ext(4 + .NumCols + col)
              Next
              top = .Top + height
              bottom = top + ext(0) * 2
              left = .Left + ext(4) - ext(1) / 2
              col = .NumCols
              ' When every column has an answer, the right edge stops at the last answer with a
              ' non-empty Value. With 5 columns and values only in the first 3, the width spans
              ' 3 columns.
              If .NumCols = Answers.Count Then
                ' This loop reuses idx, so idx no longer holds the question position once it
                ' ends.
                For idx = Answers.Count To 1 Step -1
                  If Len(Answers(idx - 1).Value) > 0 Then
                    col = idx
                    Exit For
                  End If
                Next
              End If
              width = 0
              For iCol = 1 To col
                width += ext(4 + iCol)
              Next
              right = left + width + ext(1) + ext(1)
            Case Template.FieldOrientation.Vertical
              width = ext(4) - ext(1) / 2
              For col = 1 To idx
                width += ext(4 + col)
              Next
              left = .Left + width
              right = left + ext(1) * 2
              top = .Top + ext(3) - ext(0) / 2
              row = .NumRows
              If .NumRows = Answers.Count Then
                For idx = Answers.Count To 1 Step -1
                  If Len(Answers(idx - 1).Value) > 0 Then
                    row = idx
                    Exit For
                  End If
                Next
              End If
              height = 0
              For iRow = 1 To row
                height += ext(4 + .NumCols + iRow)
              Next
              bottom = top + height + ext(0) + ext(0)
          End Select
        Case .Type = Template.OMRFieldType.Boolean
          Select Case .Orientation
            Case Template.FieldOrientation.Horizontal
              ' Ceiling division: CInt(True) is -1 in VB, so Math.Abs adds 1 only when there is
              ' a remainder. With idx 7 and 3 columns, row is 3 and col is 1.
              row = idx \ .NumCols + Math.Abs(CInt(idx Mod .NumCols <> 0))
              col = idx - (row - 1) * .NumCols
            Case Template.FieldOrientation.Vertical
              col = idx \ .NumRows + Math.Abs(CInt(idx Mod .NumRows <> 0))
              row = idx - (col - 1) * .NumRows
          End Select
          width = ext(4) - ext(1) / 2
          For iCol = 1 To col
            width += ext(4 + iCol)
          Next
          left = .Left + width
          right = left + ext(1) * 2
          height = ext(3) - ext(0) / 2
          ' col is reused as the row counter here; its value has already been used by the width
          ' loop above.
          For col = 1 To row
            height += ext(4 + .NumCols + col)
          Next
          top = .Top + height
          bottom = top + ext(0) * 2
      End Select
      Return True
    End With
  End Function
#End Region

#Region " Friend Methods "
  ''' <summary>
  ''' Occurs when the answer's parent object is requested.
  ''' </summary>
  Private Sub _Answers_GetParent(ByRef parent As Question) Handles _Answers.GetParent
    ' Answers look up their owning question through this handler. Because _Answers is
    ' WithEvents, the handler follows any replacement of the collection.
    parent = Me
  End Sub
#End Region
End Class
