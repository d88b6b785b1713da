' Copied from 019 (Zalbevio.Remark.Cloud.Updates.WebAPI.Models): the base of APIUserItem.
Imports Newtonsoft.Json

''' <summary>
''' Basic User Item used by the ClientForm to validate an end user
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIUserList
    ''' <summary>
    ''' Every property here is Required.Always: deserializing fails when a key is missing or its
    ''' value is null, and Json.NET also refuses to write a null value, so ID, which has no
    ''' initializer, must be set before an instance is serialized.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.Always)>
    Public Property ID As String
    <JsonProperty(PropertyName:="UserName", Required:=Required.Always)>
    Public Property UserName As String = String.Empty
    <JsonProperty(PropertyName:="Salutation", Required:=Required.Always)>
    Public Property Salutation As String = String.Empty
    <JsonProperty(PropertyName:="FirstName", Required:=Required.Always)>
    Public Property FirstName As String = String.Empty
    <JsonProperty(PropertyName:="MiddleName", Required:=Required.Always)>
    Public Property MiddleName As String = String.Empty
    <JsonProperty(PropertyName:="LastName", Required:=Required.Always)>
    Public Property LastName As String = String.Empty
    <JsonProperty(PropertyName:="OrganizationName", Required:=Required.Always)>
    Public Property OrganizationName As String = String.Empty
    <JsonProperty(PropertyName:="AlternateEmail", Required:=Required.Always)>
    Public Property AlternateEmail As String = String.Empty
    <JsonProperty(PropertyName:="TimeZoneID", Required:=Required.Always)>
    Public Property TimeZoneID As String = String.Empty
    <JsonProperty(PropertyName:="UTCOffset", Required:=Required.Always)>
    Public Property UTCOffset As String = String.Empty
    ''' <summary>
    ''' A non-nullable date can never be null, but a missing key still fails; an instance built in
    ''' code holds DateTime.MinValue until it is set.
    ''' </summary>
    <JsonProperty(PropertyName:="DateCreated", Required:=Required.Always)>
    Public Property DateCreated As DateTime
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.Always)>
    Public Property LastUpdatedDate As DateTime
    ''' <summary>
    ''' The three flags start as Nothing, yet Required.Always rejects null in both directions, so a
    ''' deserialized item always holds True or False here, and one built in code needs all three
    ''' assigned before it is serialized.
    ''' </summary>
    <JsonProperty(PropertyName:="IsActive", Required:=Required.Always)>
    Public Property IsActive As Nullable(Of Boolean) = Nothing
    <JsonProperty(PropertyName:="IsAdmin", Required:=Required.Always)>
    Public Property IsAdmin As Nullable(Of Boolean) = Nothing
    <JsonProperty(PropertyName:="IsApproved", Required:=Required.Always)>
    Public Property IsApproved As Nullable(Of Boolean) = Nothing
End Class
