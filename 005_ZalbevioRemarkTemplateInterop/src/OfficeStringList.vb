Imports System.Globalization
Imports System.Runtime.InteropServices

''' <summary>
''' Rather than have a standard MDAC-COM Collection, an "Open" collection is used in this library that allows for more direct interaction with eliminating many of the generated Access members the have occured in the past.
''' </summary>
<ComClass(OfficeStringList.ClassId, OfficeStringList.InterfaceId, OfficeStringList.EventsId)>
Public Class OfficeStringList

    Public Const ClassId As String = "edd9178e-ab0e-43d9-9314-aec3a1b5460e"
    Public Const InterfaceId As String = "908e34f1-18ad-48be-93da-07e7d4cbe988"
    Public Const EventsId As String = "0c9669aa-5d73-4338-b607-c4655b905bde"

    Private _Base As List(Of String)

    Public Sub New()
        Me.New(New System.Collections.Generic.List(Of String))
    End Sub

    ''' <summary>
    ''' Wraps the given list itself rather than a copy, so entries added or removed here show up
    ''' in the caller's list and the other way round. A Nothing list makes every member throw.
    ''' </summary>
    Public Sub New(ByVal strings As List(Of String))
        Me._Base = strings
    End Sub

    ''' <summary>
    ''' Provides direct access to the underlying native implementation to increase performance and reduce the need for exposing new low level members.
    ''' </summary>
    <ComVisible(False)>
    Public ReadOnly Property Base As List(Of String)
        Get
            Return _Base
        End Get
    End Property

    Public Property Item(ByVal index As Integer) As String
        Get
            ' Positions are 1-based: position 1 reads the first entry. Position 0, or any
            ' position above Count, throws ArgumentOutOfRangeException.
            Return New String(_Base(index - 1))
        End Get
        Set(value As String)
            _Base(index - 1) = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property

    Public ReadOnly Property HasAny As Boolean
        Get
            Return _Base.Any
        End Get
    End Property

    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return _Base.Count > 1
        End Get
    End Property

    Public ReadOnly Property First As String
        Get
            ' Throws InvalidOperationException on an empty list, as Last does, so check HasAny
            ' first.
            Return New String(_Base.First)
        End Get
    End Property

    Public ReadOnly Property Last As String
        Get
            Return New String(_Base.Last)
        End Get
    End Property


    ''' <summary>
    ''' Given a delimited list of values, add each discrete value as a new entry.
    ''' </summary>
    Public Sub AddDelimitedStrings(ByVal values As String, Optional ByVal delimiter As String = ControlChars.Tab)
        ' Empty or whitespace-only input throws instead of adding a blank entry. Adjacent
        ' delimiters still produce empty entries: "a", Tab, Tab, "b" adds three entries, and
        ' the middle one is empty.
        If String.IsNullOrWhiteSpace(values) Then Throw New ArgumentException(String.Format(CultureInfo.InvariantCulture, My.Resources.Resources.ExceptionInvalidArgument, "values"))
        Dim _values As String() = Split(values, delimiter)
        AddArray(_values)
    End Sub

    ''' <summary>
    ''' Adds an item to the end of the string list
    ''' </summary>
    Public Sub Add(ByVal item As String)
        _Base.Add(item)
    End Sub

    ''' <summary>
    ''' Adds a collection of strings to this list
    ''' </summary>
    Public Sub AddRange(ByVal strings As OfficeStringList)
        ' AsArray takes a snapshot first, so a list can be added to itself: a list of 2
        ' entries becomes 4.
        _Base.AddRange(strings.AsArray().ToList)
    End Sub

    ''' <summary>
    ''' Adds a collection of strings to this list
    ''' </summary>
    Public Sub AddArray(ByRef strings As String())
        ' A Nothing array throws ArgumentNullException before anything is added.
        _Base.AddRange(strings.ToList)
    End Sub

    ''' <summary>
    ''' Removes an item from the string list
    ''' </summary>
    Public Sub Remove(ByVal id As Object)
        ' A numeric id is a 1-based position, and positions outside 1 to Count are ignored.
        ' Any other id removes only the first entry equal to it, compared case-sensitively. No
        ' match does nothing.
        If IsIdNumeric(id) Then
            Dim index As Integer = CInt(id) - 1 'handle converting 1-based index to 0-base index
            If index >= 0 AndAlso index < _Base.Count Then _Base.RemoveAt(index)
        Else
            _Base.Remove(CStr(id))
        End If
    End Sub

    ''' <summary>
    ''' Removes all items from the string list
    ''' </summary>
    Public Sub RemoveAll()
        _Base.Clear()
    End Sub


    ''' <summary>
    ''' Determines if an item exists in the list
    ''' </summary>
    Public Function Exists(ByVal index As Integer) As Boolean
        ' With 3 entries, 1 to 3 give True and 0 or 4 give False. An empty list always gives
        ' False.
        Return If(Not _Base.Any, False, (index >= 1 AndAlso Not index > _Base.Count))
    End Function


    ''' <summary>
    ''' Return the position of the matching value (case sensitive or not)
    ''' </summary>
    Public Function Locate(ByVal value As String, Optional ByVal compareMethod As Integer = 1) As Integer
        ' Only a compareMethod of 1 matches case-sensitively; every other value ignores case.
        Return FindIndex(value, (compareMethod = 1))
    End Function

    Public Function FindIndex(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As Integer

        ' Not found gives 0, because List.FindIndex returns -1.
        Return _Base.FindIndex(Function(_Item As String) String.Equals(_Item, value, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))) + 1 'convert 0-based index to 1-based index

    End Function

    ''' <summary>
    '''  Return collection as string array
    ''' </summary>
    Public Function AsArray() As String()
        Return _Base.ToArray
    End Function

    ''' <summary>
    ''' Returns all the values as an array
    ''' </summary>
    Public Function Items() As String()
        Return _Base.ToArray
    End Function


    Public Function IndexOf(ByVal id As String) As Integer
        ' This is an exact, case-sensitive match, and not found gives 0.
        Return _Base.IndexOf(id) + 1
    End Function

    Public Function AsString(Optional ByVal delimiter As String = ControlChars.Tab) As String
        ' The text round-trips through AddDelimitedStrings with the same delimiter only while
        ' no entry contains that delimiter.
        Return Join(_Base.ToArray, delimiter)
    End Function

    ''' <summary>
    ''' Returns a new StringList holding a copy of the entries. Intended for merge situations.
    ''' </summary>
    Public Function Copy() As OfficeStringList
        ' The new list is independent: adding or removing entries in either list leaves the
        ' other unchanged.
        Return New OfficeStringList(_Base.ToArray.ToList)
    End Function


End Class
