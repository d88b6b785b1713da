' Exposes a keyed Fields collection to COM, converting between COM's 1-based positions and the
' zero-based positions that Fields uses. String ids pass through unchanged as keys. Fields read
' out are wrapped in a new OfficeField each time, and fields put in are unwrapped to their Base.
' Free disposes Base and clears it, after which WasFreed reports True. Besides Free itself, Page
' is the only member that checks for a cleared Base.
Imports System.Runtime.InteropServices
Imports Open.Collections
Imports Open.Disposable

<ComClass(OfficeFields.ClassId, OfficeFields.InterfaceId, OfficeFields.EventsId)>
Public Class OfficeFields
    Public Const ClassId As String = "e9bb534f-06e9-4aeb-9310-a3f5fdbe2b16"
    Public Const InterfaceId As String = "c7082e13-893e-462f-8ae0-64d565b83963"
    Public Const EventsId As String = "4213560e-196e-423b-81b3-f85eda758fd9"

    <ComVisible(False)>
    Public ReadOnly Property Base() As Fields

    Sub New()
        Me.New(New Fields)
    End Sub

    Sub New(ByVal fields As Fields)
        Me._Base = fields
    End Sub

    Public ReadOnly Property WasFreed() As Boolean
        Get
            Return (Me.Base Is Nothing)
        End Get
    End Property
    'indexers must be just 1 type. otherwise can't create get/set!
    Default Public Property Item(ByVal id As Object) As OfficeField
        Get
            ' IsIdNumeric decides whether id is a position or a key. Item(1) reads Base position
            ' 0, while Item("name") is looked up by key unchanged.
            If IsIdNumeric(id) Then id -= 1
            Dim o As New OfficeField(Me.Base.Item(id))
            Return o
        End Get
        Set(ByVal value As OfficeField)
            If IsIdNumeric(id) Then id -= 1
            Me.Base(id) = value.Base
        End Set
    End Property

    Public ReadOnly Property Page() As OfficePage
        Get
            If Me.Base Is Nothing OrElse Me.Base.Page Is Nothing Then Return Nothing
            Return New OfficePage(Me.Base.Page)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return Me.Base.Count
        End Get
    End Property

    Public ReadOnly Property HasAny() As Boolean
        Get
            Return Me.Base.Any
        End Get
    End Property

    Public ReadOnly Property HasMultiple() As Boolean
        Get
            Return Me.Base.HasMultiple
        End Get
    End Property

    Public ReadOnly Property First() As OfficeField
        Get
            Return New OfficeField(Me.Base.First)
        End Get
    End Property

    Public ReadOnly Property Last() As OfficeField
        Get
            Return New OfficeField(Me.Base.Last)
        End Get
    End Property

    Public ReadOnly Property FirstKey() As String
        Get
            Return Me.Base.FirstKey
        End Get
    End Property

    Public ReadOnly Property LastKey() As String
        Get
            Return Me.Base.LastKey
        End Get
    End Property

    ''' <summary>
    ''' New ArrayList copies the current keys, so later adds or removes in Base do not change a list
    ''' that was already returned.
    ''' </summary>
    Public ReadOnly Property Keys() As ArrayList
        Get
            Return New ArrayList(Me.Base.Keys)
        End Get
    End Property

    Public Function GetLinkedFields(ByVal linkGroup As Integer) As ArrayList
        Return New ArrayList(Me.Base.GetLinkedFields(linkGroup))
    End Function

    ''' <summary>
    ''' Calling Free a second time does nothing, because Base is already Nothing.
    ''' </summary>
    Public Sub Free()
        If Me.Base IsNot Nothing Then
            Me.Base.Dispose()
            Me._Base = Nothing
        End If
    End Sub

    Public Sub Insert(ByVal index As Integer, ByVal field As OfficeField)
        index -= 1  'ComTypes are 1 based
        Me.Base.Insert(index, field.Base)
    End Sub

    Public Overloads Sub Add(ByVal field As OfficeField, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        'parameters are indexes (Sigh!) otherwise will conflict with other key signatures
        If beforeKey IsNot Nothing AndAlso IsNumeric(beforeKey) Then
            beforeKey -= 1  'Com Interop is 1 based
        End If
        ' afterKey gets the same 1-based shift as beforeKey. Non-numeric values are passed on
        ' unchanged as keys, and Nothing stays Nothing.
        If afterKey IsNot Nothing AndAlso IsNumeric(afterKey) Then
            afterKey -= 1
        End If
        ' A blank key, or one that already exists, is replaced with a new GUID string on the
        ' caller's OfficeField before adding. This keeps Add from failing on a duplicate key, and
        ' the caller can read the new Key afterwards.
        If String.IsNullOrWhiteSpace(field.Key) OrElse Me.Exists(field.Key) Then
            field.Key = Guid.NewGuid.ToString 'ignore this duplicate key assertion and generate a new one
        End If
        Me.Base.Add(field.Base, beforeKey, afterKey)
    End Sub

    Public Sub Remove(ByVal id As Object)
        If IsIdNumeric(id) Then id -= 1
        Me.Base.Remove(id)
    End Sub

    Public Sub RemoveAll()
        Me.Base.Clear()
    End Sub

    Public Function Exists(ByVal id As Object) As Boolean
        If IsIdNumeric(id) Then id -= 1
        Return Me.Base.Exists(id)
    End Function

    Public Function KeyFromIndex(ByVal index As Integer) As String
        index -= 1  'Com Interop is 1 based
        Return Me.Base.KeyFromIndex(index)
    End Function

    Public Function Items() As OfficeField()
        ' Wraps each Field in the order of Base.Values, giving new OfficeField objects on every
        ' call.
        Return (From _Field As Field In Me.Base.Values Select New OfficeField(_Field)).ToArray
    End Function

    ''' <summary>
    ''' Adds 1 to the zero-based position from Base, so a Base result of -1 for a missing id would
    ''' come back as 0.
    ''' </summary>
    Public Function IndexOf(ByVal id As String) As Integer
        Return Me.Base.IndexOf(id) + 1 'Com Interop is 1 based
    End Function

    ''' <summary>
    ''' The match is made on the underlying Field, so a different OfficeField wrapper around the
    ''' same Field object is still found.
    ''' </summary>
    Public Function IndexOfValue(ByVal value As OfficeField) As Integer
        Return Me.Base.Values.IndexOf(value.Base) + 1  'Com Interop is 1 based
    End Function

End Class
