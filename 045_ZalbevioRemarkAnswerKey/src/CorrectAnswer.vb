Option Explicit On
Option Strict On

#Region " CorrectAnswer "
#End Region
' <Summary>
' a class that represent a correct answer
' </Summary>
<Serializable()> Public Class CorrectAnswer
    Inherits Answer
#Region " General Code (Class)"

#Region " Data "
    Private _Points As Double
#End Region

#End Region

#Region " Public Events "
#End Region

#Region " Public Methods "
    ' <Summary>
    ' Constructor
    ' </Summary>
    Public Sub New(ByVal Choice As String, ByVal NumericValue As String, ByVal Points As Double)
        ' The base constructor assigns the GUID ID; the given choice and value then replace its
        ' empty Choice. Points is any Double with no range check.
        MyBase.new()

        ' @@ DEFAULT DEFS HERE:
        Me.Choice = Choice : Me.NumericValue = NumericValue : _Points = Points

    End Sub
#End Region

#Region " Public Properties "
    ' <Summary>
    ' The Points
    ' </Summary>
    Public Property [Points]() As Double
        Get
            Return _Points
        End Get
        Set(ByVal Value As Double)
            _Points = Value
        End Set
    End Property
#End Region

End Class

#Region " End Code "
#End Region
