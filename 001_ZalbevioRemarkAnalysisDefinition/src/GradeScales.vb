' Makes a string-keyed, ordered set of grade scales usable from COM by wrapping an
' Analysis.GradeScales. Members reach the underlying store through two casts: OrderedDictionary(Of
' String, Analysis.GradeScale) for Count and IndexOfKey, and CollectionBase(Of String,
' Analysis.GradeScale) for most of the rest. Each scale read out is wrapped in a new GradeScale
' around the stored object. Scales passed in are unwrapped through their Friend Base property
' before they are stored. ToClip and ToScale call shared members of Analysis.GradeScales and do
' not touch the wrapped set.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis

<ComClass(GradeScales.ClassId, GradeScales.InterfaceId, GradeScales.EventsId)>
Public Class GradeScales
    Implements IDisposable

#Region "COM GUIDs"
    Public Const ClassId As String = "7ffec33e-8ff4-4801-81f3-bef247693649"
    Public Const InterfaceId As String = "6adc731f-b5f7-4276-9e48-94d21865745e"
    Public Const EventsId As String = "2cfd8762-c29e-46be-a124-d4c3e66ea1a5"
#End Region

#Region "Base"
    Private ReadOnly _Base As Analysis.GradeScales
    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.GradeScales
        Get
            Return _Base
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        Me.New(New Analysis.GradeScales)
    End Sub
    ''' <summary>
    ''' Shares the given set with the caller instead of copying it.
    ''' </summary>
    Public Sub New(gradeScales As Analysis.GradeScales)
        _Base = gradeScales
    End Sub
#End Region

#Region "IGradeScales"
    Public ReadOnly Property Count As Integer
        Get
            Return DirectCast(_Base, Open.Collections.OrderedDictionary(Of String, Analysis.GradeScale)).Count
        End Get
    End Property
    ''' <summary>
    ''' The id is handed to the CollectionBase indexer as an Object, unchanged.
    ''' </summary>
    Default Public Property Item(id As [Object]) As GradeScale
        Get
            Return New GradeScale(DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale))(id))
        End Get
        Set(value As GradeScale)
            If value Is Nothing Then Throw New ArgumentNullException("value")
            ' Stores the scale's wrapped object under the id. The GradeScale wrapper itself is not
            ' kept.
            DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale))(id) = value.Base
        End Set
    End Property
    Public ReadOnly Property Keys As String()
        Get
            Return DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).Keys
        End Get
    End Property
    Public ReadOnly Property HasAny As Boolean
        Get
            Return DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).HasAny
        End Get
    End Property
    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).HasMultiple
        End Get
    End Property
    Public ReadOnly Property First As GradeScale
        Get
            Return New GradeScale(DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).First)
        End Get
    End Property
    Public ReadOnly Property Last As GradeScale
        Get
            Return New GradeScale(DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).Last)
        End Get
    End Property
    Public ReadOnly Property FirstKey As String
        Get
            Return DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).FirstKey
        End Get
    End Property
    Public ReadOnly Property LastKey As String
        Get
            Return DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).LastKey
        End Get
    End Property
    ''' <summary>
    ''' beforeKey and afterKey are forwarded unchanged to the base Add, which uses them to place the
    ''' new entry in the ordered set.
    ''' </summary>
    Sub Add(id As String, value As GradeScale, Optional ByVal beforeKey As [Object] = Nothing, Optional ByVal afterKey As [Object] = Nothing)
        If value Is Nothing Then Throw New ArgumentNullException("value")
        DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).Add(id, value.Base, beforeKey, afterKey)
    End Sub
    Sub Remove(id As [Object])
        _Base.Remove(id)
    End Sub
    Sub RemoveAll()
        _Base.Clear()
    End Sub
    Function Exists(id As [Object]) As Boolean
        Return DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).Exists(id)
    End Function
    ''' <summary>
    ''' Returns the string that the wrapped Find gives back. caseSensitive defaults to True.
    ''' </summary>
    Function Find(name As String, Optional caseSensitive As Boolean = True) As String
        Return _Base.Find(name, caseSensitive)
    End Function
    Function KeyFromIndex(index As Integer) As String
        Return DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).KeyFromIndex(index)
    End Function
    Function Items() As GradeScale()
        ' Wraps each stored scale in its own new GradeScale, in the order the base Items returns
        ' them.
        Return DirectCast(_Base, CollectionBase(Of String, Analysis.GradeScale)).Items().Select(Function(_Item) New GradeScale(_Item)).ToArray
    End Function
    Function IndexOf(id As String) As Integer
        Return DirectCast(_Base, Open.Collections.OrderedDictionary(Of String, Analysis.GradeScale)).IndexOfKey(id)
    End Function
    Function Copy() As GradeScales
        Return New GradeScales(_Base.Copy)
    End Function
    ''' <summary>
    ''' Ignores this instance and converts only the given scale. The null check runs before
    ''' gradeScale.Base is read.
    ''' </summary>
    Function ToClip(gradeScale As GradeScale) As String
        If gradeScale Is Nothing Then Throw New ArgumentNullException("gradeScale")
        Return Analysis.GradeScales.ToClip(gradeScale.Base)
    End Function
    Function ToScale(name As String, scaleClip As String) As GradeScale
        Return New GradeScale(Analysis.GradeScales.ToScale(name, scaleClip))
    End Function
    Sub LoadFromString(scales As String)
        _Base.LoadFromString(scales)
    End Sub
    ''' <summary>
    ''' The defaults use "&amp;", a tab and a vertical tab as the three delimiters, and all of them
    ''' are passed straight to the wrapped SaveToString.
    ''' </summary>
    Function SaveToString(Optional delimiter As String = "&", Optional itemDelimter As String = vbTab, Optional scaleDelimiter As String = vbVerticalTab) As String
        Return _Base.SaveToString(delimiter, itemDelimter, scaleDelimiter)
    End Function
    Sub Reset()
        ' Does the same as RemoveAll: both clear the wrapped set.
        _Base.Clear()
    End Sub
#End Region

#Region "IDisposable"
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The wrapped set is disposed only on an explicit Dispose, and the flag set
                ' afterwards stops a second disposal.
                Me._Base.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
