' Defines the JSON shapes of history records, one for reading and one for creating or updating,
' each with a subclass that adds VersionStampHashString. The read side (APIHistoryList,
' APIHistoryItem) relies on Newtonsoft attributes only. The write side (APIHistoryCreate,
' APIHistoryUpdate) adds data-annotation checks for required values and maximum lengths, plus
' DataContract markings. Each constructor starts strings as empty and nullable values as Nothing,
' so a caller must set the required fields before validation will pass.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Newtonsoft.Json

''' <summary>
''' OptIn means Newtonsoft reads and writes only members marked with JsonProperty.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIHistoryList

	''' <summary>
	''' Strings start as empty so an unset string serializes as "" rather than null. License is not
	''' set here, so it stays Nothing. DateCreated and LastUpdatedDate keep the Date default of
	''' 1/1/0001.
	''' </summary>
	Public Sub New()
		Me.ID = String.Empty
		Me.ProductID = String.Empty
		Me.ProductName = String.Empty
		Me.ProductAbbreviation = String.Empty
		Me.LicenseID = String.Empty
		Me.SerialNumber = String.Empty
		Me.AuthenticationCode = String.Empty
		Me.LicenseKey = String.Empty
		Me.Fingerprint = String.Empty
		Me.Version = String.Empty
		Me.LatestVersion = String.Empty
		Me.MaintenanceExpirationDate = Nothing
		Me.ExpirationDate = Nothing
		Me.IsMaintenanceDisabled = Nothing
		Me.IsSuccessful = Nothing
		Me.Reason = String.Empty
		Me.IsRunningInVirtualEnvironment = Nothing
		Me.SourceAddress = String.Empty
		Me.Type = String.Empty
		Me.OS = String.Empty
	End Sub

	''' <summary>
	''' Required.AllowNull means deserialization fails when the "ID" key is missing, but an explicit
	''' null is accepted.
	''' </summary>
	<JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)>
	Public Property ID As String
	<JsonProperty(PropertyName:="ProductID")>
	Public Property ProductID As String
	<JsonProperty(PropertyName:="ProductName", Required:=Required.AllowNull)>
	Public Property ProductName As String
	<JsonProperty(PropertyName:="ProductAbbreviation", Required:=Required.AllowNull)>
	Public Property ProductAbbreviation As String
	<JsonProperty(PropertyName:="LicenseID")>
	Public Property LicenseID As String
	''' <summary>
	''' This is the only nested object on the read shape; it is serialized with APILicenseList's own
	''' attributes.
	''' </summary>
	<JsonProperty(PropertyName:="License")>
	Public Property License As APILicenseList
	<JsonProperty(PropertyName:="SerialNumber", Required:=Required.AllowNull)>
	Public Property SerialNumber As String
	<JsonProperty(PropertyName:="AuthenticationCode", Required:=Required.AllowNull)>
	Public Property AuthenticationCode As String
	<JsonProperty(PropertyName:="LicenseKey", Required:=Required.AllowNull)>
	Public Property LicenseKey As String
	<JsonProperty(PropertyName:="Fingerprint")>
	Public Property Fingerprint As String
	<JsonProperty(PropertyName:="Version")>
       Public Property Version As String
	<JsonProperty(PropertyName:="LatestVersion")>
	Public Property LatestVersion As String
	<JsonProperty(PropertyName:="MaintenanceExpirationDate")>
	Public Property MaintenanceExpirationDate As Nullable(Of Date)
	<JsonProperty(PropertyName:="ExpirationDate")>
	Public Property ExpirationDate As Nullable(Of Date)
	<JsonProperty(PropertyName:="IsMaintenanceDisabled")>
	Public Property IsMaintenanceDisabled As Nullable(Of Boolean)
	<JsonProperty(PropertyName:="IsSuccessful")>
	Public Property IsSuccessful As Nullable(Of Boolean)
	<JsonProperty(PropertyName:="Reason")>
	Public Property Reason As String
	<JsonProperty(PropertyName:="IsRunningInVirtualEnvironment")>
	Public Property IsRunningInVirtualEnvironment As Nullable(Of Boolean)
	<JsonProperty(PropertyName:="SourceAddress")>
	Public Property SourceAddress As String
	<JsonProperty(PropertyName:="Type", Required:=Required.AllowNull)>
	Public Property Type As String
	<JsonProperty(PropertyName:="OS")>
	Public Property OS As String
	''' <summary>
	''' Unlike the other date values these are plain Date, not Nullable, so they always hold a value
	''' once an object is built.
	''' </summary>
	<JsonProperty(PropertyName:="DateCreated", Required:=Required.AllowNull)>
	Public Property DateCreated As Date
	<JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.AllowNull)>
	Public Property LastUpdatedDate As Date

End Class

''' <summary>
''' The base constructor runs before this one, so every inherited field is initialized first.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIHistoryItem
	Inherits APIHistoryList

	''' <summary>
	''' This field is declared AllowNull, so JSON input must contain the key even when its value is
	''' empty or null.
	''' </summary>
	Public Sub New()
		Me.VersionStampHashString = String.Empty
	End Sub

	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)>
	Public Property VersionStampHashString As String

End Class

''' <summary>
''' Newtonsoft follows the JsonProperty rules. A DataContract serializer would see only the members
''' marked DataMember, which are ProductID, SerialNumber, AuthenticationCode and Type. ID,
''' IsMaintenanceDisabled and Reason have no counterpart here.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract()>
Public Class APIHistoryCreate

	''' <summary>
	''' The empty-string defaults fail the Required(AllowEmptyStrings:=False) checks, so validation
	''' rejects an object whose required fields were never assigned.
	''' </summary>
	Public Sub New()
		Me.ProductID = String.Empty
		Me.LicenseID = String.Empty
		Me.SerialNumber = String.Empty
		Me.AuthenticationCode = String.Empty
		Me.LicenseKey = String.Empty
		Me.Fingerprint = String.Empty
		Me.Version = String.Empty
		Me.LatestVersion = String.Empty
		Me.MaintenanceExpirationDate = Nothing
		Me.ExpirationDate = Nothing
		Me.IsSuccessful = Nothing
		Me.IsRunningInVirtualEnvironment = Nothing
		Me.SourceAddress = String.Empty
		Me.Type = String.Empty
		Me.OS = String.Empty
	End Sub

	''' <summary>
	''' Required.Always rejects a missing key or null during JSON reading. The Required attribute
	''' rejects empty or whitespace text during validation. StringLength rejects 37 or more
	''' characters.
	''' </summary>
	<JsonProperty(PropertyName:="ProductID", Required:=Required.Always)>
	<StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	<Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<DataMember(IsRequired:=True)>
	Public Property ProductID As String
	<JsonProperty(PropertyName:="LicenseID")>
	<StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property LicenseID As String
	''' <summary>
	''' A 13-character serial fails StringLength(12) with the message shown, while a 12-character
	''' serial passes.
	''' </summary>
	<JsonProperty(PropertyName:="SerialNumber", Required:=Required.Always)>
	<StringLength(12, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	<Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<DataMember(IsRequired:=True)>
	Public Property SerialNumber As String
	<JsonProperty(PropertyName:="AuthenticationCode", Required:=Required.Always)>
	<StringLength(32, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	<Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<DataMember(IsRequired:=True)>
	Public Property AuthenticationCode As String
	<JsonProperty(PropertyName:="LicenseKey")>
	<StringLength(19, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property LicenseKey As String
	<JsonProperty(PropertyName:="Fingerprint")>
	<StringLength(20, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property Fingerprint As String
	<JsonProperty(PropertyName:="Version")>
	<StringLength(20, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
       Public Property Version As String
	<JsonProperty(PropertyName:="LatestVersion")>
	<StringLength(20, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property LatestVersion As String
	<JsonProperty(PropertyName:="MaintenanceExpirationDate")>
	Public Property MaintenanceExpirationDate As Nullable(Of Date)
	<JsonProperty(PropertyName:="ExpirationDate")>
	Public Property ExpirationDate As Nullable(Of Date)
	<JsonProperty(PropertyName:="IsSuccessful")>
	Public Property IsSuccessful As Nullable(Of Boolean)
	<JsonProperty(PropertyName:="IsRunningInVirtualEnvironment")>
	Public Property IsRunningInVirtualEnvironment As Nullable(Of Boolean)
	<JsonProperty(PropertyName:="SourceAddress")>
	<StringLength(50, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property SourceAddress As String
	''' <summary>
	''' JSON accepts null here, but the Required attribute then fails validation on null or empty,
	''' and no length limit applies.
	''' </summary>
	<JsonProperty(PropertyName:="Type", Required:=Required.AllowNull)>
	<Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<DataMember(IsRequired:=True)>
	Public Property Type As String
	<JsonProperty(PropertyName:="OS")>
	<StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
	Public Property OS As String

End Class

''' <summary>
''' It extends the create shape with a hash string, which is required at both the JSON and
''' validation stages.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract()>
Public Class APIHistoryUpdate
	Inherits APIHistoryCreate

	Public Sub New()
		Me.VersionStampHashString = String.Empty
	End Sub

	''' <summary>
	''' This value is checked three ways: Required.Always rejects a missing or null key, Required
	''' rejects empty text, and DataMember(IsRequired) demands it under DataContract serialization.
	''' </summary>
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
	<Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
	<DataMember(IsRequired:=True)>
	Public Property VersionStampHashString As String

End Class
