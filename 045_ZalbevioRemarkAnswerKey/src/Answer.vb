Option Explicit On
Option Strict On

#Region " Answer "
#End Region
' <Summary>
' a class that represent a simple answer
' </Summary>
<Serializable()> Public Class Answer
#Region " General Code (Class)"

#Region " Data "
    Private _NumericValue As String
    Private _Choice As String
    Private _ID As String
#End Region

#End Region

#Region " Public Events "
#End Region

#Region " Public Methods "
    ' <Summary>
    ' Default constructor
    ' </Summary>
    Public Sub New()
        ' Only Choice and ID get defaults here; NumericValue stays Nothing until it is set.
        MyBase.New()

        ' @@ DEFAULT DEFS HERE: 
        Me.Choice = String.Empty
        ' Each new answer gets a fresh GUID string as its ID, so two answers with the same choice
        ' and value still have different IDs.
        Me.ID = System.Guid.NewGuid.ToString

    End Sub
#Region " One"
    ' <Summary>
    ' Overload constructor
    ' </Summary>
    Public Sub New(ByVal Choice As String, ByVal NumericValue As String)
        Me.New()

        ' Me.New() runs first, so the new ID is kept and the empty Choice default is replaced by
        ' the given one.
        _Choice = Choice : _NumericValue = NumericValue

    End Sub
#End Region
#End Region

#Region " Public Properties "
    ' <Summary>
    ' The NumericalValue
    ' </Summary>
    Public Property [NumericValue]() As String
        Get
            Return _NumericValue
        End Get
        Set(ByVal Value As String)
            _NumericValue = Value
        End Set
    End Property
    ' <Summary>
    ' The Choice
    ' </Summary>
    Public Property [Choice]() As String
        Get
            Return _Choice
        End Get
        Set(ByVal Value As String)
            _Choice = Value
        End Set
    End Property
    ' <Summary>
    ' A unique identifier for the answer object
    ' </Summary>
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal Value As String)
            _ID = Value
        End Set
    End Property
    ' <Summary>
    ' True for a correct answer, since Answers holds simple and correct answers alike
    ' </Summary>
    Public ReadOnly Property IsCorrect() As Boolean
        Get
            Return TypeOf Me Is CorrectAnswer
        End Get
    End Property
#End Region

End Class

#Region " End Code "
#End Region
