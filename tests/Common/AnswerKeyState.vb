Imports System.Reflection
Imports System.Runtime.Serialization
Imports Zalbevio.Remark.AnswerKey

''' <summary>
''' 045's Key in the state its constructor and a passed licence check leave. The constructor reads
''' strings the original program hid (its version text, the report header's names), which are not
''' in the repository, so the test builds that state with an empty report header.
''' </summary>
Public Module AnswerKeyState

    Public Sub SetField(key As Key, name As String, value As Object)
        GetType(Key).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(key, value)
    End Sub

    Public Function AuthenticatedKey(type As Key.RQSReportType) As Key
        Dim key = CType(FormatterServices.GetUninitializedObject(GetType(Key)), Key)
        Dim questions As New Questions
        SetField(key, "_Questions", questions)
        SetField(key, "_Versions", New Versions(questions))
        SetField(key, "_Objectives", New Objectives(questions))
        SetField(key, "_OverallGradeScale", New GradeScale)
        SetField(key, "_ObjectivesGradeScale", New GradeScale)
        SetField(key, "_OverallScaledScore", New ScaledScore)
        SetField(key, "_ObjectivesScaledScore", New ScaledScore)
        SetField(key, "_ReportHeader", New ReportHeader)
        SetField(key, "_Type", type)
        SetField(key, "_IsAuthenticated", True)
        Return key
    End Function

    ''' <summary>Adds one graded question per letter of correct, choices A-D, 1 point each.</summary>
    Public Function AddQuestions(key As Key, correct As String) As Key
        For index = 0 To correct.Length - 1
            Dim question As New Question With {.Name = "Q" & (index + 1), .IsGradedObjective = True}
            question.Points.CorrectResponse = 1
            question.Answers.Add("A,B,C,D", "1,2,3,4", ","c)
            Dim choice = CStr(correct(index))
            question.CorrectAnswers.Add(choice, question.Answers.FindByChoice(choice).NumericValue, 0)
            key.Questions.Add(question)
        Next
        key.Objectives.AddOverallObjective()
        key.Versions.AddDefaultVersion()
        Return key
    End Function

End Module
