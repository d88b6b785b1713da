Imports System.ComponentModel.DataAnnotations
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' License history event. With OptIn, only members marked JsonProperty are read or written.
''' Every member uses Required.AllowNull, so the key must appear in incoming JSON or
''' deserialization throws, but its value may be null. EventDate and PreviousEventDate are
''' nullable. EventType, DateCreated and LastUpdatedDate are not, so they always serialize a
''' value. EventType is an Int16, limited to -32768 through 32767. No DataAnnotations checks are
''' declared here.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APILicenseHistoryList

    ''' <summary> 
    ''' Get/Sets the record's unique identifier.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)>
    Public Property ID As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the product identifier.
    ''' </summary>
    <JsonProperty(PropertyName:="ProductID", Required:=Required.AllowNull)>
    Public Property ProductID As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the license identifier.
    ''' </summary>
    <JsonProperty(PropertyName:="LicenseID", Required:=Required.AllowNull)>
    Public Property LicenseID As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the user identifier.
    ''' </summary>
    <JsonProperty(PropertyName:="UserID", Required:=Required.AllowNull)>
    Public Property UserID As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the type of Event.
    ''' </summary>
    <JsonProperty(PropertyName:="EventType", Required:=Required.AllowNull)>
    Public Property EventType As Int16

    ''' <summary> 
    ''' Get/Sets the date this history event happened.
    ''' </summary>
    <JsonProperty(PropertyName:="EventDate", Required:=Required.AllowNull)>
    Public Property EventDate As Date? = Nothing

    ''' <summary> 
    ''' Get/Sets the date the previous history event happened.
    ''' </summary>
    <JsonProperty(PropertyName:="PreviousEventDate", Required:=Required.AllowNull)>
    Public Property PreviousEventDate As Date? = Nothing

    ''' <summary>
    ''' Get/Sets the date the record was created.
    ''' </summary>
    <JsonProperty(PropertyName:="DateCreated", Required:=Required.AllowNull)>
    Public Property DateCreated As Date

    ''' <summary> 
    ''' Get/Sets the timestamp of when the record was last updated.
    ''' </summary>
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.AllowNull)>
    Public Property LastUpdatedDate As Date

    ''' <summary> 
    ''' Get/Sets the version stamp hash string for concurrency updates.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' Same JSON shape as APILicenseHistoryList; it adds no members.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APILicenseHistoryItem : Inherits APILicenseHistoryList
End Class
