' Four Json.NET opt-in payload classes. APIHistoryList and its subclass APIHistoryItem carry no
' validation attributes. APIHistoryCreate and its subclass APIHistoryUpdate carry data-annotation
' limits. Because of OptIn, only members tagged JsonProperty are read or written. Json.NET
' enforces presence and null rules while deserializing. Annotation validation, when run, then
' enforces non-blank and maximum-length rules on the populated object.
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json
Imports System.Runtime.Serialization

<JsonObject(MemberSerialization.OptIn)>
Public Class APIHistoryList

    ''' <summary>
    ''' AllowNull means the key must appear in incoming JSON, though its value may be null. Keys
    ''' tagged with a bare JsonProperty may be omitted, leaving the String.Empty default.
    ''' </summary>
    <JsonProperty(Required:=Required.AllowNull)>
    Public Property ID As String = String.Empty

    <JsonProperty()>
    Public Property ProductID As String = String.Empty

    <JsonProperty(Required:=Required.AllowNull)>
    Public Property ProductName As String = String.Empty

    <JsonProperty()>
    Public Property LicenseID As String = String.Empty

    <JsonProperty(Required:=Required.AllowNull)>
    Public Property SerialNumber As String = String.Empty

    <JsonProperty(Required:=Required.AllowNull)>
    Public Property AuthenticationCode As String = String.Empty

    <JsonProperty()>
    Public Property LicenseKey As String = String.Empty

    <JsonProperty()>
    Public Property Version As String = String.Empty

    <JsonProperty()>
    Public Property LatestVersion As String = String.Empty

    ''' <summary>
    ''' Nullable, so an omitted value stays Nothing instead of becoming a default date or False,
    ''' keeping "not supplied" distinct from a real value.
    ''' </summary>
    <JsonProperty()>
    Public Property ExpirationDate As Date? = Nothing

    <JsonProperty()>
    Public Property IsSuccessful As Boolean? = Nothing

    <JsonProperty()>
    Public Property SourceAddress As String = String.Empty

    <JsonProperty(Required:=Required.AllowNull)>
    Public Property Type As String = String.Empty

    <JsonProperty()>
    Public Property OS As String = String.Empty

    <JsonProperty(Required:=Required.AllowNull)>
    Public Property DateCreated As DateTime

    <JsonProperty(Required:=Required.AllowNull)>
    Public Property LastUpdatedDate As DateTime

End Class

''' <summary>
''' Same fields as APIHistoryList plus VersionStampHashString, whose key must also be present in
''' incoming JSON but may be null.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIHistoryItem
    Inherits APIHistoryList

    <JsonProperty(Required:=Required.AllowNull)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' With the data-contract serializer, only the four DataMember-marked members take part; Json.NET
''' goes by the JsonProperty marks instead.
''' </summary>
<DataContract>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIHistoryCreate

    ''' <summary>
    ''' Json.NET throws if the key is missing or null. The Required annotation also rejects blank
    ''' text, and StringLength caps it at 36 characters, so a 37-character ID fails validation.
    ''' </summary>
    <JsonProperty(Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property ProductID As String = String.Empty

    ''' <summary>
    ''' StringLength sets only a maximum; null or empty passes, so an omitted LicenseID stays valid.
    ''' </summary>
    <JsonProperty()>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property LicenseID As String = String.Empty

    <JsonProperty(Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <StringLength(9, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property SerialNumber As String = String.Empty

    <JsonProperty(Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <StringLength(39, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property AuthenticationCode As String = String.Empty

    <JsonProperty()>
    <StringLength(19, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property LicenseKey As String = String.Empty

    <JsonProperty()>
    <StringLength(20, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property Version As String = String.Empty

    <JsonProperty()>
    <StringLength(20, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property LatestVersion As String = String.Empty

    <JsonProperty()>
    Public Property ExpirationDate As Date? = Nothing

    <JsonProperty()>
    Public Property IsSuccessful As Boolean? = Nothing

    <JsonProperty()>
    <StringLength(50, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property SourceAddress As String = String.Empty

    ''' <summary>
    ''' Json.NET accepts null here as long as the key is present, but that null then fails the
    ''' Required annotation. So {"Type": null} deserializes yet does not validate, while a missing
    ''' Type key throws.
    ''' </summary>
    <JsonProperty(Required:=Required.AllowNull)>
    <DataMember(IsRequired:=True)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    Public Property Type As String = String.Empty

    <JsonProperty()>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property OS As String = String.Empty

End Class

<DataContract>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIHistoryUpdate
    Inherits APIHistoryCreate

    ''' <summary>
    ''' Adds a version stamp that must be present, non-null and non-blank to every APIHistoryCreate
    ''' rule, with no length cap.
    ''' </summary>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <JsonProperty(Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class
