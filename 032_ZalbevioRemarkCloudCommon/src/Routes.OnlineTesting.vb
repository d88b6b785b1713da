' Declares the online-testing route templates, each nested class pairing a relative Url with a
' dotted Name string. These paths are lowercase and hyphenated and carry no client, account or
' user segments, unlike the Clients/... templates used elsewhere in Routes.
Partial Public NotInheritable Class Routes

    Partial Public NotInheritable Class OnlineTesting

        Partial Public NotInheritable Class SendEmailsToStudents
            ''' <summary>
            ''' {testId} is the only placeholder in this group and is spelled in lower camel case.
            ''' SendEmailsToStudents and GetTestPreview take it, while the other four paths carry
            ''' none, so their path alone names no test.
            ''' </summary>
            Public Const Url As String = "online-testing/email-students/{testId}"
            Public Const Name As String = "OnlineTesting.SendEmailsToStudents"
        End Class

        Partial Public NotInheritable Class GetTestPreview
            Public Const Url As String = "online-testing/preview/{testId}"
            Public Const Name As String = "OnlineTesting.GetTestPreview"
        End Class

        Partial Public NotInheritable Class GetTest

            Public Const Url As String = "online-testing/test"
            Public Const Name As String = "OnlineTesting.GetTest"

        End Class

        Partial Public NotInheritable Class GetScheduledCount

            Public Const Url As String = "online-testing/scheduled-count"
            Public Const Name As String = "OnlineTesting.ScheduledCount"

        End Class

        Partial Public NotInheritable Class GetQuestion
            Public Const Url As String = "online-testing/get-question"
            Public Const Name As String = "OnlineTesting.GetQuestion"

        End Class

        Partial Public NotInheritable Class SubmitTest
            Public Const Url As String = "online-testing/submit"
            Public Const Name As String = "OnlineTesting.SubmitTest"

        End Class

    End Class

End Class
