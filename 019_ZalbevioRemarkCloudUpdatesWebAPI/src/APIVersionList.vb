Imports Newtonsoft.Json

''' <summary>
''' This class is used to return list of Versions (user must have VersionManager OR AccessControl role privilege)
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIVersionList
#Region "Properties"
    ''' <summary>
    ''' Unique id of version
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)>
    Public Property ID As String

    ''' <summary>
    ''' product id 
    ''' </summary>
    <JsonProperty(PropertyName:="ProductID")>
    Public Property ProductID As String

    ''' <summary>
    ''' Version of the product (redundant in a way as version name is the product version)
    ''' </summary>
    <JsonProperty(PropertyName:="ProductVersion", Required:=Required.AllowNull)>
    Public Property ProductVersion As String

    ''' <summary>
    ''' Date and time the version was released 
    ''' </summary>
    <JsonProperty(PropertyName:="ReleaseDate", Required:=Required.AllowNull)>
    Public Property ReleaseDate As DateTime

    ''' <summary>
    ''' Release notes for the version
    ''' </summary>
    <JsonProperty(PropertyName:="ReleaseNotes")>
    Public Property ReleaseNotes As String

    ''' <summary>
    ''' Relative path of the version on the file store
    ''' </summary>
    <JsonProperty(PropertyName:="Path", Required:=Required.AllowNull)>
    Public Property Path As String

    ''' <summary>
    ''' File, Zip or any other file format
    ''' </summary>
    <JsonProperty(PropertyName:="Type", Required:=Required.AllowNull)>
    Public Property Type As String = String.Empty

    ''' <summary>
    ''' Date and time of when the version was released on the platform
    ''' </summary>
    <JsonProperty(PropertyName:="DateCreated", Required:=Required.AllowNull)>
    Public Property DateCreated As DateTime
    ''' <summary>
    ''' Last time the version was updated
    ''' </summary>
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.AllowNull)>
    Public Property LastUpdatedDate As DateTime
#End Region
End Class
''' <summary>
''' Provide change log and version detail
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIVersionItem
    Inherits APIVersionList
    ''' <summary>
    ''' Supplied by client to prevent dirty reads if version number changes
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)>
    Public Property VersionStampHashString As String = String.Empty
End Class
