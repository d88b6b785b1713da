' Wraps a Bubble for COM clients. Its four edges and fill percentage are exposed as read/write
' Short properties, and its width and height as read-only values, each forwarded directly to the
' wrapped object. The wrapper holds no state besides that reference, so every setter changes the
' underlying Bubble. Unlike the collection wrappers, it has no Free method.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Template

<ComClass(OfficeBubble.ClassId, OfficeBubble.InterfaceId, OfficeBubble.EventsId)>
Public Class OfficeBubble

    'These  GUIDs provide the COM identity for this class
    'and its COM interfaces. If you change them, existing
    'clients will no longer be able to access the class.
    Public Const ClassId As String = "d51f233c-571b-4b86-97ee-5c7448aa26e5"
    Public Const InterfaceId As String = "2cb650d2-9fa7-4947-9366-16ce058e506b"
    Public Const EventsId As String = "e016b850-4e9d-4ad7-8c10-49d994686174"

    ''' <summary>
    ''' Holds the Bubble passed to the constructor itself, so edits through either reference are
    ''' visible to the other.
    ''' </summary>
    Private _Base As Bubble

    Public Sub New()
        Me.New(New Bubble)
    End Sub

    Public Sub New(ByVal bubble As Bubble)
        _Base = bubble
    End Sub

    <ComVisible(False)>
    Public ReadOnly Property Base As Bubble
        Get
            Return _Base
        End Get
    End Property

    Public Property Left As Short
        Get
            Return _Base.Left
        End Get
        Set(ByVal value As Short)
            _Base.Left = value
        End Set
    End Property

    Public Property Right As Short
        Get
            Return _Base.Right
        End Get
        Set(ByVal value As Short)
            _Base.Right = value
        End Set
    End Property

    Public Property Top As Short
        Get
            Return _Base.Top
        End Get
        Set(ByVal value As Short)
            _Base.Top = value
        End Set
    End Property

    Public Property Bottom As Short
        Get
            Return _Base.Bottom
        End Get
        Set(ByVal value As Short)
            _Base.Bottom = value
        End Set
    End Property

    Public Property PercentFilled As Short
        Get
            Return _Base.PercentFilled
        End Get
        Set(ByVal value As Short)
            _Base.PercentFilled = value
        End Set
    End Property

    ''' <summary>
    ''' Width and Height are read from the wrapped Bubble and cannot be set through this wrapper.
    ''' </summary>
    Public ReadOnly Property Width As Short
        Get
            Return _Base.Width
        End Get
    End Property

    Public ReadOnly Property Height As Short
        Get
            Return _Base.Height
        End Get
    End Property

    ''' <summary>
    ''' Wraps whatever the wrapped Bubble's Copy returns in a new OfficeBubble, independent of this
    ''' wrapper instance.
    ''' </summary>
    Public Function Copy() As OfficeBubble
        Return New OfficeBubble(_Base.Copy)
    End Function

End Class
