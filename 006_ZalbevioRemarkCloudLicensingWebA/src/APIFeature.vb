' Defines the JSON shapes for feature records. APIFeatureList and APIFeatureItem describe features
' returned by the API, and APIFeatureCreate and APIFeatureUpdate describe incoming write requests.
' Json.NET serializes only members with JsonProperty, and each Required setting controls whether a
' key may be missing or null. The write classes add DataAnnotations checks that model validation
' applies, and the update class extends the create fields with an ID and a version stamp.
Imports Newtonsoft.Json

Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark.Crypto


''' <summary>
''' Base class for APIFeature related classes
''' </summary>
''' <remarks>
'''  This class can be directly serialised into JSON
''' </remarks>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIFeatureList

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Nearly every output field is Required.Always; string members start as empty strings so they
    ''' can be written even when unset, and only Description may be missing or null in input.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.Always)>
    Public Property ID() As String = String.Empty

    <JsonProperty(PropertyName:="ProductID", Required:=Required.Always)>
    Public Property ProductID() As String = String.Empty
    <JsonProperty(PropertyName:="ProductName", Required:=Required.Always)>
    Public Property ProductName As String = String.Empty
    <JsonProperty(PropertyName:="ProductAbbreviation", Required:=Required.Always)>
    Public Property ProductAbbreviation As String = String.Empty

    ''' <summary>
    ''' FeatureNumber is an Integer, so it is never null on output, but incoming JSON must still
    ''' include it.
    ''' </summary>
    <JsonProperty(PropertyName:="FeatureNumber", Required:=Required.Always)>
    Public Property FeatureNumber() As Integer
    <JsonProperty(PropertyName:="Name", Required:=Required.Always)>
    Public Property Name() As String = String.Empty
    <JsonProperty(PropertyName:="Description", Required:=Required.Default)>
    Public Property Description() As String = String.Empty
    ''' <summary>
    ''' IsOn and IsStatic start as Nothing, and Required.Always makes Json.NET throw when it writes
    ''' a null, so both must be assigned before a list or item is serialized.
    ''' </summary>
    <JsonProperty(PropertyName:="IsOn", Required:=Required.Always)>
    Public Property IsOn() As Boolean? = Nothing
    <JsonProperty(PropertyName:="IsStatic", Required:=Required.Always)>
    Public Property IsStatic() As Boolean? = Nothing

    <JsonProperty(PropertyName:="DateCreated", Required:=Required.Always)>
    Public Property DateCreated() As DateTime
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.Always)>
    Public Property LastUpdatedDate() As DateTime

    ''' <summary>
    ''' Unlike in the banner classes, the version stamp sits in the list class, so list results
    ''' carry it too and APIFeatureItem adds no members.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' Class used for Get single APIFeature item
''' </summary>
''' <remarks>
''' Simply inherits from APIFeatureList.
''' The versionstamp is already added 1 level above in the hierarchy
''' </remarks>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIFeatureItem
    Inherits APIFeatureList

    ''' <summary>
    ''' MyBase.New runs the list constructor and its initializers; the item defines nothing further.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

End Class

''' <summary>
''' Base class for the Create/Update commands
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIFeatureCreate

    ''' <summary>
    ''' Every member except Description carries DataMember, so DataContractSerializer handles all
    ''' members but Description, while the JSON rules come from JsonProperty.
    ''' </summary>
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Unlike in the banner create class, ProductID is mandatory here: a JSON null is rejected at
    ''' deserialization, an empty or missing value fails Required validation, and a value over 36
    ''' characters fails StringLength.
    ''' </summary>
    <JsonProperty(PropertyName:="ProductID", Required:=Required.DisallowNull)>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property ProductID() As String = String.Empty

    ''' <summary>
    ''' FeatureNumber is a plain Integer, so the Required attribute always passes; an omitted key
    ''' leaves it 0, and only an explicit null is rejected.
    ''' </summary>
    <JsonProperty(PropertyName:="FeatureNumber", Required:=Required.DisallowNull)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property FeatureNumber() As Integer
    <JsonProperty(PropertyName:="Name", Required:=Required.DisallowNull)>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Name() As String = String.Empty
    ''' <summary>
    ''' Description is optional and capped at 255 characters; null passes the length check.
    ''' </summary>
    <JsonProperty(PropertyName:="Description", Required:=Required.Default)>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property Description() As String = String.Empty
    ''' <summary>
    ''' Because IsOn and IsStatic are Boolean?, omitting either key leaves Nothing and fails the
    ''' Required attribute; sending true or false satisfies it.
    ''' </summary>
    <JsonProperty(PropertyName:="IsOn", Required:=Required.DisallowNull)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property IsOn() As Boolean? = Nothing
    <JsonProperty(PropertyName:="IsStatic", Required:=Required.DisallowNull)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property IsStatic() As Boolean? = Nothing


End Class

''' <summary>
''' Class for the Update command APIFeature item
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIFeatureUpdate
    Inherits APIFeatureCreate

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Required.Always rejects an update that has no ID key or a null ID.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.Always)>
    Public Property ID() As String = String.Empty

    ''' <summary>
    ''' The stamp must be a non-empty string: DisallowNull rejects null at deserialization, and the
    ''' Required attribute rejects the empty default when the key is omitted.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.DisallowNull)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class
