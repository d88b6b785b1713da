Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Base shape for a saved query. Query and Definition must be present and non-empty but have no
''' length limit. Name allows up to 255 characters and Type and Category up to 100; all three
''' are required and non-empty. Description is optional, up to 255, and IsStatic is false when
''' omitted. Newtonsoft.Json enforces Required.Always while deserializing. The Required and
''' StringLength attributes take effect only when DataAnnotations validation runs on the object.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIQuery

    ''' <summary> 
    ''' Get/Sets the SQL query text.
    ''' </summary>
    <JsonProperty(PropertyName:="Query", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Query As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the query definition.
    ''' </summary>
    <JsonProperty(PropertyName:="Definition", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Definition As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the several-word query name.
    ''' </summary>
    <JsonProperty(PropertyName:="Name", Required:=Required.Always)>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Name As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the name of the query type.
    ''' </summary>
    <JsonProperty(PropertyName:="Type", Required:=Required.Always)>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Type As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the name of the query category.
    ''' </summary>
    <JsonProperty(PropertyName:="Category", Required:=Required.Always)>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Category As String = String.Empty

    ''' <summary> 
    ''' Get/Sets the description.
    ''' </summary>
    <JsonProperty(PropertyName:="Description")>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property Description As String = String.Empty

    ''' <summary> 
    ''' Get/Sets whether the query is static.
    ''' </summary>
    <JsonProperty(PropertyName:="IsStatic")>
    Public Property IsStatic As Boolean

End Class
