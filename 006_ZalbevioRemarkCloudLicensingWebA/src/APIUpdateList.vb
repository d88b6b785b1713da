' One update entry, serializable by both Json.NET and the DataContract serializer. The two
' attribute sets set different rules: Hash and LastModified are required only for DataContract.
' Name, Size and ValidSignature must appear in JSON but may be null there.
Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json

<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
<DataContract()> _
Public Class APIUpdateList

	Public Sub New()

		ID = String.Empty
		Name = String.Empty
		LastModified = DateTime.UtcNow
		' ID and Name start empty while Hash starts as Nothing; Size and ValidSignature keep their
		' zero and False defaults.
		Hash = Nothing

	End Sub

	<JsonProperty(PropertyName:="ID")> _
	<DataMember()> _
	Public Property ID As String

	<JsonProperty(PropertyName:="Name", Required:=Required.AllowNull)> _
	<DataMember()> _
	Public Property Name As String

	<JsonProperty(PropertyName:="Size", Required:=Required.AllowNull)> _
	<DataMember()> _
	Public Property Size As Int64

	<JsonProperty(PropertyName:="ValidSignature", Required:=Required.AllowNull)> _
	<DataMember()> _
	Public Property ValidSignature As Boolean

	<JsonProperty(PropertyName:="LastModified")> _
	<DataMember(IsRequired:=True)> _
	Public Property LastModified As DateTime

	<JsonProperty(PropertyName:="Hash")> _
	<DataMember(IsRequired:=True)> _
	Public Property Hash As String

End Class
