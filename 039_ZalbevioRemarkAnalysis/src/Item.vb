Imports Open.Collections

#Region "Items"
Partial Public Class Answer
    Inherits ItemBase

    ''' <summary>
    ''' Value of Answer.
    ''' </summary>
    Public Property Value As String = String.Empty

    ''' <summary>
    ''' Reporting code
    ''' </summary>
    Public Property Code As String = String.Empty

    ''' <summary>
    ''' Copy Answer collection.
    ''' </summary>
    Public Function Copy() As Answer
        Dim _Answer As New Answer With {.Value = Value, .Code = Code}
        ' Properties are added to the copy only when the source has some.
        If Properties.Any Then _Answer.Properties.AddArray(Properties.Keys, Properties.Items)
        Return _Answer
    End Function

    ''' <summary>
    ''' Copy Answer collection into Correct Answers.
    ''' </summary>
    Public Function CopyAsCorrect() As CorrectAnswer
        ' Points is not set here, so the new CorrectAnswer keeps its default of -999.
        Dim _CorrectAnswer As New CorrectAnswer With {.Value = Value, .Code = Code}
        If Properties.Any Then _CorrectAnswer.Properties.AddArray(Properties.Keys, Properties.Items)
        Return _CorrectAnswer
    End Function
End Class

Partial Public Class CorrectAnswer
    Inherits ItemBase

    ''' <summary>
    ''' Value of Answer.
    ''' </summary>
    Public Property Value As String = String.Empty

    ''' <summary>
    ''' Reporting code
    ''' </summary>
    Public Property Code As String = String.Empty

    ''' <summary>
    ''' Points
    ''' </summary>
    Public Property Points As Double = -999

    ''' <summary>
    ''' Copy Correct Answer collection.
    ''' </summary>
    Public Function Copy() As CorrectAnswer
        ' Unlike CopyAsCorrect, this copy carries Points across along with Value, Code and any
        ' Properties.
        Dim _CorrectAnswer As New CorrectAnswer With {.Value = Value, .Code = Code, .Points = Points}
        If Properties.Any Then _CorrectAnswer.Properties.AddArray(Properties.Keys, Properties.Items)
        Return _CorrectAnswer
    End Function
End Class
#End Region
