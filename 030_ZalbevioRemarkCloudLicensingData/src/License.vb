Imports Zalbevio.Remark.Shared
Imports Newtonsoft.Json


''' <summary>
''' A license is a record that holds information regarding the protection process or part of the protection process. 
''' When you activate the protected software, the software protection system will send a request to the licensing server for an 
''' activation. It will do this by passing back from the protected software, the voucher it has been given. This voucher will 
''' contain identifying information, and any changes that have been noted within the protected software based on user input or 
''' past usage. Even if you don't create any changes to the license, one will be generated for each request from the protected 
''' software to verify the product.
''' Licenses can be synchronized with the cloud to cache the license data locally for faster subsequent runs. This is determined by the 
''' task options that are set for the product, and you can use policies to designate based on a variable which tasks to run, and what 
''' options to set.
''' You can also archive a license, or have one automatically archive itself based on events. The archive process is not standard, as it does 
''' not have the ability to reset the user data. To do this, you will have to use the tasks to obfuscate the user data and then archive the license.
''' </summary>
<Serializable()>
Public Class License
    Inherits RemarkEntityBase

    ''' <summary>
    ''' Backing fields are needed because the setters below change the value before storing it.
    ''' </summary>
    Private _AuthenticationCode As String = Nothing
    Private _MaintenanceExpirationDate As DateTime? = Nothing

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
        History = New List(Of History)()
        LicenseHistory = New List(Of LicenseHistory)()
        Activations = New List(Of Activation)()
    End Sub

    ''' <summary>
    ''' Later, after the VoucherCrudV2 Refactor, the ProductID will finally become the Product's ID.
    ''' Then, We'll be able to actually psuedo-relate the Product to the License and vice versa.
    ''' </summary>
    <JsonProperty(PropertyName:="ProductID")>
    Public Overridable Property ProductID As Guid

    ''' <summary>
    ''' Left out of JSON, so only ProductID crosses the wire. A deserialized License has Product
    ''' = Nothing until something assigns it.
    ''' </summary>
    <JsonIgnore()>
    Public Overridable Property Product As Product = Nothing

    <JsonProperty(PropertyName:="ProductVersion")>
    Public Overridable Property ProductVersion As String = Nothing

    <JsonProperty(PropertyName:="SerialNumber")>
    Public Overridable Property SerialNumber As String = Nothing

    <JsonProperty(PropertyName:="AuthenticationCode")>
    Public Overridable Property AuthenticationCode As String
        Get
            Return _AuthenticationCode
        End Get
        Set(value As String)
            ' Hyphens are removed on every assignment, including JSON deserialization, so
            ' "AB12-CD34" is stored as "AB12CD34". Nothing and empty strings are kept as
            ' given. Other separators such as spaces are not touched, so a lookup must strip
            ' hyphens the same way for codes to match.
            _AuthenticationCode = If(Not String.IsNullOrEmpty(value), value.Replace("-", String.Empty), value)
        End Set
    End Property

    <JsonProperty(PropertyName:="LicenseKey")>
    Public Overridable Property LicenseKey As String = Nothing

    <JsonProperty(PropertyName:="FeatureType")>
    Public Overridable Property FeatureType As Long

    <JsonProperty(PropertyName:="MaintenanceExpirationDate")>
    Public Overridable Property MaintenanceExpirationDate As DateTime?
        Get
            Return _MaintenanceExpirationDate
        End Get
        Set(value As DateTime?)
            ' Every assignment, including one made by JSON deserialization, passes through
            ' StripDateTime. ExpirationDate and SaleDate have no such step and are stored
            ' exactly as assigned.
            _MaintenanceExpirationDate = StripDateTime(value)
        End Set
    End Property

    <JsonProperty(PropertyName:="ExpirationDate")>
    Public Overridable Property ExpirationDate As DateTime?

    <JsonProperty(PropertyName:="IsMaintenanceDisabled")>
    Public Overridable Property IsMaintenanceDisabled As Boolean

    <JsonProperty(PropertyName:="IsAccessUnlimited")>
    Public Overridable Property IsAccessUnlimited As Boolean

    <JsonProperty(PropertyName:="NewSerial")>
    Public Overridable Property NewSerial As String = Nothing

    ''' <summary>
    ''' Unlike AuthenticationCode, this value keeps any hyphens it is given.
    ''' </summary>
    <JsonProperty(PropertyName:="NewAuthentication")>
    Public Overridable Property NewAuthentication As String = Nothing

    <JsonProperty(PropertyName:="Type")>
    Public Overridable Property Type As LicenseType = LicenseType.NotSpecified

    <JsonProperty(PropertyName:="Company")>
    Public Overridable Property Company As String = Nothing

    <JsonProperty(PropertyName:="Customer")>
    Public Overridable Property Customer As String = Nothing

    <JsonProperty(PropertyName:="Reseller")>
    Public Overridable Property Reseller As String = Nothing

    ''' <summary>
    ''' This is a stored count, separate from Activations.Count, and this class does nothing to
    ''' keep the two equal.
    ''' </summary>
    <JsonProperty(PropertyName:="ActivationCount")>
    Public Overridable Property ActivationCount As Integer

    <JsonProperty(PropertyName:="SaleDate")>
    Public Overridable Property SaleDate As DateTime? = Nothing


    ''' <summary>
    ''' added 1/20/2022
    ''' </summary>
    Public Overridable Property MaxDaysBetweenConfirmations As Integer

    Public Overridable Property History As IList(Of History)
    Public Overridable Property LicenseHistory As IList(Of LicenseHistory)
    Public Overridable Property Activations As IList(Of Activation)
End Class
