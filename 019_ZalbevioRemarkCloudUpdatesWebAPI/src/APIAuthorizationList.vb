Imports Newtonsoft.Json

''' <summary>
''' Only members marked with JsonProperty are read or written. Every member here uses
''' Required.AllowNull, so each key must appear in incoming JSON, though its value may be null; a
''' missing key raises a JsonSerializationException. The dates are set to Date.UtcNow when the
''' object is built and keep that value unless the JSON supplies one. UserID and ApplicationID have
''' no initializer and stay Nothing until set.
''' </summary>
<JsonObject(MemberSerialization.OptIn)> _
Public Class APIAuthorizationItem
	''' <summary>
	''' (Read Only)
	''' </summary>
	<JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)> _
	Public Property ID As String = String.Empty
	''' <summary>
	''' User entity ID
	''' </summary>
	<JsonProperty(PropertyName:="UserID", Required:=Required.AllowNull)> _
	Public Property UserID As String
	''' <summary>
	''' Application entity ID
	''' </summary>
	<JsonProperty(PropertyName:="ApplicationID", Required:=Required.AllowNull)> _
	Public Property ApplicationID As String
	''' <summary>
	''' Used for OAuth2 (i.e. authorization_code, refresh_token, client_credentials, etc.)
	''' </summary>
	<JsonProperty(PropertyName:="GrantType", Required:=Required.AllowNull)> _
	Public Property GrantType As String = String.Empty
	''' <summary>
	''' Collection of strings that contain access rights (i.e. Admin.View, Admin.Edit, Admin.Add, etc.)
	''' </summary>
	<JsonProperty(PropertyName:="Scope", Required:=Required.AllowNull)> _
	Public Property Scope As String = String.Empty
	''' <summary>
	''' Date token issued
	''' </summary>
	<JsonProperty(PropertyName:="IssueDate", Required:=Required.AllowNull)> _
	Public Property IssueDate As Date = Date.UtcNow()
	''' <summary>
	''' Date token expires
	''' </summary>
	<JsonProperty(PropertyName:="ExpirationDate", Required:=Required.AllowNull)> _
	Public Property ExpirationDate As Date? = Nothing
	''' <summary>
	''' (Currently not used)
	''' </summary>
	<JsonProperty(PropertyName:="DateCreated", Required:=Required.AllowNull)> _
	Public Property DateCreated As Date = Date.UtcNow()
	''' <summary>
	''' (Currently not used)
	''' </summary>
	<JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.AllowNull)> _
	Public Property LastUpdatedDate As Date = Date.UtcNow()
	''' <summary>
	''' This property is populated with the current active sessions
	''' </summary>
	<JsonProperty(PropertyName:="Sessions", Required:=Required.AllowNull)> _
	Public Property Sessions As List(Of APIPointer) = New List(Of APIPointer)

	''' <summary>
	''' String version info
	''' </summary>
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)> _
	Public Property VersionStampHashString() As String = String.Empty
End Class
''' <summary>
''' Input for creating an authorization, checked in two layers. First, Required.Always makes
''' deserialization fail when UserID, ApplicationID, GrantType or IssueDate is missing or null.
''' Later, model validation applies the DataAnnotations rules, rejecting empty strings and lengths
''' over 36 characters for the IDs and 16 for GrantType. IssueDate is a non-nullable Date, so its
''' Required annotation never fails and only the JSON rule enforces it. Scope and ExpirationDate
''' carry no DataMember, so DataContract serialization skips them.
''' </summary>
<JsonObject(MemberSerialization.OptIn)> _
<System.Runtime.Serialization.DataContract()> _
Public Class APIAuthorizationCreate
	''' <summary>
	''' User entity ID
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<System.ComponentModel.DataAnnotations.StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	<JsonProperty(PropertyName:="UserID", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property UserID As String
	''' <summary>
	''' Application entity ID
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<System.ComponentModel.DataAnnotations.StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	<JsonProperty(PropertyName:="ApplicationID", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property ApplicationID As String
	''' <summary>
	''' Used for OAuth2 (i.e. authorization_code, refresh_token, client_credentials, etc.)
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<System.ComponentModel.DataAnnotations.StringLength(16, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	<JsonProperty(PropertyName:="GrantType", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property GrantType As String = String.Empty
	''' <summary>
	''' Collection of strings that contain access rights (i.e. Admin.View, Admin.Edit, Admin.Add, etc.)
	''' </summary>
	<JsonProperty(PropertyName:="Scope", Required:=Required.AllowNull)> _
	Public Property Scope As String = String.Empty
	''' <summary>
	''' Date token issued
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<JsonProperty(PropertyName:="IssueDate", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property IssueDate As Date = Date.UtcNow()
	''' <summary>
	''' Date token expires
	''' </summary>
	<JsonProperty(PropertyName:="ExpirationDate", Required:=Required.AllowNull)> _
	Public Property ExpirationDate As Date? = Nothing
End Class
''' <summary>
''' Input for changing an existing authorization. There is no UserID or ApplicationID here, so an
''' update cannot carry a new user or application. GrantType and IssueDate follow the same rules as
''' in APIAuthorizationCreate. VersionStampHashString must be present and non-empty, so a client has
''' to send back the value it received on the item.
''' </summary>
<JsonObject(MemberSerialization.OptIn)> _
<System.Runtime.Serialization.DataContract()> _
Public Class APIAuthorizationUpdate
	''' <summary>
	''' Used for OAuth2 (i.e. authorization_code, refresh_token, client_credentials, etc.)
	''' </summary>
	<System.ComponentModel.DataAnnotations.StringLength(16, ErrorMessage:="The data provided exceeds the maximum length allowed.")> _
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<JsonProperty(PropertyName:="GrantType", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property GrantType As String = String.Empty
	''' <summary>
	''' Collection of strings that contain access rights (i.e. Admin.View, Admin.Edit, Admin.Add, etc.)
	''' </summary>
	<JsonProperty(PropertyName:="Scope", Required:=Required.AllowNull)> _
	Public Property Scope As String = String.Empty
	''' <summary>
	''' Date token issued
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<JsonProperty(PropertyName:="IssueDate", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property IssueDate As Date = Date.UtcNow()
	''' <summary>
	''' Date token expires
	''' </summary>
	<JsonProperty(PropertyName:="ExpirationDate", Required:=Required.AllowNull)> _
	Public Property ExpirationDate As Date? = Nothing
	''' <summary>
	''' String version info
	''' </summary>
	<System.ComponentModel.DataAnnotations.Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")> _
	<JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)> _
	<System.Runtime.Serialization.DataMember(IsRequired:=True)> _
	Public Property VersionStampHashString() As String = String.Empty
End Class
