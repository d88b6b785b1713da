' Defines respondent route templates scoped to one test, all derived from two private constants.
' BaseUrl carries client, account, user, class and test placeholders and ends in RespondentsV2,
' and ItemUrl appends {RespondentID}. Each nested class pairs a Url with a Name. Collection
' operations reuse BaseUrl and single-respondent operations reuse ItemUrl, so several classes hold
' identical Url text and only their Name tells them apart.
Partial Public NotInheritable Class Routes

    Partial Public NotInheritable Class Respondents

        Partial Public NotInheritable Class Test

            Private Const BaseUrl As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/RespondentsV2"
            ''' <summary>
            ''' With RespondentID 42 the tail becomes RespondentsV2/42. Item, Update and Delete all
            ''' resolve to this one template, and Add and List both resolve to BaseUrl.
            ''' </summary>
            Private Const ItemUrl As String = BaseUrl & "/{RespondentID}"

            Partial Public NotInheritable Class Add

                Public Const Url As String = BaseUrl
                Public Const Name As String = "Respondents.Test.Add"

            End Class

            Partial Public NotInheritable Class AddRange

                ''' <summary>
                ''' AddRange, UpdateRange and DeleteRange each put a literal segment where ItemUrl
                ''' places {RespondentID}, so with the same prefix AddRange ends in
                ''' RespondentsV2/AddRange.
                ''' </summary>
                Public Const Url As String = BaseUrl & "/AddRange"
                Public Const Name As String = "Respondents.Test.AddRange"

            End Class

            Partial Public NotInheritable Class Item

                Public Const Url As String = ItemUrl
                Public Const Name As String = "Respondents.Test.Item"

            End Class

            Partial Public NotInheritable Class List

                Public Const Url As String = BaseUrl
                Public Const Name As String = "Respondents.Test.List"

            End Class

            Partial Public NotInheritable Class Update

                Public Const Url As String = ItemUrl
                Public Const Name As String = "Respondents.Test.Update"

            End Class

            Partial Public NotInheritable Class Upgrade

                Public Const Url As String = BaseUrl & "Upgrade"
                Public Const Name As String = "Respondents.Test.Upgrade"

            End Class

            Partial Public NotInheritable Class UpdateRange

                Public Const Url As String = BaseUrl & "/UpdateRange"
                Public Const Name As String = "Respondents.Test.UpdateRange"

            End Class

            Partial Public NotInheritable Class Delete

                Public Const Url As String = ItemUrl
                Public Const Name As String = "Respondents.Test.Delete"

            End Class

            Partial Public NotInheritable Class DeleteRange

                Public Const Url As String = BaseUrl & "/DeleteRange"
                Public Const Name As String = "Respondents.Test.DeleteRange"

            End Class

            Partial Public NotInheritable Class Exists

                ''' <summary>
                ''' Exists and LookUp key on {PublicID} rather than {RespondentID}, each under its
                ''' own literal segment; with PublicID S100, Exists ends in
                ''' RespondentsV2/Exists/S100.
                ''' </summary>
                Public Const Url As String = BaseUrl & "/Exists" & "/{PublicID}"
                Public Const Name As String = "Respondents.Test.Exists"

            End Class

            Partial Public NotInheritable Class LookUp

                Public Const Url As String = BaseUrl & "/LookUp" & "/{PublicID}"
                Public Const Name As String = "Respondents.Test.LookUp"

            End Class

            Partial Public NotInheritable Class Reprocess

                Public Const Url As String = ItemUrl & "/Reprocess"
                Public Const Name As String = "Respondents.Test.Reprocess"

            End Class

            ''' <summary>
            ''' endpoint for re-processing a Respondent in a specific environment
            ''' </summary>
            Partial Public NotInheritable Class ReprocessAdvanced

                ''' <summary>
                ''' Same text as Reprocess.Url, ItemUrl followed by /Reprocess; the two classes
                ''' differ only in Name.
                ''' </summary>
                Public Const Url As String = ItemUrl & "/Reprocess"
                Public Const Name As String = "Respondents.Test.ReprocessAdvanced"

            End Class

        End Class

    End Class

End Class
