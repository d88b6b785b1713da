Option Explicit On 

''' <summary>
''' Represents a question.
''' </summary>
Public Class Question
    Inherits ItemBase


    ''' <summary>
    ''' Plain-text and reference fields start as empty strings rather than Nothing, so callers can
    ''' read them without a null check.
    ''' </summary>
    Private _Name As String = String.Empty

    ''' <summary>
    ''' Benchmark
    ''' </summary>
    Private _Benchmark As Double = Key.RQSValue.Undefined

    ''' <summary>
    ''' Identification of Groups in which a question belongs.
    ''' </summary>
    Private _Groups As QuestionGroups = New QuestionGroups()

    ''' <summary>
    ''' Unlike Groups, Answers and CorrectAnswers, this can be replaced through its setter.
    ''' </summary>
    Private _Points As QuestionPoints = New QuestionPoints()

    ''' <summary>
    ''' Represents the occurring answers
    ''' </summary>
    Private _Answers As Answers = New Answers()

    ''' <summary>
    ''' Array of correct responses identified for Key Scan
    ''' </summary>
    Private _CorrectAnswers As CorrectAnswers = New CorrectAnswers()

    ''' <summary>
    '''  questions
    ''' </summary>
    Private _Text As String = String.Empty

    ''' <summary>
    ''' Indicates whether or not to include a question decision in the
    ''' analysis.  When false, this question does not count in the grading calc.
    ''' </summary>
    Private _IncludeGrade As Boolean

    ''' <summary>
    ''' Indicates whether or not to include a question decision in the
    ''' response tally (name of field set with function name and
    ''' suffixed with "_tally".
    ''' When false, this question tally does not count in the tally calc.
    ''' </summary>
    Private _IncludeTally As Boolean

    ''' <summary>
    ''' Represents mark area
    ''' </summary>
    Private _DataType As Key.RQSDataType = Key.RQSDataType.Text

    ''' <summary>
    ''' Text set/returned when multiple marks are detected in the field.
    ''' </summary>
    Private _MultipleText As String = "MULT"

    ''' <summary>
    ''' Value set/returned when a multiple is found with numeric data.
    ''' </summary>
    Private _MultipleValue As Double = -3

    ''' <summary>
    ''' Text set when a the field contains no marks.
    ''' </summary>
    Private _BlankText As String = "BLANK"

    ''' <summary>
    ''' Value set/returned when a the field contains no marks with
    ''' numeric data.
    ''' </summary>
    Private _BlankValue As Double = -2

    ''' <summary>
    ''' The value to associate to a missing answer
    ''' </summary>
    Private _MissingText As String = "Missing"

    ''' <summary>
    ''' The value to associate to a missing answer
    ''' </summary>
    Private _MissingValue As Double = -1

    ''' <summary>
    ''' Defaults to 0.
    ''' </summary>
    Private _NAValue As Integer

    ''' <summary>
    ''' Defaults to 0 and is only raised by AssignCorrectAnswers when more than one correct answer
    ''' is listed. It is never lowered there.
    ''' </summary>
    Private _MultiplesPermitted As Integer

    ''' <summary>
    ''' Gets/sets whether the question is an identification field.
    ''' </summary>
    Private _IDField As Boolean

    ''' <summary>
    ''' Gets/sets whether the question is a subjective field.
    ''' </summary>
    Private _SubjectiveField As Boolean

    ''' <summary>
    ''' Gets/sets whether the question is an (Correct And) field.
    ''' </summary>
    Private _CorrectAnd As Boolean


#Region "For Referencing Question in the Key Sheet"

    ''' <summary>
    '''  Represents the difficulty of this question, to reference
    '''  from the key scan sheet.
    ''' </summary>
    Private _Difficulty As String = String.Empty

    ''' <summary>
    '''  A reference to information, as to how to find answer to this question.
    ''' </summary>
    Private _Reference As String = String.Empty

    ''' <summary>
    '''  Holds the topic of this question, from where it can be referenced.
    ''' </summary>
    Private _Topic As String = String.Empty

    ''' <summary>
    '''  Holds the keywords of this question, for easy referencing.
    ''' </summary>
    Private _Keywords As String = String.Empty

    ''' <summary>
    ''' Place to store miscellaneous information for this question 
    ''' </summary>
    Private _Miscellaneous As String = String.Empty

    ''' <summary>
    ''' Stores notes associated with this question.
    ''' </summary>
    Private _Notes As String = String.Empty

#End Region

    ''' <summary>
    ''' A flag used to signal whether this question contains EXTRA CREDIT ANSWERs or not
    ''' (we can use it to alter the display when editing a question)
    ''' </summary>    
    Private _ExtraCredit As Boolean

    ''' <summary>
    ''' Once a question is determined to be correct or incorrect, this field is used to 
    ''' automatically achieve partial credits by the grading module in OMR.
    ''' </summary>    
    Private _PartialCredit As Boolean

#Region "Property Declarations"

    ''' <summary>
    ''' Gets/sets the name of the question.
    ''' </summary>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the Benchmark.
    ''' </summary>
    Public Property Benchmark() As Double
        Get
            Return _Benchmark
        End Get
        Set(ByVal value As Double)
            _Benchmark = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the Identification of the Group to which this question belongs.
    ''' </summary>
    Public ReadOnly Property Groups() As QuestionGroups
        Get
            Return _Groups
        End Get
    End Property

    ''' <summary>
    ''' Copy calls Points.Copy(), so this must not be set to Nothing.
    ''' </summary>
    Public Property Points() As QuestionPoints
        Get
            Return _Points
        End Get
        Set(ByVal value As QuestionPoints)
            _Points = value
        End Set
    End Property

    ''' <summary>
    ''' Represents the occurring responses of this question.
    ''' </summary>
    Public ReadOnly Property Answers() As Answers
        Get
            Return _Answers
        End Get
    End Property

    ''' <summary>
    ''' Represents the correct response for this question.
    ''' </summary>
    Public ReadOnly Property CorrectAnswers() As CorrectAnswers
        Get
            Return _CorrectAnswers
        End Get
    End Property

    ''' <summary>
    ''' Gets/sets the  question.
    ''' </summary>
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

    ''' <summary>
    ''' A subjective question counts here even when IncludeGrade is False.
    ''' </summary>
    Public ReadOnly Property IsGradedOrSubjective As Boolean
        Get
            Return _IncludeGrade OrElse _SubjectiveField
        End Get
    End Property
    ''' <summary>
    ''' Gets/sets if the question should be included in the grade calculation.
    ''' </summary>
    Public Property IncludeGrade() As Boolean
        Get
            Return _IncludeGrade
        End Get
        Set(ByVal value As Boolean)
            _IncludeGrade = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets if the question should be included in the tally calculation.
    ''' </summary>
    Public Property IncludeTally() As Boolean
        Get
            Return _IncludeTally
        End Get
        Set(ByVal value As Boolean)
            _IncludeTally = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets  DataType.
    ''' </summary>
    Public Property DataType() As Key.RQSDataType
        Get
            Return _DataType
        End Get
        Set(ByVal value As Key.RQSDataType)
            _DataType = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the  MultipleText.
    ''' </summary>
    Public Property MultipleText() As String
        Get
            Return _MultipleText
        End Get
        Set(ByVal value As String)
            _MultipleText = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the  MultipleValue.
    ''' </summary>
    Public Property MultipleValue() As Double
        Get
            Return _MultipleValue
        End Get
        Set(ByVal value As Double)
            _MultipleValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the  Blank Text.
    ''' </summary>
    Public Property BlankText() As String
        Get
            Return _BlankText
        End Get
        Set(ByVal value As String)
            _BlankText = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the  Blank Value.
    ''' </summary>
    Public Property BlankValue() As Double
        Get
            Return _BlankValue
        End Get
        Set(ByVal value As Double)
            _BlankValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the  MissingText.
    ''' </summary>
    Public Property MissingText() As String
        Get
            Return _MissingText
        End Get
        Set(ByVal value As String)
            _MissingText = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets  MissingValue.
    ''' </summary>
    Public Property MissingValue() As Double
        Get
            Return _MissingValue
        End Get
        Set(ByVal value As Double)
            _MissingValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the NAValue.
    ''' </summary>
    Public Property NAValue() As Integer
        Get
            Return _NAValue
        End Get
        Set(ByVal value As Integer)
            _NAValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the  MultiplesPermitted.
    ''' </summary>
    Public Property MultiplesPermitted() As Integer
        Get
            Return _MultiplesPermitted
        End Get
        Set(ByVal value As Integer)
            _MultiplesPermitted = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets  IDField.
    ''' </summary>
    Public Property IDField() As Boolean
        Get
            Return _IDField
        End Get
        Set(ByVal value As Boolean)
            _IDField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets whether or not the questions is marked as 'subjective
    ''' </summary>
    Public Property SubjectiveField() As Boolean
        Get
            Return _SubjectiveField
        End Get
        Set(ByVal value As Boolean)
            _SubjectiveField = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets whether or not the questions is marked as Correct And
    ''' </summary>
    Public Property CorrectAnd() As Boolean
        Get
            Return _CorrectAnd
        End Get
        Set(ByVal value As Boolean)
            _CorrectAnd = value
        End Set
    End Property


    ''' <summary>
    ''' getter/setter for difficulty
    ''' </summary>
    Public Property Difficulty() As String
        Get
            Return _Difficulty
        End Get
        Set(ByVal value As String)
            _Difficulty = value
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for Reference
    ''' </summary>
    Public Property Reference() As String
        Get
            Return _Reference
        End Get
        Set(ByVal value As String)
            _Reference = value
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for topic
    ''' </summary>
    Public Property Topic() As String
        Get
            Return _Topic
        End Get
        Set(ByVal value As String)
            _Topic = value
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for keywords
    ''' </summary>
    Public Property Keywords() As String
        Get
            Return _Keywords
        End Get
        Set(ByVal value As String)
            _Keywords = value
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for miscellaneous
    ''' </summary>
    Public Property Miscellaneous() As String
        Get
            Return _Miscellaneous
        End Get
        Set(ByVal value As String)
            _Miscellaneous = value
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for notes
    ''' </summary>
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal value As String)
            _Notes = value
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for ExtraCredit
    ''' </summary>
    Public Property ExtraCredit() As Boolean
        Get
            Return _ExtraCredit
        End Get
        Set(value As Boolean)
            _ExtraCredit = value
        End Set
    End Property

    ''' <summary>
    ''' getter/setter for PartialCredit
    ''' </summary>
    Public Property PartialCredit() As Boolean
        Get
            Return _PartialCredit
        End Get
        Set(value As Boolean)
            _PartialCredit = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Counts CorrectAnswer entries, not codes. A partial-credit entry built from "A,C" holds both
    ''' codes and counts as 1.
    ''' </summary>
    Public ReadOnly Property NumCorrect As Integer
        Get
            Return CorrectAnswers.Count
        End Get
    End Property

#Region "Function Declarations"

    ''' <summary>
    ''' Clone/Deep copy.
    ''' </summary>
    Public Function Copy() As Question
        ' Nested collections are copied through their own Copy, so editing the copy's groups,
        ' points or answers leaves this question unchanged. Every other member is a string,
        ' number, Boolean or enum value.
        Dim obj As New Question() With {
        ._Groups = Groups.Copy(),
        ._Points = Points.Copy(),
        ._Answers = Answers.Copy(),
        ._CorrectAnswers = CorrectAnswers.Copy(),
        ._Name = Name,
        ._Benchmark = Benchmark,
        ._Text = Text,
        ._IncludeGrade = IncludeGrade,
        ._IncludeTally = IncludeTally,
        ._DataType = DataType,
        ._MultipleText = MultipleText,
        ._MultipleValue = MultipleValue,
        ._BlankText = BlankText,
        ._BlankValue = BlankValue,
        ._MissingText = MissingText,
        ._MissingValue = MissingValue,
        ._NAValue = NAValue,
        ._MultiplesPermitted = MultiplesPermitted,
        ._IDField = IDField,
        ._SubjectiveField = SubjectiveField,
        ._CorrectAnd = CorrectAnd,
        ._Difficulty = Difficulty,
        ._Reference = Reference,
        ._Topic = Topic,
        ._Keywords = Keywords,
        ._Miscellaneous = Miscellaneous,
        ._Notes = Notes,
        ._ExtraCredit = ExtraCredit,
        ._PartialCredit = PartialCredit
        }
        ' Properties comes from ItemBase and is outside the initializer, so it is copied
        ' separately. Nothing is added when it is empty.
        If Properties.Any() Then
            obj.Properties.AddArray(Properties.Keys(), Properties.Items)
        End If

        Return obj

    End Function

    ''' <summary>
    ''' Adds a 'correct' answer to the collection of  'correct' answers.</summary>
    '''<returns>This updates the CorrectAnswers() collection based on the input given.
    '''If the Answer property matches  one of the CorrectAnswer values, then
    ''' that CorrectAnswer.Answer value (by reference) is stored into the correct
    ''' answer collection.
    ''' 
    ''' If it doesn't match an Answer (correct answers need not be answers, it means the correct answer is not a 
    ''' allowable response (such as multiple, blank, missing, extra credit, or some arbitrary response that is not
    ''' in the set of allowable responses.)
    ''' 
    ''' This function finds the matching Answer and copies the value and answer codes over to CorrectAnswers.
    '''</returns>
    Public Sub AssignCorrectAnswers(
        ByVal correctAnswersDelimited As String,
        Optional ByVal correctAnswerPointsDelimited As String = Nothing, Optional ByVal reset As Boolean = True
    )

        ' Params: string 'Answers' holds a comma delimited list of turned on answers in
        '       the format of   [Answer 1, Answer 2, ... Answer n ].  If the value 'Answer(s)'
        '       starts with a '(' and ends in a ')', these bounding parentheses are removed
        '       before processing.
        ' 
        '       string 'Points' holds the points (CorrectAnswer items) that match the answer located in the answer string
        '       It is the same format as answer

        ' This routine will convert the responses into the codes (stored in
        ' Answer.Code for each Answer object.  These codes will go into the
        ' CorrectAnswers.Code properties.

        ' Note how the Answers delimited may be a ->comma delimited string<-, and thereby
        ' can hold multiple answers, but the points delimited can only hold one.  So,
        ' when performing an 'Add' to CorrectAnswers, we need to employ a routine to
        ' match up Answers stored in the answers collection that match with the answers
        ' stored in the CorrectAnswers collection - one-to-one.  Since these are ordered
        ' collections, this is extremely simple

        ' Example: User Wants to pick 2 correct values.  QuestionObj Answers = "A,C";
        '            QuestionObj CorrectAnswersPoints = "1"
        '            The question type wants to add a correct answer consisting of
        '              NA, A, B, C for the 'A,C' Answers.
        '              It sends:  correctAnswers() = "A,C"
        '                         correctAnswerPoints() = "1"
        '         Assume User selects 'NA' answer for this question.  The UI will add 
        '         an "Answers.NA,"Code = "I\A". The first thing this routine does is 
        '         to scan all of the correct answers for matches and it will add the
        '         correct "CorrectAnswers.Code" = "I\A" to the 'currAnswersCodesList'
        '         It will then search the remaining Answers (A/B/C) and add their codes
        '         to CorrectAnswers.Code and CorrectAnswers.Points is set with "1"
        '         This will insure when we add the 'correct answers' they are
        '         associated with the matching answers, thereby when scanning the 
        '         user sheet 'per answer' the correct answer will indeed be found.
        '         Note the collection is keyed off the 'Code' value(s).

        ' First, remove the enclosing parentheses, if present
        Dim currCorrectAnswers() As String
        Dim currAnswersCodesList As String = String.Empty
        Dim keyStr As String = String.Empty

        ' Only one outer pair is removed: "(A,C)" becomes "A,C" and "()" becomes "". A string that
        ' has only one of the two parentheses is left as it is.
        If [Shared].Left(correctAnswersDelimited, 1) = "(" AndAlso [Shared].Right(correctAnswersDelimited, 1) = ")" Then
            correctAnswersDelimited = [Shared].Mid(correctAnswersDelimited, 2, [Shared].Len(correctAnswersDelimited) - 2)
        End If

        ' Reset means reset all entries.  Sometimes callers want to just append an answer 
        If reset Then CorrectAnswers.Clear()


        ' Partial credit on a non-subjective question stores all listed answers as one
        ' CorrectAnswer. Each call therefore adds one more alternative way to be correct.
        If PartialCredit = True AndAlso SubjectiveField = False Then
            ' We can allow for multiple correct methods
            If Answers.HasAny Then
                ' See if current answer is already in the answers
                ' Store the CODES in the currAnswersList delimited string (don't need the VALUE since they match by Code).  Also update the score line.
                ' If this answer code was not found, add the response to the list - but add the response value since we don't know the Code.
                ' This allows for the matching of any delimited "Values" here later to match the "Code" when matching in Corresponding KeyList
                currCorrectAnswers = [Shared].Split(correctAnswersDelimited, ",", -1)
                ' Items are trimmed and empty ones are skipped, so "A, ,C" contributes only A and
                ' C. They still count in currCorrectAnswers.Length below.
                For i As Integer = currCorrectAnswers.GetLowerBound(0) To currCorrectAnswers.GetUpperBound(0)
                    currCorrectAnswers(i) = [Shared].Trim(currCorrectAnswers(i))
                    If currCorrectAnswers(i).Length > 0 Then
                        keyStr = Answers.FindByValue(currCorrectAnswers(i), True)
                        If Answers.Exists(keyStr) Then
                            ' Store the CODES in the currAnswersList delimited string (don't need the VALUE since they match by Code).  Also update the score line.
                            currAnswersCodesList &= Answers(keyStr).Code & ","
                        Else
                            ' This answer code was not found.  Add in the response to the list, but add the response value since we don't know the Code.
                            'This allows for the matching of any delimited "Values" here later to match the "Code" when matching in Corresponding KeyList
                            Select Case True
                                ' Compared without regard to case. With the default BlankText and
                                ' BlankValue, "blank" adds "-2,".
                                Case String.Compare(currCorrectAnswers(i), BlankText, True) = 0, currCorrectAnswers(i).Length = 0
                                    currAnswersCodesList &= BlankValue & ","
                                ' The comma separates two conditions; AndAlso binds tighter. The
                                ' first matches the MultipleText itself. The second applies only
                                ' when MultipleText is "ALL" and the item is wrapped in
                                ' parentheses. With the defaults, "mult" adds "-3,".
                                Case String.Compare(currCorrectAnswers(i), MultipleText, True) = 0, String.Compare("ALL", MultipleText, True) = 0 AndAlso [Shared].Left(currCorrectAnswers(i), 1) = "(" AndAlso [Shared].Right(currCorrectAnswers(i), 1) = ")"
                                    currAnswersCodesList &= MultipleValue & ","
                                Case DataType = Key.RQSDataType.Numeric
                                    ' For numeric questions an unmatched item is stored as its
                                    ' numeric text rather than as a code.
                                    currAnswersCodesList &= [Shared].Trim([Shared].Str([Shared].Val(currCorrectAnswers(i)))) & ","
                                Case Else
                                    ' Any other unmatched text is not kept. With the default
                                    ' MissingValue it adds "-1,".
                                    currAnswersCodesList &= MissingValue & ","
                            End Select
                        End If
                    End If
                Next

                ' We want to add a CorrectAnswer.  Update the responses with the codes
                ' Then Add()
                Dim correctAns As CorrectAnswer = New CorrectAnswer With {
                        .Value = correctAnswersDelimited,
                        .Code = currAnswersCodesList.TrimEnd(","c),
                        .Points = [Shared].InvariantStringToDouble(correctAnswerPointsDelimited)
                      }
                ' A fresh GUID key means repeated calls never collide, so identical alternatives
                ' can be added more than once.
                CorrectAnswers.Add(Guid.NewGuid().ToString(), correctAns)

                ' The count here includes empty items, so "A,,C" counts as 3. From 0 the value
                ' becomes 1, not the count. At 1 it is left alone. From 2 up to one less than the
                ' count it is raised to the count. With 3 answers: 0 gives 1, 2 gives 3, and 4
                ' stays 4.
                If currCorrectAnswers.Length > 1 Then
                    Select Case MultiplesPermitted
                        Case 0
                            ' then for a multiple correct answer scenario, then also set the number of possible multiples
                            MultiplesPermitted = 1
                        Case 1
                            ' A single permitted mark stays as it is
                        Case Is < currCorrectAnswers.Length
                            ' See if total number allowed needs increasing
                            MultiplesPermitted = currCorrectAnswers.Length
                    End Select
                End If

            Else
                ' With no defined Answers, text questions store the string unchanged as the code.
                ' Other data types store its numeric text.
                Dim correctAns As New CorrectAnswer() With {
                        .Value = correctAnswersDelimited,
                        .Code = If(DataType = Key.RQSDataType.Text, correctAnswersDelimited, [Shared].Trim([Shared].Str([Shared].Val(correctAnswersDelimited)))),
                        .Points = [Shared].InvariantStringToDouble(correctAnswerPointsDelimited)
                    }
                CorrectAnswers.Add(Guid.NewGuid().ToString(), correctAns)

            End If
        Else
            ' Either or.  Only 1 answer possible.
            If SubjectiveField Then
                ' For text questions with defined Answers, a matching answer's Code replaces the
                ' given value before the numeric conversion below.
                If DataType = Key.RQSDataType.Text Then
                    If Answers.Count > 0 Then
                        keyStr = Answers.FindByValue(correctAnswersDelimited, True)
                        If Answers.Exists(keyStr) Then
                            correctAnswersDelimited = Answers(keyStr).Code
                        End If
                    End If
                End If

                ' For Longs and Doubles we want to store the value and answer as a DOUBLE.  Otherwise the JSON parsers get real confused	
                Dim correctAns As CorrectAnswer = New CorrectAnswer With {
                        .Value = [Shared].DoubleToInvariantString([Shared].InvariantStringToDouble(correctAnswersDelimited)),
                        .Code = [Shared].DoubleToInvariantString([Shared].InvariantStringToDouble(correctAnswersDelimited)),
                        .Points = [Shared].InvariantStringToDouble(correctAnswerPointsDelimited)
                      }

                CorrectAnswers.Add(Guid.NewGuid().ToString(), correctAns)

                ' If the range max is changing, then that means we need to update ranges
                ' Correct answers store the max in this special value
                Points.RangeMax = [Shared].InvariantStringToDouble(correctAns.Code)

            Else
                ' Without partial credit, each listed answer becomes its own CorrectAnswer entry.
                currCorrectAnswers = [Shared].Split(correctAnswersDelimited, ",", -1)
                For i As Integer = currCorrectAnswers.GetLowerBound(0) To currCorrectAnswers.GetUpperBound(0)
                    currCorrectAnswers(i) = [Shared].Trim(currCorrectAnswers(i))
                    If currCorrectAnswers(i).Length > 0 Then
                        keyStr = Answers.FindByValue(currCorrectAnswers(i), True)
                        If Answers.Exists(keyStr) Then
                            ' We want to add a CorrectAnswer.  Update the responses with the codes
                            ' Then Add()
                            If Not CorrectAnswers.Exists(keyStr) Then
                                ' A known answer is stored under that answer's own key. Listing it
                                ' twice, or appending it again with reset False, adds it only
                                ' once.
                                CorrectAnswers.Add(keyStr, Answers(keyStr).CopyAsCorrect())
                            End If
                        Else
                            ' Unmatched answers get a GUID key below, so repeating one adds it
                            ' again.
                            Dim correctAns As New CorrectAnswer With {
                            .Value = currCorrectAnswers(i)
                        }
                            Select Case True
                                Case String.Compare(currCorrectAnswers(i), BlankText, True) = 0, currCorrectAnswers(i).Length = 0
                                    ' With the default BlankValue this gives "-2".
                                    correctAns.Code = CStr(BlankValue)
                                Case String.Compare(currCorrectAnswers(i), MultipleText, True) = 0, String.Compare("ALL", MultipleText, True) = 0 AndAlso [Shared].Left(currCorrectAnswers(i), 1) = "(" AndAlso [Shared].Right(currCorrectAnswers(i), 1) = ")"
                                    correctAns.Code = CStr(MultipleValue)
                                Case DataType = Key.RQSDataType.Numeric
                                    ' Numeric items are written in invariant form, so the code
                                    ' does not depend on the current culture.
                                    correctAns.Code = [Shared].DoubleToInvariantString([Shared].InvariantStringToDouble(currCorrectAnswers(i)))
                                ' This is checked after the numeric case. On a text question with
                                ' no defined Answers, the raw text becomes its own code.
                                Case Not Answers.HasAny
                                    correctAns.Code = currCorrectAnswers(i)
                                Case Else
                                    ' With the default MissingValue this gives "-1".
                                    correctAns.Code = CStr(MissingValue)
                            End Select
                            CorrectAnswers.Add(Guid.NewGuid().ToString(), correctAns)
                        End If
                    End If
                Next

                ' The same rule as the partial-credit branch: 0 becomes 1, 1 stays, and smaller
                ' values rise to the listed count, including empty items.
                If currCorrectAnswers.Length > 1 Then
                    Select Case MultiplesPermitted
                        Case 0
                            ' then for a multiple correct answer scenario, then also set the number of possible multiples
                            MultiplesPermitted = 1
                        Case 1
                            ' A single permitted mark stays as it is
                        Case Is < currCorrectAnswers.Length
                            ' See if total number allowed needs increasing
                            MultiplesPermitted = currCorrectAnswers.Length
                    End Select
                End If
            End If


        End If
 
    End Sub
#End Region

End Class
