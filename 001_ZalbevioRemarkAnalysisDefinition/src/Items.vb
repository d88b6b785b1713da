' Gives COM clients a keyed, ordered collection of Question objects by delegating each member to
' an Analysis.Items instance kept in _Base. Getters create a new Question around whatever base
' element they return. Add and the Item setter store the caller's Question.Base, so no wrapper
' object enters the underlying collection. Disposal hands cleanup to the base collection alone.
Imports System.Runtime.InteropServices

''' <summary>
''' The ComClass attribute reads these constant GUIDs, keeping the COM class, interface and events
''' identities stable for registered clients.
''' </summary>
<ComClass(Items.ClassId, Items.InterfaceId, Items.EventsId)>
Public Class Items : Implements IDisposable
    Public Const ClassId As String = "59cf7b5b-8b5a-40bf-a6e6-d1f94343e2af"
    Public Const InterfaceId As String = "917a1495-95ee-4936-b0e9-9b4e85186b72"
    Public Const EventsId As String = "af038417-9674-496a-be35-2ad04faf2759"
    Private _Base As Analysis.Items

    ''' <summary>
    ''' A public parameterless constructor lets COM create the object; it starts with a new, empty
    ''' Analysis.Items.
    ''' </summary>
    Public Sub New()
        Me.New(New Analysis.Items)
    End Sub

    Public Sub New(items As Analysis.Items)
        Me._Base = items
    End Sub
    ''' <summary>
    ''' Hidden from COM, this gives other code in the assembly direct access to the wrapped
    ''' Analysis.Items.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.Items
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
    ''' A read returns a new Question wrapper on each call rather than a cached one. A write checks
    ''' for Nothing first, since dereferencing value.Base on a null wrapper would fail.
    ''' </summary>
    Default Public Property Item(ByVal id As Object) As Question
        Get
            Return New Question(Me._Base.Item(id))
        End Get
        Set(ByVal value As Question)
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

    Public ReadOnly Property First As Question
        Get
            Return New Question(Me._Base.First)
        End Get
    End Property

    Public ReadOnly Property Last As Question
        Get
            Return New Question(Me._Base.Last)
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
    ''' Refuses a null Question before calling the base Add, which receives the unwrapped value
    ''' together with the id and any beforeKey or afterKey.
    ''' </summary>
    Public Sub Add(ByVal id As String, ByVal value As Question, Optional beforeKey As Object = Nothing, Optional afterKey As Object = Nothing)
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
    ''' Maps each base element to a new Question in collection order and returns them as a separate
    ''' array.
    ''' </summary>
    Public Function Items() As Question()
        Return Me._Base.Items.Select(Function(_Item) New Question(_Item)).ToArray()
    End Function

    Public Function IndexOf(ByVal id As String) As Integer
        Return Me._Base.IndexOfKey(id)
    End Function

    Public Function Find(ByVal name As String, Optional caseSensitive As Boolean = True) As String
        Return Me._Base.Find(name, caseSensitive)
    End Function

    Public Function Copy() As Items
        Return New Items(Me._Base.Copy)
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean
    ''' <summary>
    ''' Only the base collection is disposed here; no Question wrappers are created or disposed on
    ''' the way. disposedValue is set after the checks, so later calls skip the work.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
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
