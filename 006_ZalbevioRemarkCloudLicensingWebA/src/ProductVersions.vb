' Defines the JSON shapes for product versions. APIVersionList is for reading, APIVersionItem adds
' VersionStampHashString, APIVersionCreate is for new versions, and APIVersionUpdate adds ID and a
' required VersionStampHashString to the create fields. As with products, Newtonsoft reads only
' JsonProperty members and checks key presence while parsing, while the DataAnnotations limits
' apply only when a validator runs.
Imports System.ComponentModel.DataAnnotations
Imports Zalbevio.Remark.Cloud.Licensing.Data
Imports Newtonsoft.Json
''' <summary>
''' No initializers here, so unassigned strings serialize as null and dates as Date.MinValue; unlike
''' APIProductList, this list shape carries no VersionStampHashString.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
Public Class APIVersionList

#Region "Properties"
	<JsonProperty(PropertyName:="ID", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property ID As String
	<JsonProperty(PropertyName:="ProductID")>
	Public Property ProductID As String
	<JsonProperty(PropertyName:="UpdateID")>
	Public Property UpdateID As String
	<JsonProperty(PropertyName:="ProductVersion", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property ProductVersion As String
	<JsonProperty(PropertyName:="ReleaseDate", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property ReleaseDate As Date
	<JsonProperty(PropertyName:="ReleaseNotes")>
	Public Property ReleaseNotes As String
	<JsonProperty(PropertyName:="ReleaseNotesNoMaintenance")>
	Public Property ReleaseNotesNoMaintenance As String
	<JsonProperty(PropertyName:="Path", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property Path As String
	<JsonProperty(PropertyName:="Type", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property Type As Short
	<JsonProperty(PropertyName:="DateCreated", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property DateCreated As Date
	<JsonProperty(PropertyName:="LastUpdatedDate", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property LastUpdatedDate As Date

#End Region

End Class

''' <summary>
''' The version stamp appears only on the single-item shape, so list results do not expose it.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
Public Class APIVersionItem
	Inherits APIVersionList

#Region "Properties"
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property VersionStampHashString As String = String.Empty
#End Region

End Class

<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract>
Public Class APIVersionCreate

#Region "Properties"
	''' <summary>
	''' Accepts 1 to 36 characters: parsing fails when the key is missing or null, and the
	''' annotations reject "" and, for example, a 37-character value.
	''' </summary>
	<JsonProperty(PropertyName:="ProductID", Required:=Newtonsoft.Json.Required.Always)>
	<System.ComponentModel.DataAnnotations.StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property ProductID As String = String.Empty
	<JsonProperty(PropertyName:="ProductVersion", Required:=Newtonsoft.Json.Required.Always)>
	<System.ComponentModel.DataAnnotations.StringLength(19, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property ProductVersion As String = String.Empty
	''' <summary>
	''' Required.Always makes the client supply a date; the Date.UtcNow initializer only applies to
	''' instances built in code, and the Required annotation always passes for a Date, which can
	''' never be Nothing.
	''' </summary>
	<JsonProperty(PropertyName:="ReleaseDate", Required:=Newtonsoft.Json.Required.Always)>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property ReleaseDate As Date = Date.UtcNow
	<JsonProperty(PropertyName:="ReleaseNotes")>
	Public Property ReleaseNotes As String = String.Empty
	''' <summary>
	''' Has no initializer, so it stays Nothing when omitted, while ReleaseNotes defaults to "".
	''' </summary>
	<JsonProperty(PropertyName:="ReleaseNotesNoMaintenance")>
	Public Property ReleaseNotesNoMaintenance As String
	<JsonProperty(PropertyName:="Path", Required:=Newtonsoft.Json.Required.Always)>
	<System.ComponentModel.DataAnnotations.StringLength(260, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property Path As String = String.Empty
	<JsonProperty(PropertyName:="UpdateID")>
	Public Property UpdateID As String = String.Empty
	''' <summary>
	''' As with ReleaseDate, presence is enforced by Required.Always during parsing; a Short left
	''' unset in code is 0 and still passes the Required annotation.
	''' </summary>
	<JsonProperty(PropertyName:="Type", Required:=Newtonsoft.Json.Required.Always)>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property Type As Short
#End Region

End Class

<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract>
Public Class APIVersionUpdate
	Inherits APIVersionCreate

#Region "Properties"
	<JsonProperty(PropertyName:="ID", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property ID As String = String.Empty
	''' <summary>
	''' Must be present, non-null and non-empty on every update; it uses the same JSON name as the
	''' value APIVersionItem returns.
	''' </summary>
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Newtonsoft.Json.Required.Always)>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property VersionStampHashString As String = String.Empty
#End Region

End Class
