' Defines the JSON shapes the web API exchanges for products, sessions, update files and
' single-value replies. Each class opts in to Json.NET serialization, so only members marked with
' JsonProperty are read or written. Product types form a read side (list, then item adding a
' version stamp) and a write side (create, then update adding a required version stamp). Json.NET
' enforces its Required settings while parsing. The DataAnnotations rules on the write-side types
' apply only when model validation runs on the bound object.
Imports Newtonsoft.Json
Imports System.Runtime.Serialization
Imports System.ComponentModel.DataAnnotations

#Region "Product"

''' <summary>
''' Represents a product.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
Public Class APIProductList

    ''' <summary>
    ''' Required.AllowNull means the key must appear in incoming JSON but may hold null. A missing
    ''' key makes Json.NET throw, and an explicit null replaces the String.Empty default with
    ''' Nothing.
    ''' </summary>
    <JsonProperty("ID", Required:=Required.AllowNull)>
    Public Property ID() As String = String.Empty

    <JsonProperty("ProductKey", Required:=Required.AllowNull)>
    Public Property ProductKey() As [String] = String.Empty

    <JsonProperty("Description")>
    Public Property Description() As [String] = String.Empty

    <JsonProperty("Name", Required:=Required.AllowNull)>
    Public Property Name() As [String] = String.Empty

    ''' <summary>
    ''' Json.NET writes the byte array as a base64 string and reads it back the same way; Nothing is
    ''' written as null.
    ''' </summary>
    <JsonProperty("Logo")>
    Public Property Logo() As Byte() = Nothing

    <JsonProperty("LogoType")>
    Public Property LogoType() As [String] = String.Empty

    <JsonProperty("DateCreated", Required:=Required.AllowNull)>
    Public Property DateCreated() As DateTime

    <JsonProperty("LastUpdatedDate", Required:=Required.AllowNull)>
    Public Property LastUpdatedDate() As DateTime

End Class

''' <summary>
''' Carries the same list fields plus the version stamp, which is the value APIProductUpdate demands
''' on writes.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
Public Class APIProductItem
    Inherits APIProductList

    <JsonProperty("VersionStampHashString", Required:=Required.AllowNull)>
    Public Property VersionStampHashString() As [String] = String.Empty

End Class

''' <summary>
''' When creating a product, you don't need to provide the ID, dates, or the hash object; just the required parameters of a product.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
<DataContract()>
Public Class APIProductCreate

    ''' <summary>
    ''' Name is checked twice. Json.NET rejects a missing or null key while parsing. Validation then
    ''' rejects an empty or whitespace-only value, or one over 50 characters, such as a 51-character
    ''' name.
    ''' </summary>
    <StringLength(50, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <JsonProperty("Name", Required:=Required.Always)>
    <DataMember(IsRequired:=True)>
    Public Property Name() As [String] = String.Empty

    ''' <summary>
    ''' Description has no Required or length rule, so any string passes, and a missing key keeps
    ''' String.Empty.
    ''' </summary>
    <JsonProperty("Description")>
    Public Property Description() As [String] = String.Empty

    ''' <summary>
    ''' Json.NET accepts a missing ProductKey and leaves String.Empty, which the Required rule then
    ''' rejects. A value must be 1 to 8 characters long, so "ABCDEFGH" passes and "ABCDEFGHI" fails.
    ''' </summary>
    <JsonProperty("ProductKey")>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <StringLength(8, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <DataMember(IsRequired:=True)>
    Public Property ProductKey() As [String] = String.Empty

    ''' <summary>
    ''' Logo and LogoType have no validation rules, so either may be left out of a create request.
    ''' </summary>
    <JsonProperty("Logo")>
    Public Property Logo() As Byte() = Nothing

    <JsonProperty("LogoType")>
    Public Property LogoType() As [String] = String.Empty

End Class

''' <summary>
''' Inherits the create rules for Name and ProductKey and adds the version stamp. The stamp must be
''' present and non-null for Json.NET and non-empty for validation, so a request without it fails
''' either parsing or validation.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
<DataContract()>
Public Class APIProductUpdate
    Inherits APIProductCreate

    ''' <summary>
    ''' Used to track concurrency.
    ''' </summary>
    <JsonProperty("VersionStampHashString", Required:=Required.Always)>
    <Required(ErrorMessage:="Value not specified for required data.", AllowEmptyStrings:=False)>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString() As [String] = String.Empty

End Class

#End Region

#Region "Session"

''' <summary>
''' UserID, ApplicationID, AuthorizationID and SourceAddress have no initializer, so in an object
''' built in code they start as Nothing rather than String.Empty.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
Public Class APISessionList

    <JsonProperty("ID", Required:=Required.AllowNull)>
    Public Property ID() As String = String.Empty

    <JsonProperty("UserID", Required:=Required.AllowNull)>
    Public Property UserID() As String

    <JsonProperty("ApplicationID", Required:=Required.AllowNull)>
    Public Property ApplicationID() As String

    <JsonProperty("AuthorizationID", Required:=Required.AllowNull)>
    Public Property AuthorizationID() As String

    <JsonProperty("SourceAddress")>
    Public Property SourceAddress() As String

    ''' <summary>
    ''' Being nullable, ExpirationDate accepts a JSON null and keeps Nothing when no value is set.
    ''' </summary>
    <JsonProperty("ExpirationDate", Required:=Required.AllowNull)>
    Public Property ExpirationDate() As DateTime? = Nothing

    ''' <summary>
    ''' DateTime.UtcNow is read as each instance is constructed, so a session built in code gets its
    ''' construction time in UTC. When parsing, the required key overwrites it.
    ''' </summary>
    <JsonProperty("DateCreated", Required:=Required.AllowNull)>
    Public Property DateCreated() As DateTime = DateTime.UtcNow

    <JsonProperty("LastUpdatedDate", Required:=Required.AllowNull)>
    Public Property LastUpdatedDate() As DateTime = DateTime.UtcNow

End Class

''' <summary>
''' Repeats every APISessionList field instead of inheriting them, and adds the version stamp. A
''' field change in one class must be copied to the other to keep their JSON alike.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
Public Class APISessionItem

    <JsonProperty("ID", Required:=Required.AllowNull)>
    Public Property ID() As String = String.Empty

    <JsonProperty("UserID", Required:=Required.AllowNull)>
    Public Property UserID() As String

    <JsonProperty("ApplicationID", Required:=Required.AllowNull)>
    Public Property ApplicationID() As String

    <JsonProperty("AuthorizationID", Required:=Required.AllowNull)>
    Public Property AuthorizationID() As String

    <JsonProperty("SourceAddress")>
    Public Property SourceAddress() As String

    <JsonProperty("ExpirationDate", Required:=Required.AllowNull)>
    Public Property ExpirationDate() As DateTime? = Nothing

    <JsonProperty("DateCreated", Required:=Required.AllowNull)>
    Public Property DateCreated() As DateTime = DateTime.UtcNow

    <JsonProperty("LastUpdatedDate", Required:=Required.AllowNull)>
    Public Property LastUpdatedDate() As DateTime = DateTime.UtcNow

    <JsonProperty("VersionStampHashString", Required:=Required.AllowNull)>
    Public Property VersionStampHashString() As [String] = String.Empty

End Class

#End Region

#Region "Shared"

''' <summary>
''' Used to send back descriptive text for status codes that are 3xx, 4xx, and 5xx.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
Public Class APIErrorMessage

    ''' <summary>
    ''' With no parameterless constructor, Json.NET creates the object through this one, matching
    ''' the Message parameter to the Message key by name.
    ''' </summary>
    Public Sub New(Message As String)
        Me.Message = Message
    End Sub

    <JsonProperty("Message")>
    Public Property Message() As String

End Class

''' <summary>
''' Used to send back strings to the caller. Used in conjunction with a status code of 2xx.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
Public Class APIStringItem

    ''' <summary>
    ''' Json.NET binds the Value key to this parameter when reading, because no parameterless
    ''' constructor exists.
    ''' </summary>
    Public Sub New(Value As String)
        Me.Value = Value
    End Sub

    <JsonProperty("Value")>
    Public Property Value() As String

End Class

''' <summary>
''' Used to send back Boolean values to the caller. Used in conjunction with a status code of 2xx.
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
Public Class APIBooleanItem

    ''' <summary>
    ''' As in APIStringItem, Json.NET fills Value through this constructor when reading JSON.
    ''' </summary>
    Public Sub New(Value As Boolean)
        Me.Value = Value
    End Sub

    <JsonProperty("Value")>
    Public Property Value() As Boolean

End Class

<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
<DataContract()>
Public Class APIPointer

    ''' <summary>
    ''' Validation caps ID at 36 characters, so a 37-character ID fails. PublicID and RelativeURI
    ''' carry no length rule.
    ''' </summary>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <JsonProperty("ID", Required:=Required.AllowNull)>
    Public Property ID() As String = String.Empty

    <JsonProperty("PublicID", Required:=Required.AllowNull)>
    Public Property PublicID() As String = String.Empty

    ''' <summary>
    ''' Name may be up to 255 characters; longer values fail validation, not parsing.
    ''' </summary>
    <StringLength(255, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <JsonProperty("Name", Required:=Required.AllowNull)>
    Public Property Name() As String = String.Empty

    <JsonProperty("RelativeURI", Required:=Required.AllowNull)>
    Public Property RelativeURI() As String = String.Empty

End Class

''' <summary>
''' Represents the list of updates for a particular application (and version of the application)
''' </summary>
<JsonObject(memberSerialization:=MemberSerialization.OptIn)>
Public Class APIUpdateList

    ''' <summary>
    ''' Name of an update (essentially the file name).
    ''' </summary>
    <JsonProperty("Name", Required:=Required.AllowNull)>
    Public Property Name() As String = String.Empty

    ''' <summary>
    ''' Size of the file.
    ''' </summary>
    <JsonProperty("Size", Required:=Required.AllowNull)>
    Public Property Size() As Int64

    ''' <summary>
    ''' Was the file signed.
    ''' </summary>
    <JsonProperty("ValidSignature", Required:=Required.AllowNull)>
    Public Property ValidSignature() As Boolean

End Class

#End Region
