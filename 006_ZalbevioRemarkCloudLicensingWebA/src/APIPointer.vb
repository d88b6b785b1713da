Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json

''' <summary>
''' With opt-in serialization, Json.NET reads and writes only members marked with JsonProperty.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
<DataContract()> _
Public Class APIPointer

	Public Sub New()

		' Each property starts as an empty string, so a freshly built instance serializes as ""
		' rather than null until input overwrites it.
		ID = String.Empty
		PublicID = String.Empty
		Name = String.Empty
		RelativeURI = String.Empty

	End Sub

	''' <summary>
	''' Only DataAnnotations validation checks StringLength, not Json.NET, and null passes it.
	''' AllowNull still requires the key in input.
	''' </summary>
	<JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)> _
	<StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	Public Property ID As String

	''' <summary>
	''' Unlike ID, PublicID carries no length limit, though its key must still appear.
	''' </summary>
	<JsonProperty(PropertyName:="PublicID", Required:=Required.AllowNull)> _
	Public Property PublicID As String

	''' <summary>
	''' The 255-character cap applies only under DataAnnotations validation, as with ID.
	''' </summary>
	<JsonProperty(PropertyName:="Name", Required:=Required.AllowNull)> _
	<StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	Public Property Name As String

	''' <summary>
	''' RelativeURI likewise has no length limit.
	''' </summary>
	<JsonProperty(PropertyName:="RelativeURI", Required:=Required.AllowNull)> _
	Public Property RelativeURI As String

End Class
