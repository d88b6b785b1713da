' Wraps an Elements collection of string values keyed by string ids for COM clients, passing each
' call to the instance in _Base. Positions are one-based on this side: positions passed in are
' reduced by one and positions returned are raised by one. Shared.IsIdNumeric decides whether an
' Object id is a position or a key, except in Add, which tests IsNumeric directly. Free disposes
' the wrapped collection, and members that read _Base cannot be used after it.
Imports System
Imports System.Collections
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Zalbevio.Remark.Template
Imports Open.Collections
Imports Open.Disposable

<ComClass("99f07425-7983-4126-90a6-f24e32d5b896", "12e9e719-8fed-4acc-b625-ef51997ec772", "b1c970bc-ebc9-4055-af8b-176216096ab1")>
<Serializable>
Public Class OfficeElements
    Public Const ClassId As String = "99f07425-7983-4126-90a6-f24e32d5b896"
    Public Const InterfaceId As String = "12e9e719-8fed-4acc-b625-ef51997ec772"
    Public Const EventsId As String = "b1c970bc-ebc9-4055-af8b-176216096ab1"

    Private _Base As Elements

    Public Sub New()
        Me.New(New Elements())
    End Sub

    Public Sub New(elements As Elements)
        _Base = elements
    End Sub

    <ComVisible(False)>
    Public ReadOnly Property Base As Elements
        Get
            Return _Base
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property

    Public Function GetValue(id As String) As Object
        Return _Base(id)
    End Function

    Public Sub SetValue(id As String, value As Object)
        ' Exists receives a String here, and IsIdNumeric treats no String as a position, so an id
        ' such as "3" is looked up as a key. A new id is appended with no before or after anchor.
        If Exists(id) Then
            _Base(id) = CStr(value)
        Else
            _Base.Add(id, CStr(value), Nothing, Nothing)
        End If
    End Sub

    Public ReadOnly Property Keys As ArrayList
        Get
            ' Copies the keys into a new ArrayList, so callers get a snapshot that later changes
            ' to the collection do not alter.
            Return New ArrayList(_Base.Keys)
        End Get
    End Property

    Public ReadOnly Property HasAny As Boolean
        Get
            Return _Base.Any()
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

    Public Sub Add(id As String, Value As String, Optional beforeKey As Object = Nothing, Optional afterKey As Object = Nothing)
        ' IsNumeric also accepts numeric strings, so an anchor of "2" is taken as position 2 and
        ' becomes 1 here, unlike in Remove and Exists. A text key passes through unchanged.
        If beforeKey IsNot Nothing AndAlso IsNumeric(beforeKey) Then
            beforeKey -= 1
        End If
        If afterKey IsNot Nothing AndAlso IsNumeric(afterKey) Then
            afterKey -= 1
        End If
        _Base.Add(id, Value, beforeKey, afterKey)
    End Sub

    Public Sub Remove(id As Object)
        ' Only non-string numbers count as positions: Remove(2) removes the element at zero-based
        ' index 1, while Remove("2") removes the element whose key is "2".
        If [Shared].IsIdNumeric(id) Then id -= 1
        _Base.Remove(id)
    End Sub

    Public Sub RemoveAll()
        _Base.Clear()
    End Sub

    Public Function IndexOf(id As String) As Integer
        ' Shifts the zero-based position from the collection to one-based, so an id at position 0
        ' is reported as 1.
        Return _Base.IndexOf(id) + 1
    End Function

    Public Function Exists(id As Object) As Boolean
        If [Shared].IsIdNumeric(id) Then id -= 1
        Return _Base.Exists(id)
    End Function

    Public Function Find(value As String, Optional caseSensitive As Boolean = True) As String
        Return _Base.Find(value, caseSensitive)
    End Function

    Public Function KeyFromIndex(index As Integer) As String
        ' Example: KeyFromIndex(1) asks the collection for index 0, the first key.
        index -= 1
        Return _Base.KeyFromIndex(index)
    End Function

    Public Function Items() As String()
        ' Returns the same contents as ValuesAsArray.
        Return _Base.Values.ToArray()
    End Function

    Public Sub AddArray(ByRef ids() As String, ByRef values() As String)
        _Base.AddArray(ids, values)
    End Sub

    Public Sub AddDelimitedStrings(ids As String, values As String, Optional delimiter As String = vbTab)
        _Base.AddDelimitedStrings(ids, values, delimiter)
    End Sub

    Public Function AsString(Optional delimiter As String = vbTab, Optional subStringDelimiter As String = "=") As String
        Return _Base.AsString(delimiter, subStringDelimiter)
    End Function

    Public Sub AddDelimitedString(stringElements As String, Optional delimiter As String = vbTab, Optional subStringDelimiter As String = "=")
        _Base.AddDelimitedString(stringElements, delimiter, subStringDelimiter)
    End Sub

    Public Function IDsAsString(Optional delimiter As String = vbTab) As String
        Return _Base.KeysAsString(delimiter)
    End Function

    Public Function ValuesAsString(Optional delimiter As String = vbTab) As String
        Return _Base.ValuesAsString(delimiter)
    End Function

    Public Function IDsAsArray() As String()
        Return _Base.Keys.ToArray()
    End Function

    Public Function ValuesAsArray() As String()
        Return _Base.Values.ToArray()
    End Function

    Public Function Copy() As OfficeElements
        Return New OfficeElements(_Base.Copy())
    End Function

    Public Sub Free()
        ' A second call to Free finds _Base already Nothing and returns without disposing again.
        If _Base Is Nothing Then
            Return
        End If

        _Base.Dispose()
        ' Clearing the field leaves the other members with no collection to read.
        _Base = Nothing
    End Sub
End Class
