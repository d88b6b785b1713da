' Makes a group definition usable from COM by wrapping an Analysis.Group and forwarding its name,
' description, benchmark, grade-scale and scaled-score identifiers, and properties to it. The
' wrapper holds no group data itself, Copy wraps the wrapped group's own copy, and disposing the
' wrapper disposes the wrapped group.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis

<ComClass(Group.ClassId, Group.InterfaceId, Group.EventsId)>
Public Class Group
    Implements IDisposable

#Region "COM GUIDs"
    Public Const ClassId As String = "3deebe96-53a5-480b-8471-cdb55b60dab4"
    Public Const InterfaceId As String = "19eb59ed-6de2-45dc-8473-e4b35d5e1934"
    Public Const EventsId As String = "303a1356-6a04-4071-8233-22ae611041c7"
#End Region

#Region "Base"
    Private ReadOnly _Base As Analysis.Group
    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.Group
        Get
            Return _Base
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        ' Gives COM clients a parameterless constructor that starts on a new underlying group.
        Me.New(New Analysis.Group)
    End Sub
    ''' <summary>
    ''' Keeps the given group by reference, so the caller and this wrapper share one group.
    ''' </summary>
    Public Sub New(group As Analysis.Group)
        _Base = group
    End Sub
#End Region

#Region "ItemBase"
    Public ReadOnly Property Properties As Properties
        Get
            ' Returns a new Properties wrapper on each read.
            Return New Properties(_Base.Properties)
        End Get
    End Property
#End Region

#Region "IGroup"
    Public Property Benchmark As Double
        Get
            Return _Base.Benchmark
        End Get
        Set(value As Double)
            _Base.Benchmark = value
        End Set
    End Property
    Public Property Name As String
        Get
            Return _Base.Name
        End Get
        Set(value As String)
            _Base.Name = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return _Base.Description
        End Get
        Set(value As String)
            _Base.Description = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the string on the wrapped group unchanged, with no lookup or check against
    ''' any set of grade scales.
    ''' </summary>
    Public Property GradeScaleID As String
        Get
            Return _Base.GradeScaleID
        End Get
        Set(value As String)
            _Base.GradeScaleID = value
        End Set
    End Property
    Public Property ScaledScoreID As String
        Get
            Return _Base.ScaledScoreID
        End Get
        Set(value As String)
            _Base.ScaledScoreID = value
        End Set
    End Property
#End Region

#Region "Methods"
    Function Copy() As Group
        ' The result wraps whatever the wrapped group's Copy returns, so it is separate from this
        ' wrapper.
        Return New Group(_Base.Copy)
    End Function
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The wrapped group is disposed only on an explicit Dispose, and the flag set
                ' afterwards makes any later call do nothing.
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
