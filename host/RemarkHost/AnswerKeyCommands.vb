Imports AK = Zalbevio.Remark.Analysis.Definition.Interop

''' <summary>
''' Answer-key jobs (001 over 039): the main program creates the key class, builds or opens a key,
''' validates, merges and saves it.
''' </summary>
Module AnswerKeyCommands

    ''' <summary>
    ''' Registers five jobs; each key is held in a Using block, so it is disposed on every exit,
    ''' including a Return inside Try or an exception.
    ''' </summary>
    Sub Register()
        ' answer-key-create FILE CORRECT [plain|generic]: one question per letter of CORRECT
        ' (choices A-D). Saved encrypted unless "plain"; "generic" saves a generic key.
        Add("answer-key-create", Function(a)
                                     Using key As New AK.Key()
                                         ' The key name is the file name without folder or
                                         ' extension: "keys\exam1.key" gives "exam1".
                                         key.Name = IO.Path.GetFileNameWithoutExtension(a(0))
                                         For index = 0 To a(1).Length - 1
                                             Dim question As New AK.Question() With {.Name = "Q" & (index + 1), .IncludeGrade = True}
                                             question.Points.Correct = 1
                                             ' Three tab-delimited lists of four entries each,
                                             ' lining up by position: the letters A-D twice, then
                                             ' the values 1-4.
                                             question.Answers.AddDelimitedStrings("A" & vbTab & "B" & vbTab & "C" & vbTab & "D", "A" & vbTab & "B" & vbTab & "C" & vbTab & "D", "1" & vbTab & "2" & vbTab & "3" & vbTab & "4")
                                             ' The correct answer is found in Answers by the same
                                             ' letter, copied as a correct answer and stored under
                                             ' that letter, so a letter must match one of the A-D
                                             ' entries built on the line above.
                                             question.CorrectAnswers.Add(a(1)(index), question.Answers(CStr(a(1)(index))).CopyAsCorrect())
                                             ' Items are keyed by the same "Q" name that the
                                             ' question carries.
                                             key.Items.Add("Q" & (index + 1), question)
                                         Next
                                         ' Defaults are added after all questions, before any
                                         ' genericizing or saving.
                                         key.AddDefaults()
                                         ' With no third argument, mode is the empty string.
                                         Dim mode = If(a.Length > 2, a(2), "")
                                         If mode = "generic" Then key.Genericize()
                                         ' The key is encrypted only when mode is empty:
                                         ' "answer-key-create k.key AB generic" genericizes the
                                         ' key and saves it with False, as does "plain".
                                         key.SaveFile(a(0), mode = "")
                                         ' IsValid is only reported; the job returns 0 whatever it
                                         ' shows.
                                         Console.WriteLine("Saved {0}: {1} questions, valid {2}", a(0), key.Questions.Count, key.IsValid)
                                     End Using
                                     Return 0
                                 End Function)
        ' answer-key-open FILE
        Add("answer-key-open", Function(a)
                                   Using key As New AK.Key()
                                       key.OpenFile(a(0))
                                       Console.WriteLine("{0}: {1} questions, {2} versions, {3} groups, correct {4}", key.Name, key.Questions.Count, key.Versions.Count, key.Groups.Count,
                                                         String.Join(",", key.Questions.Items().Select(Function(q) q.CorrectAnswers.ValuesAsString(","))))
                                   End Using
                                   Return 0
                               End Function)
        ' answer-key-validate FILE
        Add("answer-key-validate", Function(a)
                                       Using key As New AK.Key()
                                           key.OpenFile(a(0))
                                           ' Declared before Try so the Catch can still print
                                           ' questionID after Validate throws.
                                           Dim questionID As String = Nothing, versionID As String = Nothing, groupID As String = Nothing
                                           Try
                                               key.Validate(True, questionID, versionID, groupID)
                                               Console.WriteLine("Valid")
                                               ' Returning from inside the Try still runs End
                                               ' Using, so the key is disposed.
                                               Return 0
                                           Catch ex As Exception
                                               Console.WriteLine("Invalid: {0} (question {1})", ex.Message, questionID)
                                               Return 1
                                           End Try
                                       End Using
                                   End Function)
        ' answer-key-merge-text FILE TEXTKEY OUTFILE: imports a text key, saves the key plain.
        Add("answer-key-merge-text", Function(a)
                                         Using key As New AK.Key()
                                             key.OpenFile(a(0))
                                             key.MergeText(a(1))
                                             ' False writes the merged key unencrypted to the
                                             ' third argument's path.
                                             key.SaveFile(a(2), False)
                                             Console.WriteLine("Merged {0} into {1}", a(1), a(2))
                                         End Using
                                         Return 0
                                     End Function)
        ' answer-key-merge-generic FILE GENERICKEY OUTFILE: merges a generic key, saves plain.
        Add("answer-key-merge-generic", Function(a)
                                            ' Both keys share one Using statement, so both are
                                            ' disposed even if opening the second file throws.
                                            Using key As New AK.Key(), genericKey As New AK.Key()
                                                key.OpenFile(a(0))
                                                genericKey.OpenFile(a(1))
                                                ' Only key is changed and saved; genericKey serves
                                                ' as the merge source.
                                                key.MergeGeneric(genericKey)
                                                key.SaveFile(a(2), False)
                                                Console.WriteLine("Merged {0} into {1}", a(1), a(2))
                                            End Using
                                            Return 0
                                        End Function)
    End Sub

End Module
