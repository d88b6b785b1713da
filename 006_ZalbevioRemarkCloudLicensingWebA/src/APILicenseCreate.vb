' Copied from 019 (Zalbevio.Remark.Cloud.Updates.WebAPI.Models): the base of APILicenseUpdate.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Newtonsoft.Json

''' <summary>
''' Model for a resource used to create a new license
''' </summary>
<JsonObject(MemberSerialization.OptIn), DataContract()>
Public Class APILicenseCreate
    ''' <summary>
    ''' Required.Always rejects a missing key or a JSON null, and the Required attribute also
    ''' rejects an empty string. The value may be at most 36 characters.
    ''' </summary>
    <JsonProperty(PropertyName:="ProductID", Required:=Required.Always), Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data."), StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed."), DataMember(IsRequired:=True)>
    Public Property ProductID() As String = String.Empty

    ''' <summary>
    ''' Required in the same way as ProductID, with at most 9 characters. NewSerial uses the
    ''' same limit.
    ''' </summary>
    <JsonProperty(PropertyName:="SerialNumber", Required:=Required.Always), Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data."), StringLength(9, ErrorMessage:="The data provided exceeds the maximum length allowed."), DataMember(IsRequired:=True)>
    Public Property SerialNumber() As String = String.Empty

    ''' <summary>
    ''' Required, with at most 39 characters, the same limit as NewAuthentication.
    ''' </summary>
    <JsonProperty(PropertyName:="AuthenticationCode", Required:=Required.Always), Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data."), StringLength(39, ErrorMessage:="The data provided exceeds the maximum length allowed."), DataMember(IsRequired:=True)>
    Public Property AuthenticationCode() As String = String.Empty

    ''' <summary>
    ''' Optional. StringLength lets Nothing and empty strings pass and rejects only values
    ''' longer than 32 characters.
    ''' </summary>
    <JsonProperty(PropertyName:="LicenseKey"), StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property LicenseKey() As String = String.Empty

    <JsonProperty(PropertyName:="ExpirationDate")>
    Public Property ExpirationDate As DateTime? = CType(Nothing, DateTime?)

    <JsonProperty(PropertyName:="IsAccessUnlimited")>
    Public Property IsAccessUnlimited As Boolean? = CType(Nothing, Boolean?)

    <JsonProperty(PropertyName:="NewSerial"), StringLength(9, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property NewSerial() As String = String.Empty

    <JsonProperty(PropertyName:="NewAuthentication"), StringLength(39, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property NewAuthentication() As String = String.Empty

    <JsonProperty(PropertyName:="Type")>
    Public Property Type() As String = String.Empty

    <JsonProperty(PropertyName:="Company"), StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property Company() As String = String.Empty

    <JsonProperty(PropertyName:="Customer"), StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property Customer() As String = String.Empty

    <JsonProperty(PropertyName:="ActivationCount")>
    Public Property ActivationCount As Integer

    <JsonProperty(PropertyName:="SaleDate")>
    Public Property SaleDate As DateTime? = CType(Nothing, DateTime?)

    ''' <summary>
    ''' The JSON must give this key a non-null value. The Nothing default also fails the
    ''' Required check, so false has to be sent explicitly. NullValueHandling.Include writes
    ''' null on output instead of dropping the key.
    ''' </summary>
    <JsonProperty(PropertyName:="IsAssigned", Required:=Required.Always, NullValueHandling:=NullValueHandling.Include), Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data."), DataMember(IsRequired:=True)>
    Public Property IsAssigned As Boolean? = CType(Nothing, Boolean?)
End Class
