' Request body for creating a query parameter: it inherits the name, value, type and display
' order, and adds the owning query's ID.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Only members marked JsonProperty are serialized; QueryID must be present, non-empty, at most 36
''' characters, and use only letters, digits, '-', '.', '_' or '~'.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIQueryParameterCreate : Inherits APIQueryParameter

    ''' <summary> 
    ''' Get/Sets the ID of the query.
    ''' </summary>
    <JsonProperty(PropertyName:="QueryID", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    <RegularExpression("[A-Za-z0-9\-\._~]+", ErrorMessage:="The data provided contains invalid characters.")>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property QueryID As String = String.Empty

End Class
