Imports Newtonsoft.Json
Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations

<JsonObject(MemberSerialization.OptIn), DataContractAttribute()>
Public Class APIVersionCreate
    ''' <summary>
    ''' Starts strings as empty rather than null; an unchanged instance still fails Required
    ''' validation because empty strings are not allowed.
    ''' </summary>
    Public Sub New()
        Me.ProductID = String.Empty
        Me.ProductVersion = String.Empty
        ' Defaults to the current UTC time when the caller does not set a value.
        Me.ReleaseDate = Date.UtcNow
        Me.ReleaseNotes = String.Empty
        Me.Path = String.Empty
        Me.Type = String.Empty
    End Sub

    <JsonProperty(PropertyName:="ProductID", required:=Required.Always), DataMember(IsRequired:=True)> <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property ProductID As String
    <JsonProperty(PropertyName:="ProductVersion", required:=Required.Always), DataMember(IsRequired:=True)> <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> <StringLength(19, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property ProductVersion As String
    <JsonProperty(PropertyName:="ReleaseDate", required:=Required.Always), DataMember(IsRequired:=True)> <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> _
    Public Property ReleaseDate As Date
    ''' <summary>
    ''' Optional in JSON and has no DataMember, so DataContract serialization leaves it out.
    ''' </summary>
    <JsonProperty(PropertyName:="ReleaseNotes")> _
    Public Property ReleaseNotes As String
    <JsonProperty(PropertyName:="Path", required:=Required.Always), DataMember(IsRequired:=True)> <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> <StringLength(260, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
    Public Property Path As String
    <JsonProperty(PropertyName:="Type", required:=Required.Always), DataMember(IsRequired:=True)> <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> _
    Public Property Type As String

End Class
