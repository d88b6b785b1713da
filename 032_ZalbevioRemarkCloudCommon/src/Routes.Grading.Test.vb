Partial Public NotInheritable Class Routes

    Partial Public NotInheritable Class Grading

        Partial Public NotInheritable Class Test

            ''' <summary>
            ''' Status and Regrade below both use this string, so both resolve to the same path
            ''' ending in /Regrade. Editing it moves both routes at once.
            ''' </summary>
            Private Const ItemUrl As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Regrade"

            Partial Public NotInheritable Class Status

                Public Const Url As String = ItemUrl
                Public Const Name As String = "Grading.Test.Status"

            End Class

            ''' <summary>
            ''' API endpoint to queue a request to regrade a test.
            ''' Provides regrade data needed for versioning to work.
            ''' </summary>
            Partial Public NotInheritable Class Regrade

                Public Const Url As String = ItemUrl
                ''' <summary>
                ''' Name is the only member that differs from Status.
                ''' </summary>
                Public Const Name As String = "Grading.Test.Regrade"

            End Class

        End Class

    End Class

End Class
