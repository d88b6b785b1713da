Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Parameter as returned in lists. It adds keys that must all appear in the JSON. ID and
''' QueryID must be non-empty, at most 36 characters, and made only of letters, digits, '-',
''' '.', '_' or '~'. The limit fits a hyphenated GUID of 32 hex digits plus 4 hyphens.
''' RegularExpressionAttribute requires the whole string to match, not just part of it.
''' VersionStampHashString must be non-empty.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIQueryParameterList : Inherits APIQueryParameter

    ''' <summary> 
    ''' Get/Sets the record's unique identifier.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    <RegularExpression("[A-Za-z0-9\-\._~]+", ErrorMessage:="The data provided contains invalid characters.")>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property ID As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the ID of the query.
    ''' </summary>
    <JsonProperty(PropertyName:="QueryID", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    <RegularExpression("[A-Za-z0-9\-\._~]+", ErrorMessage:="The data provided contains invalid characters.")>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property QueryID As String = String.Empty

    ''' <summary>
    ''' Get/Sets the date this record was created.
    ''' </summary>
    <JsonProperty(PropertyName:="DateCreated", Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    Public Property DateCreated As Date

    ''' <summary> 
    ''' Get/Sets the timestamp of when this record was last updated.
    ''' </summary>
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    Public Property LastUpdatedDate As Date

    ''' <summary> 
    ''' Get/Sets the version stamp hash string for concurrency updates.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' Same JSON shape as APIQueryParameterList; it adds no members.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIQueryParameterItem : Inherits APIQueryParameterList
End Class
