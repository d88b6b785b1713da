Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Query as shown in lists: the base fields plus ID and both dates, all of which must appear in
''' the JSON. ID is non-empty, at most 36 characters, and only letters, digits, '-', '.', '_' or
''' '~'. No version stamp is carried at this level.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIQueryList : Inherits APIQuery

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
    ''' Get/Sets the date the record was created.
    ''' </summary>
    <JsonProperty(PropertyName:="DateCreated", Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    Public Property DateCreated As Date

    ''' <summary> 
    ''' Get/Sets the timestamp of when the record was last updated.
    ''' </summary>
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    Public Property LastUpdatedDate As Date

End Class
