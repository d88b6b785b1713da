Imports Newtonsoft.Json

''' <summary>
''' Banner as returned in a listing. ID, ProductName, Title, Message, MinVersion, MaxVersion and the
''' two dates marked for future use have Required.AllowNull, so their keys must appear in incoming
''' JSON. ProductID, IsDismissable, StartDate and ExpirationDate use the default rule and may be
''' left out. An omitted IsDismissable stays True. DateCreated and LastUpdatedDate have no
''' initializer, so they hold Date.MinValue until assigned.
''' </summary>
<JsonObject(MemberSerialization.OptIn)> _
Public Class APIBannerList
	''' <summary>
	''' (Read Only)
	''' </summary>
	<JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)> _
	Public Property ID As String
	''' <summary>
	''' Identify which product the banner applies to
	''' </summary>
	<JsonProperty(PropertyName:="ProductID")> _
	Public Property ProductID As String
	''' <summary>
	''' Friendly name of product
	''' </summary>
	<JsonProperty(PropertyName:="ProductName", Required:=Required.AllowNull)> _
	Public Property ProductName As String = String.Empty
	''' <summary>
	''' Banner title
	''' </summary>
	<JsonProperty(PropertyName:="Title", Required:=Required.AllowNull)> _
	Public Property Title As String
	''' <summary>
	''' Banner message body
	''' </summary>
	<JsonProperty(PropertyName:="Message", Required:=Required.AllowNull)> _
	Public Property Message As String

	''' <summary>
	''' Is banner dismissable
	''' </summary>
	<JsonProperty(PropertyName:="IsDismissable")> _
	Public Property IsDismissable As Boolean = True

	''' <summary>
	''' Minimum application version that banner applies to
	''' </summary>
	<JsonProperty(PropertyName:="MinVersion", Required:=Required.AllowNull)> _
	Public Property MinVersion As String

	''' <summary>
	''' Maximum application version that banner applies
	''' </summary>
	<JsonProperty(PropertyName:="MaxVersion", Required:=Required.AllowNull)> _
	Public Property MaxVersion As String

	''' <summary>
	''' Date the banner starts being displayed
	''' </summary>
	<JsonProperty(PropertyName:="StartDate")> _
	Public Property StartDate As Date? = Nothing

	''' <summary>
	''' Date the banner stops being displayed
	''' </summary>
	<JsonProperty(PropertyName:="ExpirationDate")> _
	Public Property ExpirationDate As Date? = Nothing

	''' <summary>
	''' For future use
	''' </summary>
	<JsonProperty(PropertyName:="DateCreated", Required:=Required.AllowNull)> _
	Public Property DateCreated As Date

	''' <summary>
	''' For future use
	''' </summary>
	<JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.AllowNull)> _
	Public Property LastUpdatedDate As Date
End Class
''' <summary>
''' Single banner: the listing fields inherited from APIBannerList plus VersionStampHashString. The
''' base class's JsonProperty members are still serialized under opt-in mode.
''' </summary>
<JsonObject(MemberSerialization.OptIn)> _
Public Class APIBannerItem
	Inherits APIBannerList
	''' <summary>
	''' String version info
	''' </summary>
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)> _
	Public Property VersionStampHashString() As String = String.Empty
End Class
''' <summary>
''' Input for creating a banner. Title (at most 100 characters), Message and IsDismissable must be
''' present and non-null in the JSON. Title and Message must also be non-empty when validated, and
''' Message has no length limit. The Required annotation on the Boolean never fails, so only the
''' JSON rule enforces it. ProductID (up to 36 characters), MinVersion and MaxVersion (up to 19
''' each) are optional and default to empty strings.
''' </summary>
<JsonObject(MemberSerialization.OptIn)> _
<System.Runtime.Serialization.DataContract()> _
Public Class APIBannerCreate
	''' <summary>
	''' Identify which product the banner applies to (optional)
	''' </summary>
	<JsonProperty(PropertyName:="ProductID")> _
	<System.ComponentModel.DataAnnotations.StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	Public Property ProductID As String = String.Empty
	''' <summary>
	''' Banner title
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<System.ComponentModel.DataAnnotations.StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	<JsonProperty(PropertyName:="Title", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property Title As String = String.Empty
	''' <summary>
	''' Banner message body
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<JsonProperty(PropertyName:="Message", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property Message As String = String.Empty

	''' <summary>
	''' Is banner dismissable
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<JsonProperty(PropertyName:="IsDismissable", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property IsDismissable As Boolean = True

	''' <summary>
	''' Minimum application version that banner applies to
	''' </summary>
	<System.ComponentModel.DataAnnotations.StringLength(19, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	<JsonProperty(PropertyName:="MinVersion")> _
	Public Property MinVersion As String = String.Empty

	''' <summary>
	''' Maximum application version that banner applies
	''' </summary>
	<System.ComponentModel.DataAnnotations.StringLength(19, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	<JsonProperty(PropertyName:="MaxVersion")> _
	Public Property MaxVersion As String = String.Empty

	''' <summary>
	''' Date the banner starts being displayed (optional)
	''' </summary>
	<JsonProperty(PropertyName:="StartDate")> _
	Public Property StartDate As Date? = Nothing

	''' <summary>
	''' Date the banner stops being displayed (optional)
	''' </summary>
	<JsonProperty(PropertyName:="ExpirationDate")> _
	Public Property ExpirationDate As Date? = Nothing
End Class
