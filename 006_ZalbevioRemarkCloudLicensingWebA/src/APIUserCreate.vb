''' <summary>
''' Carries the user data a client sends to create a user and, through the derived update type, to
''' change one. Json.NET uses opt-in mode, so only members marked with JsonProperty are read or
''' written. DataAnnotations attributes set the length and required rules that model validation
''' applies after binding. The DataContract serializer sees only the DataMember members: UserName,
''' Password, the three flags and, on the update type, the version stamp. APIUserUpdate keeps every
''' field and rule of the create type and adds the stamp the server compares before saving.
''' </summary>
<Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract()> _
Public Class APIUserCreate

    ''' <summary>
    ''' UserName is checked in two stages. Json.NET Required.Always makes deserialization fail when
    ''' the key is missing or null. Model validation then rejects an empty string, because
    ''' AllowEmptyStrings is False, and any value over 255 characters.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("UserName", Required:=Newtonsoft.Json.Required.Always)> _
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> _
    <System.ComponentModel.DataAnnotations.StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    <System.Runtime.Serialization.DataMember(IsRequired:=True)> _
    Public Property UserName() As String = String.Empty

    ''' <summary>
    ''' The optional name and contact fields carry no DataMember, so they take no part in
    ''' DataContract serialization. Json.NET accepts them absent, in which case they stay
    ''' String.Empty, and validation checks only their maximum lengths, which differ per field (32,
    ''' 64, 255, 50, 15).
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("Salutation")> _
    <System.ComponentModel.DataAnnotations.StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property Salutation() As String = String.Empty

    <Newtonsoft.Json.JsonProperty("FirstName")> _
    <System.ComponentModel.DataAnnotations.StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property FirstName() As String = String.Empty

    <Newtonsoft.Json.JsonProperty("MiddleName")> _
    <System.ComponentModel.DataAnnotations.StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property MiddleName() As String = String.Empty

    <Newtonsoft.Json.JsonProperty("LastName")> _
    <System.ComponentModel.DataAnnotations.StringLength(64, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property LastName() As String = String.Empty

    <Newtonsoft.Json.JsonProperty("OrganizationName")> _
    <System.ComponentModel.DataAnnotations.StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property OrganizationName() As String = String.Empty

    <Newtonsoft.Json.JsonProperty("AlternateEmail")> _
    <System.ComponentModel.DataAnnotations.DataType(System.ComponentModel.DataAnnotations.DataType.EmailAddress)> _
    <System.ComponentModel.DataAnnotations.StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property AlternateEmail() As String = String.Empty

    <Newtonsoft.Json.JsonProperty("TimeZoneID")> _
    <System.ComponentModel.DataAnnotations.StringLength(50, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property TimeZoneID() As String = String.Empty

    <Newtonsoft.Json.JsonProperty("UTCOffset")> _
    <System.ComponentModel.DataAnnotations.StringLength(15, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property UTCOffset() As String = String.Empty


    ''' <summary>
    ''' Password differs from UserName: AllowEmptyStrings is True, so an empty string passes
    ''' validation. Json.NET still requires the key to be present with a non-null value, and the
    ''' length is capped at 128 characters.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("Password", Required:=Newtonsoft.Json.Required.Always)> _
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=True)> _
    <System.ComponentModel.DataAnnotations.DataType(System.ComponentModel.DataAnnotations.DataType.Password)> _
    <System.ComponentModel.DataAnnotations.StringLength(128, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    <System.Runtime.Serialization.DataMember(IsRequired:=True)> _
    Public Property Password() As String = String.Empty

    ''' <summary>
    ''' With a nullable Boolean, Required.Always means the JSON must hold true or false here; a
    ''' missing key or an explicit null fails deserialization. On output, NullValueHandling.Include
    ''' writes null when the value is Nothing. AllowEmptyStrings has no effect on a Boolean.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("IsActive", Required:=Newtonsoft.Json.Required.Always, NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)> _
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> _
    <System.Runtime.Serialization.DataMember(IsRequired:=True)> _
    Public Property IsActive() As Boolean?

    ''' <summary>
    ''' Same rules as IsActive: the key must be present and hold true or false.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("IsAdmin", Required:=Newtonsoft.Json.Required.Always, NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)> _
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> _
    <System.Runtime.Serialization.DataMember(IsRequired:=True)> _
    Public Property IsAdmin() As Boolean?

    ''' <summary>
    ''' Same rules as IsActive: the key must be present and hold true or false.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("IsApproved", Required:=Newtonsoft.Json.Required.Always, NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)> _
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> _
    <System.Runtime.Serialization.DataMember(IsRequired:=True)> _
    Public Property IsApproved() As Boolean?

    ''' <summary>
    ''' This collection contains the permissions that apply to this user.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("Permissions")> _
    Public Property Permissions() As List(Of String) = New List(Of String)

End Class


''' <summary>
''' The DataContract attribute is repeated because it is not inherited; without it this type would
''' not be a data contract. A caller must send back the non-empty stamp it received. An update whose
''' stamp no longer matches the server's copy is reported as out of sync rather than overwriting
''' newer changes.
''' </summary>
<Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract()> _
Public Class APIUserUpdate
    Inherits APIUserCreate

    ''' <summary>
    ''' This field is used to ensure that clients don't overwrite changes inadvertently. It is a hash of key data from the object concatenated with the last update date/time stamp and is used when client UPDATE events occur to ensure there have been no changes from the last time the object was retrieved. If the hash string is different then the 
    ''' clientApi should report back to the caller that the data is out of sync with the server copy.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("VersionStampHashString", Required:=Newtonsoft.Json.Required.Always)> _
    <System.Runtime.Serialization.DataMember(IsRequired:=True)> _
    <System.ComponentModel.DataAnnotations.Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> _
    Public Property VersionStampHashString() As String = String.Empty

End Class
