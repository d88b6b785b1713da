' Exposes a template question to COM clients by wrapping a Question object and forwarding its
' properties and methods to it. Related objects such as attributes, answers, nested questions and
' points are handed back as new Office wrappers around the question's own objects on every access,
' so edits made through them reach the same question. Index values cross the boundary one-based:
' returned indexes add one, while NAChoiceAll and LocateBubble subtract one from what the caller
' passes. Free disposes the wrapped question and clears the reference, after which WasFreed
' reports True; most other members read _Base without a check, so callers should test WasFreed
' first.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Template
Imports Zalbevio.Remark.Template.ReMarkTemplate

''' <summary>
''' The three GUIDs are the class, interface and events identifiers for COM and must stay identical
''' to the ClassId, InterfaceId and EventsId constants declared below.
''' </summary>
<ComClass("bfe15990-a7c3-42be-bd86-584cd2b3e437", "bba97614-667c-450b-a38d-dcfd7a0db8ba", "ca716344-1a96-4b40-84e6-001d8c6b2ccd")>
Public Class OfficeQuestion

    Public Const ClassId As String = "bfe15990-a7c3-42be-bd86-584cd2b3e437"
    Public Const InterfaceId As String = "bba97614-667c-450b-a38d-dcfd7a0db8ba"
    Public Const EventsId As String = "ca716344-1a96-4b40-84e6-001d8c6b2ccd"

#Region " IQuestion Implementation "

    ' == Private Variables... =====================================================================

    Private _Base As Question

    ' == Constructors... ================

    Public Sub New()
        ' COM creates objects through a public parameterless constructor, so this one supplies a
        ' fresh, standalone Question to wrap.
        Me.New(New Question)
    End Sub

    ''' <summary>
    ''' Keeps the reference it is given rather than a copy, so several wrappers built over one
    ''' Question all read and write the same object.
    ''' </summary>
    Public Sub New(ByVal question As Question)
        _Base = question
    End Sub

    ''' <summary>
    ''' Hidden from COM; .NET code uses it to reach the wrapped question, the same way SetAllAnswers
    ''' reaches the Answers behind an OfficeAnswers.
    ''' </summary>
    <ComVisible(False)>
    Public ReadOnly Property Base As Question
        Get
            Return _Base
        End Get
    End Property

    Public ReadOnly Property Attributes As OfficeAttributes
        Get
            ' Builds a new wrapper on each read, so two reads give different wrapper objects over
            ' the same attributes.
            Return New OfficeAttributes(_Base.Attributes)
        End Get
    End Property

    Public ReadOnly Property WasFreed As Boolean
        Get
            ' True after Free has run, and also when the wrapper was constructed with Nothing.
            Return (_Base Is Nothing)
        End Get
    End Property

    Public ReadOnly Property Questions As OfficeQuestions
        Get
            ' This property alone guards against a freed question or a missing parent collection,
            ' returning Nothing to COM instead of wrapping a null; LocateBubble reads the field
            ' orientation through it.
            If _Base?.Questions Is Nothing Then
                Return Nothing
            End If

            Return New OfficeQuestions(_Base.Questions)
        End Get
    End Property

    Public ReadOnly Property Answers As OfficeAnswers
        Get
            Return New OfficeAnswers(_Base.Answers)
        End Get
    End Property

    Public ReadOnly Property Choices As OfficeStringList
        Get
            ' Built from an array of the current answer values, so the list is a snapshot taken at
            ' the time of the call; Codes below does the same with the answer codes.
            Return New OfficeStringList(_Base.Answers.ValuesAsArray.ToList)
        End Get
    End Property

    Public ReadOnly Property Codes As OfficeStringList
        Get
            Return New OfficeStringList(_Base.Answers.CodesAsArray.ToList)
        End Get
    End Property

    ''' <summary>
    ''' AllAnswers, AllChoices and AllCodes read _Base.GetAllAnswers, whereas the Answers, Choices
    ''' and Codes properties read _Base.Answers.
    ''' </summary>
    Public Function AllAnswers() As OfficeAnswers
        Return New OfficeAnswers(_Base.GetAllAnswers())
    End Function

    Public Function AllChoices() As OfficeStringList
        Return New OfficeStringList(_Base.GetAllAnswers().ValuesAsArray.ToList)
    End Function

    Public Function AllCodes() As OfficeStringList
        Return New OfficeStringList(_Base.GetAllAnswers().CodesAsArray.ToList)
    End Function

    Public Property QuestionText As String
        Get
            Return _Base.QuestionText
        End Get
        Set(value As String)
            _Base.QuestionText = value
        End Set
    End Property

    Public Property QuestionName As String
        Get
            Return _Base.QuestionName
        End Get
        Set(value As String)
            _Base.QuestionName = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this will set our question to be required...
    ''' </summary>
    ''' <value>True or False</value>
    ''' <returns>Returns if our question is required</returns>
    Public Property Required As Boolean
        Get
            Return _Base.Required
        End Get
        Set(value As Boolean)
            _Base.Required = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this will set our question to be discriminated...
    ''' </summary>
    ''' <value>True or False</value>
    ''' <returns>Returns if our question is discriminated</returns>
    Public Property Discriminate As Boolean
        Get
            Return _Base.Discriminate
        End Get
        Set(value As Boolean)
            _Base.Discriminate = value
        End Set
    End Property

    Public Property DuplicateReturn As String
        Get
            Return _Base.DuplicateReturn
        End Get
        Set(value As String)
            _Base.DuplicateReturn = value
        End Set
    End Property

    Public Property MultsReturn As String
        Get
            Return _Base.MultsReturn
        End Get
        Set(value As String)
            _Base.MultsReturn = value
        End Set
    End Property

    Public Property BlanksReturn As String
        Get
            Return _Base.BlanksReturn
        End Get
        Set(value As String)
            _Base.BlanksReturn = value
        End Set
    End Property

    Public Property BlanksFlag As OfficeTemplate.rooBlanksFlag
        Get
            Return _Base.BlanksFlag
        End Get
        Set(value As OfficeTemplate.rooBlanksFlag)
            _Base.BlanksFlag = value
        End Set
    End Property

    Public Property ErrorReturn As String
        Get
            Return _Base.ErrorReturn
        End Get
        Set(value As String)
            _Base.ErrorReturn = value
        End Set
    End Property

    Public Property Tally As Boolean
        Get
            Return _Base.IsTallied
        End Get
        Set(value As Boolean)
            _Base.IsTallied = value
        End Set
    End Property

    ''' <summary>
    ''' Correct, Incorrect, NoResponse and SubjectivePoints act on the same Points object that the
    ''' Points property wraps, so a change made through either path is visible through the other.
    ''' </summary>
    Public Property Correct As Double
        Get
            Return _Base.Points.CorrectResponse
        End Get
        Set(value As Double)
            _Base.Points.CorrectResponse = value
        End Set
    End Property

    Public Property Incorrect As Double
        Get
            Return _Base.Points.IncorrectResponse
        End Get
        Set(value As Double)
            _Base.Points.IncorrectResponse = value
        End Set
    End Property

    Public Property NoResponse As Double
        Get
            Return _Base.Points.NoResponse
        End Get
        Set(value As Double)
            _Base.Points.NoResponse = value
        End Set
    End Property

    Public Property SubjectivePoints As Double
        Get
            Return _Base.Points.SubjectiveMaximum
        End Get
        Set(value As Double)
            _Base.Points.SubjectiveMaximum = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps the question's own points object, not a copy, so setting values on the returned
    ''' OfficeQuestionPoints changes this question's scoring.
    ''' </summary>
    Public ReadOnly Property Points As OfficeQuestionPoints
        Get
            Return New OfficeQuestionPoints(_Base.Points)
        End Get
    End Property

    Public Property Key As String
        Get
            Return _Base.Key
        End Get
        Set(value As String)
            _Base.Key = value
        End Set
    End Property

    Public Property NAChoice As Integer
        Get
            Return _Base.NAChoice
        End Get
        Set(value As Integer)
            _Base.NAChoice = value
        End Set
    End Property

    Public Property RespondentID As Boolean
        Get
            Return _Base.RespondentID
        End Get
        Set(value As Boolean)
            _Base.RespondentID = value
        End Set
    End Property

    Public ReadOnly Property IsGradedOrSubjective As Boolean
        Get
            Return _Base.IsGradedOrSubjective
        End Get
    End Property

    Public Property Grade As Boolean
        Get
            Return _Base.IsGradedObjective
        End Get
        Set(value As Boolean)
            _Base.IsGradedObjective = value
        End Set
    End Property

    Public Property SubjectiveField As Boolean
        Get
            Return _Base.IsGradedSubjective
        End Get
        Set(value As Boolean)
            _Base.IsGradedSubjective = value
        End Set
    End Property

    Public Property Rubric As Boolean
        Get
            Return _Base.IsGradedRubric
        End Get
        Set(value As Boolean)
            _Base.IsGradedRubric = value
        End Set
    End Property

    Public Property ExtraCredit As Boolean
        Get
            Return _Base.IsExtraCredit
        End Get
        Set(value As Boolean)
            _Base.IsExtraCredit = value
        End Set
    End Property

    Public Property MinMultsAllowed As OfficeTemplate.rooOMRMults
        Get
            Return _Base.MinMultsAllowed
        End Get
        Set(value As OfficeTemplate.rooOMRMults)
            _Base.MinMultsAllowed = value
        End Set
    End Property

    Public Property MultsAllowed As OfficeTemplate.rooOMRMults
        Get
            Return _Base.MultsAllowed
        End Get
        Set(value As OfficeTemplate.rooOMRMults)
            _Base.MultsAllowed = value
        End Set
    End Property

    Public Property Tag As String
        Get
            Return _Base.Tag
        End Get
        Set(value As String)
            _Base.Tag = value
        End Set
    End Property

    Public Property IDType As OfficeTemplate.rooIDType
        Get
            Return _Base.IDType
        End Get
        Set(value As OfficeTemplate.rooIDType)
            _Base.IDType = value
        End Set
    End Property

    Public Property IDValue As String
        Get
            Return _Base.IDValue
        End Get
        Set(value As String)
            _Base.IDValue = value
        End Set
    End Property

    Public Property IDAdd As Boolean
        Get
            Return _Base.IDAdd
        End Get
        Set(value As Boolean)
            _Base.IDAdd = value
        End Set
    End Property

    Public Property TestVersionID As Boolean
        Get
            Return _Base.IsTestVersionIdentifier
        End Get
        Set(value As Boolean)
            _Base.IsTestVersionIdentifier = value
        End Set
    End Property

    Public ReadOnly Property Schema(Optional refresh As Boolean = False) As String
        Get
            Return _Base.Schema(refresh)
        End Get
    End Property

    Public ReadOnly Property IsDBReturn As Boolean
        Get
            Return _Base.IsDBReturn
        End Get
    End Property

    Public ReadOnly Property IsDBLookup As Boolean
        Get
            Return _Base.IsDBLookup
        End Get
    End Property

    ''' <summary>
    ''' Clone and Copy each wrap the new Question produced by the base; Copy keeps the key unless
    ''' keepKey is False.
    ''' </summary>
    Public Function Clone() As OfficeQuestion
        Return New OfficeQuestion(_Base.Clone())
    End Function

    Public Function Copy(Optional keepKey As Boolean = True) As OfficeQuestion
        Return New OfficeQuestion(_Base.Copy(keepKey))
    End Function

    ''' <summary>
    ''' The Nothing check lets Free be called more than once; the second call does nothing.
    ''' </summary>
    Public Sub Free()
        If _Base IsNot Nothing Then
            _Base.Dispose()
            _Base = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds a new answer set from parallel lists and replaces the question's answers with it. A
    ''' codes list that is Nothing or has no items counts as no codes. Example: choices A, B, C with
    ''' no codes give codes 1, 2, 3; with codes "10", "20", "x", Val yields 10, 20 and 0.
    ''' </summary>
    Public Function SetAllChoicesAndCodes(choices As OfficeStringList, Optional codes As OfficeStringList = Nothing) As Boolean
        If choices Is Nothing Then Throw New ArgumentNullException("choices")
        Dim hasCodes As Boolean = (codes IsNot Nothing AndAlso codes.HasAny)

        If hasCodes Then
            ' Each choice is paired with the code at the same position, so the two lists must be
            ' the same length.
            If choices.Count <> codes.Count Then
                Throw New ArgumentOutOfRangeException()
            End If
        End If

        Dim ans As New Answers

        ' Walks the lists from 1 to Count, treating Item as one-based; an empty choices list skips
        ' the loop and passes an empty Answers on.
        For i = 1 To choices.Count
            If hasCodes Then
                ans.Add(New Answer(choices.Item(i), Val(codes.Item(i))))
            Else
                ans.Add(New Answer(choices.Item(i), CDbl(i)))
            End If
        Next

        ' The Boolean result is whatever the question's SetAllAnswers reports.
        Return _Base.SetAllAnswers(ans)
    End Function

    Public Function SetAllAnswers(answers As OfficeAnswers) As Boolean
        ' Hands over the Answers held inside the OfficeAnswers, so that object becomes the
        ' question's answer set instead of being rebuilt.
        Return _Base.SetAllAnswers(answers.Base)
    End Function

    ''' <summary>
    ''' Returns the same result as AllAnswers; both wrap _Base.GetAllAnswers.
    ''' </summary>
    Public Function GetAllAnswers() As OfficeAnswers
        Return New OfficeAnswers(_Base.GetAllAnswers())
    End Function

    Public Function GetTriggerQuestion() As OfficeQuestion
        ' Returns Nothing when the question has no trigger question, rather than wrapping a null.
        Dim q As Question = _Base.GetTriggerQuestion
        If q Is Nothing Then Return Nothing
        Return New OfficeQuestion(q)
    End Function

    ''' <summary>
    ''' The base indexes are zero-based and one is added for COM callers, so a base index of 0 is
    ''' returned as 1. templateBased picks the template-based index over the plain one.
    ''' </summary>
    Public Function ReturnIndex(Optional templateBased As Boolean = False) As Integer
        If templateBased Then
            Return _Base.ReturnTemplateBasedIndex + 1
        Else
            Return _Base.ReturnIndex + 1
        End If
    End Function

    Public Function ReturnPageBasedIndex() As Integer
        Return _Base.ReturnPageBasedIndex + 1
    End Function

    Public Function ReturnTemplateBasedIndex() As Integer
        Return _Base.ReturnTemplateBasedIndex + 1
    End Function

    Public Property NAChoiceAll As Integer

        Get
            ' One-based on the COM side: setting 3 stores 2 in the question, and a stored 2 reads
            ' back as 3.
            Return _Base.GetNAChoiceAll + 1
        End Get
        Set(value As Integer)
            value -= 1
            _Base.SetNAChoiceAll(value)
        End Set

    End Property

    ''' <summary>
    ''' The four ByRef arguments receive whatever row and column bounds the question's Plot writes
    ''' into them.
    ''' </summary>
    Public Function Plot(ByRef startRow As Integer, ByRef endRow As Integer, ByRef startCol As Integer, ByRef endCol As Integer) As Boolean
        Return _Base.Plot(startRow, endRow, startCol, endCol)
    End Function

    ''' <summary>
    ''' Finds a bubble's bounds from a one-based column and row given relative to this question.
    ''' After conversion to zero-based, the question's index within its field is added along the
    ''' field's direction, so in a horizontal field index 2 turns caller (1, 1) into column 0, row
    ''' 2.
    ''' </summary>
    Public Function LocateBubble(colIndex As Integer, rowIndex As Integer, ByRef top As Integer, ByRef left As Integer, ByRef bottom As Integer, ByRef right As Integer) As Boolean

        colIndex -= 1
        rowIndex -= 1

        Dim index As Integer = _Base.ReturnIndex
        If index > 0 Then
            ' The offset goes to the row for a horizontal field and to the column for a vertical
            ' one; any other orientation leaves both values unchanged.
            Select Case Questions.Field.Orientation
                Case OfficeTemplate.rooFieldOrientation.Horizontal
                    rowIndex += index
                Case OfficeTemplate.rooFieldOrientation.Vertical
                    colIndex += index
            End Select
        End If

        ' DirectCast throws InvalidCastException if the parent field is not an OMRField; the
        ' bounds come back through the ByRef arguments.
        Return DirectCast(_Base.Questions.Field, OMRField).LocateBubble(colIndex, rowIndex, top, left, bottom, right, 100, 0)
    End Function

    ''' <summary>
    ''' The four ByRef arguments receive the question's bounding box as set by the base Locate.
    ''' </summary>
    Public Function Locate(ByRef top As Integer, ByRef left As Integer, ByRef bottom As Integer, ByRef right As Integer) As Boolean
        Return _Base.Locate(top, left, bottom, right)
    End Function

#End Region

End Class
