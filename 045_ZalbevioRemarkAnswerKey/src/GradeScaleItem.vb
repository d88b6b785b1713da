''' <summary>
''' Stores one grade label with the minimum score needed to earn it, plus a string ID that each
''' constructor sets to a new GUID.
''' </summary>
<Serializable()>
Public Class GradeScaleItem

    Public Sub New(ByVal Grade As String, ByVal MinScore As Double)
        Me.ID = Guid.NewGuid.ToString
        _Grade = Grade
        _MinScore = MinScore
    End Sub
    ''' <summary>
    ''' ImportXML uses this constructor and then sets Grade and MinScore only if the matching
    ''' attributes exist, so either may stay at its default.
    ''' </summary>
    Public Sub New()
        Me.ID = Guid.NewGuid.ToString
    End Sub


    Private _Grade As String
    Private _MinScore As Double
    Private _ID As String

    Public Property Grade As String
        Get
            Return _Grade
        End Get
        Set(ByVal value As String)
            _Grade = value
        End Set
    End Property
    Public Property MinScore As Double
        Get
            Return _MinScore
        End Get
        Set(ByVal value As Double)
            _MinScore = value
        End Set
    End Property
    Public Property ID As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property


End Class
