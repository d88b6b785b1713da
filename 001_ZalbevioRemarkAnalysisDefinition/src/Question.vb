Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis

''' <summary>
''' Gives COM clients read and write access to a question definition by wrapping a
''' Zalbevio.Remark.Analysis.Question and forwarding each property to it. Scalar settings such as
''' name, text, benchmark and the blank, missing and multiple-answer texts and values pass straight
''' through. Each read of a collection property builds a new COM wrapper around the matching base
''' collection. Copy and AssignCorrectAnswers also delegate to the base, and Dispose releases the
''' base question on the first explicit call. The ComClass GUID constants give the class, its
''' interface and its events fixed COM identities.
''' </summary>
<ComClass(Question.ClassId, Question.InterfaceId, Question.EventsId)> _
Public Class Question
    Implements IDisposable

    Public Const ClassId As String = "ad525d12-41dc-41b8-9f1a-a9ae2741e80d"
    Public Const InterfaceId As String = "1ba03690-cdf6-4319-99f7-25461b1cb007"
    Public Const EventsId As String = "13cc06b9-ff41-40a5-9841-94d8ebebad9d"

#Region "CTOR"
    Public Sub New()
        Me.New(New Zalbevio.Remark.Analysis.Question)
    End Sub

    ''' <summary>
    ''' Stores the given question by reference, so every change made through this wrapper lands on
    ''' that shared base instance.
    ''' </summary>
    Public Sub New(question As Zalbevio.Remark.Analysis.Question)
        _Base = question
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Hidden from COM so that only code in this assembly can reach the underlying question; its
    ''' backing field _Base is set once in the constructor.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.Question

    ''' <summary>
    ''' Each read builds a new Properties wrapper around the base collection, so two reads return
    ''' different objects that forward to the same base result.
    ''' </summary>
    Public ReadOnly Property Properties As Properties
        Get
            Return New Interop.Properties(Me._Base.Properties)
        End Get
    End Property

    Public Property Name As String
        Get
            Return _Base.Name
        End Get
        Set(value As String)
            _Base.Name = value
        End Set
    End Property

    Public Property Benchmark As Double
        Get
            Return _Base.Benchmark
        End Get
        Set(value As Double)
            _Base.Benchmark = value
        End Set
    End Property

    ''' <summary>
    ''' Like Properties, every read allocates a new wrapper; callers making several calls should
    ''' keep one reference rather than read the property again.
    ''' </summary>
    Public ReadOnly Property Groups As QuestionGroups
        Get
            Return New QuestionGroups(_Base.Groups)
        End Get
    End Property

    Public ReadOnly Property Points As QuestionPoints
        Get
            Return New QuestionPoints(_Base.Points)
        End Get
    End Property

    Public ReadOnly Property Answers As Answers
        Get
            Return New Answers(_Base.Answers)
        End Get
    End Property

    Public ReadOnly Property CorrectAnswers As CorrectAnswers
        Get
            Return New CorrectAnswers(_Base.CorrectAnswers)
        End Get
    End Property

    Public Property Text As String
        Get
            Return _Base.Text
        End Get
        Set(value As String)
            _Base.Text = value
        End Set
    End Property

    ''' <summary>
    ''' True when either flag is set: with IncludeGrade False and SubjectiveField True the result is
    ''' True, and only both False gives False.
    ''' </summary>
    Public ReadOnly Property IsGradedOrSubjective As Boolean
        Get
            Return _Base.IncludeGrade OrElse _Base.SubjectiveField
        End Get
    End Property

    Public Property IncludeGrade As Boolean
        Get
            Return _Base.IncludeGrade
        End Get
        Set(value As Boolean)
            _Base.IncludeGrade = value
        End Set
    End Property

    Public Property IncludeTally As Boolean
        Get
            Return _Base.IncludeTally
        End Get
        Set(value As Boolean)
            _Base.IncludeTally = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the base enum type Key.RQSDataType directly, so COM clients see that enum as the
    ''' type of this property.
    ''' </summary>
    Public Property DataType As Key.RQSDataType
        Get
            Return _Base.DataType
        End Get
        Set(value As Key.RQSDataType)
            _Base.DataType = value
        End Set
    End Property

    Public Property MultipleText As String
        Get
            Return _Base.MultipleText
        End Get
        Set(value As String)
            _Base.MultipleText = value
        End Set
    End Property

    Public Property MultipleValue As Double
        Get
            Return _Base.MultipleValue
        End Get
        Set(value As Double)
            _Base.MultipleValue = value
        End Set
    End Property

    Public Property BlankText As String
        Get
            Return _Base.BlankText
        End Get
        Set(value As String)
            _Base.BlankText = value
        End Set
    End Property

    Public Property BlankValue As Double
        Get
            Return _Base.BlankValue
        End Get
        Set(value As Double)
            _Base.BlankValue = value
        End Set
    End Property

    Public Property MissingText As String
        Get
            Return _Base.MissingText
        End Get
        Set(value As String)
            _Base.MissingText = value
        End Set
    End Property

    Public Property MissingValue As Double
        Get
            Return _Base.MissingValue
        End Get
        Set(value As Double)
            _Base.MissingValue = value
        End Set
    End Property

    ''' <summary>
    ''' Integer, unlike BlankValue and MissingValue, which are Double.
    ''' </summary>
    Public Property NAValue As Integer
        Get
            Return _Base.NAValue
        End Get
        Set(value As Integer)
            _Base.NAValue = value
        End Set
    End Property

    Public Property MultiplesPermitted As Integer
        Get
            Return _Base.MultiplesPermitted
        End Get
        Set(value As Integer)
            _Base.MultiplesPermitted = value
        End Set
    End Property

    Public Property IDField As Boolean
        Get
            Return _Base.IDField
        End Get
        Set(value As Boolean)
            _Base.IDField = value
        End Set
    End Property

    Public Property SubjectiveField As Boolean
        Get
            Return _Base.SubjectiveField
        End Get
        Set(value As Boolean)
            _Base.SubjectiveField = value
        End Set
    End Property

    Public Property CorrectAnd As Boolean
        Get
            Return _Base.CorrectAnd
        End Get
        Set(value As Boolean)
            _Base.CorrectAnd = value
        End Set
    End Property

    Public Property Difficulty As String
        Get
            Return _Base.Difficulty
        End Get
        Set(value As String)
            _Base.Difficulty = value
        End Set
    End Property

    Public Property Reference As String
        Get
            Return _Base.Reference
        End Get
        Set(value As String)
            _Base.Reference = value
        End Set
    End Property

    Public Property Topic As String
        Get
            Return _Base.Topic
        End Get
        Set(value As String)
            _Base.Topic = value
        End Set
    End Property

    Public Property Keywords As String
        Get
            Return _Base.Keywords
        End Get
        Set(value As String)
            _Base.Keywords = value
        End Set
    End Property

    Public Property Miscellaneous As String
        Get
            Return _Base.Miscellaneous
        End Get
        Set(value As String)
            _Base.Miscellaneous = value
        End Set
    End Property

    Public Property Notes As String
        Get
            Return _Base.Notes
        End Get
        Set(value As String)
            _Base.Notes = value
        End Set
    End Property

    Public Property ExtraCredit As Boolean
        Get
            Return _Base.ExtraCredit
        End Get
        Set(value As Boolean)
            _Base.ExtraCredit = value
        End Set
    End Property

    Public Property PartialCredit As Boolean
        Get
            Return _Base.PartialCredit
        End Get
        Set(value As Boolean)
            _Base.PartialCredit = value
        End Set
    End Property

    ''' <summary>
    ''' Counts by building a CorrectAnswers wrapper through the property above and reading its
    ''' Count, so each read allocates a wrapper.
    ''' </summary>
    Public ReadOnly Property NumCorrect As Integer
        Get
            Return Me.CorrectAnswers.Count
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Wraps the base Copy result in a new wrapper, so the returned object is never this one.
    ''' </summary>
    Public Function Copy() As Question
        Return New Question(_Base.Copy)
    End Function

    ''' <summary>
    ''' Passes all three arguments to the base unchanged; with only the answers string given, points
    ''' arrive as Nothing and reset as True.
    ''' </summary>
    Public Sub AssignCorrectAnswers(correctAnswersDelimited As String, Optional correctAnswerPointsDelimited As String = Nothing, Optional reset As Boolean = True)
        _Base.AssignCorrectAnswers(correctAnswersDelimited, correctAnswerPointsDelimited, reset)
    End Sub
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose call so later calls skip disposing the base.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' The base is disposed only on the first call and only when disposing is True; the flag is set
    ''' either way, so a call with False also stops any later disposal of the base.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me._Base.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already released the base, so finalization is suppressed for this
        ' object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
