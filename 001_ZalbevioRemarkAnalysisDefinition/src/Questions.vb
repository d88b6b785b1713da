Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis
''' <summary>
''' Registered COM clients bind to these GUIDs, so they must stay fixed. Unlike QuestionGroups, this
''' class does not implement IDisposable and has no Add or Remove, so scripts cannot release it or
''' change its membership through it.
''' </summary>
<ComClass(Questions.ClassId, Questions.InterfaceId, Questions.EventsId)>
Public Class Questions
    Public Const ClassId As String = "fe3932ae-d049-4e10-8854-f2b3258d8408"
    Public Const InterfaceId As String = "96de23e6-b861-48dc-a953-776fffefab95"
    Public Const EventsId As String = "5623c35c-9ae1-4eb3-b784-e449496088a6"

    ''' <summary>
    ''' Every member forwards to this engine collection, so edits made through Item or Properties
    ''' change the engine's questions directly.
    ''' </summary>
    Private _Base As Zalbevio.Remark.Analysis.Questions
    Sub New()
        Me.New(New Zalbevio.Remark.Analysis.Questions)
    End Sub
    Sub New(questions As Zalbevio.Remark.Analysis.Questions)
        _Base = questions
    End Sub
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.Questions
        Get
            Return _Base
        End Get
    End Property

    Public Property VersionID As String
        Get
            Return _Base.VersionID
        End Get
        Set(value As String)
            _Base.VersionID = value
        End Set
    End Property
    ReadOnly Property Properties As Properties
        Get
            Return New Properties(_Base.Properties)
        End Get
    End Property
    ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property
    ''' <summary>
    ''' Each read builds a new Question wrapper over the engine item, so wrappers from separate
    ''' reads are distinct objects sharing one question.
    ''' </summary>
    Default Property Item(id) As Question
        Get
            Return New Question(_Base(id))
        End Get
        Set(value As Question)
            ' The null check comes before value.Base is read.
            If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
            _Base(id) = value.Base
        End Set
    End Property
    ReadOnly Property Keys As String()
        Get
            Return _Base.Keys
        End Get
    End Property
    ReadOnly Property HasAny As Boolean
        Get
            Return _Base.HasAny
        End Get
    End Property
    ReadOnly Property First As Question
        Get
            Return New Question(_Base.First)
        End Get
    End Property
    ReadOnly Property Last As Question
        Get
            Return New Question(_Base.Last)
        End Get
    End Property
    ReadOnly Property FirstKey As String
        Get
            Return _Base.FirstKey
        End Get
    End Property
    ReadOnly Property LastKey As String
        Get
            Return _Base.LastKey
        End Get
    End Property

    Public Function Exists(ByVal id As Object) As Boolean
        Return _Base.Exists(id)
    End Function
    Public Function KeyFromIndex(ByVal index As Integer) As String
        Return _Base.KeyFromIndex(index)
    End Function

    Public Function Items() As Question()
        Return (From _Item In _Base.Items() Select New Question(_Item)).ToArray
    End Function
    Public Function IndexOf(ByVal id As String) As Integer
        Return _Base.IndexOfKey(id)
    End Function

    ''' <summary>
    ''' Returns a key string rather than a Question. Matching is case-sensitive unless caseSensitive
    ''' is False.
    ''' </summary>
    Public Function Find(name As String, Optional caseSensitive As Boolean = True) As String
        Return _Base.Find(name, caseSensitive)
    End Function

    '// Returns the Number of Objective, Graded, Partial or Subjective questions in the test (only)
    Public Function NumGradedOrSubjective(Optional groupKey As Object = Nothing) As Integer
        Return _Base.NumGradedOrSubjective(groupKey)
    End Function

    '// Returns the questionIDs of the next Objective, Graded, Partial or Subjective question in the test.
    Public Function NextGradedOrSubjective(Optional questionID As Object = Nothing) As String
        Return _Base.NextGradedOrSubjective(questionID)
    End Function

    '// Returns the Number of Objective or Graded questions in the test (only)
    Public Function NumGraded(Optional groupKey As Object = Nothing) As Integer
        Return _Base.NumGraded(groupKey)
    End Function

    '// Returns the questionIDs of the next Objective or Graded question in the test.
    Public Function NextGraded(Optional questionID As Object = Nothing) As String
        Return _Base.NextGraded(questionID)
    End Function

    '// Returns The number of Graded questions that have partial credit!
    Public Function NumPartialCredit(Optional groupKey As Object = Nothing) As Integer
        Return _Base.NumPartialCredit(groupKey)
    End Function

    '// Returns The number of Graded questions that have extra credit!
    Public Function NumExtraCredit(Optional groupKey As Object = Nothing) As Integer
        Return _Base.NumExtraCredit(groupKey)
    End Function

    '//Returns the next question with partial credit
    Public Function NextPartialCredit(Optional questionID As Object = Nothing) As String
        Return _Base.NextPartialCredit(questionID)
    End Function

    '//Returns the next question with Identifier credit
    Public Function NextIDField(Optional questionID As Object = Nothing) As String
        Return _Base.NextIDField(questionID)
    End Function

    '//Returns the next question with extrac credit
    Public Function NextExtraCredit(Optional questionID As Object = Nothing) As String
        Return _Base.NextExtraCredit(questionID)
    End Function

    '// Returns The number of Graded questions that have Identifier credit!
    Public Function NumIDField(Optional groupKey As Object = Nothing) As Integer
        Return _Base.NumIDField(groupKey)
    End Function

    '// Returns theh number of subjective questions!
    Public Function NumSubjective(Optional groupKey As Object = Nothing) As Integer
        Return _Base.NumSubjective(groupKey)
    End Function

    '// Returns the next subjective question
    Public Function NextSubjective(Optional questionID As Object = Nothing) As String
        Return _Base.NextSubjective(questionID)
    End Function

    '// Returns the number of Tallied questions
    Public Function NumTallied(Optional groupKey As Object = Nothing) As Integer
        Return _Base.NumTallied(groupKey)
    End Function

    '//Returns the next Tallied question
    Public Function NextTallied(Optional questionID As Object = Nothing) As String
        Return _Base.NextTallied(questionID)
    End Function

    '//Returns the Possible Objective Score available
    Public Function PossibleObjectivePoints(Optional groupKey As Object = Nothing) As Double
        Return _Base.PossibleObjectivePoints(groupKey)
    End Function

    '//Returns the Possible Subjective Score available
    Public Function PossibleSubjectivePoints(Optional groupKey As Object = Nothing) As Double
        Return _Base.PossibleSubjectivePoints(groupKey)
    End Function

    '//Returns the Possible Extra Credit Score available
    Public Function PossibleExtraCreditPoints(Optional groupKey As Object = Nothing) As Double
        Return _Base.PossibleExtraCreditPoints(groupKey)
    End Function

End Class
