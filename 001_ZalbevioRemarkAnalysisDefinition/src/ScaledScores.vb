' Exposes a keyed collection of scaled scores to COM by wrapping an Analysis.ScaledScores.
' Lookups, key queries and string load or save forward to the wrapped collection. Elements are
' wrapped in new ScaledScore objects on each read and unwrapped through their Base on each write.
' Dispose passes disposal on to the wrapped collection, which is cast to DisposableBase.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis
Imports Zalbevio.Remark.Analysis.Definition
Imports Open.Disposable

<ComClass(ScaledScores.ClassId, ScaledScores.InterfaceId, ScaledScores.EventsId)>
Public Class ScaledScores
    Implements IDisposable

    Public Const ClassId As String = "9d1052e4-e41f-4bd9-896a-7f0ab2a1c808"
    Public Const InterfaceId As String = "d66f3eb1-02a8-4ac7-8069-84b8d1a127cd"
    Public Const EventsId As String = "96c3e296-eee4-449e-a70b-7e05b8e71d89"

    ''' <summary>
    ''' Every member forwards to this collection.
    ''' </summary>
    Private _Base As Analysis.ScaledScores

    Public Sub New()
        Me.New(New Analysis.ScaledScores)
    End Sub

    Public Sub New(scaledScores As Analysis.ScaledScores)
        _Base = scaledScores
    End Sub

    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.ScaledScores
        Get
            Return _Base
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property

    ''' <summary>
    ''' Each read builds a new ScaledScore around the stored element, so two reads of the same key
    ''' give different wrapper objects.
    ''' </summary>
    Default Public Property Item(id As Object) As ScaledScore
        Get
            Return New ScaledScore(_Base(id))
        End Get
        Set(value As ScaledScore)
            ' Checked before value.Base is read, so a missing value gives a named argument error.
            If value Is Nothing Then Throw New ArgumentNullException("value")
            _Base(id) = value.Base
        End Set
    End Property

    Public ReadOnly Property Keys As String()
        Get
            Return _Base.Keys
        End Get
    End Property
    Public ReadOnly Property HasAny As Boolean
        Get
            Return _Base.HasAny
        End Get
    End Property
    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return _Base.HasMultiple
        End Get
    End Property
    ''' <summary>
    ''' Like Item, these wrap the element in a new object on every read.
    ''' </summary>
    Public ReadOnly Property First As ScaledScore
        Get
            Return New ScaledScore(_Base.First)
        End Get
    End Property
    Public ReadOnly Property Last As ScaledScore
        Get
            Return New ScaledScore(_Base.Last)
        End Get
    End Property
    Public ReadOnly Property FirstKey As String
        Get
            Return _Base.FirstKey
        End Get
    End Property
    Public ReadOnly Property LastKey As String
        Get
            Return _Base.LastKey
        End Get
    End Property

    ''' <summary>
    ''' The position keys go unchanged to the wrapped Add, which decides where the new entry goes.
    ''' </summary>
    Public Sub Add(id As String, value As ScaledScore, Optional beforeKey As Object = Nothing, Optional afterKey As Object = Nothing)
        If value Is Nothing Then Throw New ArgumentNullException("value")
        _Base.Add(id, value.Base, beforeKey, afterKey)
    End Sub
    Public Sub Remove(id As Object)
        _Base.Remove(id)
    End Sub
    ''' <summary>
    ''' Maps to the wrapped collection's Clear.
    ''' </summary>
    Public Sub RemoveAll()
        _Base.Clear()
    End Sub
    Public Function Exists(id As Object) As Boolean
        Return _Base.Exists(id)
    End Function

    Public Function Find(name As String, Optional caseSensitive As Boolean = True) As String
        Return _Base.Find(name, caseSensitive)
    End Function

    Public Function KeyFromIndex(index As Integer) As String
        Return _Base.KeyFromIndex(index)
    End Function
    ''' <summary>
    ''' Projects each stored element into a new wrapper and returns a fresh array.
    ''' </summary>
    Public Function Items() As ScaledScore()
        Return _Base.Items.Select(Function(_Item As Analysis.ScaledScore) New ScaledScore(_Item)).ToArray
    End Function
    Public Function IndexOf(id As String) As Integer
        Return _Base.IndexOfKey(id)
    End Function

    Public Function Copy() As ScaledScores
        Return New ScaledScores(_Base.Copy)
    End Function

    Public Sub LoadFromString(scales As String)
        _Base.LoadFromString(scales)
    End Sub

    ''' <summary>
    ''' By default "=" sits between parts of an item, a tab between items and a vertical tab between
    ''' scales.
    ''' </summary>
    Public Function SaveToString(Optional delimiter As String = "=", Optional itemDelimter As String = vbTab, Optional scaleDelimiter As String = vbVerticalTab) As String
        Return _Base.SaveToString(delimiter, itemDelimter, scaleDelimiter)
    End Function

    Public Sub Reset()
        _Base.Reset()
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag stops a second call from disposing the wrapped collection again.
        If Not disposedValue Then
            If disposing Then
                ' The wrapped collection has to derive from DisposableBase, or this cast throws
                ' InvalidCastException.
                DirectCast(_Base, DisposableBase).Dispose()
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object, because disposal has already
        ' happened.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
