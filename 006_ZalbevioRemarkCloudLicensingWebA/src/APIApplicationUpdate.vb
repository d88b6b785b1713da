Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark.Cloud.Licensing.Data

''' <summary>
''' Every Required.Always field must be sent on each update, including Name, GrantTypes, Type, the
''' four flags and VersionStampHashString. A partial body fails deserialization.
''' VersionStampHashString must also be non-empty and not whitespace. The Properties key must be
''' present but may be null. Properties carries no DataMember, so DataContract serializers skip it.
''' StringLength lets null through but counts characters otherwise.
''' </summary>
<Newtonsoft.Json.JsonObject(MemberSerialization:=Newtonsoft.Json.MemberSerialization.OptIn)>
<DataContract()> 'make it a data contract for use with JSON deserialization and WCF
Public Class APIApplicationUpdate
    ''' <summary>
    ''' Name required, cannot be null or len=0
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="Name")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property Name As String = String.Empty

    ''' <summary>
    ''' Allowed grant types
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="GrantTypes")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <StringLength(500, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property GrantTypes As String = String.Empty

    ''' <summary>
    ''' Application type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="Type")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <StringLength(16, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property Type As String = String.Empty


    ''' <summary>
    ''' No DataMember, so only Newtonsoft carries this value. There is no range attribute. -1 means
    ''' never expires, and 7200 is two hours. Nothing is a separate state from -1.
    ''' </summary>
    Private _TokenLifetimeSeconds As Nullable(Of Int32) = Nothing
    ''' <summary>
    ''' Access token lifetime in seconds, -1=never expires
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="TokenLifetimeSeconds")>
    Public Property TokenLifetimeSeconds As Nullable(Of Integer)
        Get
            Return _TokenLifetimeSeconds
        End Get
        Set(value As Nullable(Of Integer))
            ' Stored as given. Zero and negatives other than -1 are not rejected here.
            _TokenLifetimeSeconds = value   '-1 = No expiration
        End Set
    End Property

    ''' <summary>
    ''' Minutes, with no DataMember and no range attribute. -1 means no expiry, and 10080 is one
    ''' week.
    ''' </summary>
    Private _AuthorizationLifetimeMinutes As Nullable(Of Int32) = Nothing
    ''' <summary>
    ''' Authorization lifetime minutes, -1=never expires
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="AuthorizationLifetimeMinutes")>
    Public Property AuthorizationLifetimeMinutes As Nullable(Of Integer)
        Get
            Return _AuthorizationLifetimeMinutes
        End Get
        Set(value As Nullable(Of Integer))
            ' Stored as given, with no range check.
            _AuthorizationLifetimeMinutes = value   '-1 = No expiration
        End Set
    End Property


    ''' <summary>
    ''' The JSON must carry true or false. A null or missing key throws on read. Writing while this
    ''' is Nothing also throws, because Required.Always forbids null output.
    ''' </summary>
    Private _AllowRefreshTokens As Nullable(Of Boolean) = Nothing
    ''' <summary>
    ''' Can we request refresh tokens?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="AllowRefreshTokens", NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property AllowRefreshTokens As Nullable(Of Boolean)
        Get
            Return _AllowRefreshTokens
        End Get
        Set(value As Nullable(Of Boolean))
            _AllowRefreshTokens = value
        End Set
    End Property

    ''' <summary>
    ''' Same three-state rule as AllowRefreshTokens: it must be true or false in JSON, and a Nothing
    ''' value cannot be serialized.
    ''' </summary>
    Private _RequireScope As Nullable(Of Boolean) = Nothing
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="RequireScope", NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property RequireScope As Nullable(Of Boolean)
        Get
            Return _RequireScope
        End Get
        Set(value As Nullable(Of Boolean))
            ' Plain pass-through, with no validation of its own.
            _RequireScope = value
        End Set
    End Property

    ''' <summary>
    ''' Custom properties
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="Properties")>
    Public Property Properties As IDictionary(Of String, String) = New Dictionary(Of String, String)()  'define a default binding immediately to an empty dictionary so it is never nothing

    ''' <summary>
    ''' Is this application active / enabled?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="IsActive", NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property IsActive As Nullable(Of Boolean) = Nothing

    ''' <summary>
    ''' Can this app send notifications?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="CanSendNotifications", NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property CanSendNotifications As Nullable(Of Boolean) = Nothing

    ''' <summary>
    ''' Version Stamp
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="VersionStampHashString")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class
