' Defines the request body for creating an application, read from JSON by Json.NET and checked
' with DataAnnotations model validation. Json.NET enforces key presence and nullability, and the
' DataAnnotations attributes then enforce non-empty values and maximum lengths. The text fields
' and the flags must arrive with real values. The secret, salt and lifetime keys must appear but
' may carry null.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark.Cloud.Licensing.Data

''' <summary>
''' With OptIn, only members marked JsonProperty are read or written. DataContract also exposes the
''' class to data-contract serializers, which see only members marked DataMember.
''' </summary>
<Newtonsoft.Json.JsonObject(MemberSerialization:=Newtonsoft.Json.MemberSerialization.OptIn)>
<DataContract()> 'make it a data contract for use with JSON deserialization and WCF
Public Class APIApplicationCreate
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
    ''' Json.NET accepts a null here as long as the key is present. The Required attribute with
    ''' AllowEmptyStrings True accepts an empty string but rejects Nothing, so a JSON null gets past
    ''' deserialization and then fails model validation. The empty-string default only survives on
    ''' instances built in code.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="Secret")>
    <Required(AllowEmptyStrings:=True, ErrorMessage:="Value not specified for required data.")>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=False)>
    Public Property Secret As String = String.Empty

    ''' <summary>
    ''' Follows the same presence, null and 255-character rules as Secret.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="SecretSalt")>
    <Required(AllowEmptyStrings:=True, ErrorMessage:="Value not specified for required data.")>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=False)>
    Public Property SecretSalt As String = String.Empty


    ''' <summary>
    ''' Starts as Nothing. The key must be present in JSON, but null is accepted. No DataAnnotations
    ''' or DataMember attribute applies, so any Int32 passes, including negatives other than -1.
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
            ' Stored unchanged with no range check, so the -1 marker and any other value pass
            ' straight through to callers.
            _TokenLifetimeSeconds = value   '-1 = No expiration
        End Set
    End Property

    ''' <summary>
    ''' Same rules as TokenLifetimeSeconds, but the unit is minutes.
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
            _AuthorizationLifetimeMinutes = value   '-1 = No expiration
        End Set
    End Property

    ''' <summary>
    ''' Nothing until deserialization sets it. Required.Always makes Json.NET throw if the key is
    ''' missing or null, and the Required attribute rejects Nothing during validation. After both
    ''' succeed, the field holds True or False.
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
    ''' Backing field for RequireScope; it keeps the same Nothing-until-set behaviour as the other
    ''' flags.
    ''' </summary>
    Private _RequireScope As Nullable(Of Boolean) = Nothing
    ''' <summary>
    ''' Uses the same presence and non-null rules as AllowRefreshTokens. NullValueHandling.Include
    ''' makes serialization of an unset instance write an explicit null instead of dropping the key.
    ''' </summary>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.Always, PropertyName:="RequireScope", NullValueHandling:=Newtonsoft.Json.NullValueHandling.Include)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property RequireScope As Nullable(Of Boolean)
        Get
            Return _RequireScope
        End Get
        Set(value As Nullable(Of Boolean))
            ' The setter does no conversion, so a Nothing assigned in code survives until model
            ' validation rejects it.
            _RequireScope = value
        End Set
    End Property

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

End Class
