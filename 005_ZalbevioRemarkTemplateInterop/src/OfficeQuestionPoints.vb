' Exposes a question's scoring values to COM by wrapping a QuestionPoints object and forwarding
' each value to it. OfficeQuestion.Points passes in the question's own instance, so edits made
' here change that question's scores.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Template

<ComClass("91e635d8-0602-44ba-b514-d689683dc5d9", "09122e25-a7d5-479d-833f-c4205dae8a17", "88533caa-ac34-4fd8-9b8a-9ed229aa0d2b")>
Public Class OfficeQuestionPoints

    Public Const ClassId As String = "91e635d8-0602-44ba-b514-d689683dc5d9"
    Public Const InterfaceId As String = "09122e25-a7d5-479d-833f-c4205dae8a17"
    Public Const EventsId As String = "88533caa-ac34-4fd8-9b8a-9ed229aa0d2b"

    Private _Base As QuestionPoints

    Public Sub New()
        Me.New(New QuestionPoints)
    End Sub

    ''' <summary>
    ''' Keeps the given reference without copying it.
    ''' </summary>
    Public Sub New(ByVal points As QuestionPoints)
        _Base = points
    End Sub

    <ComVisible(False)>
    Public ReadOnly Property Base As QuestionPoints
        Get
            Return _Base
        End Get
    End Property

    Public ReadOnly Property Question As OfficeQuestion
        Get
            ' There is no null check here; if the points object has no owning question, the
            ' returned wrapper holds Nothing and its WasFreed reports True.
            Return New OfficeQuestion(_Base.Question)
        End Get
    End Property

    Public Property NoResponse As Double
        Get
            Return _Base.NoResponse
        End Get
        Set(value As Double)
            _Base.NoResponse = value
        End Set
    End Property

    Public Property CorrectResponse As Double
        Get
            Return _Base.CorrectResponse
        End Get
        Set(value As Double)
            _Base.CorrectResponse = value
        End Set
    End Property

    Public Property IncorrectResponse As Double
        Get
            Return _Base.IncorrectResponse
        End Get
        Set(value As Double)
            _Base.IncorrectResponse = value
        End Set
    End Property

    Public Property SubjectiveMaximum As Double
        Get
            Return _Base.SubjectiveMaximum
        End Get
        Set(value As Double)
            _Base.SubjectiveMaximum = value
        End Set
    End Property

End Class
