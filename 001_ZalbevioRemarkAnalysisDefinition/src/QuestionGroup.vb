Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis

''' <summary>
''' Wraps a Zalbevio.Remark.Analysis.QuestionGroup for COM clients, exposing its weight, its
''' key/value properties and a copy operation, all forwarded to the wrapped group. The wrapped group
''' is fixed at construction; Properties builds a new wrapper around the base collection on each
''' read. Dispose releases the base group only on the first call made with disposing True.
''' </summary>
<ComClass(QuestionGroup.ClassId, QuestionGroup.InterfaceId, QuestionGroup.EventsId)> _
Public Class QuestionGroup
    Implements IDisposable

    Public Const ClassId As String = "957c6641-4c31-4a38-8a8b-c9fe5d7d986d"
    Public Const InterfaceId As String = "dcd7dbd9-f015-4302-a7ea-adafbeac7cef"
    Public Const EventsId As String = "39f95ad1-b2d9-4564-8cb2-fb58b2c7e2e4"


#Region "CTOR"
    Public Sub New()
        Me.New(New Zalbevio.Remark.Analysis.QuestionGroup)
    End Sub

    ''' <summary>
    ''' Stores the given group by reference, so changes through this wrapper reach every holder of
    ''' the same instance.
    ''' </summary>
    Public Sub New(questionGroup As Zalbevio.Remark.Analysis.QuestionGroup)
        _Base = questionGroup
    End Sub
#End Region

#Region "Properties"
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.QuestionGroup

    Public Property Weight As Double
        Get
            Return _Base.Weight
        End Get
        Set(value As Double)
            _Base.Weight = value
        End Set
    End Property

    ''' <summary>
    ''' Each read creates a new Properties wrapper, so two reads are different objects forwarding to
    ''' the base result.
    ''' </summary>
    Public ReadOnly Property Properties As Properties
        Get
            Return New Interop.Properties(_Base.Properties)
        End Get
    End Property
#End Region

#Region "Methods"
    Public Function Copy() As QuestionGroup
        Return New QuestionGroup(_Base.Copy)
    End Function
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' Disposes the base only on the first call with disposing True; the flag is set even when
    ''' disposing is False, which blocks any later disposal of the base.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me._Base.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
