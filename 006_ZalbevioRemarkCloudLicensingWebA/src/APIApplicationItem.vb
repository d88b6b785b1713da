Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark.Cloud.Licensing.Data

''' <summary>
''' Only members marked JsonProperty reach JSON, so the private backing fields are never written or
''' read. Every property here is Required.AllowNull: when reading, each key must be present in the
''' JSON, but its value may be null. A missing key makes Newtonsoft throw a
''' JsonSerializationException.
''' </summary>
<Newtonsoft.Json.JsonObject(MemberSerialization:=Newtonsoft.Json.MemberSerialization.OptIn)>
Public Class APIApplicationItem 'note we don't use the DataContractAttribute because that prevents passivity on property binding, plus JsonObject is faster
    ''' <summary>
    ''' Application unique ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="ID")>
    Public Property ID As String = String.Empty

    ''' <summary>
    ''' Application name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="Name")>
    Public Property Name As String = String.Empty

    ''' <summary>
    ''' Allowed grant types
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="GrantTypes")>
    Public Property GrantTypes As String = String.Empty

    ''' <summary>
    ''' Holds seconds, so 3600 is one hour. -1 means the token never expires. Nothing is a separate
    ''' state and is not the same as -1. Int32 tops out at 2,147,483,647 seconds, about 68 years.
    ''' </summary>
    Private _TokenLifetimeSeconds As Nullable(Of Int32)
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
            ' There is no range check, so 0 or values below -1 are stored as given.
            _TokenLifetimeSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' Application type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="Type")>
    Public Property Type As String = String.Empty

    ''' <summary>
    ''' Holds minutes, so 1440 is one day. -1 means the authorization never expires. Nothing is
    ''' separate from -1. The Int32 limit is about 4,085 years of minutes.
    ''' </summary>
    Private _AuthorizationLifetimeMinutes As Nullable(Of Int32)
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
            ' Plain pass-through with no range check.
            _AuthorizationLifetimeMinutes = value   '-1 = No expiration
        End Set
    End Property

    ''' <summary>
    ''' Nothing is a third state, separate from False. Callers must decide how to treat it.
    ''' </summary>
    Private _AllowRefreshTokens As Nullable(Of Boolean) = Nothing
    ''' <summary>
    ''' Can we request refresh tokens?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="AllowRefreshTokens")>
    Public Property AllowRefreshTokens As Nullable(Of Boolean)
        Get
            Return _AllowRefreshTokens
        End Get
        Set(value As Nullable(Of Boolean))
            _AllowRefreshTokens = value
        End Set
    End Property

    ''' <summary>
    ''' Same three-state rule as AllowRefreshTokens: Nothing is not False.
    ''' </summary>
    Private _RequireScope As Nullable(Of Boolean) = Nothing
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="RequireScope")>
    Public Property RequireScope As Nullable(Of Boolean)
        Get
            Return _RequireScope
        End Get
        Set(value As Nullable(Of Boolean))
            _RequireScope = value
        End Set
    End Property

    ''' <summary>
    ''' Stamped with UTC time when the object is built, and replaced by any deserialized value.
    ''' DateTime cannot hold null, so a JSON null here fails conversion even though the key rule
    ''' allows null.
    ''' </summary>
    Private _DateCreated As DateTime = DateTime.UtcNow
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="DateCreated")>
    Public Property DateCreated As DateTime
        Get
            Return _DateCreated
        End Get
        Set(value As DateTime)
            _DateCreated = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the clock separately from DateCreated, so a new instance can show the two stamps a
    ''' few ticks apart.
    ''' </summary>
    Private _LastUpdatedDate As DateTime = DateTime.UtcNow
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="LastUpdatedDate")>
    Public Property LastUpdatedDate As DateTime
        Get
            Return _LastUpdatedDate
        End Get
        Set(value As DateTime)
            _LastUpdatedDate = value
        End Set
    End Property

    ''' <summary>
    ''' Is this application active / enabled?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="IsActive")>
    Public Property IsActive As Nullable(Of Boolean) = Nothing

    ''' <summary>
    ''' Can this app send notifications?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="CanSendNotifications")>
    Public Property CanSendNotifications As Nullable(Of Boolean) = Nothing

    ''' <summary>
    ''' Version Stamp
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="VersionStampHashString")>
    Public Property VersionStampHashString As String = String.Empty

End Class
