' Wraps a result from the cloud vision library so COM clients can read its status, text,
' confidence and JSON detail, along with the back end that produced it. Every property except Type
' reads from, or writes to, the wrapped result.
Imports System.Runtime.InteropServices

Imports Zalbevio.Remark.Cloud.Vision

<ComClass(Results.ClassId, Results.InterfaceId, Results.EventsId)>
Public Class Results

    Public Const ClassId As String = "e1d0120b-4109-473e-9888-b3d2e415c988"
    Public Const InterfaceId As String = "6826ec6c-d9a6-4fa4-827d-d57fddfc931c"
    Public Const EventsId As String = "56973946-19a2-49d3-a96c-027e22d83183"

#Region "Types"
    ''' <summary>
    ''' Members take the values 0 to 11 in declared order, and Status converts between these values
    ''' and the wrapped result's status, so reordering them changes what a status means.
    ''' </summary>
    Public Enum OperationStatus
        NotStarted
        Running
        Failed
        Succeeded
        InvalidUri
        RateLimitExceeded
        TimeOut
        CreditsExhausted
        Unauthorized
        Cancelled
        PaymentRequired
        BadRequest
    End Enum
#End Region

#Region "Fields"
    Private _ReadType As Engine.ReadType = Engine.ReadType.NotSpecified
    Private _Base As Zalbevio.Remark.Cloud.Vision.Results.Result
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The parameterless form gives COM a way to create the object; it wraps an empty result and
    ''' leaves Type as NotSpecified.
    ''' </summary>
    Public Sub New()
        Me.New(New Zalbevio.Remark.Cloud.Vision.Results.Result())
    End Sub

    Public Sub New(ByVal result As Zalbevio.Remark.Cloud.Vision.Results.Result)
        _Base = result
    End Sub

    Public Sub New(ByVal result As Zalbevio.Remark.Cloud.Vision.Results.Result, ByVal readType As Engine.ReadType)
        _Base = result
        _ReadType = readType
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Hidden from COM and visible only inside this assembly.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base() As Zalbevio.Remark.Cloud.Vision.Results.Result
        Get
            Return _Base
        End Get
    End Property

    ''' <summary>
    ''' The setter writes through to the wrapped result, so the change shows in Detail as well.
    ''' </summary>
    Public Property Status As OperationStatus
        Get
            Return _Base.Status
        End Get
        Set(value As OperationStatus)
            _Base.Status = value
        End Set
    End Property

    Public ReadOnly Property Type As Engine.ReadType
        Get
            Return _ReadType
        End Get
    End Property

    Public ReadOnly Property Confidence As Double
        Get
            Return _Base.Confidence
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return _Base.Text
        End Get
    End Property

    Public ReadOnly Property Detail As String
        Get
            ' Serializes the whole wrapped result again on every read of this property.
            Return _Base.ToJson()
        End Get
    End Property
#End Region

End Class
