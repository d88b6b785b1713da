' Base for activation tokens; Encrypt serializes the derived instance to JSON, then encrypts that
' text.
Imports Zalbevio.Remark.Crypto
Imports Newtonsoft.Json

Public MustInherit Class APIActivationToken

    Protected Sub New()
    End Sub

    Public Function Encrypt(ByRef aes As AES) As String

        Dim value As String = JsonConvert.SerializeObject(Me)
        Return aes.Encrypt(value)

    End Function

End Class
