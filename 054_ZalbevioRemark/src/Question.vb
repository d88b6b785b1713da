Imports System.ComponentModel
Imports System.Reflection
Imports Zalbevio.Remark.Template

''' <summary>
''' Each question belongs to a Questions collection whose Field gives its place on the page. Most
''' members need that parent chain and throw InvalidOperationException without it.
''' </summary>
<Serializable()> _
Public Class Question

    'Default constructor
    Public Sub New(ByVal Parent As Questions)
        MyBase.New()

        'Add a parent and initialize
        _Questions = Parent
    End Sub

    ''' <summary>
    ''' Leaves Questions unset, and most members throw InvalidOperationException until a parent is
    ''' assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Property Questions As Questions
    Public Property Answers As New Answers
    Public Property QuestionText As String = String.Empty
    Public Property QuestionName As String = String.Empty
    Public Property Required As Boolean         'If the entire OMR question is allowed to be blank, set this property as such
    Public Property Discriminate As Boolean = True  'can reading of this question's answer discriminate the template when an auto template is being processed?
    Public Property DuplicateReturn As String = "DUPLICATE" 'If the field is detected as a duplicate (with the same answer choice made twice in the same answer block), save this return as the answer
    Public Property MultsReturn As String = "MULTS"         'If the field is detected as multis (with different answer choices made in the same answer block), save this return as the answer
    Public Property BlanksReturn As String = "BLANKS"       'If the field is detected as blank, save this return as the answer
    Public Property BlanksFlag As rooBlanksFlag = rooBlanksFlag.All 'If utilizing the automated blank detect algorithm, determine how the algorithm should be applied
    Public Property ErrorReturn As String = "ERROR"         'if an input error is detected, save this return as the answer
    Public Property IsTallied As Boolean

    'Public Properties Associated With All Question Types
    Public ReadOnly Property IsDBReturn As Boolean
        Get
            If Me.Questions Is Nothing Then Throw Utilities.FormatException(New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions), MethodBase.GetCurrentMethod())
            If Me.Questions.Field Is Nothing Then Throw Utilities.FormatException(New InvalidOperationException(My.Resources.ExceptionQuestionMissingField), MethodBase.GetCurrentMethod())

            Dim iIndex As Integer = Me.ReturnIndex()                                                'Get index of this question
            ' Without DBVerify the count is 0, so neither IsDBReturn nor IsDBLookup is ever true.
            Dim iCount As Integer = If(Me.Questions.Field.DBVerify, Me.Questions.Field.DB.ReturnFields.Count, 0)    'Do we have non-key DB return fields to verify in the OMR field?
            ' The last iCount questions are the database return questions. With 10 questions and 3
            ' return fields this is true while 10 minus the index is 3 or less.
            If iCount <= 0 OrElse CInt(Me.Questions.Count) - iIndex > iCount Then Return False      'If we don't have any or if we have too many, return false
            Return True                                                                             'If we made it this far, return true (this is a database return question)
        End Get
    End Property

    'Public Properties Associated With All Question Types
    Public ReadOnly Property IsDBLookup As Boolean
        Get
            If Me.Questions Is Nothing Then Throw Utilities.FormatException(New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions), MethodBase.GetCurrentMethod())
            If Me.Questions.Field Is Nothing Then Throw Utilities.FormatException(New InvalidOperationException(My.Resources.ExceptionQuestionMissingField), MethodBase.GetCurrentMethod())

            Dim iIndex As Integer = Me.ReturnIndex()                                                'Get index of this question
            Dim iCount As Integer = If(Me.Questions.Field.DBVerify, Me.Questions.Field.DB.ReturnFields.Count, 0)    'Do we have non-key DB return fields to verify in the OMR field?
            ' The lookup question sits just before the return block. With 10 questions and 3
            ' return fields, only the index where 10 minus it equals 4 matches.
            If iCount <= 0 OrElse CInt(Me.Questions.Count) - iIndex <> iCount + 1 Then Return False    'If we don't have any or if this is not the lookup position, return false
            Return True                                                                             'If we made it this far, return true (this is a database lookup question)
        End Get
    End Property

    ''' <summary>
    ''' The points keep a reference back to this question. Field initializers run after MyBase.New,
    ''' so Me can be used here.
    ''' </summary>
    Public Property Points As New QuestionPoints(Me)          'The point structure assigned to a question
    ''' <summary>
    ''' Marked Serializable as well, since the Points field is serialized with each Question.
    ''' </summary>
    <Serializable()> _
    Public Class QuestionPoints

        'Default constructor
        Public Sub New(ByVal oQuestion As Question)
            MyBase.New()

            'Add a parent and initialize
            _Question = oQuestion
        End Sub

        Private _Question As Question
        Public Property NoResponse As Double                    'The point value for no response
        Public Property CorrectResponse As Double = 1.0         'The point value for a correct response
        Public Property IncorrectResponse As Double             'The point value for an incorrect response

        Private _SubjectiveMaximum As Double
        ''' <summary>
        ''' While the question is rubric graded, the stored value is ignored and the largest
        ''' NumericValue among all linked choices is returned. The setter still stores it for when
        ''' rubric grading is turned off.
        ''' </summary>
        Public Property SubjectiveMaximum As Double             'The point value for a subjective response
            Get
                'if this question is subjective and is rubric graded, handle there here:
                If _Question.IsGradedRubric = True Then
                    'Return the max of all possible answers here:
                    Dim oAnswers As Answers = Nothing
                    Try
                        oAnswers = _Question.GetAllChoices()
                    Catch
                    End Try
                    ' Failures in the lookup are swallowed so the maximum can still come from this
                    ' question's own answers. If both are empty the getter ends without a Return
                    ' and yields 0.
                    If oAnswers Is Nothing OrElse oAnswers.Count = 0 Then oAnswers = _Question.Answers
                    If oAnswers IsNot Nothing Then
                        If oAnswers.Count > 0 Then
                            Return oAnswers.Max(Function(_Answer) _Answer.NumericValue)
                        End If
                    End If
                Else
                    Return _SubjectiveMaximum
                End If
            End Get
            Set(ByVal value As Double)
                _SubjectiveMaximum = value
            End Set
        End Property
    End Class

    Public Property Key As String = String.Empty                        'The unique ID of this question
    ''' <summary>
    ''' -1 means no NA choice; any other value is an index into this question's own Answers.
    ''' </summary>
    Public Property NAChoice As Integer = -1                    'The answer that is NA (not applicable), if any
    Public Property RespondentID As Boolean
    Private _IsGradedObjective As Boolean
    Public Property IsGradedObjective As Boolean                    'Set if this question is a graded, objective answer (single choice)
        Get
            Return _IsGradedObjective
        End Get
        Set(ByVal value As Boolean)
            ' Setting any graded type to True clears the other two, so at most one is on. Setting
            ' one to False leaves the others alone, so all three may be off.
            _IsGradedObjective = value
            'Turn off the other types
            If value AndAlso _IsGradedSubjective Then _IsGradedSubjective = False
            If value AndAlso _IsGradedRubric Then _IsGradedRubric = False
        End Set
    End Property
    Private _IsGradedSubjective As Boolean
    Public Property IsGradedSubjective As Boolean                   'Set if this question is a graded, subjective answer (recognized)
        Get
            Return _IsGradedSubjective
        End Get
        Set(ByVal value As Boolean)
            _IsGradedSubjective = value
            'Turn off the other types
            If value AndAlso _IsGradedObjective Then _IsGradedObjective = False
            If value AndAlso _IsGradedRubric Then _IsGradedRubric = False
        End Set
    End Property
    Private _IsGradedRubric As Boolean
    Public Property IsGradedRubric As Boolean
        Get
            Return _IsGradedRubric
        End Get
        Set(ByVal value As Boolean)                     'Set if this question is an image or text rubric question based on some template zone
            _IsGradedRubric = value
            'Turn off the other types
            If value AndAlso _IsGradedObjective Then _IsGradedObjective = False
            If value AndAlso _IsGradedSubjective Then _IsGradedSubjective = False
        End Set
    End Property
    Public Property IsExtraCredit As Boolean                        'Set if this question is extra credit
    Public Property MultsAllowed As Template.rooOMRMults = rooOMRMults.NotAllowed
    Public Property Tag As String = String.Empty                        'The user-generated tag for this question
    Public Property IDType As Template.rooIDType = rooIDType.None   'If entered via the master keyboard, declare the type of return
    Public Property IDValue As String = String.Empty                    'The ID value
    Public Property IDAdd As Boolean                                'Masked/not masked add
    Public Property IsTestVersionIdentifier As Boolean              'Is this question the test version question?

    'Public Properties Associated With Recognized Questions And Data Entry Questions
    Public ReadOnly Property Schema(Optional ByVal bRefresh As Boolean = False) As String
        Get
            ' The schema is cached until bRefresh is passed, so later changes to Answers are not
            ' seen otherwise. An empty result is rebuilt on every read.
            If Len(_Schema) = 0 OrElse bRefresh Then _Schema = Me.Answers.AsString(String.Empty, Answers.AnswerType.Choices)
            Return _Schema
        End Get
    End Property
    Private _Schema As String = String.Empty

    'Public Methods Associated With All Question Types
    Public Function Copy() As Question

        'Overload with default
        Return Me.Copy(True)
    End Function
    ''' <summary>
    ''' The overload without arguments keeps the key. Pass False to give the clone a fresh GUID key
    ''' so the two questions cannot be mixed up by key.
    ''' </summary>
    Public Function Copy(ByVal bKeepKey As Boolean) As Question

        Dim oClone As Question

        Try

            'Retrieve a deep clone of the Question
            Dim oReturnClone As Question = Global.Zalbevio.Remark.Utilities.Copy(Of Question)(Me)

            'Ensure that the clone's key is different from the original (to preclude user errors by the caller)
            If (bKeepKey = False) Then
                oReturnClone.Key = Guid.NewGuid().ToString
            End If

            oClone = oReturnClone         'Return the clone of the Question
        Catch ex As Exception
            Throw
        End Try

        Return oClone
    End Function
    ''' <summary>
    ''' Spreads oData over the linked questions in Fields order, filling each linked field's
    ''' question at this question's index before moving to the next. This is the order GetAllChoices
    ''' builds, so its result can be passed back in. Returns True only when every element of oData
    ''' was placed.
    ''' </summary>
    Public Function SetAllChoices(ByVal oData As Answers) As Boolean

        'Set all of this question's (and linked questions) choices via the incoming array
        Dim iLinkGroup As Integer, iCount As Integer, iIndexStart As Integer
        Dim oOMR As OMRField, oQuestion As Question, bRet As Boolean

        Try

            'Get the OMR field associated with this question
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            If Me.Questions.Field Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)
            If TypeOf Me.Questions.Field Is OMRField Then oOMR = CType(Me.Questions.Field, OMRField) Else Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)

            'Are we linking multiple questions?
            iLinkGroup = oOMR.LinkGroup
            ' A negative LinkGroup matches neither branch and returns False without changes.
            If iLinkGroup = 0 Then

                'See if the data was single and matches our answer choices
                If Me.Answers.Count = oData.Count Then
                    ' Unlinked answers are replaced only when the counts match; otherwise they
                    ' stay as they were.
                    Me.Answers = oData
                End If

            ElseIf iLinkGroup > 0 Then

                iIndexStart = Me.ReturnIndex()
                If oOMR.Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingFields)
                For Each oField As Field In oOMR.Fields

                    'Is this field in our link group?
                    If TypeOf oField Is OMRField AndAlso iLinkGroup = CType(oField, OMRField).LinkGroup Then
                        If oField.Questions.Exists(iIndexStart) Then

                            'Retrieve the question in this field
                            oQuestion = oField.Questions(iIndexStart)

                            'Transfer all the new answers
                            For iIndex As Integer = 0 To oQuestion.Answers.Count - 1

                                'Do we have any more answers to transfer
                                If iCount >= oData.Count Then
                                    ' Data left over makes the result False, and answer slots
                                    ' beyond the data keep their old values.
                                    Exit For
                                End If

                                'Get the answer
                                Dim oAnswer As Answer = oData.Item(iCount)

                                'Set the answer into the question
                                oQuestion.Answers(iIndex) = oAnswer

                                'Increment the answer index
                                iCount += 1

                            Next

                        End If
                    End If

                Next

                bRet = (iCount = oData.Count)

            End If

            Return bRet
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Returns copies of this question's choices. For a linked OMR field it joins copies of the
    ''' choices of the question at the same index in every linked field, in Fields order. Fields
    ''' with no question at that index add nothing, and a field that is not OMR counts as unlinked.
    ''' </summary>
    Public Function GetAllChoices() As Answers

        Dim iLinkGroup As Integer, iIndex As Integer
        Dim oAnswers As Answers

        Try

            'Get the link group of the OMR field associated with this question
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            If Me.Questions.Field Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)
            If TypeOf Me.Questions.Field Is OMRField Then iLinkGroup = CType(Me.Questions.Field, OMRField).LinkGroup

            'Are we linking multiple questions?
            If iLinkGroup = 0 Then Return Me.Answers.Copy

            iIndex = Me.ReturnIndex()
            Dim oQuestion As Question
            oAnswers = New Answers
            If Me.Questions.Field.Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingFields)
            For Each oField As Field In Me.Questions.Field.Fields

                'Is this field in our link group?
                If TypeOf oField Is OMRField AndAlso iLinkGroup = CType(oField, OMRField).LinkGroup Then
                    If oField.Questions.Exists(iIndex) Then

                        'Get the associated question
                        oQuestion = oField.Questions(iIndex)
                        If oQuestion.Answers.Count > 0 Then
                            oAnswers.AddRange(oQuestion.Answers.Copy())
                        End If
                    End If
                End If

            Next

            Return oAnswers
        Catch ex As Exception
            Throw
        End Try

    End Function
    Public Function ReturnIndex() As Integer
        Try
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            Return Me.Questions.IndexOf(Me)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' This is the index across the whole template: the page's starting index plus the field's item
    ''' index for this question's position. Each parent up to the template must be present, or
    ''' InvalidOperationException is thrown.
    ''' </summary>
    Public Function ReturnTemplateBasedIndex() As Integer
        Try
            'Get our question Index
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            If Me.Questions.Field Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)
            If Me.Questions.Field.Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingFields)
            If Me.Questions.Field.Fields.Page Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingPage)
            If Me.Questions.Field.Fields.Page.Pages Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingPages)
            If Me.Questions.Field.Fields.Page.Pages.Template Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingTemplate)
            Return Me.Questions.Field.Fields.Page.ReturnTemplateBasedIndex() + Me.Questions.Field.GetItemIndex(Me.Questions.IndexOf(Me))
        Catch ex As Exception
            Throw
        End Try
    End Function

    'Public Methods Associated With Recognized Questions
    Public Function GetNAChoiceAll() As Integer

        ' Returns the NA choice as an index into the joined choices of the link group: the answer
        ' counts of earlier linked questions plus the local NAChoice. With linked questions of 4
        ' and 3 answers and NAChoice 1 on the second, the result is 4 + 1 = 5. The first question
        ' with an in-range NAChoice wins, and -1 means none.
        Dim iLinkGroup As Integer, iChoices As Integer, iIndex As Integer

        Try

            'Get the link group of the OMR field associated with this question
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            If Me.Questions.Field Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)
            If TypeOf Me.Questions.Field Is OMRField Then iLinkGroup = CType(Me.Questions.Field, OMRField).LinkGroup

            'Are we linking multiple questions?
            If iLinkGroup = 0 Then Return NAChoice

            'For all questions in the link group, get the NA Choice
            iIndex = ReturnIndex()               'Get the index of this question
            If Me.Questions.Field.Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingFields)
            For Each oField As Field In Me.Questions.Field.Fields

                'Is this field in our link group?
                If TypeOf oField Is OMRField AndAlso iLinkGroup = CType(oField, OMRField).LinkGroup Then

                    'Get the question associated with this field and this question's index
                    If oField.Questions.Exists(iIndex) Then

                        'See if the answer is NA.
                        Dim oQuestion As Question = oField.Questions(iIndex)

                        'Do we have a NA answer identified
                        If oQuestion.NAChoice > -1 Then

                            'Is the choice in range
                            If oQuestion.NAChoice <= oQuestion.Answers.Count - 1 Then Return iChoices + oQuestion.NAChoice
                        End If

                        'Increment the question choices
                        iChoices += oQuestion.Answers.Count

                    End If
                End If

            Next

            Return -1
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' This is the inverse of GetNAChoiceAll: it splits a flat index across the link group. With
    ''' answer counts 4 and 3, index 5 sets NAChoice to -1 on the first question and 1 on the
    ''' second. Every other linked question is cleared to -1. Returns False if no question took the
    ''' index.
    ''' </summary>
    Public Function SetNAChoiceAll(ByVal iIndex As Integer) As Boolean

        Dim iLinkGroup As Integer, iChoices As Integer, iQuestionIndex As Integer
        Dim bRet As Boolean, oOMR As OMRField

        Try

            'Get the OMR field associated with this question
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            If Me.Questions.Field Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)
            If TypeOf Me.Questions.Field Is OMRField Then oOMR = CType(Me.Questions.Field, OMRField) Else Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)

            'Are we linking multiple questions?
            iLinkGroup = oOMR.LinkGroup
            ' Unlinked and in range, only this question is set. A negative index returns False
            ' before any NAChoice is cleared.
            If iLinkGroup = 0 AndAlso iIndex > -1 Then
                If iIndex < Me.Answers.Count Then
                    NAChoice = iIndex
                    Return True
                End If
                Return False
            End If

            'If the index is invalid then return false
            If iIndex <= -1 Then Return False

            'Set the NA Choice for all questions in the link group
            iQuestionIndex = Me.ReturnIndex()          'Get the index of this question
            If oOMR.Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingFields)
            For Each oField As Field In oOMR.Fields

                'Is this field in our link group?
                If TypeOf oField Is OMRField AndAlso iLinkGroup = CType(oField, OMRField).LinkGroup Then

                    'Get the question associated with this field and this question's index
                    If oField.Questions.Exists(iQuestionIndex) Then

                        Dim oQuestion As Question = oField.Questions(iQuestionIndex)

                        'Is the Nachoice in range for this question?
                        If iIndex >= iChoices Then
                            If iIndex <= oQuestion.Answers.Count + iChoices - 1 Then
                                oQuestion.NAChoice = iIndex - iChoices
                                bRet = True
                                ' Skips the clearing below so the question that received the NA
                                ' choice keeps it. Its answers still count toward the running
                                ' offset.
                                GoTo IncChoices
                            End If
                        End If

                        'No NA Answer
                        oQuestion.NAChoice = -1

IncChoices:
                        iChoices += oQuestion.Answers.Count

                    End If
                End If

            Next

            Return bRet
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns, through the ByRef arguments, the grid rows and columns this question covers in the
    ''' field's coordinates. Outputs that a branch does not assign keep the caller's values.
    ''' </summary>
    Public Function Plot(ByRef iStartRow As Integer, ByRef iEndRow As Integer, ByRef iStartCol As Integer, ByRef iEndCol As Integer) As Boolean

        Dim oOMR As OMRField
        Dim iCol As Integer, iRow As Integer, iACol As Integer, iARow As Integer, iLastCol As Integer
        Dim iIndex As Integer, iCount As Integer

        Try

            'Get the OMR field associated with this question
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            If Me.Questions.Field Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)
            If Not TypeOf Me.Questions.Field Is OMRField Then Throw New InvalidOperationException(My.Resources.ExceptionInvalidRecognitionType)

            'Get the question index
            oOMR = CType(Me.Questions.Field, OMRField)
            iIndex = Me.ReturnIndex()
            If Not Me.Questions.Exists(iIndex) Then Throw New InvalidOperationException(My.Resources.ExceptionInvalidQuestion)

            'Make the question index one-based
            iIndex += 1

            Select Case oOMR.Type
                Case rooOMRFieldType.Mult, rooOMRFieldType.Rank

                    Select Case oOMR.Orientation
                        Case rooFieldOrientation.Vertical       'Rows represent fields and columns represent questions

                            iStartRow = oOMR.StartRow
                            ' The question spans every row, ending at StartRow + (NumRows - 1) *
                            ' RowGap. For 5 rows with a gap of 3 from row 2, that is 2 + 4 * 3 =
                            ' 14.
                            iEndRow = oOMR.StartRow + ((oOMR.NumRows - 1) * oOMR.RowGap)

                            iStartCol = oOMR.StartCol
                            ' Adds ColGap iIndex - 1 times, so an iIndex of 1 leaves StartCol.
                            ' With StartCol 3, ColGap 2 and iIndex 4, the column is 3 + 3 * 2 = 9.
                            For iCount = 2 To iIndex
                                iStartCol += oOMR.ColGap
                            Next
                            iEndCol = iStartCol

                        Case rooFieldOrientation.Horizontal     'Columns represent fields and rows represent questions

                            iStartCol = oOMR.StartCol
                            iEndCol = oOMR.StartCol + ((oOMR.NumCols - 1) * oOMR.ColGap)

                            iStartRow = oOMR.StartRow
                            For iCount = 2 To iIndex
                                iStartRow += oOMR.RowGap
                            Next
                            iEndRow = iStartRow
                    End Select

                Case rooOMRFieldType.Boolean

                    If oOMR.Orientation = rooFieldOrientation.Horizontal Then

                        ' Cells are counted row by row from 1 until the count reaches iIndex, and
                        ' iCol holds the current row position. If iIndex is never reached, the
                        ' outputs are left unchanged.
                        iCol = oOMR.StartRow
                        For iRow = 1 To oOMR.NumRows
                            iLastCol = oOMR.StartCol

                            For iACol = 1 To oOMR.NumCols
                                iCount += 1
                                If iCount = iIndex Then
                                    iStartCol = iLastCol
                                    iEndCol = iLastCol
                                    iStartRow = iCol
                                    iEndRow = iCol
                                    Exit For
                                End If

                                iLastCol += oOMR.ColGap
                            Next

                            iCol += oOMR.RowGap

                            If iCount = iIndex Then Exit For
                        Next

                    Else

                        ' The same count is taken column by column.
                        iLastCol = oOMR.StartCol
                        For iACol = 1 To oOMR.NumCols
                            iRow = oOMR.StartRow
                            For iARow = 1 To oOMR.NumRows
                                iCount += 1
                                If iCount = iIndex Then
                                    iStartCol = iLastCol
                                    iEndCol = iLastCol
                                    iStartRow = iRow
                                    iEndRow = iRow
                                    Exit For
                                End If

                                iRow += oOMR.RowGap
                            Next

                            iLastCol += oOMR.ColGap
                            If iCount = iIndex Then Exit For
                        Next

                    End If

                Case Else  'Add, Binary, Grid, List

                    ' Other types return the range of the whole field.
                    iStartCol = oOMR.StartCol
                    iEndCol = iStartCol + ((oOMR.NumCols - 1) * oOMR.ColGap)
                    iStartRow = oOMR.StartRow
                    iEndRow = iStartRow + ((oOMR.NumRows - 1) * oOMR.RowGap)

            End Select

            Return True
        Catch ex As Exception
            Throw
        End Try

    End Function
    Public Function LocateBubble(ByVal iColIndex As Integer, ByVal iRowIndex As Integer, ByRef iTop As Integer, ByRef iLeft As Integer, ByRef iBottom As Integer, ByRef iRight As Integer) As Boolean

        Dim oOMR As OMRField, iaData() As Short, iPad As Integer, iCount As Integer
        Try

            'Get the OMR field associated with this question
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            If Me.Questions.Field Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)
            ' Fields that are not OMR have no bubble grid, so the whole field rectangle is
            ' returned and the indexes are not checked.
            If Not TypeOf Me.Questions.Field Is OMRField Then

                iTop = Me.Questions.Field.Top
                iLeft = Me.Questions.Field.Left
                iBottom = Me.Questions.Field.Bottom
                iRight = Me.Questions.Field.Right

                Return True
            Else
                oOMR = CType(Me.Questions.Field, OMRField)
            End If

            'Make sure we have a valid coordinate to locate
            If iColIndex >= oOMR.NumCols OrElse iColIndex < 0 OrElse _
                iRowIndex >= oOMR.NumRows OrElse iRowIndex < 0 Then Throw New ArgumentException(My.Resources.ExceptionInvalidCoordinate)

            'Create the bubble array for this question
            iaData = oOMR.Extra.ToArray()

            'Shift the target position by the specified column
            iPad = iaData(4)
            ' As read here, Extra holds the bubble height at 0, the bubble width at 1, the top
            ' offset at 3 and the left offset at 4. One gap per column follows from 5, then one
            ' gap per row from 5 + NumCols. Column c adds gaps 5 through 5 + c, so with a left
            ' offset of 10 and gaps of 20, column 1 starts 10 + 20 + 20 = 50 past Left.
            For iCount = 1 To iColIndex + 1
                iPad += iaData(4 + iCount)      'Skip the header and the padding block
            Next iCount

            'Set the bubble's x dimensions
            iLeft = oOMR.Left + iPad
            ' The right and bottom edges are one bubble width and height past the start, so the
            ' box covers exactly one bubble.
            iRight = iLeft + iaData(1)

            'Shift the target position by the specified row
            iPad = iaData(3)
            ' Row gaps start after the column gaps, at 5 + NumCols. Row r sums r + 1 of them on
            ' top of the top offset.
            For iCount = 1 To iRowIndex + 1
                iPad += iaData((4 + oOMR.NumCols) + iCount)      'skip the header, the padding block, and all padding above the target row
            Next iCount

            'Set the bubble's y dimensions
            iTop = oOMR.Top + iPad
            iBottom = iTop + iaData(0)

            Return True
        Catch ex As Exception
            Throw
        End Try

    End Function
    Public Function Locate(ByRef iTop As Integer, ByRef iLeft As Integer, ByRef iBottom As Integer, ByRef iRight As Integer) As Boolean

        Dim oOMR As Zalbevio.Remark.OMRField, iaData() As Short, iPad As Integer, iCount As Integer, iQIndex As Integer
        Dim iMod As Integer, iDiv As Integer

        Try

            'Get the OMR field associated with this question
            If Me.Questions Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingQuestions)
            If Me.Questions.Field Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionQuestionMissingField)
            If Not TypeOf Me.Questions.Field Is OMRField Then

                iTop = Me.Questions.Field.Top
                iLeft = Me.Questions.Field.Left
                iBottom = Me.Questions.Field.Bottom
                iRight = Me.Questions.Field.Right

                Return True
            Else
                oOMR = CType(Me.Questions.Field, OMRField)
            End If

            'Get the question index and create the bubble array for this question
            iQIndex = ReturnIndex()

            'Verify that this Question is valid
            If Not Me.Questions.Exists(iQIndex) Then Throw New InvalidOperationException(My.Resources.ExceptionInvalidQuestion)

            'Increment the question index
            iQIndex += 1
            ' iQIndex is now one more than ReturnIndex, so the first question already adds one
            ' gap, as column 0 does in LocateBubble.
            iaData = oOMR.Extra.ToArray()

            ' Only Mult, Rank and Boolean fields with more than one question and more than one
            ' mark get a box per question. Everything else, including a Mult field with a single
            ' question, gets the whole-grid box under False.
            Select Case (oOMR.Type <> Template.rooOMRFieldType.Add AndAlso _
                oOMR.Type <> Template.rooOMRFieldType.Binary AndAlso _
                oOMR.Type <> Template.rooOMRFieldType.Grid AndAlso _
                oOMR.Type <> Template.rooOMRFieldType.List AndAlso _
                (oOMR.Questions.Count > 1 AndAlso oOMR.NumMarks > 1))

                Case False 'Add, Binary, Grid, List

                    'Create the bubble array for this question
                    iTop = CInt(oOMR.Top + iaData(3) - (iaData(0) / 2))
                    ' Half a bubble is taken off the offset so the box begins before the first
                    ' bubble. The / gives a Double and CInt rounds halves to even, so an odd
                    ' bubble size can shift the edge by one.
                    iLeft = CInt(oOMR.Left + iaData(4) - (iaData(1) / 2))
                    iPad = 0
                    For iCount = 1 To oOMR.NumCols
                        iPad += iaData(4 + iCount)      'Skip the header and the padding block
                    Next iCount
                    ' The right edge spans every column gap plus two bubble widths. With a left
                    ' offset of 10, a width of 8 and three gaps of 20, iLeft is Left + 6 and
                    ' iRight is iLeft + 60 + 16.
                    iRight = iLeft + iPad + iaData(1) + iaData(1)

                    'Shift the target position by the specified column
                    iPad = 0
                    For iCount = 1 To oOMR.NumRows
                        iPad += iaData((4 + oOMR.NumCols) + iCount)      'skip the header, the padding block, and all padding above the target row
                    Next iCount
                    iBottom = iTop + iPad + iaData(0) + iaData(0)

                Case True 'Mult, Rank, Boolean
                    Select Case oOMR.Type

                        Case rooOMRFieldType.Mult, rooOMRFieldType.Rank

                            Select Case oOMR.Orientation
                                Case rooFieldOrientation.Vertical

                                    iPad = CInt(iaData(4) - (iaData(1) / 2))
                                    ' This question's column is the left offset, less half a
                                    ' bubble, plus iQIndex column gaps. The box is two bubbles
                                    ' wide.
                                    For iCount = 1 To iQIndex
                                        iPad += iaData(4 + iCount)      'Skip the header and the padding block
                                    Next iCount

                                    'Scale out the bit pad to the defined location
                                    iLeft = oOMR.Left + iPad
                                    iRight = iLeft + (iaData(1) * 2)

                                    iTop = CInt(oOMR.Top + iaData(3) - (iaData(0) / 2))

                                    'Determine the last row to set
                                    iCount = oOMR.NumRows
                                    ' When every row is an answer, the box stops at the last
                                    ' answer whose Choice is not empty, so trailing unlabelled
                                    ' rows are left out. If all are empty it keeps NumRows.
                                    ' iQIndex is reused as the loop variable from here, since the
                                    ' question's column is already placed.
                                    If oOMR.NumRows = Me.Answers.Count Then
                                        For iQIndex = Me.Answers.Count To 1 Step -1
                                            If Len(Me.Answers.Item(iQIndex - 1).Choice) > 0 Then
                                                iCount = iQIndex
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    'Shift the target position by the specified column
                                    iPad = 0
                                    For iQIndex = 1 To iCount
                                        iPad += iaData((4 + oOMR.NumCols) + iQIndex)      'skip the header, the padding block, and all padding above the target row
                                    Next iQIndex
                                    iBottom = iTop + iPad + iaData(0) + iaData(0)

                                Case rooFieldOrientation.Horizontal

                                    iPad = CInt(iaData(3) - (iaData(0) / 2))
                                    For iCount = 1 To iQIndex
                                        iPad += iaData((4 + oOMR.NumCols) + iCount)      'skip the header, the padding block, and all padding above the target row
                                    Next iCount

                                    'Scale out the scaled pad to the defined location
                                    iTop = oOMR.Top + iPad
                                    iBottom = iTop + (iaData(0) * 2)

                                    iLeft = CInt(oOMR.Left + iaData(4) - (iaData(1) / 2))


                                    'Determine the last column to set
                                    iCount = oOMR.NumCols
                                    ' The same trimming applies to columns in the horizontal
                                    ' layout.
                                    If oOMR.NumCols = Me.Answers.Count Then
                                        For iQIndex = Me.Answers.Count To 1 Step -1
                                            If Len(Me.Answers.Item(iQIndex - 1).Choice) > 0 Then
                                                iCount = iQIndex
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    'Shift the target position by the specified row
                                    iPad = 0
                                    For iQIndex = 1 To iCount
                                        iPad += iaData(4 + iQIndex)      'Skip the header and the padding block
                                    Next iQIndex
                                    iRight = iLeft + iPad + iaData(1) + iaData(1)

                            End Select

                        Case rooOMRFieldType.Boolean

                            Select Case oOMR.Orientation
                                Case rooFieldOrientation.Vertical

                                    ' Cells are numbered column by column here. iDiv is the
                                    ' 1-based column, the ceiling of iQIndex over NumRows, because
                                    ' CInt(True) is -1 and Abs turns it into 1. With NumRows 4 and
                                    ' iQIndex 6, iDiv is 1 + 1 = 2 and iMod is 6 - 4 = 2. A
                                    ' NumRows of zero raises DivideByZeroException.
                                    iDiv = iQIndex \ oOMR.NumRows + Math.Abs(CInt(((iQIndex Mod oOMR.NumRows) <> 0))) 'Will create the proper paralell breakout value for all cases
                                    iMod = iQIndex - ((iDiv - 1) * oOMR.NumRows)

                                Case rooFieldOrientation.Horizontal

                                    ' Cells are numbered row by row here, so iMod is the ceiling
                                    ' of iQIndex over NumCols and gives the row, while iDiv gives
                                    ' the column. The code below always reads iDiv as the column
                                    ' and iMod as the row. With NumCols 3 and iQIndex 5, iMod is 2
                                    ' and iDiv is 5 - 3 = 2.
                                    iMod = iQIndex \ oOMR.NumCols + Math.Abs(CInt(((iQIndex Mod oOMR.NumCols) <> 0))) 'Will create the proper paralell breakout value for all cases
                                    iDiv = iQIndex - ((iMod - 1) * oOMR.NumCols)

                            End Select

                            iPad = CInt(iaData(4) - (iaData(1) / 2))
                            For iCount = 1 To iDiv
                                iPad += iaData(4 + iCount)    'Skip the header and the padding block
                            Next iCount
                            iLeft = oOMR.Left + iPad
                            iRight = iLeft + (iaData(1) * 2)

                            iPad = CInt(iaData(3) - (iaData(0) / 2))
                            For iCount = 1 To iMod
                                iPad += iaData((4 + oOMR.NumCols) + iCount)      'Skip the header, the padding block, and the padding added above
                            Next iCount
                            iTop = oOMR.Top + iPad

                            iBottom = iTop + (iaData(0) * 2)

                    End Select

            End Select

            Return True
        Catch ex As Exception
            Throw
        End Try

    End Function

End Class
