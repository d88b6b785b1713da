Imports Zalbevio.Remark.Shared

''' <summary>
''' Product Entity. Anything that a customer can purchase.
''' </summary>
<Serializable()>
   Public Class Product
       Inherits RemarkEntityBase

       ''' <summary>
       ''' Format for Product logo.
       ''' </summary>
       Public Enum LogoFormat As Short

		''' <summary>
		''' JPG.
		''' </summary>
		JPG

		''' <summary>
		''' PNG.
		''' </summary>
		PNG

		''' <summary>
		''' GIF.
		''' </summary>
		GIF
	End Enum

       ''' <summary>
       ''' Constructor.
       ''' </summary>
       Public Sub New()
           ' Every collection starts as an empty list rather than Nothing, so a new Product can
           ' be enumerated or added to straight away. The setters stay public, so any of these
           ' lists can still be replaced later, including with Nothing.
           Features = New [List](Of Feature)()
           Versions = New [List](Of Version)()
           ' License.Product is marked JsonIgnore and only its ProductID goes into JSON.
           ' Serializing a License therefore never writes its Product or loops back through this
           ' list.
           Licenses = New [List](Of License)()
           ' License holds its own Activations list, and nothing in either class keeps the two
           ' lists in step.
           Activations = New [List](Of Activation)()
           Banners = New [List](Of Banner)()
           ' History records point to both a Product and a License by ID, and both classes hold a
           ' History list. Nothing here keeps those lists consistent with each other.
           History = New [List](Of History)()
           LicenseKeys = New [List](Of LicenseKey)()
       End Sub

       ''' <summary>
       ''' Name of product used as friendly name in Remark Admin UI.
       ''' </summary>
       Public Overridable Property Name As String = Nothing

       ''' <summary>
       ''' Abbreviation of product used in auditing.
       ''' </summary>
       Public Overridable Property Abbreviation As String = Nothing

       ''' <summary>
       ''' Free form text that the licensing service does not interpret.
       ''' </summary>
       Public Overridable Property Description As String = Nothing

       ''' <summary>
       ''' Product Key assigned to customer when signing up for a perpetual license. Should be UUId.
       ''' </summary>
       Public Overridable Property ProductKey As String = Nothing

       ''' <summary>
       ''' The DisplayOrder specifies the order to display a product version. Multiple versions can have the same
       ''' </summary>
       Public Overridable Property DisplayOrder As Integer

       ''' <summary>
       ''' When creating a new License the, the serial number assigned will start with the SerialNumberPrefix if specified.
       ''' </summary>
       Public Overridable Property SerialNumberPrefix As String = Nothing


       ''' <summary>
       ''' When creating a new License the, the serial number assigned will start with the DefaultSerialNumber if specified.
       ''' </summary>
       Public Overridable Property DefaultSerialNumber As String = Nothing


       ''' <summary>
       ''' Default maintenance subscription length (in days) for this product.
       ''' </summary>
       Public Overridable Property DefaultMaintenanceSubscriptionLength As Long


       ''' <summary>
       ''' Maximum number of days between customer online confirmations for sub-products Licensing Signatures.
       ''' </summary>
       Public Overridable Property DefaultMaxDaysBetweenConfirmations As Integer


       ''' <summary>
       ''' Logo image for this product, to be displayed when software is being launched
       ''' </summary>
       Public Overridable Property Logo As Byte() = Nothing

       ''' <summary>
       ''' Type of logo
       ''' </summary>
       Public Overridable Property LogoType As LogoFormat = LogoFormat.JPG

       ''' <summary>
       ''' Specifies what type of licensing protocol (and hence licensing file) to give to customer for this product
       ''' </summary>
       Public Overridable Property LicensingProtocol As LicensingProtocol = LicensingProtocol.RLAv1

       ''' <summary>
       ''' List of features that this protocol supports
       ''' </summary>
       Public Overridable Property Features As IList(Of Feature)

       ''' <summary>
       ''' Version number assigned to specific packages of the product. NOt to be confused with physical file XML versioning.
       ''' More than correlateing one ProductVersion to many Licenses, a Product has many ProductVersions.
       ''' So we can Patch, to a spesific Version instead of having to Patch ALL Licenses.
       ''' </summary>
       Public Overridable Property Versions As IList(Of Version)

       ''' <summary>
       ''' List of licenses that pertains to this product.
       ''' Should return the most recent LatestLicense tied to this Product
       ''' Months down the line, you only want to actively deal with a current License.
       ''' All previous licenses can exist IList(of Licenses), although returning those can get crazy fast of an Actual IList.
       ''' </summary>
       Public Overridable Property Licenses As IList(Of License)

       ''' <summary>
       ''' List of Activations tied to a specific product.
       ''' </summary>
       Public Overridable Property Activations As IList(Of Activation)

       ''' <summary>
       ''' All of the Banners tied to a specific product.
       ''' </summary>
       Public Overridable Property Banners As IList(Of Banner)

       ''' <summary>
       ''' History of Product
       ''' </summary>
       Public Overridable Property History As IList(Of History)

       ''' <summary>
       ''' Purchased License Keys for this Product
       ''' </summary>
       Public Overridable Property LicenseKeys As IList(Of LicenseKey)
   End Class
