Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Base shape for a query parameter. Name must be present and non-null in the JSON. Model
''' validation then rejects empty or whitespace-only text and anything over 100 characters.
''' Value and Type are optional and unbounded, and an omitted DisplayOrder stays 0.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIQueryParameter

    ''' <summary> 
    ''' Get/Sets the name of the parameter.
    ''' </summary>
    <JsonProperty(PropertyName:="Name", Required:=Required.Always)>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Name As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the value of the parameter.
    ''' </summary>
    <JsonProperty(PropertyName:="Value")>
    Public Property Value As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the type of parameter.
    ''' </summary>
    <JsonProperty(PropertyName:="Type")>
    Public Property Type As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the display order of the parameter.
    ''' </summary>
    <JsonProperty(PropertyName:="DisplayOrder")>
    Public Property DisplayOrder As Integer

End Class
