Option Strict On
Imports System

''' <summary>
''' Specifies a direction to order in for a query
''' </summary>
''' <history>
''' </history>
Public Enum OrderByDirection As Short

    Ascending
    Descending
End Enum

''' <summary>
''' An entity that specifies ordering constraints for a query or group of queries
''' </summary>
''' <history>
''' </history>
Public Class OrderBySpec(Of T)

    Private _Direction As OrderByDirection = OrderByDirection.Ascending
    Private _Spec As Func(Of T, Object) = Nothing

    ''' <summary>
    ''' The direction that the order-by should occur in.
    ''' </summary>
    ''' <value>Ascending or Descending depending on the sort order</value>
    ''' <history>
    ''' </history>
    Public Property Direction() As OrderByDirection
        Get
            Return _Direction
        End Get
        Set(ByVal value As OrderByDirection)
            _Direction = value
        End Set
    End Property

    ''' <summary>
    ''' A function that specifies what property on T to sort by.  This function takes an instance of T and should
    ''' return the property to order by.
    ''' </summary>
    ''' <value>A function that takes an instance of T and returns an object representing the property to sort by</value>
    ''' <history>
    ''' </history>
    Public Property [Spec]() As Func(Of T, Object)
        Get
            Return _Spec
        End Get
        Set(ByVal value As Func(Of T, Object))
            _Spec = value
        End Set
    End Property
End Class

''' <summary>
''' Represents the order an attribute should be sorted in
''' </summary>
''' <history>
''' </history>
Public Enum RemarkOrderByConstraintDirection As Byte

    Ascending = 1
    Descending = 2
End Enum

''' <summary>
''' Represents a constraint to order a query by
''' </summary>
''' <history>
''' </history>
Public Class OrderByConstraint

    Private _PropertyName As String = Nothing
    Private _direction As RemarkOrderByConstraintDirection = RemarkOrderByConstraintDirection.Ascending

    ''' <summary>
    ''' Constructs an instance of the OrderByConstraint object
    ''' </summary>
    ''' <history>
    ''' </history>
    Public Sub New()
        Me.New(Nothing, RemarkOrderByConstraintDirection.Ascending)
    End Sub

    ''' <summary>
    ''' Constructs an instance of the OrderByConstraint object with the specified property name
    ''' </summary>
    ''' <param name="propertyName">Property name to sort by</param>
    ''' <history>
    ''' </history>
    Public Sub New(ByVal propertyName As Object)
        Me.New(CType(propertyName, String), RemarkOrderByConstraintDirection.Ascending)
    End Sub

    ''' <summary>
    ''' Constructs an instance of the OrderByConstraint object with the specified property name and order by
    ''' direction
    ''' </summary>
    ''' <param name="propertyName">Name of the property to sort by</param>
    ''' <param name="direction">Direction to sort by</param>
    ''' <history>
    ''' </history>
    Public Sub New(ByVal propertyName As String, ByVal direction As RemarkOrderByConstraintDirection)
        _propertyName = propertyName
        _direction = direction
    End Sub

    ''' <summary>
    ''' Name of the property to sort by
    ''' </summary>
    ''' <value>Property name</value>
    ''' <history>
    ''' </history>
    Public Property PropertyName() As String
        Get
            Return Me._PropertyName
        End Get
        Set(ByVal value As String)
            Me._PropertyName = value
        End Set
    End Property

    ''' <summary>
    ''' Direction to sort by
    ''' </summary>
    ''' <value>Sort direction</value>
    ''' <history>
    ''' </history>
    Public Property Direction() As RemarkOrderByConstraintDirection
        Get
            Return Me._direction
        End Get
        Set(ByVal value As RemarkOrderByConstraintDirection)
            Me._direction = value
        End Set
    End Property

End Class
