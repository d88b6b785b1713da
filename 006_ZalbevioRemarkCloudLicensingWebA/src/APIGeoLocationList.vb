' These are JSON shapes for geo-location records. The list form carries an ID, coordinates and
' place names as strings, plus two timestamps and a version stamp. The item form reuses it
' unchanged, and the update form adds only the version stamp to the create base. Members marked
' Required.Always must appear in incoming JSON with a non-null value.
Imports Zalbevio.Remark.Cloud.Licensing.Data
Imports Newtonsoft.Json

<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
Public Class APIGeoLocationList

	Inherits APIGeoLocationCreate

	Public Sub New()

		ID = String.Empty
		' Longitude and Latitude start as Nothing, so they must be set before serializing, since
		' Required.Always also rejects null on output.
		Longitude = Nothing
		Latitude = Nothing
		Country = Nothing
		Region = Nothing
		City = Nothing
		' Both timestamps take the current UTC time, so a new instance reports identical creation
		' and update times until one is changed.
		DateCreated = DateTime.UtcNow
		LastUpdatedDate = DateTime.UtcNow
		VersionStampHashString = String.Empty

	End Sub

	<JsonProperty(PropertyName:="ID", Required:=Required.Always)> _
	Public Property ID As String

	<JsonProperty(PropertyName:="Longitude", Required:=Required.Always)> _
	Public Property Longitude As String

	<JsonProperty(PropertyName:="Latitude", Required:=Required.Always)> _
	Public Property Latitude As String

	<JsonProperty(PropertyName:="Country")> _
	Public Property Country As String

	<JsonProperty(PropertyName:="Region")> _
	Public Property Region As String

	<JsonProperty(PropertyName:="City")> _
	Public Property City As String

	<JsonProperty(PropertyName:="DateCreated", Required:=Required.Always)> _
	Public Property DateCreated As DateTime

	<JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.Always)> _
	Public Property LastUpdatedDate As DateTime

	''' <summary>
	''' AllowNull requires the key to be present but lets its value be null.
	''' </summary>
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)> _
	Public Property VersionStampHashString As String

End Class

''' <summary>
''' Declares no members of its own, so it serializes exactly like the list form.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
Public Class APIGeoLocationItem
	Inherits APIGeoLocationList

End Class

<JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
Public Class APIGeoLocationUpdate

	Inherits APIGeoLocationCreate

	Public Sub New()

		VersionStampHashString = String.Empty

	End Sub

	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)> _
	Public Property VersionStampHashString As String

End Class
