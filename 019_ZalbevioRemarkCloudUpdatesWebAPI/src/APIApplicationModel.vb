' Declares three JSON data shapes for an API application record: two read shapes that differ only
' by a version stamp hash string, and a create shape that adds secret fields and validation. Each
' class opts in, so Newtonsoft.Json reads and writes only members that carry JsonProperty, and
' every property here carries one with an explicit name. Incoming create payloads are checked in
' two stages. First, the JSON reader enforces presence through Required. Then model validation
' enforces non-empty values and length limits through the DataAnnotations attributes. The create
' shape has no ID, dates or hash, so a create payload cannot set them.
Imports System.Runtime.Serialization

''' <summary>
''' Read shape for listing applications. Every member uses Required.AllowNull, so deserializing into
''' this class needs each key to appear in the JSON, though its value may be null.
''' </summary>
<Newtonsoft.Json.JsonObject(MemberSerialization:=Newtonsoft.Json.MemberSerialization.OptIn)>
Public Class APIApplicationList
    <Newtonsoft.Json.JsonProperty(PropertyName:="ID", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property ID As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="Name", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property Name As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="GrantTypes", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property GrantTypes As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="TokenLifetimeSeconds", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property TokenLifetimeSeconds As Integer?

    <Newtonsoft.Json.JsonProperty(PropertyName:="Type", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property Type As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="AuthorizationLifetimeMinutes", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property AuthorizationLifetimeMinutes As Integer?

    <Newtonsoft.Json.JsonProperty(PropertyName:="AllowRefreshTokens", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property AllowRefreshTokens As Boolean? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="RequireScope", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property RequireScope As Boolean? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="DateCreated", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property DateCreated As Date = Date.UtcNow

    <Newtonsoft.Json.JsonProperty(PropertyName:="LastUpdatedDate", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property LastUpdatedDate As Date = Date.UtcNow

    <Newtonsoft.Json.JsonProperty(PropertyName:="IsActive", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property IsActive As Boolean? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="CanSendNotifications", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property CanSendNotifications As Boolean? = Nothing

End Class

''' <summary>
''' Single-record read shape, identical to the list shape except for the version stamp hash below.
''' </summary>
<Newtonsoft.Json.JsonObject(MemberSerialization:=Newtonsoft.Json.MemberSerialization.OptIn)>
Public Class APIApplicationItem
    <Newtonsoft.Json.JsonProperty(PropertyName:="ID", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property ID As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="Name", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property Name As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="GrantTypes", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property GrantTypes As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="TokenLifetimeSeconds", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property TokenLifetimeSeconds As Integer?

    <Newtonsoft.Json.JsonProperty(PropertyName:="Type", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property Type As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="AuthorizationLifetimeMinutes", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property AuthorizationLifetimeMinutes As Integer?

    <Newtonsoft.Json.JsonProperty(PropertyName:="AllowRefreshTokens", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property AllowRefreshTokens As Boolean? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="RequireScope", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property RequireScope As Boolean? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="DateCreated", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property DateCreated As Date = Date.UtcNow

    <Newtonsoft.Json.JsonProperty(PropertyName:="LastUpdatedDate", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property LastUpdatedDate As Date = Date.UtcNow

    <Newtonsoft.Json.JsonProperty(PropertyName:="IsActive", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property IsActive As Boolean? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="CanSendNotifications", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property CanSendNotifications As Boolean? = Nothing

    ''' <summary>
    ''' Defaults to an empty string rather than Nothing, so a record with no stamp serializes as ""
    ''' instead of null.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(PropertyName:="VersionStampHashString", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' DataContract makes DataContractSerializer include only the DataMember-marked properties, so the
''' lifetime fields below are left out under that serializer. The JSON attributes govern Newtonsoft
''' separately.
''' </summary>
<DataContractAttribute()>
<Newtonsoft.Json.JsonObject(MemberSerialization:=Newtonsoft.Json.MemberSerialization.OptIn)>
Public Class APIApplicationCreate
    ''' <summary>
    ''' Required.Always rejects a payload that omits Name or sends null. AllowEmptyStrings False
    ''' then fails validation on "" or whitespace-only text, and StringLength fails at 256
    ''' characters or more.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(PropertyName:="Name", Required:=Newtonsoft.Json.Required.Always)>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <System.ComponentModel.DataAnnotations.StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMemberAttribute(IsRequired:=True)>
    Public Property Name As String = String.Empty

    <Newtonsoft.Json.JsonProperty(PropertyName:="GrantTypes", Required:=Newtonsoft.Json.Required.Always)>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <System.ComponentModel.DataAnnotations.StringLength(500, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMemberAttribute(IsRequired:=True)>
    Public Property GrantTypes As String = String.Empty

    ''' <summary>
    ''' With a 16-character limit, a Type of 17 characters deserializes but fails validation.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(PropertyName:="Type", Required:=Newtonsoft.Json.Required.Always)>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <System.ComponentModel.DataAnnotations.StringLength(16, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMemberAttribute(IsRequired:=True)>
    Public Property Type As String = String.Empty

    ''' <summary>
    ''' At the reader the key must appear but may be null. The Required attribute then fails
    ''' validation on null while still accepting an empty string, and StringLength caps the value at
    ''' 255 characters.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(PropertyName:="Secret", Required:=Newtonsoft.Json.Required.AllowNull)>
    <System.ComponentModel.DataAnnotations.StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=True)>
    <DataMemberAttribute(IsRequired:=False)>
    Public Property [Secret] As String = String.Empty

    ''' <summary>
    ''' Follows the same rules as Secret: the key must be present, null fails validation, "" passes,
    ''' and the limit is 255 characters.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(PropertyName:="SecretSalt", Required:=Newtonsoft.Json.Required.AllowNull)>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=True)>
    <System.ComponentModel.DataAnnotations.StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMemberAttribute(IsRequired:=False)>
    Public Property [SecretSalt] As String = String.Empty

    ''' <summary>
    ''' Unlike the flags below, the lifetimes may be null, so a client can leave them unset. The key
    ''' still has to appear in the JSON.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(PropertyName:="TokenLifetimeSeconds", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property TokenLifetimeSeconds As Integer? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="AuthorizationLifetimeMinutes", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property AuthorizationLifetimeMinutes As Integer? = Nothing

    ''' <summary>
    ''' Required.Always makes the reader reject a missing key or a null value. The Required
    ''' attribute repeats the null check during model validation, so a client must send true or
    ''' false.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(PropertyName:="AllowRefreshTokens", Required:=Newtonsoft.Json.Required.Always, NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMemberAttribute(IsRequired:=True)>
    Public Property AllowRefreshTokens As Boolean? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="RequireScope", Required:=Newtonsoft.Json.Required.Always, NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMemberAttribute(IsRequired:=True)>
    Public Property RequireScope As Boolean? = Nothing

    <Newtonsoft.Json.JsonProperty(PropertyName:="IsActive", Required:=Newtonsoft.Json.Required.Always, NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMemberAttribute(IsRequired:=True)>
    Public Property IsActive As Boolean? = Nothing

    ''' <summary>
    ''' Follows the same pattern as the flags above: an object built in code leaves this Nothing
    ''' until it is assigned, and validation fails on it while it stays Nothing.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(PropertyName:="CanSendNotifications", Required:=Newtonsoft.Json.Required.Always, NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMemberAttribute(IsRequired:=True)>
    Public Property CanSendNotifications As Boolean? = Nothing
End Class
