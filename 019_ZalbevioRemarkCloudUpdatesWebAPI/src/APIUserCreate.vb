' Carries the body of a create-user request, read by Json.NET and checked with DataAnnotations.
' Opt-in serialization means only properties marked with JsonProperty are read. Unsent optional
' strings keep their String.Empty default rather than becoming null. Size limits come from
' StringLength.
Imports System.Runtime.Serialization
Imports Newtonsoft.Json
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Under DataContract, only the four DataMember properties (UserName, Password, IsActive,
''' IsApproved) take part in data-contract serialization.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
<DataContract>
Public Class APIUserCreate

#Region "Properties"

    ''' <summary>
    ''' Required.Always makes Json.NET reject a body where UserName is missing or null. A value of
    ''' "" still deserializes, so the Required attribute with AllowEmptyStrings False is what
    ''' rejects empty or whitespace-only names.
    ''' </summary>
    <JsonProperty(PropertyName:="UserName", Required:=Required.Always)>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMember(IsRequired:=True)>
    Public Property UserName As String = String.Empty

    <JsonProperty(PropertyName:="Salutation")>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property Salutation As String = String.Empty

    <JsonProperty(PropertyName:="FirstName")>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property FirstName As String = String.Empty

    <JsonProperty(PropertyName:="MiddleName")>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property MiddleName As String = String.Empty

    <JsonProperty(PropertyName:="LastName")>
    <StringLength(64, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property LastName As String = String.Empty

    <JsonProperty(PropertyName:="OrganizationName")>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property OrganizationName As String = String.Empty

    ''' <summary>
    ''' DataType only tags the value as an email address, so the 255-character limit is the only
    ''' check shown here.
    ''' </summary>
    <JsonProperty(PropertyName:="AlternateEmail")>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataType(DataType.EmailAddress)>
    Public Property AlternateEmail As String = String.Empty

    <JsonProperty(PropertyName:="TimeZoneID")>
    <StringLength(50, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property TimeZoneID As String = String.Empty

    <JsonProperty(PropertyName:="UTCOffset")>
    <StringLength(15, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property UTCOffset As String = String.Empty

    ''' <summary>
    ''' Password follows the same two-layer rule as UserName, with a maximum of 128 characters.
    ''' </summary>
    <JsonProperty(PropertyName:="Password", Required:=Required.Always)>
    <DataType(DataType.Password)>
    <StringLength(128, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMember(IsRequired:=True)>
    Public Property Password As String = String.Empty

    ''' <summary>
    ''' The type is nullable so an unset flag stays Nothing instead of quietly becoming False.
    ''' Json.NET rejects a missing or null value, and Required catches Nothing when the object is
    ''' built without JSON.
    ''' </summary>
    <JsonProperty(PropertyName:="IsActive", Required:=Required.Always, NullValueHandling:=NullValueHandling.Include)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMember(IsRequired:=True)>
    Public Property IsActive As Boolean? = Nothing

    <JsonProperty(PropertyName:="IsApproved", Required:=Required.Always, NullValueHandling:=NullValueHandling.Include)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMember(IsRequired:=True)>
    Public Property IsApproved As Boolean? = Nothing

#End Region

End Class
