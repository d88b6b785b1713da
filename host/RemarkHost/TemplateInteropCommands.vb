Imports Zalbevio.Remark.TemplateInterop

''' <summary>
''' 005: open a template the way an Office macro does, through OfficeTemplate: authenticate with
''' --serial/--code, read, walk pages, fields, questions and answers by one-based positions, and
''' optionally change one answer's value and save.
''' </summary>
Module TemplateInteropCommands

    Sub Register()
        ' office-template <template.omr> [question number] [answer number] [new value] [save as]
        Add("office-template", Function(a)
                                   Dim ot As New OfficeTemplate()
                                   If Not ot.Authenticate(Program.Serial, Program.Code) Then
                                       Console.WriteLine("Template not authenticated: " & If(ot.AuthenticationStatus = "", "a serial number of 8 and a code of 32 characters are needed.", ot.AuthenticationStatus))
                                       Return 1
                                   End If
                                   ot.Read(a(0), True)
                                   For p As Integer = 1 To ot.Pages.Count
                                       Dim page As OfficePage = ot.Pages(p)
                                       For f As Integer = 1 To page.Fields.Count
                                           Dim field As OfficeField = page.Fields(f)
                                           Console.WriteLine("Page {0} field {1}: {2}", p, f, field.FieldName)
                                           For q As Integer = 1 To field.Questions.Count
                                               Console.WriteLine("  {0}: {1}", field.Questions.Item(q).QuestionName, field.Questions.Item(q).Answers.ValuesAsString(" "))
                                           Next
                                       Next
                                   Next
                                   If a.Length < 5 Then Return 0
                                   Dim question As OfficeQuestion = ot.GetQuestion(CInt(a(1)))
                                   question.Answers.Item(CInt(a(2))).Value = a(3)
                                   ot.Save(a(4))
                                   Console.WriteLine("{0} now {1}; saved {2}", question.QuestionName, question.Answers.ValuesAsString(" "), a(4))
                                   Return 0
                               End Function)
    End Sub

End Module
