' Exposes three collection types from Zalbevio.Remark.Analysis to COM clients through thin wrapper
' classes. Each wrapper holds one underlying instance in a private _Base field and forwards each
' member to it. CorrectAnswers converts between its own CorrectAnswer wrapper and the underlying
' item type at the boundary: reads build a new wrapper around the stored item, and writes unwrap
' the caller's wrapper through its Base property. Digest passes Object values through unchanged
' and Elements passes strings, so neither wraps its items. Elements wraps only its Properties
' member.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis
Imports RSD = Zalbevio.Remark.Analysis.Key.RQSDataType

#Region "CorrectAnswers"
''' <summary>
''' ComClass reads its three GUIDs from the constants declared in the class, so the attribute and
''' the published values cannot drift apart. The public members form the COM class interface.
''' </summary>
<ComClass(CorrectAnswers.ClassId, CorrectAnswers.InterfaceId, CorrectAnswers.EventsId)>
Public Class CorrectAnswers
    Implements IDisposable

    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "a4097ac6-5558-49b3-b0bf-4e068efa011f"
    Public Const InterfaceId As String = "e97b39e7-4441-4c4e-b535-b9dbd906d3e9"
    Public Const EventsId As String = "49b3384d-e8cc-495d-ac4a-d0a2cf8cc966"

    ''' <summary>
    ''' The single underlying collection that each member of this wrapper delegates to.
    ''' </summary>
    Dim _Base As Zalbevio.Remark.Analysis.CorrectAnswers

#Region "Constructors"
    ''' <summary>
    ''' Creates a fresh underlying collection with its parameterless constructor.
    ''' </summary>
    Public Sub New()
        Me._Base = New Zalbevio.Remark.Analysis.CorrectAnswers
    End Sub

    ''' <summary>
    ''' Wraps an existing underlying collection instead of creating one. Copy relies on this to
    ''' return its result as a wrapper.
    ''' </summary>
    Public Sub New(ByVal correctAnswers As Zalbevio.Remark.Analysis.CorrectAnswers)
        Me._Base = correctAnswers
    End Sub

    ''' <summary>
    ''' Hidden from COM because its type is the underlying class, not a COM wrapper. Friend scope
    ''' lets other code in this assembly unwrap an instance, the same way Add and the Item setter
    ''' here read CorrectAnswer.Base.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.CorrectAnswers
        Get
            Return Me._Base
        End Get
    End Property
#End Region

#Region "Collection Base Members"
    Public ReadOnly Property Count() As Integer
        Get
            Return Me._Base.Count
        End Get
    End Property

    ''' <summary>
    ''' Default property, so callers can index the wrapper directly. The getter builds a new
    ''' CorrectAnswer on every read, so two reads of one id give distinct wrapper objects, and
    ''' comparing them by reference says nothing about the items. The setter checks for Nothing
    ''' first, because reading value.Base on Nothing would raise NullReferenceException instead of a
    ''' named argument error.
    ''' </summary>
    Default Public Property Item(ByVal id As Object) As CorrectAnswer
        Get
            Return New CorrectAnswer(Me._Base(id))
        End Get
        Set(ByVal value As CorrectAnswer)
            If value Is Nothing Then Throw New ArgumentNullException("value")
            Me._Base(id) = value.Base
        End Set
    End Property

    Public ReadOnly Property Keys() As String()
        Get
            Return Me._Base.Keys
        End Get
    End Property

    Public ReadOnly Property DataType As RSD
        Get
            Return Me._Base.DataType
        End Get
    End Property

    Public ReadOnly Property HasAny() As Boolean
        Get
            Return Me._Base.HasAny
        End Get
    End Property

    Public ReadOnly Property HasMultiple() As Boolean
        Get
            Return Me._Base.HasMultiple
        End Get
    End Property

    ''' <summary>
    ''' First and Last each wrap whatever the underlying collection returns in a new CorrectAnswer
    ''' on every call.
    ''' </summary>
    Public ReadOnly Property First() As CorrectAnswer
        Get
            Return New CorrectAnswer(Me._Base.First)
        End Get
    End Property

    Public ReadOnly Property Last() As CorrectAnswer
        Get
            Return New CorrectAnswer(Me._Base.Last)
        End Get
    End Property

    Public ReadOnly Property FirstKey() As String
        Get
            Return Me._Base.FirstKey
        End Get
    End Property

    Public ReadOnly Property LastKey() As String
        Get
            Return Me._Base.LastKey
        End Get
    End Property

    ''' <summary>
    ''' Checks value before reading value.Base, for the same reason as the Item setter. id,
    ''' beforeKey and afterKey reach the underlying Add unchanged, so any placement rules are the
    ''' ones it enforces.
    ''' </summary>
    Public Sub Add(ByVal id As String, ByVal value As CorrectAnswer, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        If value Is Nothing Then Throw New ArgumentNullException("value")
        Me._Base.Add(id, value.Base, beforeKey, afterKey)
    End Sub

    Public Sub Remove(ByVal id As Object)
        Me._Base.Remove(id)
    End Sub

    ''' <summary>
    ''' RemoveAll is the COM-facing name for the underlying Clear.
    ''' </summary>
    Public Sub RemoveAll()
        Me._Base.Clear()
    End Sub

    Public Function Exists(ByVal id As Object) As Boolean
        Return Me._Base.Exists(id)
    End Function

    ''' <summary>
    ''' FindByValue and FindByCode return a key string. caseSensitive defaults to True here, so COM
    ''' callers that omit it get the case-sensitive comparison.
    ''' </summary>
    Public Function FindByValue(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        Return Me._Base.FindByValue(value, caseSensitive)
    End Function

    Public Function FindByCode(ByVal code As String, Optional ByVal caseSensitive As Boolean = True) As String
        Return Me._Base.FindByCode(code, caseSensitive)
    End Function

    Public Function FindByNumber(ByVal value As Double) As String
        Return Me._Base.FindByNumber(value)
    End Function

    Public Function KeyFromIndex(ByVal index As Integer) As String
        Return Me._Base.KeyFromIndex(index)
    End Function

    ''' <summary>
    ''' Builds a new array holding one new CorrectAnswer wrapper per underlying item, in the order
    ''' the underlying Items yields them. Because the array is new, replacing its elements does not
    ''' change the collection.
    ''' </summary>
    Public Function Items() As CorrectAnswer()
        Return (From _Item In Me._Base.Items Select New CorrectAnswer(_Item)).ToArray()
    End Function

    ''' <summary>
    ''' Forwards to IndexOfKey, so the search is by key, not by item.
    ''' </summary>
    Public Function IndexOf(ByVal id As String) As Integer
        Return Me._Base.IndexOfKey(id)
    End Function
#End Region

#Region "Correct Answers Members"
    ''' <summary>
    ''' id, value, code and points are parallel arrays taken ByRef and handed as is to the
    ''' underlying method.
    ''' </summary>
    Public Sub AddArrayWithPoints(ByRef id() As String, ByRef value() As String, ByRef code() As String, ByRef points() As Double)
        Me._Base.AddArrayWithPoints(id, value, code, points)
    End Sub

    Public Sub AddArray(ByRef id() As String, ByRef value() As String, ByRef code() As String)
        Me._Base.AddArray(id, value, code)
    End Sub

    ''' <summary>
    ''' Each string argument carries a whole list separated by delimiter, which defaults to tab.
    ''' Splitting the lists and pairing their entries is left to the underlying method.
    ''' </summary>
    Public Sub AddDelimitedStringsWithPoints(ByVal ids As String, ByVal values As String, ByVal codes As String, ByVal points As String, Optional ByVal delimiter As String = vbTab)
        Me._Base.AddDelimitedStringsWithPoints(ids, values, codes, points, delimiter)
    End Sub

    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, ByVal codes As String, Optional ByVal delimiter As String = vbTab)
        Me._Base.AddDelimitedStrings(ids, values, codes, delimiter)
    End Sub

    Public Function IDsAsString(Optional ByVal delimiter As String = vbTab) As String
        Return Me._Base.IDsAsString(delimiter)
    End Function

    ''' <summary>
    ''' ValuesAsString, CodesAsString and PointsAsString share the same defaults: tab as delimiter
    ''' and includeParens False.
    ''' </summary>
    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Return Me._Base.ValuesAsString(delimiter, includeParens)
    End Function

    Public Function CodesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Return Me._Base.CodesAsString(delimiter, includeParens)
    End Function

    Public Function PointsAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Return Me._Base.PointsAsString(delimiter, includeParens)
    End Function

    Public Function IDsAsArray() As String()
        Return Me._Base.IDsAsArray
    End Function

    Public Function ValuesAsArray() As String()
        Return Me._Base.ValuesAsArray
    End Function

    Public Function CodesAsArray() As String()
        Return Me._Base.CodesAsArray
    End Function

    Public Function PointsAsArray() As Double()
        Return Me._Base.PointsAsArray
    End Function

    ''' <summary>
    ''' Returns a new wrapper around whatever the underlying Copy produced. That wrapper has its own
    ''' disposedValue flag, separate from this one.
    ''' </summary>
    Public Function Copy() As CorrectAnswers
        Return New CorrectAnswers(Me._Base.Copy)
    End Function

    ''' <summary>
    ''' The index parameters of HighCode, LowCode, HighValue and LowValue are Optional ByRef. The
    ''' underlying method can write an index back through them, and a caller that omits one starts
    ''' from 0.
    ''' </summary>
    Public Function HighCode(Optional ByRef codeIndex As Integer = 0) As Double
        Return Me._Base.HighCode(codeIndex)
    End Function

    Public Function LowCode(Optional ByRef codeIndex As Integer = 0) As Double
        Return Me._Base.LowCode(codeIndex)
    End Function

    Public Function HighValue(Optional ByRef valueIndex As Integer = 0) As Double
        Return Me._Base.HighValue(valueIndex)
    End Function

    Public Function LowValue(Optional ByRef valueIndex As Integer = 0) As Double
        Return Me._Base.LowValue(valueIndex)
    End Function

    Public Sub ClearPoints()
        Me._Base.ClearPoints()
    End Sub
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by the first call to Dispose(Boolean) and checked on later calls.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) below.
        Dispose(True)
        ' Tells the runtime not to finalize this object, since Dispose has already done the
        ' cleanup.
        GC.SuppressFinalize(Me)
    End Sub

    ' Override this subroutine, but add the base.Dispose() call to it
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Because of this guard, only the first call does any work. When disposing is False, both
        ' cleanup steps are skipped and only the flag is set.
        If Not Me.disposedValue Then
            If disposing Then
                ' Items() reads _Base, so this loop has to run before _Base.Dispose. The wrappers
                ' it disposes are new ones that Items() built for this loop.
                For Each _Item In Items()
                    If _Item IsNot Nothing Then _Item.Dispose()
                Next
                Me._Base.Dispose()
            End If
        End If
        ' Sits outside the inner If, so the flag is recorded even when disposing is False.
        Me.disposedValue = True
    End Sub

#End Region

End Class
#End Region

#Region "Digest"
''' <summary>
''' Unlike CorrectAnswers, Digest does not implement IDisposable. Its values are plain Object and
''' are returned without wrapping.
''' </summary>
<ComClass(Digest.ClassId, Digest.InterfaceId, Digest.EventsId)>
Public Class Digest

    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "761e9d47-8c7a-4a45-9f47-1b931d9d76f3"
    Public Const InterfaceId As String = "da73b450-4d80-407f-b442-01ccd6bf172a"
    Public Const EventsId As String = "9b179863-ccfa-4baa-914c-9a154cd68b7a"

    Dim _Base As Zalbevio.Remark.Analysis.Digest

#Region "Constructors"
    Public Sub New()
        Me._Base = New Zalbevio.Remark.Analysis.Digest
    End Sub

    Public Sub New(ByVal digest As Zalbevio.Remark.Analysis.Digest)
        Me._Base = digest
    End Sub

    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.Digest
        Get
            Return Me._Base
        End Get
    End Property
#End Region

#Region "Collection Base Members"
    Public ReadOnly Property Count() As Integer
        Get
            Return Me._Base.Count
        End Get
    End Property

    ''' <summary>
    ''' Not marked Default, unlike CorrectAnswers.Item, so callers must name Item to index. The
    ''' getter returns the stored object exactly as the underlying indexer gives it.
    ''' </summary>
    Public Property Item(ByVal id As Object) As Object
        Get
            Return Me._Base(id)
        End Get
        Set(ByVal value As Object)
            ' value is typed Object and is stored as given, the same way Add stores it.
            Me._Base(id) = value
        End Set
    End Property

    Public ReadOnly Property Keys() As String()
        Get
            Return Me._Base.Keys
        End Get
    End Property

    Public ReadOnly Property HasAny() As Boolean
        Get
            Return Me._Base.HasAny
        End Get
    End Property

    Public ReadOnly Property HasMultiple() As Boolean
        Get
            Return Me._Base.HasMultiple
        End Get
    End Property

    Public ReadOnly Property First() As Object
        Get
            Return Me._Base.First
        End Get
    End Property

    Public ReadOnly Property Last() As Object
        Get
            Return Me._Base.Last
        End Get
    End Property

    Public ReadOnly Property FirstKey() As String
        Get
            Return Me._Base.FirstKey
        End Get
    End Property

    Public ReadOnly Property LastKey() As String
        Get
            Return Me._Base.LastKey
        End Get
    End Property

    Public Sub Add(ByVal id As String, ByVal value As Object, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        ' Add rejects Nothing, but the Item setter has no such check, so Item is the only member
        ' here that can pass Nothing to the underlying collection.
        If value Is Nothing Then Throw New ArgumentNullException("value")
        ' Like the Item setter, Add stores value itself, not a Base member of it.
        Me._Base.Add(id, value, beforeKey, afterKey)
    End Sub

    Public Sub Remove(ByVal id As Object)
        Me._Base.Remove(id)
    End Sub

    Public Sub RemoveAll()
        Me._Base.Clear()
    End Sub

    Public Function IndexOf(ByVal id As String) As Integer
        Return Me._Base.IndexOfKey(id)
    End Function

    Public Function Exists(ByVal id As Object) As Boolean
        Return Me._Base.Exists(id)
    End Function

    ''' <summary>
    ''' Returns a key for the given value. It has no caseSensitive option, unlike Elements.Find and
    ''' the CorrectAnswers finders.
    ''' </summary>
    Public Function Find(ByVal value As Object) As String
        Return Me._Base.Find(value)
    End Function

    Public Function KeyFromIndex(ByVal index As Integer) As String
        Return Me._Base.KeyFromIndex(index)
    End Function

    ''' <summary>
    ''' Returns the underlying Items result directly, rather than building a new array the way
    ''' CorrectAnswers.Items does.
    ''' </summary>
    Public Function Items() As Object()
        Return Me._Base.Items
    End Function
#End Region

#Region "Digest Members"
    ''' <summary>
    ''' ids and values are parallel arrays, taken ByRef and passed unchanged to the underlying
    ''' AddArray.
    ''' </summary>
    Public Sub AddArray(ByRef ids() As String, ByRef values() As Object)
        Me._Base.AddArray(ids, values)
    End Sub

    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, Optional ByVal delimiter As String = vbTab)
        Me._Base.AddDelimitedStrings(ids, values, delimiter)
    End Sub

    Public Function IDsAsString(Optional ByVal delimiter As String = vbTab) As String
        Return Me._Base.IDsAsString(delimiter)
    End Function

    Public Function IDsAsArray() As String()
        Return Me._Base.IDsAsArray
    End Function

    Public Function ValuesAsArray() As Object()
        Return Me._Base.ValuesAsArray
    End Function
#End Region

End Class
#End Region

#Region "Elements"
''' <summary>
''' Holds string values keyed by string ids. Like Digest, it does not implement IDisposable.
''' </summary>
<ComClass(Elements.ClassId, Elements.InterfaceId, Elements.EventsId)>
Public Class Elements

    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "78c6baf5-f7c5-42b7-95b2-b78fa6f5b5e2"
    Public Const InterfaceId As String = "a43979d9-55fe-4180-b258-5dc784e5dbb2"
    Public Const EventsId As String = "9261493f-5633-4e3a-b397-c7ef62454e74"

    Dim _Base As Zalbevio.Remark.Analysis.Elements

#Region "Constructors"
    Public Sub New()
        Me._Base = New Zalbevio.Remark.Analysis.Elements
    End Sub

    Public Sub New(ByVal elements As Zalbevio.Remark.Analysis.Elements)
        Me._Base = elements
    End Sub

    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.Elements
        Get
            Return Me._Base
        End Get
    End Property
#End Region

#Region "Base Class Members"
    ''' <summary>
    ''' Builds a new Properties wrapper around the underlying Properties on every read, so each
    ''' access returns a different wrapper object.
    ''' </summary>
    Public ReadOnly Property Properties As Properties
        Get
            Return New Properties(Me._Base.Properties)
        End Get
    End Property
#End Region

#Region "Collection Base Members"
    Public ReadOnly Property Count() As Integer
        Get
            Return Me._Base.Count
        End Get
    End Property

    ''' <summary>
    ''' Not Default, so it must be indexed by name. Strings pass both ways without conversion.
    ''' </summary>
    Public Property Item(ByVal id As Object) As String
        Get
            Return Me._Base(id)
        End Get
        Set(ByVal value As String)
            Me._Base(id) = value
        End Set
    End Property

    Public ReadOnly Property Keys() As String()
        Get
            Return Me._Base.Keys
        End Get
    End Property

    Public ReadOnly Property HasAny() As Boolean
        Get
            Return Me._Base.HasAny
        End Get
    End Property

    Public ReadOnly Property HasMultiple() As Boolean
        Get
            Return Me._Base.HasMultiple
        End Get
    End Property

    Public ReadOnly Property First() As String
        Get
            Return Me._Base.First
        End Get
    End Property

    Public ReadOnly Property Last() As String
        Get
            Return Me._Base.Last
        End Get
    End Property

    Public ReadOnly Property FirstKey() As String
        Get
            Return Me._Base.FirstKey
        End Get
    End Property

    Public ReadOnly Property LastKey() As String
        Get
            Return Me._Base.LastKey
        End Get
    End Property

    ''' <summary>
    ''' Unlike the Add methods of the other two wrappers, this one has no Nothing check, and the
    ''' string goes to the underlying Add as given.
    ''' </summary>
    Public Sub Add(ByVal id As String, ByVal value As String, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        Me._Base.Add(id, value, beforeKey, afterKey)
    End Sub

    Public Sub Remove(ByVal id As Object)
        Me._Base.Remove(id)
    End Sub

    Public Sub RemoveAll()
        Me._Base.Clear()
    End Sub

    Public Function IndexOf(ByVal id As String) As Integer
        Return Me._Base.IndexOfKey(id)
    End Function

    Public Function Exists(ByVal id As Object) As Boolean
        Return Me._Base.Exists(id)
    End Function

    ''' <summary>
    ''' caseSensitive defaults to True, matching the CorrectAnswers finders. Only the returned key
    ''' crosses back to the caller.
    ''' </summary>
    Public Function Find(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        Return Me._Base.Find(value, caseSensitive)
    End Function

    Public Function KeyFromIndex(ByVal index As Integer) As String
        Return Me._Base.KeyFromIndex(index)
    End Function

    Public Function Items() As String()
        Return Me._Base.Items
    End Function
#End Region

#Region "Elements Members"

    ''' <summary>
    ''' ids and values are parallel string arrays, taken ByRef and handed unchanged to the
    ''' underlying AddArray.
    ''' </summary>
    Public Sub AddArray(ByRef ids() As String, ByRef values() As String)
        Me._Base.AddArray(ids, values)
    End Sub

    ''' <summary>
    ''' Takes the ids and the values as two separate delimited strings. AddDelimitedString below
    ''' takes a single string instead.
    ''' </summary>
    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, Optional ByVal delimiter As String = vbTab)
        Me._Base.AddDelimitedStrings(ids, values, delimiter)
    End Sub

    ''' <summary>
    ''' AsString and AddDelimitedString share the same default delimiter and subStringDelimiter, tab
    ''' and =. Calls that omit both arguments on each side therefore use matching separators.
    ''' </summary>
    Public Function AsString(Optional ByVal delimiter As String = vbTab, Optional ByVal subStringDelimiter As String = "=") As String
        Return Me._Base.AsString(delimiter, subStringDelimiter)
    End Function

    ''' <summary>
    ''' Parses one combined string rather than two parallel ones; both separators are forwarded to
    ''' the underlying method.
    ''' </summary>
    Public Sub AddDelimitedString(ByVal stringElements As String, Optional ByVal delimiter As String = vbTab, Optional ByVal subStringDelimiter As String = "=")
        Me._Base.AddDelimitedString(stringElements, delimiter, subStringDelimiter)
    End Sub

    Public Function IDsAsString(Optional ByVal delimiter As String = vbTab) As String
        Return Me._Base.IDsAsString(delimiter)
    End Function

    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab) As String
        Return Me._Base.ValuesAsString(delimiter)
    End Function

    Public Function IDsAsArray() As String()
        Return Me._Base.IDsAsArray
    End Function

    Public Function ValuesAsArray() As String()
        Return Me._Base.ValuesAsArray
    End Function

    ''' <summary>
    ''' Returns a new Elements wrapper around whatever the underlying Copy produced.
    ''' </summary>
    Public Function Copy() As Elements
        Return New Elements(Me._Base.Copy)
    End Function
#End Region

End Class
#End Region
