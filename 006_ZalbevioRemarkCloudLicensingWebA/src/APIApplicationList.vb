''' <summary>
''' This class defines the Application object for use by the Licensing API functions
''' </summary>
<Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)>
Public Class APIApplicationList

    ''' <summary>
    ''' gets or sets the ID for the record
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("ID", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property ID() As String = String.Empty

    ''' <summary>
    ''' gets or sets the name for the Application
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("Name", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property Name() As String = String.Empty

    ''' <summary>
    ''' A comma-delimited list of the grant types the Application supports; the values should be 'password' and/or 'client_credentials'
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("GrantTypes", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property GrantTypes() As String = String.Empty

    ''' <summary>
    ''' Defines the number of seconds the app's tokens are valid for 
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("TokenLifetimeSeconds", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property TokenLifetimeSeconds() As Integer?

    ''' <summary>
    ''' Currently set to confidential (requires a secret to be supplied when generating a token)
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("Type", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property Type() As String = String.Empty

    ''' <summary>
    ''' Defines the number of minutes the authorization code is valid for 
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("AuthorizationLifetimeMinutes", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property AuthorizationLifetimeMinutes() As Integer?

    ''' <summary>
    ''' Indicates if allows refresh tokens generated/supported.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("AllowRefreshTokens", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property AllowRefreshTokens() As Boolean?

    ''' <summary>
    ''' Indicates the developer must define scopes for the app.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("RequireScope", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property RequireScope() As Boolean?

    ''' <summary>
    ''' Every property in this class uses AllowNull, so each key must appear in the JSON, though
    ''' its value may be null. For this non-nullable DateTime a null value cannot be converted
    ''' and fails deserialization.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("DateCreated", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property DateCreated() As DateTime = DateTime.UtcNow

    ''' <summary>
    ''' The UtcNow initializer holds the construction time. Deserialized JSON always replaces
    ''' it, so it only remains on objects built in code.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("LastUpdatedDate", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property LastUpdatedDate() As DateTime = DateTime.UtcNow

    ''' <summary>
    ''' A JSON null leaves the flag as Nothing. Code reading it must handle three states: True,
    ''' False and unset.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("IsActive", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property IsActive() As Boolean?

    ''' <summary>
    ''' Notifications are not yet supported.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("CanSendNotifications", Required:=Newtonsoft.Json.Required.AllowNull)> _
    Public Property CanSendNotifications() As Boolean?

End Class
