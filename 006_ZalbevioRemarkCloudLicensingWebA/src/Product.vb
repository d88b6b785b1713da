' Defines the JSON shapes for products. APIProductList is for reading and is reused unchanged as
' APIProductItem, APIProductCreate is for new products, and APIProductUpdate adds ID and
' VersionStampHashString to the create fields. Each class opts in, so Newtonsoft reads and writes
' only JsonProperty members and uses each Required setting to check keys while parsing. The
' DataAnnotations limits are separate checks that apply only when a validator inspects the parsed
' object. DateCreated, LastUpdatedDate and LicensingProtocol exist only on the read shape, so
' create and update bodies cannot carry them.
Imports System.ComponentModel.DataAnnotations
Imports Zalbevio.Remark.Cloud.Licensing.Data
Imports Newtonsoft.Json
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
Public Class APIProductList

#Region "Properties"
	''' <summary>
	''' Required.AllowNull makes parsing fail when the "ID" key is absent but accepts an explicit
	''' null; members without a Required setting, such as Description, may be omitted.
	''' </summary>
	<JsonProperty(PropertyName:="ID", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property ID As String = String.Empty
	<JsonProperty(PropertyName:="Name", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property Name As String = String.Empty
	<JsonProperty(PropertyName:="Abbreviation", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property Abbreviation As String = String.Empty
	<JsonProperty(PropertyName:="Description")>
	Public Property Description As String = String.Empty
	<JsonProperty(PropertyName:="ProductKey", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property ProductKey As String = String.Empty
	<JsonProperty(PropertyName:="SerialNumberPrefix", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property SerialNumberPrefix As String = String.Empty
	<JsonProperty(PropertyName:="DefaultSerialNumber", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property DefaultSerialNumber As String = String.Empty
	''' <summary>
	''' The key must be present, and a JSON null also fails here because a Long cannot hold null, so
	''' in practice a number must be sent.
	''' </summary>
	<JsonProperty(PropertyName:="DefaultMaintenanceSubscriptionLength", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property DefaultMaintenanceSubscriptionLength As Long
	<JsonProperty(PropertyName:="DefaultMaxDaysBetweenConfirmations", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property DefaultMaxDaysBetweenConfirmations As Integer
	''' <summary>
	''' Newtonsoft writes a Byte() as a base64 string and reads it back the same way.
	''' </summary>
	<JsonProperty(PropertyName:="Logo")>
	Public Property Logo As Byte() = Nothing
	<JsonProperty(PropertyName:="LogoType")>
	Public Property LogoType As String = String.Empty
	<JsonProperty(PropertyName:="DisplayOrder")>
	Public Property DisplayOrder As Integer
	<JsonProperty(PropertyName:="LicensingProtocol")>
	Public Property LicensingProtocol As Short
	<JsonProperty(PropertyName:="DateCreated", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property DateCreated As Date
	<JsonProperty(PropertyName:="LastUpdatedDate", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property LastUpdatedDate As Date
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property VersionStampHashString As String = String.Empty

#End Region

End Class

<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
Public Class APIProductItem
	Inherits APIProductList

End Class

''' <summary>
''' Parsing can succeed while validation still fails: a 51-character Name or an empty ProductKey is
''' rejected only by the DataAnnotations checks.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract>
Public Class APIProductCreate

#Region "Properties"
	''' <summary>
	''' Parsing fails if "Name" is missing or null; validation then accepts 1 to 50 characters and
	''' rejects "" because AllowEmptyStrings is False.
	''' </summary>
	<JsonProperty(PropertyName:="Name", Required:=Newtonsoft.Json.Required.Always)>
	<System.ComponentModel.DataAnnotations.StringLength(50, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property Name As String = String.Empty
	<JsonProperty(PropertyName:="Abbreviation")>
	<System.ComponentModel.DataAnnotations.StringLength(10, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property Abbreviation As String = String.Empty
	<JsonProperty(PropertyName:="Description")>
	Public Property Description As String = String.Empty
	''' <summary>
	''' A missing ProductKey parses fine and keeps the "" default, which the Required annotation
	''' then rejects; a 9-character key fails StringLength(8).
	''' </summary>
	<JsonProperty(PropertyName:="ProductKey")>
	<System.ComponentModel.DataAnnotations.StringLength(8, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property ProductKey As String = String.Empty
	<JsonProperty(PropertyName:="SerialNumberPrefix")>
	<System.ComponentModel.DataAnnotations.StringLength(10, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property SerialNumberPrefix As String = String.Empty
	<JsonProperty(PropertyName:="DefaultSerialNumber")>
	<System.ComponentModel.DataAnnotations.StringLength(8, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property DefaultSerialNumber As String = String.Empty
	<JsonProperty(PropertyName:="DefaultMaintenanceSubscriptionLength", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property DefaultMaintenanceSubscriptionLength As Long
	<JsonProperty(PropertyName:="DefaultMaxDaysBetweenConfirmations")>
	Public Property DefaultMaxDaysBetweenConfirmations As Integer
	<JsonProperty(PropertyName:="Logo")>
	Public Property Logo As Byte() = Nothing
	<JsonProperty(PropertyName:="LogoType")>
	Public Property LogoType As String = String.Empty
	<JsonProperty(PropertyName:="DisplayOrder")>
	Public Property DisplayOrder As Integer

#End Region

End Class

''' <summary>
''' Updates carry the same checked create fields plus ID, whose key must be present but may hold
''' null.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
<System.Runtime.Serialization.DataContract>
Public Class APIProductUpdate
	Inherits APIProductCreate

#Region "Properties"
	<JsonProperty(PropertyName:="ID", Required:=Newtonsoft.Json.Required.AllowNull)>
	Public Property ID As String = String.Empty
	''' <summary>
	''' Must be present, non-null and non-empty on every update; it uses the same JSON name as the
	''' value APIProductList returns.
	''' </summary>
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Newtonsoft.Json.Required.Always)>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<System.Runtime.Serialization.DataMember(IsRequired:=True)>
	Public Property VersionStampHashString As String = String.Empty

#End Region

End Class
