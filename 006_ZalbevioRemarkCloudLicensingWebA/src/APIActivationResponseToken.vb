Imports Zalbevio.Remark.Crypto
Imports Newtonsoft.Json

''' <summary>
''' The server's view of one activation, sent AES-encrypted in APIActivationResponse.Token.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIActivationResponseToken
    Inherits APIActivationToken

    <JsonProperty(PropertyName:="ServerTimestamp", Required:=Required.Always)>
    Public Property ServerTimestamp As DateTime

    ''' <summary>
    ''' The LocalTimeStamp of the request this token answers.
    ''' </summary>
    <JsonProperty(PropertyName:="RequestTimeStamp", Required:=Required.Always)>
    Public Property RequestTimeStamp As DateTime

    <JsonProperty(PropertyName:="SerialNumber", Required:=Required.AllowNull)>
    Public Property SerialNumber As String = String.Empty

    <JsonProperty(PropertyName:="AuthenticationCode", Required:=Required.AllowNull)>
    Public Property AuthenticationCode As String = String.Empty

    <JsonProperty(PropertyName:="LicenseID")>
    Public Property LicenseID As String = String.Empty

    <JsonProperty(PropertyName:="ActivationID")>
    Public Property ActivationID As String = String.Empty

    <JsonProperty(PropertyName:="Fingerprint")>
    Public Property Fingerprint As String = String.Empty

    <JsonProperty(PropertyName:="IsActivated", Required:=Required.Always)>
    Public Property IsActivated As Boolean

    <JsonProperty(PropertyName:="ExpirationDate")>
    Public Property ExpirationDate As DateTime?

    <JsonProperty(PropertyName:="MaintenanceExpirationDate")>
    Public Property MaintenanceExpirationDate As DateTime?

    <JsonProperty(PropertyName:="DateActivated")>
    Public Property DateActivated As DateTime?

    <JsonProperty(PropertyName:="DateDeactivated")>
    Public Property DateDeactivated As DateTime?

    <JsonProperty(PropertyName:="MaxDaysBetweenConfirmations")>
    Public Property MaxDaysBetweenConfirmations As Integer

    <JsonProperty(PropertyName:="ActivatedSystems")>
    Public Property ActivatedSystems As List(Of APISystem) = New List(Of APISystem)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Decrypts the response's token with the AES key material of that response. An error the
    ''' client makes up itself (offline, no answer) carries no token and leaves the defaults.
    ''' </summary>
    Public Sub New(ByVal activationResponse As APIActivationResponse, ByRef aes As AES)
        If String.IsNullOrEmpty(activationResponse.Token) Then Return
        JsonConvert.PopulateObject(aes.Decrypt(activationResponse.Token), Me)
    End Sub

End Class
