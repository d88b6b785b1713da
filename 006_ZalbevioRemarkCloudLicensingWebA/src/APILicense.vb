' Defines the JSON shapes for license records sent through the web API. APILicenseList holds the
' full read view of a license, and APILicenseItem reuses that view unchanged. APILicenseUpdate
' extends APILicenseCreate with the ID, serial number, authentication code and version stamp,
' which clients must send back when updating.
Option Strict On

Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations

Imports System.Runtime.Serialization
Imports Newtonsoft.Json

Imports Zalbevio.Remark.Crypto
Imports Zalbevio.Remark.Cloud.Licensing.Data

''' <summary>
''' With OptIn serialization, Json.NET reads and writes only properties marked JsonProperty, and
''' every property in this class carries one.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APILicenseList
    ''' <summary>
    ''' Required.AllowNull makes deserialization fail if the key is absent, but an explicit null is
    ''' accepted and replaces the String.Empty default.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)>
    Public Property ID As String = String.Empty

    <JsonProperty(PropertyName:="ProductID", Required:=Required.AllowNull)>
    Public Property ProductID As String = String.Empty

    <JsonProperty(PropertyName:="ProductName", Required:=Required.AllowNull)>
    Public Property ProductName As String = String.Empty

    <JsonProperty(PropertyName:="ProductAbbreviation", Required:=Required.AllowNull)>
    Public Property ProductAbbreviation As String = String.Empty

    ''' <summary>
    ''' ProductVersion has no Required setting and no initializer, so it stays Nothing when the JSON
    ''' omits it.
    ''' </summary>
    <JsonProperty(PropertyName:="ProductVersion")>
    Public Property ProductVersion As String

    <JsonProperty(PropertyName:="SerialNumber", Required:=Required.AllowNull)>
    Public Property SerialNumber As String = String.Empty

    <JsonProperty(PropertyName:="AuthenticationCode", Required:=Required.AllowNull)>
    Public Property AuthenticationCode As String = String.Empty

    ''' <summary>
    ''' LicenseKey is Overridable and defaults to Nothing, while the other strings here default to
    ''' String.Empty.
    ''' </summary>
    <JsonProperty(PropertyName:="LicenseKey", Required:=Required.AllowNull)>
    Public Overridable Property LicenseKey As String = Nothing

    <JsonProperty(PropertyName:="FeatureType", Required:=Required.AllowNull)>
    Public Property FeatureType As Long

    ''' <summary>
    ''' ActiveFeatureNumbers has no initializer, so it stays Nothing unless the JSON supplies a
    ''' list.
    ''' </summary>
    <JsonProperty(PropertyName:="ActiveFeatureNumbers")>
    Public Property ActiveFeatureNumbers As List(Of Integer)

    ''' <summary>
    ''' Nullable dates and flags serialize as null when unset, which separates "not given" from a
    ''' real date or False.
    ''' </summary>
    <JsonProperty(PropertyName:="MaintenanceExpirationDate")>
    Public Property MaintenanceExpirationDate As Nullable(Of Date) = Nothing

    <JsonProperty(PropertyName:="ExpirationDate")>
    Public Property ExpirationDate As Nullable(Of Date) = Nothing

    <JsonProperty(PropertyName:="IsMaintenanceDisabled")>
    Public Property IsMaintenanceDisabled As Nullable(Of Boolean) = Nothing

    <JsonProperty(PropertyName:="IsAccessUnlimited")>
    Public Property IsAccessUnlimited As Nullable(Of Boolean) = Nothing

    <JsonProperty(PropertyName:="NewSerial")>
    Public Property NewSerial As String = String.Empty

    <JsonProperty(PropertyName:="NewAuthentication")>
    Public Property NewAuthentication As String = String.Empty

    <JsonProperty(PropertyName:="Type")>
    Public Property Type As Short

    <JsonProperty(PropertyName:="Company")>
    Public Property Company As String = String.Empty

    <JsonProperty(PropertyName:="Customer")>
    Public Property Customer As String = String.Empty

    <JsonProperty(PropertyName:="Reseller")>
    Public Property Reseller As String = String.Empty

    <JsonProperty(PropertyName:="ActivationCount")>
    Public Property ActivationCount As Integer

    <JsonProperty(PropertyName:="ActivatedSystemCount")>
    Public Property ActivatedSystemCount As Integer

    <JsonProperty(PropertyName:="SaleDate")>
    Public Property SaleDate As Nullable(Of Date) = Nothing

    <JsonProperty(PropertyName:="IsAssigned")>
    Public Property IsAssigned As Nullable(Of Boolean) = Nothing

    <JsonProperty(PropertyName:="MaxDaysBetweenConfirmations")>
    Public Property MaxDaysBetweenConfirmations As Integer

    <JsonProperty(PropertyName:="DateCreated", Required:=Required.AllowNull)>
    Public Property DateCreated As Date

    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.AllowNull)>
    Public Property LastUpdatedDate As Date

    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' APILicenseItem adds no members, so it has the same JSON shape as APILicenseList under a separate
''' type name.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APILicenseItem
    Inherits APILicenseList

End Class

''' <summary>
''' For DataContractSerializer, only members marked DataMember are included, and in this class those
''' are the three required members below.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APILicenseUpdate
    Inherits APILicenseCreate

    ''' <summary>
    ''' ID accepts null, while the three fields below reject it.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)>
    Public Property ID As String = String.Empty

    ''' <summary>
    ''' Required.Always rejects a missing or null key during JSON deserialization. The
    ''' DataAnnotations attributes are checked later by a validator, so a 13-character serial
    ''' deserializes but fails StringLength, and an empty string passes Json.NET but fails Required.
    ''' </summary>
    <JsonProperty(PropertyName:="SerialNumber", Required:=Required.Always)>
    <StringLength(12, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property SerialNumber As String = String.Empty

    ''' <summary>
    ''' Same checks as SerialNumber, with a limit of 32 characters.
    ''' </summary>
    <JsonProperty(PropertyName:="AuthenticationCode", Required:=Required.Always)>
    <StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property AuthenticationCode As String = String.Empty

    ''' <summary>
    ''' The version stamp must be present and non-empty, and no length limit applies.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class
