' Exposes five Double scoring values to COM. Each value is read and written straight through a
' wrapped Zalbevio.Remark.Analysis.QuestionPoints, so the wrapper holds no state apart from that
' reference.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis
<ComClass(QuestionPoints.ClassId, QuestionPoints.InterfaceId, QuestionPoints.EventsId)>
Public Class QuestionPoints
    ''' <summary>
    ''' COM identifiers for the ComClass attribute above; COM clients bind to these values.
    ''' </summary>
    Public Const ClassId As String = "a004cf5f-58c6-4358-98aa-a71e880a3c8d"
    Public Const InterfaceId As String = "76cb8903-7a39-49e5-aa6d-2d7df7f08640"
    Public Const EventsId As String = "2ce93e2c-3fb7-42c1-a421-6685a1c98a4e"

    Private _Base As Zalbevio.Remark.Analysis.QuestionPoints
    Sub New()
        Me.New(New Zalbevio.Remark.Analysis.QuestionPoints)
    End Sub
    ''' <summary>
    ''' Keeps the given instance by reference, so writes made through this wrapper are visible to
    ''' every other holder of that instance.
    ''' </summary>
    Sub New(questionPoints As Zalbevio.Remark.Analysis.QuestionPoints)
        _Base = questionPoints
    End Sub
    ''' <summary>
    ''' Hidden from COM; other wrappers in this assembly use it to unwrap the instance.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.QuestionPoints
        Get
            Return _Base
        End Get
    End Property

    Public Property Correct As Double
        Get
            Return _Base.Correct
        End Get
        Set(value As Double)
            _Base.Correct = value
        End Set
    End Property

    Public Property Incorrect As Double
        Get
            Return _Base.Incorrect
        End Get
        Set(value As Double)
            _Base.Incorrect = value
        End Set
    End Property

    Public Property NoResponse As Double
        Get
            Return _Base.NoResponse
        End Get
        Set(value As Double)
            _Base.NoResponse = value
        End Set
    End Property

    Public Property RangeMin As Double
        Get
            Return _Base.RangeMin
        End Get
        Set(value As Double)
            _Base.RangeMin = value
        End Set
    End Property

    Public Property RangeMax As Double
        Get
            Return _Base.RangeMax
        End Get
        Set(value As Double)
            _Base.RangeMax = value
        End Set
    End Property

    Public Function Copy() As QuestionPoints
        ' The returned wrapper holds whatever the underlying Copy returns, not this instance's
        ' base object.
        Return New QuestionPoints(_Base.Copy())
    End Function

    Public Sub Reset()
        ' The whole reset is delegated, because the wrapper has no fields of its own to clear.
        _Base.Reset()
    End Sub

End Class
