''' <summary>
''' Holds one of a question's answers so that List.Exists and List.Find can match it against the
''' key's correct answers: IsMatch and IsMatch2 are true for the correct answer with its choice.
''' </summary>
Friend Class TestAnsLocal
    Public AnsLocal As Zalbevio.Remark.AnswerKey.Answer

    Public Function IsMatch(ByVal oCorrectAnswer As Zalbevio.Remark.AnswerKey.CorrectAnswer) As Boolean
        Return oCorrectAnswer.Choice = AnsLocal.Choice
    End Function

    Public Function IsMatch2(ByVal oCorrectAnswer As Zalbevio.Remark.AnswerKey.CorrectAnswer) As Boolean
        Return IsMatch(oCorrectAnswer)
    End Function
End Class
