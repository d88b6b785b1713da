' Makes a grade scale usable from COM by wrapping an Analysis.GradeScale and forwarding every
' member to it. The wrapper keeps no scale data of its own: names, items, validation, grading,
' conversion and file import or export all run on the wrapped object. The item-list members reach
' the scale's inherited Collection(Of Analysis.GradeScaleItem) through a cast. Each item read is
' wrapped in a new GradeScaleItem, so two reads give two distinct wrapper objects. Disposing the
' wrapper disposes the wrapped scale.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis

''' <summary>
''' The three GUID constants fix the class, interface and events identities that COM clients
''' register against, so changing any of them breaks existing clients.
''' </summary>
<ComClass(GradeScale.ClassId, GradeScale.InterfaceId, GradeScale.EventsId)>
Public Class GradeScale
    Implements IDisposable

#Region "COM GUIDs"
    Public Const ClassId As String = "ae618f88-7fdb-46d4-834b-0c0b018fbd1c"
    Public Const InterfaceId As String = "2467ee0d-5391-4672-8488-5629af2f5413"
    Public Const EventsId As String = "c78d4c1d-49e0-4970-8192-6c6551f51ee4"
#End Region

#Region "Base"
    Private ReadOnly _Base As Analysis.GradeScale
    ''' <summary>
    ''' Hidden from COM and Friend, so only code in this assembly, such as GradeScales, can reach
    ''' the wrapped scale.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.GradeScale
        Get
            Return _Base
        End Get
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' COM creation needs a parameterless constructor, and this one starts the wrapper on a new,
    ''' empty underlying scale.
    ''' </summary>
    Public Sub New()
        Me.New(New Analysis.GradeScale)
    End Sub
    ''' <summary>
    ''' Stores the given reference without a null check, so the caller and this wrapper share one
    ''' underlying scale.
    ''' </summary>
    Public Sub New(gradeScale As Analysis.GradeScale)
        _Base = gradeScale
    End Sub
#End Region

#Region "IGradeScale"
    ''' <summary>
    ''' Builds a new Properties wrapper on each read.
    ''' </summary>
    Public ReadOnly Property Properties As Properties
        Get
            Return New Properties(_Base.Properties)
        End Get
    End Property
    Public Property Name As String
        Get
            Return _Base.Name
        End Get
        Set(value As String)
            _Base.Name = value
        End Set
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem)).Count
        End Get
    End Property
    Default Public Property Item(index As Integer) As GradeScaleItem
        Get
            ' An index outside 0 to Count - 1 makes the underlying Collection throw
            ' ArgumentOutOfRangeException.
            Return New GradeScaleItem(DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem))(index))
        End Get
        Set(value As GradeScaleItem)
            If value Is Nothing Then Throw New ArgumentNullException("value")

            ' Only the wrapped item is stored in the list, not the wrapper passed in.
            DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem))(index) = value.Base
        End Set
    End Property
    Public ReadOnly Property HasAny As Boolean
        Get
            Return DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem)).Count > 0
        End Get
    End Property
    Public ReadOnly Property HasMultiple As Boolean
        Get
            ' True only for two or more items. For example, a count of 1 gives False.
            Return DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem)).Count > 1
        End Get
    End Property
    Public ReadOnly Property First As GradeScaleItem
        Get
            ' LINQ First throws InvalidOperationException on an empty scale, so check HasAny
            ' before reading First or Last.
            Return New GradeScaleItem(DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem)).First)
        End Get
    End Property
    Public ReadOnly Property Last As GradeScaleItem
        Get
            Return New GradeScaleItem(DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem)).Last)
        End Get
    End Property
    Public ReadOnly Property IsValid As Boolean
        Get
            Return _Base.IsValid
        End Get
    End Property
    Function Copy() As GradeScale
        Return New GradeScale(_Base.Copy)
    End Function
    Sub Add(value As GradeScaleItem)
        If value Is Nothing Then Throw New ArgumentNullException("value")
        DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem)).Add(value.Base)
    End Sub
    Sub Remove(index As Integer)
        ' Items after the removed index each move down by one position.
        DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem)).RemoveAt(index)
    End Sub
    Sub RemoveAll()
        DirectCast(_Base, Collections.ObjectModel.Collection(Of Analysis.GradeScaleItem)).Clear()
    End Sub
    Function Exists(index As Integer) As Boolean
        Return _Base.Exists(index)
    End Function
    Sub AddArrays(ByRef gradesArr As String(), ByRef startValuesArr As Double())
        _Base.AddArrays(gradesArr, startValuesArr)
    End Sub
    Sub AddDelimitedStrings(grades As String, startValues As String, Optional delimiter As String = vbTab)
        _Base.AddDelimitedStrings(grades, startValues, delimiter)
    End Sub
    Function GradesAsArray() As String()
        Return _Base.GradesAsArray
    End Function
    Function StartValuesAsArray() As Double()
        Return _Base.StartValuesAsArray
    End Function
    Function GradesAsString(Optional delimiter As String = vbTab) As String
        Return _Base.GradesAsString(delimiter)
    End Function
    Function StartValuesAsString(Optional delimiter As String = vbTab) As String
        Return _Base.StartValuesAsString(delimiter)
    End Function
    ''' <summary>
    ''' Because invalidItemIndex is ByRef, any value the wrapped Validate writes to it reaches the
    ''' COM caller.
    ''' </summary>
    Function Validate(Optional throwException As Boolean = True, Optional ByRef invalidItemIndex As Integer = -1) As Boolean
        Return _Base.Validate(throwException, invalidItemIndex)
    End Function
    Function CalculateGrade(percentScore As Double, Optional decimalPlaces As Integer = 3) As String
        Return _Base.CalculateGrade(percentScore, decimalPlaces)
    End Function
    Function Export(fileName As String) As Boolean
        Return _Base.Export(fileName)
    End Function
    Function Import(fileName As String) As Boolean
        Return _Base.Import(fileName)
    End Function
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The wrapped scale is disposed only on an explicit Dispose. The flag below then
                ' stops later calls from disposing it a second time.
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
