' Holds one answer-key question: its descriptive text, its grading flags, the answers and correct
' answers it owns, its linked objectives, and the labels and numeric codes used when reporting
' responses. Every text setter passes its input through CleanString, so text stored that way is
' never null and never holds carriage returns or line feeds. The two graded-flag setters keep
' IsGradedObjective and IsGradedSubjective from both being true. The nested QuestionPoints keeps
' fixed point values plus subjective points keyed by version ID, which RefreshSubjectivePoints can
' spread across a list of versions. Index finds the question's position in a Questions list, and
' Copy builds a duplicate whose objective list is refilled from this one.
Option Strict On
Option Explicit On
Option Infer Off


#Region "Class: Question"
<Serializable()> _
Public Class Question

#Region "Declarations"

#Region "Private"

' Text Properties:
Private _Name As String = String.Empty
''' <summary>
''' These text fields start as String.Empty and are changed only through setters that run
''' CleanString, so they stay non-null.
''' </summary>
Private _Text As String = String.Empty
Private _Difficulty As String = String.Empty
Private _Reference As String = String.Empty
Private _Topic As String = String.Empty
Private _Keywords As String = String.Empty
Private _Miscellaneous As String = String.Empty
Private _Notes As String = String.Empty

' Marking:
Private _IsGradedObjective As Boolean
''' <summary>
''' The setters of these two flags keep them from both being true.
''' </summary>
Private _IsGradedSubjective As Boolean

''' <summary>
''' Answers is built with this question as its argument, so each Question starts with a collection
''' tied to itself. A collection assigned later through the Answers property is stored exactly as
''' given.
''' </summary>
Private _Answers As New Answers(Me)
Private _CorrectAnswers As New CorrectAnswers
Private _Objectives As List(Of Objective) = New List(Of Objective)

Private _IsPartialCredit As Boolean
Private _IsAnyCorrectAnswerAccepted As Boolean
Private _IsVersionIdentifier As Boolean
Private _IsTallied As Boolean
Private _IsExtraCredit As Boolean
Private _IsRespondentTracker As Boolean

' Report options
Private _DataType As ReportDataType = ReportDataType.Text
''' <summary>
''' Labels come from the project resources. The numeric codes default to -1, -2 and -3, so the three
''' response outcomes stay distinct from each other. NotApplicableResponseValue has no initializer
''' and starts at 0.
''' </summary>
Private _MissingResponseText As String = My.Resources.Resources.LabelMissingResponse
Private _MissingResponseValue As Double = -1.0
Private _NoResponseText As String = My.Resources.Resources.LabelNoResponse
Private _NoResponseValue As Double = -2.0
Private _MultipleResponsesText As String = My.Resources.Resources.LabelMultipleResponses
Private _MultipleResponsesValue As Double = -3.0
Private _NotApplicableResponseValue As Integer
Private _Points As New QuestionPoints
''' <summary>
''' The graph bounds and the benchmark stay at Key.RQSValue.Undefined until a caller assigns them.
''' </summary>
Private _GraphMinValue As Double = Key.RQSValue.Undefined
Private _GraphMaxValue As Double = Key.RQSValue.Undefined
Private _Benchmark As Double = Key.RQSValue.Undefined

Private _MaxSelectedAnswers As Key.RQSMultiplesPermitted = Key.RQSMultiplesPermitted.None
''' <summary>
''' Each new instance gets a fresh GUID string. The ID setter stores any value unchecked, so IDs
''' stay unique only while callers keep them so.
''' </summary>
Private _ID As String = System.Guid.NewGuid.ToString

#End Region

#End Region

#Region "Properties"


Public Property Answers() As Answers
    Get
        Return _Answers
    End Get
    Set(ByVal AnswersValue As Answers)
        _Answers = AnswersValue
    End Set
End Property

Public Property CorrectAnswers() As CorrectAnswers
    Get
        Return _CorrectAnswers
    End Get
    Set(ByVal CorrectAnswersValue As CorrectAnswers)
        _CorrectAnswers = CorrectAnswersValue
    End Set
End Property

Public Property Objectives() As List(Of Objective)
    Get
        Return _Objectives
    End Get
    Set(ByVal objectivesValue As List(Of Objective))
        _Objectives = objectivesValue
    End Set
End Property

Public Property IsPartialCredit() As Boolean
    Get
        Return _IsPartialCredit
    End Get
    Set(ByVal Value As Boolean)
        _IsPartialCredit = Value
    End Set
End Property

Public Property IsGradedObjective() As Boolean
    Get
        Return _IsGradedObjective
    End Get
    Set(ByVal value As Boolean)
        ' A true value here always clears IsGradedSubjective. A false value changes only this
        ' flag, so both graded flags can be false at the same time.
        _IsGradedObjective = value
        'They are mutually exclusive
        If (value = True) Then
            If (_IsGradedSubjective = True) Then
                _IsGradedSubjective = False
            End If
        End If
    End Set
End Property


Public Property IsGradedSubjective() As Boolean
    Get
        Return _IsGradedSubjective
    End Get
    Set(ByVal value As Boolean)
        ' This mirrors IsGradedObjective: true clears the objective flag, while false leaves it as
        ' it is.
        _IsGradedSubjective = value
        'They are mutually exclusive
        If (value = True) Then
            If (_IsGradedObjective = True) Then
                _IsGradedObjective = False
            End If
        End If
    End Set
End Property

Public Property IsAnyCorrectAnswerAccepted() As Boolean
    Get
        Return _IsAnyCorrectAnswerAccepted
    End Get
    Set(ByVal AnyCorrectAnswerAccepted As Boolean)
        _IsAnyCorrectAnswerAccepted = AnyCorrectAnswerAccepted
    End Set
End Property

Public Property IsVersionIdentifier() As Boolean
    Get
        Return _IsVersionIdentifier
    End Get
    Set(ByVal VersionIdentifier As Boolean)
        _IsVersionIdentifier = VersionIdentifier
    End Set
End Property

Public Property IsTallied() As Boolean
    Get
        Return _IsTallied
    End Get
    Set(ByVal AnswerValue As Boolean)
        _IsTallied = AnswerValue
    End Set
End Property

Public Property IsExtraCredit() As Boolean
    Get
        Return _IsExtraCredit
    End Get
    Set(ByVal ExtraCreditValue As Boolean)
        _IsExtraCredit = ExtraCreditValue
    End Set
End Property

Public Property IsRespondentTracker() As Boolean
    Get
        Return _IsRespondentTracker
    End Get
    Set(ByVal RespondentTrackerValue As Boolean)
        _IsRespondentTracker = RespondentTrackerValue
    End Set
End Property

Public Property DataType() As ReportDataType
    Get
        Return _DataType
    End Get
    Set(ByVal dt As ReportDataType)
        _DataType = dt
    End Set
End Property

Public Property MissingResponseText() As String
    Get
        Return _MissingResponseText
    End Get
    Set(ByVal value As String)
        _MissingResponseText = value
    End Set
End Property

Public Property MissingResponseValue() As Double
    Get
        Return _MissingResponseValue
    End Get
    Set(ByVal value As Double)
        _MissingResponseValue = value
    End Set
End Property

Public Property NoResponseText() As String
    Get
        Return _NoResponseText
    End Get
    Set(ByVal value As String)
        _NoResponseText = value
    End Set
End Property

Public Property NoResponseValue() As Double
    Get
        Return _NoResponseValue
    End Get
    Set(ByVal value As Double)
        _NoResponseValue = value
    End Set
End Property

Public Property MultipleResponsesText() As String
    Get
        Return _MultipleResponsesText
    End Get
    Set(ByVal value As String)
        _MultipleResponsesText = value
    End Set
End Property

Public Property MultipleResponsesValue() As Double
    Get
        Return _MultipleResponsesValue
    End Get
    Set(ByVal value As Double)
        _MultipleResponsesValue = value
    End Set
End Property

Public Property NotApplicableResponseValue() As Integer
    Get
        Return _NotApplicableResponseValue
    End Get
    Set(ByVal value As Integer)
        _NotApplicableResponseValue = value
    End Set
End Property

Public Property Points() As QuestionPoints
    Get
        Return _Points
    End Get
    Set(ByVal value As QuestionPoints)
        _Points = value
    End Set
End Property

Public Property GraphMinValue() As Double
    Get
        Return _GraphMinValue
    End Get
    Set(ByVal Value As Double)
        _GraphMinValue = Value
    End Set
End Property

Public Property GraphMaxValue() As Double
    Get
        Return _GraphMaxValue
    End Get
    Set(ByVal Value As Double)
        _GraphMaxValue = Value
    End Set
End Property

Public Property Benchmark() As Double
    Get
        Return _Benchmark
    End Get
    Set(ByVal Value As Double)
        _Benchmark = Value
    End Set
End Property

Public Property MaxSelectedAnswers() As Key.RQSMultiplesPermitted
    Get
        Return _MaxSelectedAnswers
    End Get
    Set(ByVal RQSMultiplesPermitted As Key.RQSMultiplesPermitted)
        _MaxSelectedAnswers = RQSMultiplesPermitted
    End Set
End Property

Public Property Difficulty() As String
    Get
        Return _Difficulty
    End Get
    Set(ByVal value As String)
        ' Difficulty and every text property below store CleanString's result, not the raw value,
        ' so reading a property back can differ from what was assigned.
        _Difficulty = CleanString(value)
    End Set
End Property

Public Property Miscellaneous() As String
    Get
        Return _Miscellaneous
    End Get
    Set(ByVal value As String)
        _Miscellaneous = CleanString(value)
    End Set
End Property

Public Property Keywords() As String
    Get
        Return _Keywords
    End Get
    Set(ByVal value As String)
        _Keywords = CleanString(value)
    End Set
End Property

Public Property Reference() As String
    Get
        Return _Reference
    End Get
    Set(ByVal value As String)
        _Reference = CleanString(value)
    End Set
End Property

Public Property Topic() As String
    Get
        Return _Topic
    End Get
    Set(ByVal value As String)
        _Topic = CleanString(value)
    End Set
End Property

Public Property Notes() As String
    Get
        Return _Notes
    End Get
    Set(ByVal value As String)
        _Notes = CleanString(value)
    End Set
End Property

Public Property Name() As String
    Get
        Return _Name
    End Get
    Set(ByVal value As String)
        _Name = CleanString(value)
    End Set
End Property

Public Property Text() As String
    Get
        Return _Text
    End Get
    Set(ByVal value As String)
        _Text = CleanString(value)
    End Set
End Property

Public Property ID() As String
    Get
        Return _ID
    End Get
    Set(ByVal value As String)
        _ID = value
    End Set
End Property

#End Region

#Region "Methods"

''' <summary>
''' Null or empty input becomes String.Empty. Otherwise CR LF pairs are first turned into
''' Environment.NewLine, and then every remaining LF and CR becomes a space. Where
''' Environment.NewLine is itself CR LF, the first replacement changes nothing: "A" &amp; vbCrLf
''' &amp; "B" ends up as "A  B", with two spaces.
''' </summary>
Private Function CleanString(ByVal sValue As String) As String
    If Not String.IsNullOrEmpty(sValue) Then
        Return sValue.Replace(vbCrLf, Environment.NewLine).Replace(Chr(10), " "c).Replace(Chr(13), " "c)
    Else
        Return String.Empty
    End If
End Function

''' <summary>
''' Walks the list in order and returns the zero-based position of the first entry equal to this
''' question. It returns -1 when the list is Nothing or holds no match. For example, if this
''' question is the third entry, the result is 2.
''' </summary>
Public Function Index(ByVal oAllQuestions As Questions) As Integer
    Try
        Dim idx As Integer = -1

        If Not (oAllQuestions Is Nothing) Then
            Dim q As Integer
            For Each CurQ As Question In oAllQuestions
                ' Matching relies on Equals, so the result follows whatever equality Question has.
                ' The counter q advances only after a mismatch, which keeps it equal to the
                ' current position.
                If (CurQ.Equals(Me)) Then
                    idx = q
                    Exit For
                End If
                q += 1
            Next
        End If

        Return idx

    Catch ex As Exception

        Throw
    End Try

End Function

''' <summary>
''' Copies through Utilities.Copy, then rebuilds the copy's Objectives from this question's.
''' Clearing first keeps the refill from stacking on top of whatever the copy already held.
''' </summary>
Public Function Copy() As Question
    Try
        ' Everything that is not on the objective list comes from Utilities.Copy unchanged.
        Dim qNew As Question = Utilities.Copy(Me)
        qNew.Objectives.Clear()
        ' After this line the copy's list holds this question's objectives, in the same order.
        qNew.Objectives.AddRange(Me.Objectives)
        Return qNew

    Catch ex As Exception
        Throw
    End Try
End Function

#End Region

#Region "Nested Classes"
''' <summary>
''' Holds the point values for one question: fixed amounts for non-response, correct and incorrect
''' outcomes, plus subjective amounts stored separately for each version.
''' </summary>
<Serializable()> _
Public Class QuestionPoints
#Region "Declarations"

#Region "Private"

    ''' <summary>
    ''' Keys are version IDs. Only the indexer and the two methods below change this dictionary.
    ''' </summary>
    Private oSubjectivePoints As New Dictionary(Of String, Double)
    Private _NonResponse As Double
    Private _CorrectResponse As Double
    Private _IncorrectResponse As Double

#End Region

#End Region

#Region "Properties"

    Public Property NonResponse() As Double
        Get
            Return _NonResponse
        End Get
        Set(ByVal ObjectiveBlankValue As Double)
            _NonResponse = ObjectiveBlankValue
        End Set
    End Property

    Public Property CorrectResponse() As Double
        Get
            Return _CorrectResponse
        End Get
        Set(ByVal ObjectiveRightValue As Double)
            _CorrectResponse = ObjectiveRightValue
        End Set
    End Property

    Public Property IncorrectResponse() As Double
        Get
            Return _IncorrectResponse
        End Get
        Set(ByVal ObjectiveWrongValue As Double)
            _IncorrectResponse = ObjectiveWrongValue
        End Set
    End Property

    ''' <summary>
    ''' The getter returns 0.0 for a version with no entry, so reading never adds a key. The setter
    ''' adds the key or overwrites it. A Nothing key makes the Dictionary throw
    ''' ArgumentNullException.
    ''' </summary>
    Default Public Property SubjectiveResponse(ByVal VersionID As String) As Double
        Get
            If oSubjectivePoints.ContainsKey(VersionID) Then
                Return oSubjectivePoints(VersionID)
            Else
                Return 0.0
            End If
        End Get
        Set(ByVal value As Double)
            If Not oSubjectivePoints.ContainsKey(VersionID) Then
                oSubjectivePoints.Add(VersionID, value)
            Else
                oSubjectivePoints(VersionID) = value
            End If
        End Set
    End Property

#End Region

#Region "Methods"
    Public Sub ClearSubjectivePoints()
        oSubjectivePoints.Clear()
    End Sub

    ''' <summary>
    ''' Uses the first version's points as the value for every version. For example, with stored
    ''' {v1: 5, v2: 3} and versions [v1, v2, v3], the result is {v1: 5, v2: 5, v3: 5}. If the list
    ''' is empty, or the first version has no entry, nothing changes.
    ''' </summary>
    Public Sub RefreshSubjectivePoints(ByVal oVersions As Versions)
        Try
            ' Passing Nothing for oVersions raises a NullReferenceException here, which the Catch
            ' rethrows.
            If oVersions.Count > 0 Then
                If (oSubjectivePoints.ContainsKey(oVersions(0).ID)) Then
                    Dim PointsValue As Double = oSubjectivePoints(oVersions(0).ID)
                    ' The dictionary is cleared before refilling, so entries for versions no
                    ' longer in the list are dropped. If the list holds a duplicate ID, Add throws
                    ' partway through and leaves the dictionary only partly refilled.
                    oSubjectivePoints.Clear()
                    For Each ver As Version In oVersions
                        oSubjectivePoints.Add(ver.ID, PointsValue)
                    Next
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

End Class
#End Region

#Region "Enums"

''' <summary>
''' Report data type
''' </summary>
Public Enum ReportDataType
    ''' <summary>
    ''' Question.DataType starts as Text, not Undefined.
    ''' </summary>
    Undefined = 0
    Numeric = 1
    Text = 2
End Enum

#End Region

End Class

#End Region
