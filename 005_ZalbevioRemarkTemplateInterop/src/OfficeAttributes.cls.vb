' Presents an Attributes collection of id/value pairs to COM clients by wrapping it and forwarding
' calls to it. Numeric ids and before/after keys follow the same 1-based convention as
' OfficeAnswers. Values are plain objects, so First, Last, GetValue and Items hand them out
' without wrappers. Free disposes the wrapped collection, after which the members that read it
' cannot be used.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Template

<Serializable>
<ComClass(OfficeAttributes.ClassId, OfficeAttributes.InterfaceId, OfficeAttributes.EventsId)>
Public Class OfficeAttributes

    'These  GUIDs provide the COM identity for this class
    'and its COM interfaces. If you change them, existing
    'clients will no longer be able to access the class.
    Public Const ClassId As String = "284be65e-707b-452c-9dbc-cef05a6f6599"
    Public Const InterfaceId As String = "ac3ffb75-4780-4fa4-9ca5-744a4dd1b6bf"
    Public Const EventsId As String = "f165cfc0-b8c0-4a24-ad12-8e9b6b4af5b3"

    ''' <summary>
    ''' Holds the Attributes passed to the constructor itself, so it is shared with the caller; Free
    ''' sets it to Nothing.
    ''' </summary>
    Private _Base As Attributes

    Public Sub New()
        Me.New(New Attributes)
    End Sub

    Public Sub New(ByVal attributes As Attributes)
        _Base = attributes
    End Sub

    <ComVisible(False)>
    Public ReadOnly Property Base As Attributes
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
    ''' Looks the id up as a key only, with no 1-based conversion, and returns Nothing when it is
    ''' missing.
    ''' </summary>
    Public Function GetValue(ByVal id As String) As Object
        Return If(_Base.ContainsKey(id), _Base(id), Nothing)
    End Function

    Public Sub SetValue(ByVal id As String, ByVal value As Object)
        ' Updates in place when Exists finds the id and appends it otherwise. Exists applies the
        ' numeric-position conversion, while the indexer and Add here receive the id unchanged.
        If Exists(id) Then _Base(id) = value Else _Base.Add(id, value)
    End Sub

    ''' <summary>
    ''' The ArrayList constructor copies the keys, so later changes to the collection do not show in
    ''' the returned list.
    ''' </summary>
    Public ReadOnly Property Keys As ArrayList
        Get
            Return New ArrayList(_Base.Keys)
        End Get
    End Property

    Public ReadOnly Property HasAny As Boolean
        Get
            Return _Base.Any
        End Get
    End Property

    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return _Base.HasMultiple
        End Get
    End Property

    Public ReadOnly Property First As Object
        Get
            Return _Base.First
        End Get
    End Property

    Public ReadOnly Property Last As Object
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

    ''' <summary>
    ''' Numeric beforeKey and afterKey values are lowered by one to turn 1-based positions into
    ''' 0-based ones. Unlike OfficeAnswers.Add, the id is passed as given and never replaced.
    ''' </summary>
    Public Sub Add(ByVal id As String, ByVal Value As Object, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        If beforeKey IsNot Nothing AndAlso IsNumeric(beforeKey) Then beforeKey -= 1
        If afterKey IsNot Nothing AndAlso IsNumeric(afterKey) Then afterKey -= 1
        _Base.Add(id, Value, beforeKey, afterKey)
    End Sub

    ''' <summary>
    ''' A numeric id is a 1-based position: Remove(1) removes position 0 of the wrapped collection.
    ''' </summary>
    Public Sub Remove(ByVal id As Object)
        If IsIdNumeric(id) Then id -= 1
        _Base.Remove(id)
    End Sub

    Public Sub RemoveAll()
        _Base.Clear()
    End Sub

    Public Function Exists(ByVal id As Object) As Boolean
        If IsIdNumeric(id) Then id -= 1
        Return _Base.Exists(id)
    End Function

    Public Function Find(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        Return _Base.Find(value, caseSensitive)
    End Function

    ''' <summary>
    ''' index is 1-based, so KeyFromIndex(2) asks for index 1.
    ''' </summary>
    Public Function KeyFromIndex(ByVal index As Integer) As String
        index -= 1
        Return _Base.KeyFromIndex(index)
    End Function

    Public Function Items() As Object()
        Return _Base.Values.ToArray
    End Function

    ''' <summary>
    ''' Returns the wrapped index plus one, so position 0 is reported as 1.
    ''' </summary>
    Public Function IndexOf(ByVal id As String) As Integer
        Return _Base.IndexOf(id) + 1
    End Function

    Public Sub AddArray(ByRef ids() As String, ByRef values() As Object)
        _Base.AddArray(ids, values)
    End Sub

    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, Optional ByVal delimiter As String = Constants.vbTab)
        _Base.AddDelimitedStrings(ids, values, delimiter)
    End Sub

    Public Function AsString(Optional ByVal delimiter As String = Constants.vbTab, Optional ByVal subStringDelimiter As String = "=") As String
        Return _Base.AsString(delimiter, subStringDelimiter)
    End Function

    ''' <summary>
    ''' Uses the same tab and "=" defaults as AsString.
    ''' </summary>
    Public Sub AddDelimitedString(ByVal stringItems As String, Optional ByVal delimiter As String = vbTab, Optional ByVal subStringDelimiter As String = "=")
        _Base.AddDelimitedString(stringItems, delimiter, subStringDelimiter)
    End Sub

    Public Function IDsAsString(Optional ByVal delimiter As String = vbTab) As String
        Return _Base.KeysAsString(delimiter)
    End Function

    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab) As String
        Return _Base.ValuesAsString(delimiter)
    End Function

    Public Function IDsAsArray() As String()
        Return _Base.Keys.ToArray
    End Function

    Public Function ValuesAsArray() As Object()
        Return _Base.Values.ToArray
    End Function

    Public Function Copy() As OfficeAttributes
        Return New OfficeAttributes(_Base.Copy)
    End Function

    Public Sub Free()
        ' A repeated call does nothing, since the field is already Nothing.
        If _Base IsNot Nothing Then _Base.Dispose() : _Base = Nothing
    End Sub

End Class
