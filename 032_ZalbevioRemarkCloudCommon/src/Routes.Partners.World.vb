' Builds the partner route templates from two private constants: BaseUrl is the collection path
' and ItemUrl appends a {ClientID} placeholder. Each nested class pairs one of them with a Name.
Partial Public NotInheritable Class Routes

    Partial Public NotInheritable Class Partners

        Partial Public NotInheritable Class World

            Private Const BaseUrl As String = "Partners"
            Private Const ItemUrl As String = BaseUrl & "/{ClientID}"

            Partial Public NotInheritable Class Item

                Public Const Url As String = ItemUrl
                Public Const Name As String = "Partners.Item"

            End Class

            Partial Public NotInheritable Class List

                Public Const Url As String = BaseUrl
                Public Const Name As String = "Partners.List"

            End Class

            Partial Public NotInheritable Class [Property]

                ''' <summary>
                ''' With ClientID 5 and PropertyName Color this resolves to
                ''' Partners/5/Properties/Color.
                ''' </summary>
                Public Const Url As String = ItemUrl & "/Properties" & "/{PropertyName}"
                Public Const Name As String = "Partners.Property"

            End Class

        End Class

    End Class

End Class
