Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Full query detail, adding columns, parameters and the version stamp. Columns and Parameters
''' start as empty lists, so omitted keys leave them empty. With default serializer settings, an
''' explicit null sets them to Nothing.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIQueryItem : Inherits APIQueryList

    ''' <summary> 
    ''' Get/Sets the columns returned by this query.
    ''' </summary>
    <JsonProperty(PropertyName:="Columns")>
    Public Property Columns As New List(Of String)

    ''' <summary> 
    ''' Get/Sets ths list of parameter definitions for this query.
    ''' </summary>
    <JsonProperty(PropertyName:="Parameters")>
    Public Property Parameters As New List(Of APIPointer)

    ''' <summary> 
    ''' Get/Sets the version stamp hash string for concurrency updates.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class
