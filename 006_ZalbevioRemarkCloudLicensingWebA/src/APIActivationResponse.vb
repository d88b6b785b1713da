Imports Newtonsoft.Json
Imports System.Runtime.Serialization

''' <summary>
''' The server's answer to an activation request: Token is the AES-encrypted
''' APIActivationResponseToken, Key and IV are that AES key material encrypted with the client's
''' RSA public key. APIActivationError adds the error code and message.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIActivationResponse

    <JsonProperty(PropertyName:="Token")>
    <DataMember>
    Public Property Token As String = String.Empty

    <JsonProperty(PropertyName:="Key")>
    <DataMember>
    Public Property Key As String = String.Empty

    <JsonProperty(PropertyName:="IV")>
    <DataMember>
    Public Property IV As String = String.Empty

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads a response saved as JSON (a manual activation key file).
    ''' </summary>
    Public Sub New(ByVal json As String)
        JsonConvert.PopulateObject(json, Me)
    End Sub

End Class
