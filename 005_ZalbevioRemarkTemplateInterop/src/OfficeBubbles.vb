' Wraps a Bubbles list for COM clients, passing each call to the instance held in _Base and
' converting between OfficeBubble wrappers and their Base objects. Indexes from callers are
' one-based and are reduced by one before they reach the list, so Item(1) addresses the list's
' element 0.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Zalbevio.Remark.Template
Imports Open.Collections
Imports Open.Disposable

''' <summary>
''' The three GUIDs repeat the ClassId, InterfaceId and EventsId constants below; together they give
''' the COM identity of the class, its interface and its events.
''' </summary>
<ComClass("5c966c1d-9e05-479e-8bf4-0e35c12e8e63", "347878e9-030c-4890-886e-6c8b71f83888", "3f58821d-e762-4bdd-b986-978657a8a00d")>
Public Class OfficeBubbles
    Public Const ClassId As String = "5c966c1d-9e05-479e-8bf4-0e35c12e8e63"
    Public Const InterfaceId As String = "347878e9-030c-4890-886e-6c8b71f83888"
    Public Const EventsId As String = "3f58821d-e762-4bdd-b986-978657a8a00d"

    Private _Base As Bubbles

    Public Sub New()
        Me.New(New Bubbles())
    End Sub

    Public Sub New(bubbles As Bubbles)
        _Base = bubbles
    End Sub

    <ComVisible(False)>
    Public ReadOnly Property Base As Bubbles
        Get
            Return _Base
        End Get
    End Property

    Public ReadOnly Property Any As Integer
        Get
            ' If the wrapped Any yields a Boolean, CInt turns True into -1 and False into 0, the
            ' usual VB numeric truth values.
            Return CInt(_Base.Any)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property

    Property Item(index As Integer) As OfficeBubble
        Get
            index -= 1
            ' Each read builds a fresh OfficeBubble around the element, so two reads of the same
            ' index give two wrapper objects over one element.
            Return New OfficeBubble(_Base(index))
        End Get
        Set(value As OfficeBubble)
            index -= 1
            ' The list stores the assigned wrapper's Base object, not the wrapper itself.
            _Base(index) = value.Base
        End Set
    End Property

    Public Sub Add(item As OfficeBubble)
        _Base.Add(item.Base)
    End Sub

    Public Sub Clear()
        _Base.Clear()
    End Sub

    Public Function Contains(item As OfficeBubble) As Boolean
        Return _Base.Contains(item.Base)
    End Function

    Public Sub Insert(index As Integer, item As OfficeBubble)
        index -= 1
        _Base.Insert(index, item.Base)
    End Sub

    Public Sub RemoveAt(index As Integer)
        index -= 1
        _Base.RemoveAt(index)
    End Sub

    Public Sub Remove(item As OfficeBubble)
        _Base.Remove(item.Base)
    End Sub

End Class
