Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark.Cloud.Licensing.Data

''' <summary>
''' Only members marked JsonProperty are serialized. Every property is Required.AllowNull, so each
''' key must be present when reading, though values may be null. UserID and ApplicationID start as
''' Nothing, while the other strings start empty. A null ExpirationDate means the authorization
''' never expires. IssueDate, DateCreated and LastUpdatedDate default to the UTC time at
''' construction. Each is read from the clock separately, so they can differ by a few ticks. Because
''' DateTime cannot hold null, a JSON null in those three fails conversion.
''' </summary>
<Newtonsoft.Json.JsonObject(MemberSerialization:=Newtonsoft.Json.MemberSerialization.OptIn)>
Public Class APIAuthorizationList 'note we don't use the DataContractAttribute because that prevents passivity on property binding, plus JsonObject is faster
    ''' <summary>
    ''' Get/set the Authorization ID (GUKey)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="ID")>
    Public Property ID As String = String.Empty

    ''' <summary>
    ''' Get/set the user ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="UserID")>
    Public Property UserID As String

    ''' <summary>
    ''' Get/set the application ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="ApplicationID")>
    Public Property ApplicationID As String

    ''' <summary>
    ''' Get/set the authorization grant type used
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="GrantType")>
    Public Property GrantType As String = String.Empty

    ''' <summary>
    ''' Get/set the authorized scope (comma separated list of features?) (optional)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="Scope")>
    Public Property Scope As String = String.Empty

    ''' <summary>
    ''' Get/set the issue date (UTC)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="IssueDate")>
    Public Property IssueDate As DateTime = DateTime.UtcNow

    ''' <summary>
    ''' Get/set the expiration date (UTC). Use a null value to indicate it never expires.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="ExpirationDate")>
    Public Property ExpirationDate As Nullable(Of DateTime) = Nothing

    ''' <summary>
    ''' Get/set the date created (UTC)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="DateCreated")>
    Public Property DateCreated As DateTime = DateTime.UtcNow

    ''' <summary>
    ''' Get/set the last updated date (UTC)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Newtonsoft.Json.JsonProperty(required:=Newtonsoft.Json.Required.AllowNull, PropertyName:="LastUpdatedDate")>
    Public Property LastUpdatedDate As DateTime = DateTime.UtcNow

End Class
