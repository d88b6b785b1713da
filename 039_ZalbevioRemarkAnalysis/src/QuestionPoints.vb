Option Explicit On 

''' <summary>
''' Represents a points item for a question.
''' </summary>
Public Class QuestionPoints

    ''' <summary>
    ''' Holder for credit value when the correct choice is made.
    ''' </summary>
    Private _Correct As Double

    ''' <summary>
    ''' Holder for credit value when the incorrect choice is made.
    ''' </summary>
    Private _Incorrect As Double

    ''' <summary>
    ''' Holder for credit value when no response is made.
    ''' </summary>
    Private _NoResponse As Double

    ''' <summary>
    ''' -999 is the default for both range bounds, and Reset restores it. Question.Benchmark uses
    ''' the same number as its default.
    ''' </summary>
    Private _RangeMin As Double = Key.RQSValue.Undefined

    Private _RangeMax As Double = Key.RQSValue.Undefined

#Region "Property Declarations"

    Public Property Correct() As Double
        Get
            Return _Correct
        End Get
        Set(ByVal value As Double)
            _Correct = value
        End Set
    End Property

    Public Property Incorrect() As Double
        Get
            Return _Incorrect
        End Get
        Set(ByVal value As Double)
            _Incorrect = value
        End Set
    End Property

    Public Property NoResponse() As Double
        Get
            Return _NoResponse
        End Get
        Set(ByVal value As Double)
            _NoResponse = value
        End Set
    End Property

    Public Property RangeMin() As Double
        Get
            Return _RangeMin
        End Get
        Set(ByVal value As Double)
            _RangeMin = value
        End Set
    End Property

    Public Property RangeMax() As Double
        Get
            Return _RangeMax
        End Get
        Set(ByVal value As Double)
            _RangeMax = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Clone/Deep copy.
    ''' </summary>
    Public Function Copy() As QuestionPoints
        ' Every field is a Double, so the copy is fully independent.
        Return New QuestionPoints() With {
        .Correct = Correct,
        .Incorrect = Incorrect,
        .NoResponse = NoResponse,
        ._RangeMax = RangeMax,
        ._RangeMin = RangeMin
        }
    End Function

    ''' <summary>
    ''' Returns every field to the state of a newly created instance: credits at 0 and range bounds
    ''' at -999.
    ''' </summary>
    Public Sub Reset()
        _Correct = 0
        _Incorrect = 0
        _NoResponse = 0
        _RangeMin = Key.RQSValue.Undefined
        _RangeMax = Key.RQSValue.Undefined
    End Sub

End Class
