' Defines the JSON data shapes exchanged for license activations: a read shape (APIActivationList,
' extended by APIActivationItem with a version stamp), an input shape for creation
' (APIActivationCreate, extended by APIActivationUpdate), and a handshake shape carrying a token,
' key and IV. Each class uses MemberSerialization.OptIn, so Json.NET reads and writes only the
' properties marked with JsonProperty. The input classes layer three rule sets: Json.NET Required
' flags checked while deserializing, DataMember flags for DataContract serializers, and
' DataAnnotations checked by model validation afterwards.
Imports Newtonsoft.Json
Imports System.Runtime.Serialization

<JsonObject(MemberSerialization.OptIn)>
Public Class APIActivationList
  ''' <summary>
  ''' Required.AllowNull makes Json.NET throw when the property is missing from the JSON, but it
  ''' accepts an explicit null. Every property of this read shape uses it, so a payload must name
  ''' all of them.
  ''' </summary>
  <JsonProperty(PropertyName:="ID", [Required]:=Required.AllowNull)>
  Public Property ID As String = String.Empty

  <JsonProperty(PropertyName:="ProductID", [Required]:=Required.AllowNull)>
  Public Property ProductID As String = String.Empty


  <JsonProperty(PropertyName:="ProductName", [Required]:=Required.AllowNull)>
  Public Property ProductName As String = String.Empty

  <JsonProperty(PropertyName:="ProductAbbreviation", [Required]:=Required.AllowNull)>
  Public Property ProductAbbreviation As String = String.Empty

  <JsonProperty(PropertyName:="LicenseID", [Required]:=Required.AllowNull)>
  Public Property LicenseID As String = String.Empty

  <JsonProperty(PropertyName:="SerialNumber", [Required]:=Required.AllowNull)>
  Public Property SerialNumber As String = String.Empty

  <JsonProperty(PropertyName:="AuthenticationCode", [Required]:=Required.AllowNull)>
  Public Property AuthenticationCode As String = String.Empty

  <JsonProperty(PropertyName:="Fingerprint", [Required]:=Required.AllowNull)>
  Public Property Fingerprint As String = String.Empty

  <JsonProperty(PropertyName:="SystemName", [Required]:=Required.AllowNull)>
  Public Property SystemName As String = String.Empty

  <JsonProperty(PropertyName:="SystemDomain", [Required]:=Required.AllowNull)>
  Public Property SystemDomain As String = String.Empty

  ''' <summary>
  ''' Unlike the nullable dates below, this and the other plain Date or Integer properties cannot
  ''' hold Nothing, so an absent value appears as the type's default.
  ''' </summary>
  <JsonProperty(PropertyName:="RequestTimeStamp", [Required]:=Required.AllowNull)>
  Public Property RequestTimeStamp As DateTime

  <JsonProperty(PropertyName:="DateActivated", [Required]:=Required.AllowNull)>
  Public Property DateActivated As DateTime? = Nothing

  <JsonProperty(PropertyName:="DateDeactivated", [Required]:=Required.AllowNull)>
  Public Property DateDeactivated As DateTime? = Nothing

  <JsonProperty(PropertyName:="IsActivated", [Required]:=Required.AllowNull)>
  Public Property IsActivated As Boolean? = Nothing

  <JsonProperty(PropertyName:="MaxDaysBetweenConfirmations", [Required]:=Required.AllowNull)>
  Public Property MaxDaysBetweenConfirmations As Integer

  <JsonProperty(PropertyName:="DateCreated", [Required]:=Required.AllowNull)>
  Public Property DateCreated As Date

  <JsonProperty(PropertyName:="LastUpdatedDate", [Required]:=Required.AllowNull)>
  Public Property LastUpdatedDate As Date

End Class

''' <summary>
''' Inherits every property and attribute of APIActivationList, so a serialized item holds the full
''' list row plus the version stamp.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIActivationItem
  Inherits APIActivationList

  <JsonProperty(PropertyName:="VersionStampHashString", [Required]:=Required.AllowNull)>
  Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' Because of DataContract, a DataContract serializer handles only the DataMember-marked
''' properties; SystemName, SystemDomain, DateActivated, DateDeactivated and
''' MaxDaysBetweenConfirmations are left out of that contract but still go through Json.NET.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract>
Public Class APIActivationCreate
  ''' <summary>
  ''' Required.Always rejects the property when it is missing or null during JSON reading; the
  ''' DataAnnotations Required then also rejects empty or whitespace-only strings at validation.
  ''' StringLength sets only a maximum, so a 37-character value fails and a 1-character value
  ''' passes.
  ''' </summary>
  <JsonProperty(PropertyName:="ProductID", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  <System.ComponentModel.DataAnnotations.StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
  Public Property ProductID As String = String.Empty

  <JsonProperty(PropertyName:="LicenseID", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  <System.ComponentModel.DataAnnotations.StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
  Public Property LicenseID As String = String.Empty

  ''' <summary>
  ''' Limited to 12 characters, shorter than the 36 allowed for the two IDs above.
  ''' </summary>
  <JsonProperty(PropertyName:="SerialNumber", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  <System.ComponentModel.DataAnnotations.StringLength(12, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
  Public Property SerialNumber As String = String.Empty

  <JsonProperty(PropertyName:="AuthenticationCode", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  <System.ComponentModel.DataAnnotations.StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
  Public Property AuthenticationCode As String = String.Empty

  <JsonProperty(PropertyName:="Fingerprint", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  <System.ComponentModel.DataAnnotations.StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
  Public Property Fingerprint As String = String.Empty

  ''' <summary>
  ''' Optional: when the JSON omits it, the String.Empty initializer stays in place; an explicit
  ''' null in the JSON replaces it with Nothing.
  ''' </summary>
  <JsonProperty(PropertyName:="SystemName")>
  <System.ComponentModel.DataAnnotations.StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
  Public Property SystemName As String = String.Empty

  <JsonProperty(PropertyName:="SystemDomain")>
  <System.ComponentModel.DataAnnotations.StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
  Public Property SystemDomain As String = String.Empty

  ''' <summary>
  ''' The initializer stamps construction time in UTC, but because the property is Required.Always
  ''' the JSON must still supply it, and that value replaces the default.
  ''' </summary>
  <JsonProperty(PropertyName:="RequestTimeStamp", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  Public Property RequestTimeStamp As DateTime = DateTime.UtcNow

  <JsonProperty(PropertyName:="DateActivated")>
  Public Property DateActivated As DateTime? = Nothing

  <JsonProperty(PropertyName:="DateDeactivated")>
  Public Property DateDeactivated As DateTime? = Nothing

  ''' <summary>
  ''' Nullable only so that a missing value can be detected: Json.NET rejects null here, and the
  ''' DataAnnotations Required rejects Nothing at validation.
  ''' </summary>
  <JsonProperty(PropertyName:="IsActivated", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  Public Property IsActivated As Boolean? = Nothing

  ''' <summary>
  ''' Not required, so an omitted value leaves 0.
  ''' </summary>
  <JsonProperty(PropertyName:="MaxDaysBetweenConfirmations")>
  Public Property MaxDaysBetweenConfirmations As Integer

End Class

''' <summary>
''' Inherits all create properties and their validation rules, adding the record ID and a required
''' version stamp.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract>
Public Class APIActivationUpdate
  Inherits APIActivationCreate

  ''' <summary>
  ''' Unlike the inherited properties it has no DataMember, so only Json.NET carries it, and a null
  ''' or empty ID still passes validation.
  ''' </summary>
  <JsonProperty(PropertyName:="ID", [Required]:=Required.AllowNull)>
  Public Property ID As String = String.Empty


  <JsonProperty(PropertyName:="VersionStampHashString", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  Public Property VersionStampHashString As String = String.Empty

End Class


''' <summary>
''' All three values are required under Json.NET, the DataContract and DataAnnotations alike.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract>
Public Class APIActivationHandshake

  ''' <summary>
  ''' A vertical tab, declared Protected so subclasses can use the same separator character.
  ''' </summary>
  Protected Const Delimiter As Char = ControlChars.VerticalTab

  <JsonProperty(PropertyName:="Token", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  Public Property Token As String = String.Empty

  <JsonProperty(PropertyName:="Key", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  Public Property Key As String = String.Empty

  <JsonProperty(PropertyName:="IV", [Required]:=Required.Always)>
  <DataMember(IsRequired:=True)>
  <System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
  Public Property IV As String = String.Empty

End Class
