' Carries an activation failure back to the client as an ActivationError code plus a message text.
' Both values are written by Json.NET opt-in members or by a DataContract serializer.
Imports Zalbevio.Remark.Cloud.Licensing.DataTypes
Imports Newtonsoft.Json
Imports System.Runtime.Serialization

<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIActivationError
    Inherits APIActivationResponse

    ' ***   PROPERTIES
    <JsonProperty(PropertyName:="ErrorCode", Required:=Required.AllowNull)>
    <DataMember(IsRequired:=True)>
    Public Property ErrorCode As ActivationError

    <JsonProperty(PropertyName:="Message", Required:=Required.AllowNull)>
    <DataMember(IsRequired:=True)>
    Public Property Message As String

    ' ***   CONSTRUCTOR
    Public Sub New()
        ' Message defaults to empty text, not Nothing.
        Me.Message = String.Empty
    End Sub

End Class
