' Extends the creation body with a version stamp hash that JSON input must supply; it inherits all
' other members and their rules.
Imports Newtonsoft.Json
Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations

<JsonObject(MemberSerialization.OptIn), DataContractAttribute()>
Public Class APIVersionUpdate
    Inherits APIVersionCreate

    Public Sub New()
        ' The base constructor runs first, so inherited strings start empty.
        MyBase.New()
        Me.VersionStampHashString = String.Empty
    End Sub

    <JsonProperty(PropertyName:="VersionStampHashString", required:=Required.Always), DataMember(IsRequired:=True)> <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)> _
    Public Property VersionStampHashString As String

End Class
