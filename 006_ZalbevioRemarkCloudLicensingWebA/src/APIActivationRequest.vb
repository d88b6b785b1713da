Imports Newtonsoft.Json

''' <summary>
''' The activation request the client sends (or saves for a manual activation): Token is the
''' AES-encrypted APIActivationRequestToken, Key and IV are that AES key material encrypted with
''' the server's RSA public key, and PublicKey is the client's own RSA public key, which the server
''' uses to encrypt the key material of its answer.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIActivationRequest

    <JsonProperty(PropertyName:="Token", Required:=Required.Always)>
    Public Property Token As String = String.Empty

    <JsonProperty(PropertyName:="Key", Required:=Required.Always)>
    Public Property Key As String = String.Empty

    <JsonProperty(PropertyName:="IV", Required:=Required.Always)>
    Public Property IV As String = String.Empty

    <JsonProperty(PropertyName:="PublicKey", Required:=Required.Always)>
    Public Property PublicKey As String = String.Empty

    ''' <summary>
    ''' The request as JSON, the form written to a manual activation request file.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return JsonConvert.SerializeObject(Me)
    End Function

End Class
