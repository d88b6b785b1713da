Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Body for updating a query. ID must appear in the JSON but may be null and has no format or
''' length check. VersionStampHashString must be present and non-empty. Columns is optional and
''' starts empty.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIQueryUpdate : Inherits APIQuery

    ''' <summary> 
    ''' Get/Sets the record's unique identifier.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)>
    Public Property ID As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the columns returned by this query.
    ''' </summary>
    <JsonProperty(PropertyName:="Columns")>
    Public Property Columns As New List(Of String)

    ''' <summary> 
    ''' Get/Sets the version stamp hash string for concurrency updates.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class
