' Makes one grade-scale entry, a grade text with its starting value, usable from COM by wrapping
' an Analysis.GradeScaleItem and forwarding both properties to it. Reads and writes go straight to
' the wrapped item, so changes show in any GradeScale that holds the same item.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis

<ComClass(GradeScaleItem.ClassId, GradeScaleItem.InterfaceId, GradeScaleItem.EventsId)>
Public Class GradeScaleItem

#Region "COM GUIDs"
    Public Const ClassId As String = "341a9639-c102-418c-b2a0-bd66ce5b9bd4"
    Public Const InterfaceId As String = "234c978c-f83f-413c-992d-fdb97a35dac2"
    Public Const EventsId As String = "f2fb33c2-ba80-4964-81b8-5b95d1980af2"
#End Region

#Region "Base"
    Private ReadOnly _Base As Analysis.GradeScaleItem
    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.GradeScaleItem
        Get
            Return _Base
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        Me.New(New Analysis.GradeScaleItem)
    End Sub
    ''' <summary>
    ''' Keeps the given reference rather than a copy. GradeScale uses this to wrap items it reads
    ''' from its list.
    ''' </summary>
    Public Sub New(gradeScaleItem As Analysis.GradeScaleItem)
        _Base = gradeScaleItem
    End Sub
#End Region

#Region "IGradeScaleItem"
    Public Property Grade As String
        Get
            Return _Base.Grade
        End Get
        Set(value As String)
            _Base.Grade = value
        End Set
    End Property
    Public Property StartValue As Double
        Get
            Return _Base.StartValue
        End Get
        Set(value As Double)
            _Base.StartValue = value
        End Set
    End Property
#End Region

End Class
