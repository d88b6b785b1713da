' Defines the JSON shapes used for API authorizations and their sessions: a full authorization
' record, separate create and update bodies, and session list and detail records. Every class uses
' opt-in serialization, so only members that carry JsonProperty are read or written. Where a
' member uses Required.AllowNull, Newtonsoft requires the key to be present in incoming JSON but
' accepts null as its value. Required.Always also rejects null. The create and update bodies add
' data-annotation rules on top of these checks, so a request has to pass both.
Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models.Infrastructure

''' <summary>
''' A new instance sets IssueDate, DateCreated and LastUpdatedDate from separate reads of the UTC
''' clock, starts with an empty Sessions list, and leaves UserID and ApplicationID as Nothing.
''' </summary>
<JsonObjectAttribute(MemberSerialization:=MemberSerialization.OptIn)>
Public Class APIAuthorizationItem

    <JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)>
    Public Property ID As String = String.Empty

    <JsonProperty(PropertyName:="UserID", Required:=Required.AllowNull)>
    Public Property UserID As String

    <JsonProperty(PropertyName:="ApplicationID", Required:=Required.AllowNull)>
    Public Property ApplicationID As String

    <JsonProperty(PropertyName:="GrantType", Required:=Required.AllowNull)>
    Public Property GrantType As String = String.Empty

    <JsonProperty(PropertyName:="Scope", Required:=Required.AllowNull)>
    Public Property Scope As String = String.Empty

    <JsonProperty(PropertyName:="IssueDate", Required:=Required.AllowNull)>
    Public Property IssueDate As DateTime = DateTime.UtcNow

    <JsonProperty(PropertyName:="ExpirationDate", Required:=Required.AllowNull)>
    Public Property ExpirationDate As DateTime? = Nothing

    <JsonProperty(PropertyName:="DateCreated", Required:=Required.AllowNull)>
    Public Property DateCreated As DateTime = DateTime.UtcNow

    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.AllowNull)>
    Public Property LastUpdatedDate As DateTime = DateTime.UtcNow

    ''' <summary>
    ''' A JSON null is accepted here. Code that reads Sessions after deserialization therefore
    ''' cannot rely on getting the default empty list.
    ''' </summary>
    <JsonProperty(PropertyName:="Sessions", Required:=Required.AllowNull)>
    Public Property Sessions As List(Of APIPointer) = New List(Of APIPointer)

    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' Under a DataContract serializer only the members marked DataMember are included, which leaves
''' out Scope and ExpirationDate. Under Newtonsoft, the opt-in JsonProperty members are the ones
''' that count.
''' </summary>
<JsonObjectAttribute(MemberSerialization:=MemberSerialization.OptIn)>
<DataContract()>
Public Class APIAuthorizationCreate

    <JsonProperty(PropertyName:="UserID", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property UserID As String

    <JsonProperty(PropertyName:="ApplicationID", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property ApplicationID As String

    ''' <summary>
    ''' The default of String.Empty fails the Required check because AllowEmptyStrings is False, so
    ''' a caller must set this value. A 16-character value passes StringLength and a 17-character
    ''' value fails.
    ''' </summary>
    <JsonProperty(PropertyName:="GrantType", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <StringLength(16, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property GrantType As String = String.Empty

    <JsonProperty(PropertyName:="Scope", Required:=Required.AllowNull)>
    Public Property Scope As String = String.Empty

    ''' <summary>
    ''' Presence is enforced by Required.Always. A DateTime can never be Nothing, so the Required
    ''' annotation is satisfied by any value, including the constructor default.
    ''' </summary>
    <JsonProperty(PropertyName:="IssueDate", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property IssueDate As DateTime = DateTime.UtcNow

    <JsonProperty(PropertyName:="ExpirationDate", Required:=Required.AllowNull)>
    Public Property ExpirationDate As DateTime? = Nothing

End Class

''' <summary>
''' UserID and ApplicationID do not appear in this body. An update can therefore change only the
''' grant, scope, dates and version stamp fields.
''' </summary>
<JsonObjectAttribute(MemberSerialization:=MemberSerialization.OptIn)>
<DataContract()>
Public Class APIAuthorizationUpdate

    <JsonProperty(PropertyName:="GrantType", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <StringLength(16, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property GrantType As String = String.Empty

    <JsonProperty(PropertyName:="Scope", Required:=Required.AllowNull)>
    Public Property Scope As String = String.Empty

    <JsonProperty(PropertyName:="IssueDate", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property IssueDate As DateTime = DateTime.UtcNow

    <JsonProperty(PropertyName:="ExpirationDate", Required:=Required.AllowNull)>
    Public Property ExpirationDate As DateTime? = Nothing

    ''' <summary>
    ''' The empty default fails validation, so a request must supply a non-empty stamp.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' Holds session fields without a version stamp. APISessionItem adds the stamp, and the opt-in
''' JsonProperty members declared here are still serialized for the derived class.
''' </summary>
<JsonObjectAttribute(MemberSerialization:=MemberSerialization.OptIn)>
Public Class APISessionList

    <JsonProperty(PropertyName:="ID", Required:=Required.AllowNull)>
    Public Property ID As String = String.Empty

    <JsonProperty(PropertyName:="UserID", Required:=Required.AllowNull)>
    Public Property UserID As String

    <JsonProperty(PropertyName:="ApplicationID", Required:=Required.AllowNull)>
    Public Property ApplicationID As String

    <JsonProperty(PropertyName:="AuthorizationID", Required:=Required.AllowNull)>
    Public Property AuthorizationID As String

    ''' <summary>
    ''' With no Required setting, this key may be left out of incoming JSON entirely, unlike the
    ''' other members here.
    ''' </summary>
    <JsonProperty(PropertyName:="SourceAddress")>
    Public Property SourceAddress As String

    <JsonProperty(PropertyName:="ExpirationDate", Required:=Required.AllowNull)>
    Public Property ExpirationDate As DateTime? = Nothing

    <JsonProperty(PropertyName:="DateCreated", Required:=Required.AllowNull)>
    Public Property DateCreated As DateTime = DateTime.UtcNow

    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.AllowNull)>
    Public Property LastUpdatedDate As DateTime = DateTime.UtcNow

End Class

<JsonObjectAttribute(MemberSerialization:=MemberSerialization.OptIn)>
Public Class APISessionItem
    Inherits APISessionList

    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.AllowNull)>
    Public Property VersionStampHashString As String = String.Empty

End Class
