' Exposes an ordered, keyed collection of question groups to COM by wrapping a
' Zalbevio.Remark.Analysis.QuestionGroups and passing most members straight to it. Reads return
' each stored group inside a new QuestionGroup wrapper. Writes unwrap the caller's wrapper through
' its Base property, so the underlying collection only ever holds underlying objects. Copy
' rebuilds a separate collection key by key. Dispose disposes the wrapped items before the
' underlying collection.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis

<ComClass(QuestionGroups.ClassId, QuestionGroups.InterfaceId, QuestionGroups.EventsId)>
Public Class QuestionGroups
    Implements IDisposable
    ''' <summary>
    ''' COM class, interface and events identifiers given to the ComClass attribute; COM clients
    ''' bind to these values.
    ''' </summary>
    Public Const ClassId As String = "88d2f2a6-5a0f-4e9e-9f8a-6bceaadc75f7"
    Public Const InterfaceId As String = "66070b69-809b-4614-a661-1156f2733e6c"
    Public Const EventsId As String = "c98c29ae-1dcf-4a2d-a37c-3e8ef040ef5c"

    ''' <summary>
    ''' The wrapped collection that every member reads or writes; it is shared with whoever passed
    ''' it to the second constructor.
    ''' </summary>
    Private _Base As Zalbevio.Remark.Analysis.QuestionGroups

    Sub New()
        Me.New(New Zalbevio.Remark.Analysis.QuestionGroups())
    End Sub
    Sub New(questionGroups As Zalbevio.Remark.Analysis.QuestionGroups)
        _Base = questionGroups
    End Sub
    ''' <summary>
    ''' Hidden from COM so clients only see wrappers; other classes in this assembly use it to reach
    ''' the underlying object.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.QuestionGroups
        Get
            Return _Base
        End Get
    End Property

    ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property
    Default Property Item(id) As QuestionGroup
        Get
            Return New QuestionGroup(_Base(id))
        End Get
        Set(value As QuestionGroup)
            ' Rejecting Nothing here means value.Base is never dereferenced on a null, and the
            ' stored entry stays unchanged.
            If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
            _Base(id) = value.Base
        End Set
    End Property
    ReadOnly Property Keys As String()
        Get
            Return _Base.Keys()
        End Get
    End Property
    ReadOnly Property HasAny As Boolean
        Get
            Return _Base.HasAny
        End Get
    End Property
    ReadOnly Property HasMultiple As Boolean
        Get
            Return _Base.HasMultiple
        End Get
    End Property
    ReadOnly Property First As QuestionGroup
        Get
            Return New QuestionGroup(_Base.First)
        End Get
    End Property
    ReadOnly Property Last As QuestionGroup
        Get
            Return New QuestionGroup(_Base.Last)
        End Get
    End Property
    ReadOnly Property FirstKey As String
        Get
            Return _Base.FirstKey
        End Get
    End Property
    ReadOnly Property LastKey As String
        Get
            Return _Base.LastKey
        End Get
    End Property

    Public Sub Add(ByVal id As String, Optional ByVal value As QuestionGroup = Nothing, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        ' When no group is given, a newly constructed underlying QuestionGroup is stored under the
        ' id; beforeKey and afterKey go to the base Add unchanged.
        If value Is Nothing Then
            value = New QuestionGroup(New Zalbevio.Remark.Analysis.QuestionGroup)
        End If
        _Base.Add(id, value.Base, beforeKey, afterKey)
    End Sub
    Public Sub Remove(ByVal id As Object)
        _Base.Remove(id)
    End Sub
    Public Sub RemoveAll()
        _Base.Clear()
    End Sub

    Public Function Exists(ByVal id As Object) As Boolean
        Return _Base.Exists(id)
    End Function
    Public Function KeyFromIndex(ByVal index As Integer) As String
        Return _Base.KeyFromIndex(index)
    End Function

    Public Function Items() As QuestionGroup()
        ' ToArray builds every wrapper at once, so the array's length and order are fixed at the
        ' time of the call.
        Return (From _Item In _Base.Items() Select New QuestionGroup(_Item)).ToArray
    End Function
    Public Function IndexOf(ByVal id As String) As Integer
        Return _Base.IndexOfKey(id)
    End Function

    Public Function Copy() As QuestionGroups
        ' Passes each group through QuestionGroup.Copy and adds the result under the same key,
        ' following Keys order.
        Dim o As New QuestionGroups
        For Each id In Keys()
            o.Add(id, Item(id).Copy)
        Next
        Return o
    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Checking the flag first makes a second Dispose call do nothing; the flag is set even
        ' when disposing is False.
        If Not Me.disposedValue Then
            If disposing Then
                ' Items() creates new wrappers, and each one is disposed before the underlying
                ' collection is released.
                For Each _item In Items()
                    If _item IsNot Nothing Then
                        _item.Dispose()
                    End If
                Next
                Base.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Ce code a été ajouté par Visual Basic pour activer l'interface Dispose afin qu'un utilisateur puisse correctement effectuer l'élimination.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Mettez le code de nettoyage dans Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
