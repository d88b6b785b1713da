Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis

''' <summary>
''' Exposes a key/value string collection to COM clients by wrapping a
''' Zalbevio.Remark.Analysis.Properties instance and forwarding every member to it. The wrapped
''' instance is fixed at construction through the read-only Base property, so all reads and writes
''' land on that one object, and other wrappers can share it by passing it in. The three GUID
''' constants feed the ComClass attribute, which gives the class, its interface and its events fixed
''' COM identities. Only Add adds a check of its own; the other members pass arguments and results
''' through unchanged.
''' </summary>
<ComClass(Properties.ClassId, Properties.InterfaceId, Properties.EventsId)> _
Public Class Properties

    Public Const ClassId As String = "6c8bce20-65bf-4c3e-8ebb-2043e3cd722b"
    Public Const InterfaceId As String = "c118286f-492c-48b8-b1d0-23116daba54c"
    Public Const EventsId As String = "d50d1128-7832-4f3e-b50c-58e76a62440b"

#Region "CTOR"
    ''' <summary>
    ''' The parameterless constructor is the one COM clients can call; it creates a new base
    ''' collection and chains to the wrapping constructor.
    ''' </summary>
    Public Sub New()
        Me.New(New Zalbevio.Remark.Analysis.Properties)
    End Sub

    ''' <summary>
    ''' Stores the given instance by reference, so edits through this wrapper are seen by every
    ''' other holder of the same base object.
    ''' </summary>
    Public Sub New(properties As Zalbevio.Remark.Analysis.Properties)
        _Base = properties
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Hidden from COM so that only code in this assembly can reach the underlying object; its
    ''' backing field _Base is set once in the constructor.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.Properties

    Public ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property

    ''' <summary>
    ''' id has no declared type, so it is Object and reaches the base indexer as is; how it is
    ''' matched is left to the base collection.
    ''' </summary>
    Public Default Property Item(id) As String
        Get
            Return _Base(id)
        End Get
        Set(value As String)
            _Base(id) = value
        End Set
    End Property

    Public ReadOnly Property Keys As String()
        Get
            Return _Base.Keys()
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

    Public ReadOnly Property First As String
        Get
            Return _Base.First
        End Get
    End Property

    Public ReadOnly Property Last As String
        Get
            Return _Base.Last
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
#End Region

#Region "Methods"
    ''' <summary>
    ''' A Nothing value is rejected before the base is called, so no entry is added; id, beforeKey
    ''' and afterKey are not checked here.
    ''' </summary>
    Public Sub Add(id As String, value As String, Optional beforeKey As String = Nothing, Optional afterKey As String = Nothing)
        If value Is Nothing Then
            Throw New ArgumentNullException("value")
        End If
        _Base.Add(id, value, beforeKey, afterKey)
    End Sub

    Public Sub Remove(id)
        _Base.Remove(id)
    End Sub

    ''' <summary>
    ''' Named RemoveAll for COM callers but maps to the base Clear.
    ''' </summary>
    Public Sub RemoveAll()
        _Base.Clear
    End Sub

    Public Function Exists(id) As Boolean
        Return _Base.Exists(id)
    End Function

    Public Function Find(value As String, Optional caseSensitive As Boolean = True) As String
        Return _Base.Find(value, caseSensitive)
    End Function

    Public Function KeyFromIndex(index As Integer) As String
        Return _Base.KeyFromIndex(index)
    End Function

    Public Function Items() As String()
        Return _Base.Items
    End Function

    ''' <summary>
    ''' Maps to the base IndexOfKey, so id is looked up as a key.
    ''' </summary>
    Public Function IndexOf(id As String) As Integer
        Return _Base.IndexOfKey(id)
    End Function

    ''' <summary>
    ''' Both arrays are taken ByRef and handed on as they are; how ids are paired with values is
    ''' left to the base collection.
    ''' </summary>
    Public Sub AddArray(ByRef ids() As String, ByRef values() As String)
        _Base.AddArray(ids, values)
    End Sub

    Public Sub AddDelimitedStrings(ids As String, values As String, Optional delimiter As String = vbTab)
        _Base.AddDelimitedStrings(ids, values, delimiter)
    End Sub

    Public Function AsString(Optional delimiter As String = vbTab, Optional subStringDelimiter As String = "=") As String
        Return _Base.AsString(delimiter, subStringDelimiter)
    End Function

    ''' <summary>
    ''' Uses the same default delimiters as AsString: tab between entries and "=" between id and
    ''' value.
    ''' </summary>
    Public Sub AddDelimitedString(stringElements As String, Optional delimiter As String = vbTab, Optional subStringDelimiter As String = "=")
        _Base.AddDelimitedString(stringElements, delimiter, subStringDelimiter)
    End Sub

    Public Function IDsAsString(Optional delimiter As String = vbTab) As String
        Return _Base.IDsAsString(delimiter)
    End Function

    Public Function ValuesAsString(Optional delimiter As String = vbTab) As String
        Return _Base.ValuesAsString(delimiter)
    End Function

    Public Function IDsAsArray() As String()
        Return _Base.IDsAsArray
    End Function

    Public Function ValuesAsArray() As String()
        Return _Base.ValuesAsArray
    End Function

    ''' <summary>
    ''' Wraps whatever the base Copy returns in a new wrapper, so the result is never this wrapper
    ''' object.
    ''' </summary>
    Public Function Copy() As Properties
        Return New Properties(_Base.Copy)
    End Function
#End Region

End Class
