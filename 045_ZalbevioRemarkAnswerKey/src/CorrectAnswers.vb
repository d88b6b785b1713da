Option Explicit On
Option Strict On

Imports System.Runtime.Serialization

' <Summary>
' The correct answers of a question, one list for each test version, keyed by the version's
' position in Versions (0 is the first version).
' </Summary>
<Serializable()> Public Class CorrectAnswers
    Inherits Dictionary(Of Integer, List(Of CorrectAnswer))

    ' Which part of each correct answer ToString writes.
    Public Enum CorrectAnswerType
        Choices
        NumericValues
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ' <Summary>
    ' The number of correct answers of a version; 0 when it has none.
    ' </Summary>
    Public Overloads ReadOnly Property Count(ByVal version As Integer) As Integer
        Get
            Return Item(version).Count
        End Get
    End Property

    ' <Summary>
    ' The correct answers of a version; an empty list when it has none.
    ' </Summary>
    Default Public Shadows Property Item(ByVal version As Integer) As List(Of CorrectAnswer)
        Get
            Dim answers As List(Of CorrectAnswer) = Nothing
            If TryGetValue(version, answers) Then Return answers
            Return New List(Of CorrectAnswer)
        End Get
        Set(ByVal value As List(Of CorrectAnswer))
            MyBase.Item(version) = value
        End Set
    End Property

    ' <Summary>
    ' Adds a correct answer worth no points of its own (the question's points apply).
    ' </Summary>
    Public Overloads Sub Add(ByVal choice As String, ByVal numericValue As String, ByVal version As Integer)
        Add(choice, numericValue, 0, version)
    End Sub

    Public Overloads Sub Add(ByVal choice As String, ByVal numericValue As String, ByVal points As Double, ByVal version As Integer)
        If Not ContainsKey(version) Then MyBase.Add(version, New List(Of CorrectAnswer))
        MyBase.Item(version).Add(New CorrectAnswer(choice, numericValue, points))
    End Sub

    ' <Summary>
    ' The choices or numeric values of a version's correct answers, joined by the delimiter.
    ' </Summary>
    Public Overloads Function ToString(ByVal type As CorrectAnswerType, ByVal version As Integer, ByVal delimiter As Char) As String
        Return String.Join(delimiter, Item(version).Select(Function(answer) If(type = CorrectAnswerType.Choices, answer.Choice, answer.NumericValue)))
    End Function

End Class
