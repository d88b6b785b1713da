' Defines the JSON shapes for banner records exchanged by the API. APIBannerList and its subclass
' APIBannerItem describe banners that are returned, while APIBannerCreate and its subclass
' APIBannerUpdate describe incoming create and update bodies. Every class opts in to Json.NET
' serialization, so only properties with JsonProperty are read or written, and each Required
' setting decides whether a key may be missing or null. The write-side classes add DataAnnotations
' limits that model validation checks after deserialization, and the update class adds an ID and a
' version stamp to the create fields.
Imports Newtonsoft.Json

Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark.Crypto

Imports Zalbevio.Remark.Cloud.Licensing.Data

''' <summary>
''' Namespace that will hold classes required by the API implementation
''' </summary>
''' <summary>
''' Base class for APIBanner related classes
''' </summary>
''' <remarks>
''' This class can directly be serialised into JSON
''' </remarks>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIBannerList

    ''' <summary>
    ''' The parameterless constructor lets Json.NET create the instance before it fills the
    ''' properties.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Required.Always makes Json.NET reject input where ID is missing or null, and throw when it
    ''' serializes an instance whose ID is still Nothing, since ID has no initializer.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.Always)>
    Public Property ID() As String

    ''' <summary>
    ''' ProductID is the only product field that may be absent or null; ProductName and
    ''' ProductAbbreviation start as empty strings, so they satisfy Required.Always on output even
    ''' when unset.
    ''' </summary>
    <JsonProperty(PropertyName:="ProductID", Required:=Required.Default)>
    Public Property ProductID() As String
    <JsonProperty(PropertyName:="ProductName", Required:=Required.Always)>
    Public Property ProductName As String = String.Empty
    <JsonProperty(PropertyName:="ProductAbbreviation", Required:=Required.Always)>
    Public Property ProductAbbreviation As String = String.Empty

    <JsonProperty(PropertyName:="Title", Required:=Required.Always)>
    Public Property Title() As String
    <JsonProperty(PropertyName:="Message", Required:=Required.Always)>
    Public Property Message() As String
    ''' <summary>
    ''' When IsDismissable is absent from the JSON, the initializer leaves it True.
    ''' </summary>
    <JsonProperty(PropertyName:="IsDismissable", Required:=Required.Default)>
    Public Property IsDismissable() As Boolean = True

    <JsonProperty(PropertyName:="MinVersion", Required:=Required.Always)>
    Public Property MinVersion() As String
    <JsonProperty(PropertyName:="MaxVersion", Required:=Required.Always)>
    Public Property MaxVersion() As String

    ''' <summary>
    ''' Both dates are nullable and optional, so Nothing round-trips as a JSON null rather than a
    ''' default DateTime.
    ''' </summary>
    <JsonProperty(PropertyName:="StartDate", Required:=Required.Default)>
    Public Property StartDate() As DateTime? = Nothing
    <JsonProperty(PropertyName:="ExpirationDate", Required:=Required.Default)>
    Public Property ExpirationDate() As DateTime? = Nothing
    ''' <summary>
    ''' An omitted Type or LicenseMaintenance deserializes as 0.
    ''' </summary>
    <JsonProperty(PropertyName:="Type", Required:=Required.Default)>
    Public Property Type() As Int16
    ''' <summary>
    ''' The maintenance-relative values are Int16?, so they range from -32768 to 32767, and Nothing
    ''' means no value was supplied.
    ''' </summary>
    <JsonProperty(PropertyName:="StartDayRelativeToMaintenance", Required:=Required.Default)>
    Public Property StartDayRelativeToMaintenance() As Int16? = Nothing
    <JsonProperty(PropertyName:="NumberOfDaysRelativeToMaintenance", Required:=Required.Default)>
    Public Property NumberOfDaysRelativeToMaintenance() As Int16? = Nothing
    <JsonProperty(PropertyName:="LicenseMaintenance", Required:=Required.Default)>
    Public Property LicenseMaintenance() As Int16

    ''' <summary>
    ''' DateCreated and LastUpdatedDate are non-nullable, so they always have a value on output, but
    ''' incoming JSON must still contain both keys.
    ''' </summary>
    <JsonProperty(PropertyName:="DateCreated", Required:=Required.Always)>
    Public Property DateCreated() As DateTime
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.Always)>
    Public Property LastUpdatedDate() As DateTime

End Class


''' <summary>
''' Class used for Get single APIBanner item
''' </summary>
''' <remarks>
''' Inherits from APIBannerList and add the versionstamp
''' </remarks>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIBannerItem
    Inherits APIBannerList

    ''' <summary>
    ''' MyBase.New runs the list constructor and its initializers, such as IsDismissable = True,
    ''' before this class's own initializer.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' The version stamp is added only at the item level; it defaults to an empty string, so
    ''' serialization passes Required.Always unless it is set to Nothing.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    Public Property VersionStampHashString As String = String.Empty

End Class

''' <summary>
''' Base class for the Create/Update commands
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIBannerCreate

    ''' <summary>
    ''' Because the class is marked DataContract, DataContractSerializer handles only the DataMember
    ''' members (Title, Message and IsDismissable), while Json.NET uses every JsonProperty member.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' StringLength caps ProductID at 36 characters during validation; a null or missing ProductID
    ''' passes, because Required.Default allows it and StringLength ignores null.
    ''' </summary>
    <JsonProperty(PropertyName:="ProductID", Required:=Required.Default)>
    <StringLength(36, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property ProductID() As String = String.Empty

    ''' <summary>
    ''' DisallowNull lets the Title key be omitted, which keeps the empty-string initializer, but
    ''' rejects an explicit null; the Required attribute then fails validation on the empty string,
    ''' so a non-empty Title of at most 100 characters must be sent.
    ''' </summary>
    <JsonProperty(PropertyName:="Title", Required:=Required.DisallowNull)>
    <StringLength(100, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Title() As String = String.Empty
    ''' <summary>
    ''' Message follows the same presence rules as Title but has no length limit.
    ''' </summary>
    <JsonProperty(PropertyName:="Message", Required:=Required.DisallowNull)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property Message() As String = String.Empty
    ''' <summary>
    ''' IsDismissable is a non-nullable Boolean, so the Required attribute cannot fail; omitting it
    ''' keeps True, and DisallowNull rejects a JSON null.
    ''' </summary>
    <JsonProperty(PropertyName:="IsDismissable", Required:=Required.DisallowNull)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property IsDismissable() As Boolean = True

    ''' <summary>
    ''' Both version strings are optional and limited to 19 characters; their content is not checked
    ''' here.
    ''' </summary>
    <JsonProperty(PropertyName:="MinVersion", Required:=Required.Default)>
    <StringLength(19, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property MinVersion() As String = String.Empty
    <JsonProperty(PropertyName:="MaxVersion", Required:=Required.Default)>
    <StringLength(19, ErrorMessage:="The data provided exceeds the maximum length allowed.")>
    Public Property MaxVersion() As String = String.Empty

    ''' <summary>
    ''' These nullable members accept either null or absence, and they then stay Nothing.
    ''' </summary>
    <JsonProperty(PropertyName:="StartDate", Required:=Required.Default)>
    Public Property StartDate() As DateTime? = Nothing
    <JsonProperty(PropertyName:="ExpirationDate", Required:=Required.Default)>
    Public Property ExpirationDate() As DateTime? = Nothing
    <JsonProperty(PropertyName:="StartDayRelativeToMaintenance", Required:=Required.Default)>
    Public Property StartDayRelativeToMaintenance() As Int16? = Nothing
    <JsonProperty(PropertyName:="NumberOfDaysRelativeToMaintenance", Required:=Required.Default)>
    Public Property NumberOfDaysRelativeToMaintenance() As Int16? = Nothing

    ''' <summary>
    ''' When omitted, Type and LicenseMaintenance fall back to 0.
    ''' </summary>
    <JsonProperty(PropertyName:="Type", Required:=Required.Default)>
    Public Property Type() As Int16
    <JsonProperty(PropertyName:="LicenseMaintenance", Required:=Required.Default)>
    Public Property LicenseMaintenance() As Int16

End Class

''' <summary>
''' Class for the Update command APIBanner item
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIBannerUpdate
    Inherits APIBannerCreate

    ''' <summary>
    ''' The update class inherits every create field with its validation and adds the identity and
    ''' version stamp below.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Required.Always means an update body without an ID key, or with a null ID, fails
    ''' deserialization.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.Always)>
    Public Property ID() As String = String.Empty

    ''' <summary>
    ''' If this key is omitted, the stamp stays empty and fails Required validation, so a non-empty
    ''' stamp must be sent; DataMember also adds it to the three inherited DataContract members.
    ''' </summary>
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.DisallowNull)>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Value not specified for required data.")>
    <DataMember(IsRequired:=True)>
    Public Property VersionStampHashString As String = String.Empty

End Class
