' Describes the activation request a client sends as an encrypted JSON token. Encrypt, inherited
' from APIActivationToken, serializes the properties and encrypts the text. The second constructor
' reverses this: it decrypts an APIActivationRequest's Token and fills this instance from the
' JSON. Only members marked JsonProperty take part.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark.Crypto
Imports Newtonsoft.Json

''' <summary>
''' With OptIn, Json.NET ignores every member lacking JsonProperty, so Extension is never written
''' into the token.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIActivationRequestToken
    Inherits APIActivationToken

    ''' <summary>
    ''' File extension of a saved manual activation request.
    ''' </summary>
    Public Const Extension As String = "axreq"

    ' ***   PROPERTIES
    <JsonProperty(PropertyName:="ProductName", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property ProductName As String

    <JsonProperty(PropertyName:="ProductVersion", Required:=Required.Always)>
    <JsonConverter(GetType(Converters.VersionConverter))>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property ProductVersion As Version

    ''' <summary>
    ''' StringLength and Required come from DataAnnotations and are checked only by a validator.
    ''' Json.NET ignores them and applies its own Required setting, which rejects JSON that lacks
    ''' this property or holds null.
    ''' </summary>
    <JsonProperty(PropertyName:="SerialNumber", Required:=Required.Always)>
    <StringLength(12, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property SerialNumber As String

    <JsonProperty(PropertyName:="AuthenticationCode", Required:=Required.Always)>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property AuthenticationCode As String

    <JsonProperty(PropertyName:="Fingerprint", Required:=Required.Always)>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Fingerprint As String

    <JsonProperty(PropertyName:="OperatingSystem", Required:=Required.Always)>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property OperatingSystem As String

    <JsonProperty(PropertyName:="SystemName", Required:=Required.Always)>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property SystemName As String

    <JsonProperty(PropertyName:="SystemDomain", Required:=Required.Always)>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property SystemDomain As String

    ''' <summary>
    ''' The JSON name differs from the property name, so the token carries this value as
    ''' LocalTimeStamp.
    ''' </summary>
    <JsonProperty(PropertyName:="LocalTimeStamp", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property RequestTimeStamp As DateTime

    ''' <summary>
    ''' LocalCulture has no Required setting, so a token without it still loads and the property
    ''' stays Nothing.
    ''' </summary>
    <JsonProperty(PropertyName:="LocalCulture")>
    Public Property LocalCulture As String

    <JsonProperty(PropertyName:="IsRunningInVirtualEnvironment", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property IsRunningInVirtualEnvironment As Boolean

    ''' <summary>
    ''' Unlike IsRunningInVirtualEnvironment, Json.NET does not require this in the JSON; when it is
    ''' absent the value stays False.
    ''' </summary>
    <JsonProperty(PropertyName:="IsManualActivation")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property IsManualActivation As Boolean

    ' ***   CONSTRUCTOR
    Public Sub New()
        ' Strings start empty rather than Nothing, while ProductVersion stays Nothing until it is
        ' set or loaded.
        Me.ProductName = String.Empty
        Me.ProductVersion = Nothing
        Me.SerialNumber = String.Empty
        Me.AuthenticationCode = String.Empty
        Me.Fingerprint = String.Empty
        Me.OperatingSystem = String.Empty
        Me.SystemName = String.Empty
        Me.SystemDomain = String.Empty
    End Sub

    Public Sub New(ByVal activationRequest As APIActivationRequest, ByRef aes As AES)
        ' These are the same defaults as the parameterless constructor, set first so
        ' PopulateObject has a base to overwrite.
        Me.ProductName = String.Empty
        Me.ProductVersion = Nothing
        Me.SerialNumber = String.Empty
        Me.AuthenticationCode = String.Empty
        Me.Fingerprint = String.Empty
        Me.OperatingSystem = String.Empty
        Me.SystemName = String.Empty
        Me.SystemDomain = String.Empty
        ' Decrypt must yield JSON of the shape Encrypt produces. PopulateObject then overwrites
        ' only the properties named in it, so omitted ones keep the defaults above. Malformed JSON
        ' or a missing required property makes it throw.
        JsonConvert.PopulateObject(aes.Decrypt(activationRequest.Token), Me)
    End Sub

End Class
