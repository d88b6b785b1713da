' Copied from 019 (Zalbevio.Remark.Cloud.Updates.WebAPI.Models) into this namespace, where the
' licence client (011) reads it; the expiration is the maintenance expiration here.
Imports Newtonsoft.Json

''' <summary>
''' With OptIn, only members marked JsonProperty are read or written. Required.Always makes
''' deserialization fail when a property is missing or null, including the Nullable dates.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIUpdateItem
    <JsonProperty(PropertyName:="ProductID", Required:=Required.Always)>
    Public Property ProductID As String = String.Empty
    <JsonProperty(PropertyName:="IsUpdateAvailable", Required:=Required.Always)>
    Public Property IsUpdateAvailable As Boolean
    <JsonProperty(PropertyName:="IsDownloadEnabled", Required:=Required.Always)>
    Public Property IsDownloadEnabled As Boolean
    <JsonProperty(PropertyName:="MaintenanceExpirationDate", Required:=Required.Always)>
    Public Property MaintenanceExpirationDate As Nullable(Of DateTime)
    <JsonProperty(PropertyName:="LatestVersion", Required:=Required.Always)>
    Public Property LatestVersion As Version
        Get
            Dim vRV As Version = Nothing
            Return IIf(Version.TryParse(sLatestVersion, vRV), vRV, New Version("1.0.0.0"))
        End Get
        Set(value As Version)
            ' Required.Always rejects a JSON null, so the deserializer never passes Nothing
            ' here.
            sLatestVersion = value.ToString
        End Set
    End Property
    ''' <summary>
    ''' Only attributed members are serialized, so this private field is written alongside
    ''' LatestVersion. Its default must match the fallback literal in the LatestVersion getter.
    ''' </summary>
    <JsonProperty(PropertyName:="sLatestVersion", Required:=Required.Always)>
    Dim sLatestVersion As String = "1.0.0.0" ' Keep this version in sync!
    <JsonProperty(PropertyName:="ReleaseDate", Required:=Required.Always)>
    Public Property ReleaseDate As Nullable(Of DateTime)
    <JsonProperty(PropertyName:="ReleaseNotes", Required:=Required.Always)>
    Public Property ReleaseNotes As String
    <JsonProperty(PropertyName:="Banners", Required:=Required.Always)>
    Public Property Banners As List(Of APIBannerItem) = New List(Of APIBannerItem)
End Class
