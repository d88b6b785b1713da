''' <summary>
''' Holds a rectangle as Short edge coordinates plus a fill percentage, all exposed as read-write
''' properties that accept any value. Width and Height are derived from the edges on each read and
''' are never negative. The class is marked serializable with a parameterless constructor, and Copy
''' hands the instance to Utilities.Copy, rethrowing any failure.
''' </summary>
<Serializable()> _
Public Class Bubble
    Private _Left As Short
    Private _Right As Short
    Private _Top As Short
    Private _Bottom As Short
    ''' ------------------
    ''' default constructor so that object can be serialized
    Sub New()
    End Sub
    Private _PercentFilled As Short
    Property PercentFilled() As Short
        Get
            Return Me._PercentFilled
        End Get
        Set(ByVal Value As Short)
            Me._PercentFilled = Value
        End Set
    End Property
    Property Left() As Short
        Get
            Return Me._Left
        End Get
        Set(ByVal Value As Short)
            Me._Left = Value
        End Set
    End Property
    Property Right() As Short
        Get
            Return Me._Right
        End Get
        Set(ByVal Value As Short)
            Me._Right = Value
        End Set
    End Property
    Property Top() As Short
        Get
            Return Me._Top
        End Get
        Set(ByVal Value As Short)
            Me._Top = Value
        End Set
    End Property
    Property Bottom() As Short
        Get
            Return Me._Bottom
        End Get
        Set(ByVal Value As Short)
            Me._Bottom = Value
        End Set
    End Property
    ReadOnly Property Width() As Short
        Get
            ' Edges in reverse order give 0 rather than a negative width: Left 10 and Right 40
            ' give 30, while Left 40 and Right 10 give 0.
            If Me._Right > Me._Left Then Return CShort(Me._Right - Me._Left)
            Return 0
        End Get
    End Property
    ReadOnly Property Height() As Short
        Get
            ' Same rule vertically: Top 5 and Bottom 20 give 15, while Top 20 and Bottom 5 give 0.
            If Me._Bottom > Me._Top Then Return CShort(Me._Bottom - Me._Top)
            Return 0
        End Get
    End Property
    ''' ----------------------------------------------------------------
    '''  COPY -- Create a copy of this object
    Public Function Copy() As Bubble
        Try
            Return Utilities.Copy(Of Bubble)(Me)
        Catch exception As System.Exception
            Throw
        End Try
    End Function
End Class
