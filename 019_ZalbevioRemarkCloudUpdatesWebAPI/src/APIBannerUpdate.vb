' Extends the inherited banner-create payload with a VersionStampHashString. Json.NET, the
' data-contract serializer and annotation validation each require it, rejecting absent, null,
' empty or blank values.
Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json

<DataContract>
<JsonObject(MemberSerialization.OptIn)> _
Public Class APIBannerUpdate
    Inherits APIBannerCreate

    <JsonProperty(Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    Public Property VersionStampHashString As String = String.Empty

End Class
