' Exposes a keyed, ordered collection of Group objects to COM clients by forwarding every call to
' an Analysis.Groups instance held in _Base. Each read wraps the returned base element in a new
' Group. Each write unwraps the caller's Group through its Base property, so the base collection
' only ever holds Analysis objects. Disposal releases the wrappers produced by Items() first and
' then the base collection.
Imports System.Runtime.InteropServices

''' <summary>
''' The three GUID constants fix the COM class, interface and event identities, so registered
''' clients keep binding to the same class across rebuilds.
''' </summary>
<ComClass(Groups.ClassId, Groups.InterfaceId, Groups.EventsId)>
Public Class Groups : Implements IDisposable
    Public Const ClassId As String = "1b8e7d38-e1e9-4add-90a0-0946c7217d33"
    Public Const InterfaceId As String = "a03cb000-2958-4b58-a26c-f62a50176aba"
    Public Const EventsId As String = "d2ba31f8-54a3-4f7c-963e-ee4badccb440"

    Private _Base As Analysis.Groups

    ''' <summary>
    ''' COM activation needs a public parameterless constructor, so this one supplies an empty
    ''' Analysis.Groups to the wrapping constructor.
    ''' </summary>
    Public Sub New()
        Me.New(New Analysis.Groups)
    End Sub

    Public Sub New(groups As Analysis.Groups)
        Me._Base = groups
    End Sub
    ''' <summary>
    ''' The underlying collection is hidden from COM but open to code in this assembly, so wrappers
    ''' can be unwrapped and handed to Analysis methods.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.Groups
        Get
            Return Me._Base
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Me._Base.Count
        End Get
    End Property

    ''' <summary>
    ''' Every get builds a fresh Group around the base element, so two reads of the same id give two
    ''' distinct wrapper objects. The set rejects Nothing before the base collection is touched,
    ''' because value.Base cannot be read from a null wrapper.
    ''' </summary>
    Default Public Property Item(ByVal id As Object) As Group
        Get
            Return New Group(Me._Base.Item(id))
        End Get
        Set(ByVal value As Group)
            If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
            Me._Base.Item(id) = value.Base
        End Set
    End Property

    Public ReadOnly Property Keys As String()
        Get
            Return Me._Base.Keys()
        End Get
    End Property

    Public ReadOnly Property HasAny As Boolean
        Get
            Return Me._Base.HasAny
        End Get
    End Property

    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return Me._Base.HasMultiple
        End Get
    End Property

    Public ReadOnly Property First As Group
        Get
            Return New Group(Me._Base.First)
        End Get
    End Property

    Public ReadOnly Property Last As Group
        Get
            Return New Group(Me._Base.Last)
        End Get
    End Property

    Public ReadOnly Property FirstKey As String
        Get
            Return Me._Base.FirstKey
        End Get
    End Property

    Public ReadOnly Property LastKey As String
        Get
            Return Me._Base.LastKey
        End Get
    End Property

    ''' <summary>
    ''' The null check runs first so a missing Group fails with ArgumentNullException here. The id
    ''' and the optional beforeKey and afterKey positions pass to the base Add unchanged.
    ''' </summary>
    Public Sub Add(ByVal id As String, ByVal value As Group, Optional beforeKey As Object = Nothing, Optional afterKey As Object = Nothing)
        If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
        Me._Base.Add(id, value.Base, beforeKey, afterKey)
    End Sub

    Public Sub Remove(ByVal id As Object)
        Me._Base.Remove(id)
    End Sub

    Public Sub RemoveAll()
        Me._Base.Clear()
    End Sub

    Public Function Exists(ByVal id As Object) As Boolean
        Return Me._Base.Exists(id)
    End Function

    Public Function KeyFromIndex(ByVal index As Integer) As String
        Return Me._Base.KeyFromIndex(index)
    End Function

    ''' <summary>
    ''' Produces a new array of new Group wrappers in the base collection's order, so changing the
    ''' array does not change the collection.
    ''' </summary>
    Public Function Items() As Group()
        Return Me._Base.Items.Select(Function(_Item) New Group(_Item)).ToArray
    End Function

    Public Function IndexOf(ByVal id As String) As Integer
        Return Me._Base.IndexOfKey(id)
    End Function

    Public Function Find(ByVal name As String, Optional caseSensitive As Boolean = True) As String
        Return Me._Base.Find(name, caseSensitive)
    End Function

    Public Function Copy() As Groups
        Return New Groups(Me._Base.Copy)
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean
    ''' <summary>
    ''' With disposing True, each wrapper from Items() is disposed before the base collection
    ''' itself. The flag is set outside both checks, so a second call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                For Each _item In Me.Items()
                    If _item IsNot Nothing Then _item.Dispose()
                Next
                Me._Base.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
