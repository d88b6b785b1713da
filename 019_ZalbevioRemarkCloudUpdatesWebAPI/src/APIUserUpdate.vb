Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Newtonsoft.Json

''' <summary>
''' This class is used for both update and Patch-Update (must use PatchUser role or AccessControl role)
''' The Update operation requires write authorization.
''' For patching users, the user must have AccessControl role privilege.
''' </summary>
<DataContract>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
Public Class APIUserUpdate
    ''' <summary>
    ''' Salutation
    ''' </summary>
    <JsonProperty(PropertyName:="Salutation")>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property Salutation As String = String.Empty
    ''' <summary>
    ''' User''s first name
    ''' </summary>
    <JsonProperty(PropertyName:="FirstName")>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property FirstName As String = String.Empty
    ''' <summary>
    ''' User''s middle name
    ''' </summary>
    <JsonProperty(PropertyName:="MiddleName")>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property MiddleName As String = String.Empty
    ''' <summary>
    ''' User's last name.
    ''' </summary>
    <JsonProperty(PropertyName:="LastName")>
    <StringLength(64, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property LastName As String = String.Empty
    ''' <summary>
    ''' User's email address.
    ''' </summary>
    <JsonProperty(PropertyName:="UserName", Required:=Required.Always)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property UserName As String = String.Empty
    ''' <summary>
    ''' User's organization name.
    ''' </summary>
    <JsonProperty(PropertyName:="OrganizationName")>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property OrganizationName As String = String.Empty
    ''' <summary>
    ''' User password.
    ''' </summary>
    <JsonProperty(PropertyName:="Password")>
    <StringLength(128, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property Password As String = String.Empty

    ''' <summary>
    ''' User''s alternate email address
    ''' </summary>
    <JsonProperty(PropertyName:="AlternateEmail")>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataType(DataType.EmailAddress)>
    Public Property AlternateEmail As String = String.Empty
    ''' <summary>
    ''' User's time zone.
    ''' </summary>
    <JsonProperty(PropertyName:="TimeZoneID")>
    <StringLength(50, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property TimeZoneID As String = String.Empty
    ''' <summary>
    ''' Offset of the UTC.
    ''' </summary>
    <JsonProperty(PropertyName:="UTCOffset")>
    <StringLength(15, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property UTCOffset As String = String.Empty
    ''' <summary>
    ''' A flag to specify if the user is active.
    ''' </summary>
    <JsonProperty(PropertyName:="IsActive", Required:=Required.Always, NullValueHandling:=NullValueHandling.Include)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMember(IsRequired:=True)>
    Public Property IsActive As Boolean? = Nothing
    ''' <summary>
    ''' A flag to specify if the user is approved for login.
    ''' </summary>
    <JsonProperty(PropertyName:="IsApproved", Required:=Required.Always, NullValueHandling:=NullValueHandling.Include)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMember(IsRequired:=True)>
    Public Property IsApproved As Boolean? = Nothing
    ''' <summary>
    ''' VersionStamp supplied by app layer to prevent dirty reads
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty
End Class
