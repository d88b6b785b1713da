Imports Zalbevio.Remark.Shared
Imports Newtonsoft.Json

''' <summary>
''' History entity. Log of historical events for Product and License.
''' </summary>
<Serializable()>
Public Class History
    Inherits RemarkEntityBase

    ''' <summary>
    ''' Holds enumerations that explain the type of event that is being logged in the audit history.
    ''' </summary>
    Public Enum HistoryType As Short

        ''' <summary>
        ''' Indicates that there is no history. 
        ''' </summary>
        Undefined

        ''' <summary>
        ''' Determine if software can run.
        ''' </summary>
        Check

        ''' <summary>
        ''' Download software.
        ''' </summary>
        Download

        ''' <summary>
        ''' Show time sensitive banner message to customer.
        ''' </summary>
        Banner

        ''' <summary>
        ''' Automatic activation.
        ''' </summary>
        Activate

        ''' <summary>
        ''' Manual activation.
        ''' </summary>
        ManualActivation
    End Enum

    ''' <summary>
    ''' Holds the reason why history was logged in the audit history.
    ''' </summary>
    Public Enum HistoryReasonType As Long

        ''' <summary>
        ''' No errors. Operation successful
        ''' </summary>
        None = 0

        ''' <summary>
        ''' Could be useful during alpha/beta testing to quickly identify that when an 
        ''' error occurs without knowledge or expectation. This can be triggered by 
        ''' unhandled exceptions in services layer for example.
        ''' </summary>
        UnknownError = 1

        ''' <summary>
        ''' License could not be accessed using specified Product ID.
        ''' </summary>
        ProductNotFound = 2

        ''' <summary>
        ''' License could not be accessed using specified Serial Number and/or Authorization Code.
        ''' </summary>
        LicenseNotFound = 4

        ''' <summary>
        ''' License was shut off by a software publisher.
        ''' </summary>
        LicenseExpired = 8

        ''' <summary>
        ''' License has been deactivated.
        ''' </summary>
        SoftwareDeactivated = 16

        ''' <summary>
        ''' All available activations have been used.
        ''' </summary>
        NoAvailableActivations = 32

        ''' <summary>
        ''' Feature maintenance has expired.
        ''' </summary>
        MaintenanceExpired = 64

        ''' <summary>
        ''' License is disabled and is blocked from automatic updates.
        ''' </summary>
        MaintenanceDisabled = 128
    End Enum

    ''' <summary>
    ''' Associates History with a License ID.
    ''' </summary>
    Public Overridable Property LicenseID As Guid

    ''' <summary>
    ''' Navigation references stay out of JSON. Only LicenseID and ProductID identify the
    ''' related records.
    ''' </summary>
    <JsonIgnore()>
    Public Overridable Property License As License = Nothing

    <JsonProperty(PropertyName:="ProductID")>
    Public Overridable Property ProductID As Guid

    <JsonIgnore()>
    Public Overridable Property Product As Product = Nothing

    <JsonProperty(PropertyName:="SerialNumber")>
    Public Overridable Property SerialNumber As String = Nothing

    ''' <summary>
    ''' Stored exactly as given, unlike License.AuthenticationCode, which drops hyphens. Remove
    ''' hyphens from this value before comparing it with a License's code.
    ''' </summary>
    <JsonProperty(PropertyName:="AuthenticationCode")>
    Public Overridable Property AuthenticationCode As String = Nothing

    <JsonProperty(PropertyName:="LicenseKey")>
    Public Overridable Property LicenseKey As String = Nothing

    <JsonProperty(PropertyName:="Fingerprint")>
    Public Overridable Property Fingerprint As String = Nothing

    <JsonProperty(PropertyName:="Version")>
    Public Overridable Property Version As String = Nothing

    <JsonProperty(PropertyName:="LatestVersion")>
    Public Overridable Property LatestVersion As String = Nothing

    ''' <summary>
    ''' Stored as assigned, while License passes its field of the same name through
    ''' StripDateTime first.
    ''' </summary>
    <JsonProperty(PropertyName:="MaintenanceExpirationDate")>
    Public Overridable Property MaintenanceExpirationDate As DateTime? = Nothing

    <JsonProperty(PropertyName:="ExpirationDate")>
    Public Overridable Property ExpirationDate As DateTime? = Nothing

    ''' <summary>
    ''' Defaults to True, so a record saved without setting it reads as a success. Nothing here
    ''' ties a False value to a nonzero ReasonType.
    ''' </summary>
    <JsonProperty(PropertyName:="IsSuccessful")>
    Public Overridable Property IsSuccessful As Boolean = True

    ''' <summary>
    ''' Kept as a Long rather than HistoryReasonType. Each nonzero member is a distinct bit, so
    ''' a sum of several reasons decodes uniquely. For example, MaintenanceExpired plus
    ''' MaintenanceDisabled is 64 + 128 = 192, which matches no single member. Zero means None.
    ''' </summary>
    <JsonProperty(PropertyName:="ReasonType")>
    Public Overridable Property ReasonType As Long

    <JsonProperty(PropertyName:="SourceAddress")>
    Public Overridable Property SourceAddress As String = Nothing

    ''' <summary>
    ''' Defaults to Undefined, the zero member, so a record whose event type is never set still
    ''' serializes with a valid HistoryType.
    ''' </summary>
    <JsonProperty(PropertyName:="Type")>
    Public Overridable Property Type As HistoryType = HistoryType.Undefined

    <JsonProperty(PropertyName:="OS")>
    Public Overridable Property OS As String = Nothing

    <JsonProperty(PropertyName:="IsRunningInVirtualEnvironment")>
    Public Overridable Property IsRunningInVirtualEnvironment As Boolean = False
End Class
