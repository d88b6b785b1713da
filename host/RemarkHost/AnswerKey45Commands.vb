Imports AK45 = Zalbevio.Remark.AnswerKey

''' <summary>
''' Answer-key jobs of the older model (045) that the Excel102/Excel11 reports read: the main
''' program creates the key with the serial number and code, then saves, loads, imports or
''' validates it.
''' </summary>
Module AnswerKey45Commands

    ''' <summary>
    ''' Every job in this module starts from a fresh key built with Program.Serial and Program.Code,
    ''' so those must be set before any job runs.
    ''' </summary>
    Private Function NewKey() As AK45.Key
        Return New AK45.Key(Program.Serial, Program.Code)
    End Function

    ''' <summary>
    ''' Shared by the save, open and import jobs: the question and version counts, then one
    ''' correct-answer entry per question, in question order, rendered as choices, split by "/" and
    ''' joined with commas.
    ''' </summary>
    Private Function Describe(key As AK45.Key) As String
        Return String.Format("{0} questions, {1} versions, correct {2}", key.Questions.Count, key.Versions.Count,
                             String.Join(",", key.Questions.Select(Function(q) q.CorrectAnswers.ToString(AK45.CorrectAnswers.CorrectAnswerType.Choices, 0, "/"c))))
    End Function

    Sub Register()
        ' key45-save FILE CORRECT [plain]: one graded question per letter of CORRECT (choices
        ' A-D); saved encrypted unless "plain".
        Add("key45-save", Function(a)
                              Dim key = NewKey()
                              key.Type = AK45.Key.RQSReportType.Grade
                              ' One question per character of the second argument: for "BDA" the
                              ' loop runs indexes 0 to 2 and creates Q1, Q2 and Q3, each worth one
                              ' point.
                              For index = 0 To a(1).Length - 1
                                  Dim question As New AK45.Question With {.Name = "Q" & (index + 1), .IsGradedObjective = True}
                                  question.Points.CorrectResponse = 1
                                  ' The labels A-D and the values 1-4 are given as comma-delimited
                                  ' lists that line up by position.
                                  question.Answers.Add("A,B,C,D", "1,2,3,4", ","c)
                                  ' The stored value is the letter's 1-based position in "ABCD":
                                  ' for "C", IndexOf gives 2, so the value is "3"; a character
                                  ' outside "ABCD" gives IndexOf -1 and so the value "0".
                                  question.CorrectAnswers.Add(CStr(a(1)(index)), CStr("ABCD".IndexOf(a(1)(index)) + 1), 0)
                                  key.Questions.Add(question)
                              Next
                              ' The overall objective and the default version are added only after
                              ' every question is in the key.
                              key.Objectives.AddOverallObjective()
                              key.Versions.AddDefaultVersion()
                              Dim ex As Exception = Nothing
                              ' The second argument is the encryption flag: True unless a third
                              ' argument exists and is exactly "plain"; the length test keeps a
                              ' two-argument call from indexing past the array.
                              If key.Save(a(0), Not (a.Length > 2 AndAlso a(2) = "plain"), ex, True) Then
                                  Console.WriteLine("Saved {0}: {1}", a(0), Describe(key))
                                  Return 0
                              End If
                              ' When Save fails without setting ex, the key's AuthenticationStatus
                              ' is printed in place of an exception message.
                              Console.WriteLine("Not saved: {0}", If(ex IsNot Nothing, ex.Message, key.AuthenticationStatus))
                              Return 1
                          End Function)
        ' key45-open FILE
        Add("key45-open", Function(a)
                              Dim key = NewKey()
                              Dim ex As Exception = Nothing
                              ' Both statements after Then belong to the single-line If, so the
                              ' message and the Return 1 happen only when Load fails.
                              If Not key.Load(a(0), ex) Then Console.WriteLine("Not loaded: {0}", ex.Message) : Return 1
                              Console.WriteLine("{0}: {1}", a(0), Describe(key))
                              Return 0
                          End Function)
        ' key45-import-text FILE TEXTKEY OUTFILE: imports a text key into the key, saves it plain.
        Add("key45-import-text", Function(a)
                                     Dim key = NewKey()
                                     Dim ex As Exception = Nothing
                                     ' OrElse stops at a failed load, so ImportTextKey runs only
                                     ' on a loaded key; the message falls back to "no such file"
                                     ' when neither call set ex.
                                     If Not key.Load(a(0), ex) OrElse Not key.ImportTextKey(a(1), ex) Then
                                         Console.WriteLine("Not imported: {0}", If(ex IsNot Nothing, ex.Message, "no such file"))
                                         Return 1
                                     End If
                                     ' The False flag writes the output key unencrypted.
                                     key.Save(a(2), False, ex, True)
                                     Console.WriteLine("Imported {0} into {1}: {2}", a(1), a(2), Describe(key))
                                     Return 0
                                 End Function)
        ' key45-validate FILE
        Add("key45-validate", Function(a)
                                  Dim key = NewKey()
                                  Dim ex As Exception = Nothing
                                  If Not key.Load(a(0), ex) Then Console.WriteLine("Not loaded: {0}", ex.Message) : Return 1
                                  ' Both statements after Then belong to the single-line If: a
                                  ' valid key prints and returns 0, otherwise ex carries the
                                  ' reason.
                                  If key.IsValid(ex) Then Console.WriteLine("Valid") : Return 0
                                  Console.WriteLine("Invalid: {0}", ex.Message)
                                  Return 1
                              End Function)
    End Sub

End Module
