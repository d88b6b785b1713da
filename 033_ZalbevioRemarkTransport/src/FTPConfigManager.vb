Imports System.IO
Imports System.Xml
Imports Zalbevio.Remark.Transport.My.Resources

''' <summary>
''' Reads and writes the FTP utility's XML settings file: the logging flags under the root element,
''' and one FTPSite element per site under FTPSites. A site's user name and password are kept in a
''' Credentials element that XMLEncrypter encrypts; its key is kept in the site's Key element.
''' </summary>
''' <remarks>
''' &lt;Config&gt;&lt;LogErrors&gt;True&lt;/LogErrors&gt;...&lt;FTPSites&gt;&lt;FTPSite&gt;&lt;SiteID&gt;...&lt;/SiteID&gt;...
''' &lt;Key&gt;...&lt;/Key&gt;&lt;EncryptedData&gt;...&lt;/EncryptedData&gt;&lt;/FTPSite&gt;&lt;/FTPSites&gt;&lt;/Config&gt;
''' </remarks>
Public Class FTPConfigManager

#Region "Enumerations"

    ''' <summary>
    ''' Sites store the member name, Binary or ASCII, because CreateNewSite writes ToString.
    ''' ReadSite's Enum.Parse also accepts the number, so a stored "2" reads back as ASCII. A
    ''' lowercase "binary" fails the whole read.
    ''' </summary>
    Public Enum TransType
        Binary = 1
        ASCII = 2
    End Enum

    ''' <summary>
    ''' Stored and parsed by name like TransType. ReadValue makes FileExistsAction an element every
    ''' site must have.
    ''' </summary>
    Public Enum FileExistsAct
        Overwrite = 1
        DoNotUpload = 2
    End Enum

    ''' <summary>
    ''' RetryPeriod goes with RetryIntervalValue. A site with no RetryPeriod element keeps the
    ''' current value, which is Minutes by default.
    ''' </summary>
    Public Enum RetryTimeSpans
        Seconds = 1
        Minutes = 2
        Hours = 3
        Days = 4
    End Enum

    ''' <summary>
    ''' The start types of the upload service, numbered as the service control manager numbers them.
    ''' </summary>
    Public Enum StartupOption
        Automatic = 2
        Manual = 3
        Disabled = 4
    End Enum

#End Region

#Region "Class Scope Variables"

    ''' <summary>
    ''' The writer and the reader share these element names. FindSite looks for FTPSites/FTPSite at
    ''' any depth. CreateNewSite only looks for FTPSites directly under the root and adds one there
    ''' when it is absent.
    ''' </summary>
    Private Const SITES_NODE As String = "FTPSites"
    Private Const SITE_NODE As String = "FTPSite"
    Private Const CREDENTIALS_NODE As String = "Credentials"
    Private Const KEY_NODE As String = "Key"

    ''' <summary>
    ''' The path given to the constructors. ReadValue puts it in its error message, while the
    ''' methods that change the file take their own path.
    ''' </summary>
    Private sXMLConfigFile As String
    ''' <summary>
    ''' The two-argument constructor sets this before reading, so it holds the requested ID even
    ''' when ConfigOK ends up False.
    ''' </summary>
    Private sSiteID As String
    ''' <summary>
    ''' Holds the message of the latest failure from any method. A later success leaves it as it
    ''' was, so check the return value or ConfigOK before reading it.
    ''' </summary>
    Private sErrorMsg As String = String.Empty
    ''' <summary>
    ''' Only the file-reading constructors set this; after New() it stays False.
    ''' </summary>
    Private bConfigOK As Boolean

#End Region

#Region "Class Property Procedures"

    Public ReadOnly Property ConfigOK As Boolean
        Get
            Return bConfigOK
        End Get
    End Property

    Public ReadOnly Property ErrorMessage As String
        Get
            Return sErrorMsg
        End Get
    End Property

    Public Property XMLConfigFile As String
        Get
            Return sXMLConfigFile
        End Get
        Set(ByVal value As String)
            sXMLConfigFile = value
        End Set
    End Property

    ''' <summary>
    ''' The site read by New, or the one CreateNewSite added.
    ''' </summary>
    Public ReadOnly Property SiteID As String
        Get
            Return sSiteID
        End Get
    End Property

    ''' <summary>
    ''' These starting values are the fallbacks ReadSite keeps when a site has no such element.
    ''' ServerAddress, TransferType and FileExistsAction are the exceptions: they must be present.
    ''' </summary>
    Public Property Description As String = String.Empty
    Public Property SourceDirectory As String = String.Empty
    Public Property ServerAddress As String = String.Empty
    Public Property Username As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property TransferType As TransType = TransType.Binary
    Public Property TargetDirectory As String = String.Empty
    Public Property FileExistsAction As FileExistsAct = FileExistsAct.Overwrite
    ''' <summary>In MB; 0 means no limit.</summary>
    Public Property MaxFileSize As Double
    Public Property Active As Boolean = True
    ''' <summary>Count of one-second waits for the file lock.</summary>
    Public Property FileLockTimeOut As Short = 30
    ''' <summary>Seconds to wait before each upload.</summary>
    Public Property UploadDelay As Short
    Public Property UseRetries As Boolean
    Public Property RetryIntervalValue As Short = 5
    Public Property RetryPeriod As RetryTimeSpans = RetryTimeSpans.Minutes
    Public Property MaxRetries As Short = 3
    Public Property FileFilter As String = "*.*"

    ''' <summary>
    ''' Read from elements directly under the root. A missing or non-Boolean value keeps these
    ''' defaults.
    ''' </summary>
    Public Property LogErrors As Boolean = True
    Public Property LogMessages As Boolean
    Public Property LogServiceStatus As Boolean
    Public Property ThrowErrors As Boolean
    Public Property DirtyConfig As Boolean

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads the flags of the file; ConfigOK tells whether it could be read.
    ''' </summary>
    Public Sub New(ByVal sConfigFile As String)
        ' Any failure here, such as an empty path, a missing file or bad XML, is caught. It
        ' becomes ConfigOK False plus ErrorMessage instead of an exception.
        sXMLConfigFile = sConfigFile
        Try
            ReadFlags(LoadConfig(sConfigFile))
            bConfigOK = True
        Catch ex As Exception
            sErrorMsg = ex.Message
            bConfigOK = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads the flags and one site of the file; ConfigOK tells whether both could be read.
    ''' </summary>
    Public Sub New(ByVal sConfigFile As String, ByVal sSite As String)
        sXMLConfigFile = sConfigFile
        sSiteID = sSite
        Try
            Dim xdDoc As XmlDocument = LoadConfig(sConfigFile)
            ' Flags are read before the site. When the site read fails, the flags and any site
            ' properties read so far stay set, even though ConfigOK is False.
            ReadFlags(xdDoc)
            ReadSite(xdDoc, sSite)
            bConfigOK = True
        Catch ex As Exception
            sErrorMsg = ex.Message
            bConfigOK = False
        End Try
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Writes a file holding only the given root element. An existing file is kept unless
    ''' bOverwrite is True.
    ''' </summary>
    Public Function CreateBlankXMLFile(ByVal sFile As String, ByVal sRootNode As String, ByVal bOverwrite As Boolean) As Boolean
        Try
            If String.IsNullOrEmpty(sFile) OrElse String.IsNullOrEmpty(sRootNode) Then
                Throw New ArgumentException(resUIMessages.INVALID_XML_WRITE_PARAMS)
            End If
            ' An existing file counts as success without being opened, so its root is not checked
            ' against sRootNode.
            If File.Exists(sFile) AndAlso Not bOverwrite Then Return True

            Dim sDir As String = Path.GetDirectoryName(sFile)
            ' Creates any missing folders. A bare file name has no directory part and is written
            ' relative to the current directory.
            If Not String.IsNullOrEmpty(sDir) Then Directory.CreateDirectory(sDir)

            Dim xdDoc As New XmlDocument
            xdDoc.AppendChild(xdDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            xdDoc.AppendChild(xdDoc.CreateElement(sRootNode))
            xdDoc.Save(sFile)
            Return True
        Catch ex As Exception
            sErrorMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets one flag (LogErrors, LogMessages, LogServiceStatus, ThrowErrors) under the root element.
    ''' </summary>
    Public Function UpdateConfigFlag(ByVal sFile As String, ByVal sFlagName As String, ByVal bValue As Boolean) As Boolean
        Try
            Dim xdDoc As XmlDocument = LoadDocument(sFile)
            ' The flag element is created when it is missing. Boolean ToString writes True or
            ' False, which ReadBoolean's Boolean.TryParse reads back.
            SetChildValue(xdDoc, xdDoc.DocumentElement, sFlagName, bValue.ToString())
            xdDoc.Save(sFile)
            Return True
        Catch ex As Exception
            sErrorMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a site holding this object's settings under a new SiteID, with its credentials encrypted.
    ''' </summary>
    Public Function CreateNewSite(ByVal sFile As String) As Boolean
        Try
            Dim xdDoc As XmlDocument = LoadDocument(sFile)
            Dim xnSites As XmlNode = xdDoc.DocumentElement.SelectSingleNode(SITES_NODE)
            If xnSites Is Nothing Then xnSites = xdDoc.DocumentElement.AppendChild(xdDoc.CreateElement(SITES_NODE))

            ' Each call makes a new GUID, so calling twice with the same settings adds two
            ' separate sites.
            Dim sNewID As String = Guid.NewGuid().ToString()
            Dim xnSite As XmlElement = CType(xnSites.AppendChild(xdDoc.CreateElement(SITE_NODE)), XmlElement)
            SetChildValue(xdDoc, xnSite, "SiteID", sNewID)
            SetChildValue(xdDoc, xnSite, "Description", Description)
            SetChildValue(xdDoc, xnSite, "SourceDirectory", SourceDirectory)
            SetChildValue(xdDoc, xnSite, "ServerAddress", ServerAddress)
            SetChildValue(xdDoc, xnSite, "TransferType", TransferType.ToString())
            SetChildValue(xdDoc, xnSite, "TargetDirectory", TargetDirectory)
            SetChildValue(xdDoc, xnSite, "FileExistsAction", FileExistsAction.ToString())
            ' The invariant culture matches ReadSite's Double.Parse. So 2.5 is stored as "2.5",
            ' not "2,5", under a comma-decimal culture.
            SetChildValue(xdDoc, xnSite, "MaxFileSize", MaxFileSize.ToString(Globalization.CultureInfo.InvariantCulture))
            SetChildValue(xdDoc, xnSite, "Active", Active.ToString())
            SetChildValue(xdDoc, xnSite, "FileLockTimeOut", FileLockTimeOut.ToString())
            SetChildValue(xdDoc, xnSite, "UploadDelay", UploadDelay.ToString())
            SetChildValue(xdDoc, xnSite, "UseRetries", UseRetries.ToString())
            SetChildValue(xdDoc, xnSite, "RetryIntervalValue", RetryIntervalValue.ToString())
            SetChildValue(xdDoc, xnSite, "RetryPeriod", RetryPeriod.ToString())
            SetChildValue(xdDoc, xnSite, "MaxRetries", MaxRetries.ToString())
            SetChildValue(xdDoc, xnSite, "FileFilter", FileFilter)

            ' The Credentials element is placed inside the site before Encrypt runs. The encrypter
            ' reports failure only through ErrorMessage, and the check below turns that into an
            ' exception, so the file is not saved.
            Dim xnCredentials As XmlElement = xdDoc.CreateElement(CREDENTIALS_NODE)
            SetChildValue(xdDoc, xnCredentials, "Username", Username)
            SetChildValue(xdDoc, xnCredentials, "Password", Password)
            xnSite.AppendChild(xnCredentials)

            Dim oEncrypter As New XMLEncrypter
            oEncrypter.Encrypt(xdDoc, xnCredentials)
            If Not String.IsNullOrEmpty(oEncrypter.ErrorMessage) Then Throw New Exception(oEncrypter.ErrorMessage)
            ' The key is written after encryption, taken from the encrypter, into the site's Key
            ' element. ReadSite later hands it back to DecryptNodeValue.
            SetChildValue(xdDoc, xnSite, KEY_NODE, oEncrypter.XMLKey)

            xdDoc.Save(sFile)
            ' SiteID changes only after Save has succeeded.
            sSiteID = sNewID
            Return True
        Catch ex As Exception
            sErrorMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes a site from the file; False when it is not there.
    ''' </summary>
    Public Function DeleteSite(ByVal sFile As String, ByVal sSite As String) As Boolean
        Try
            Dim xdDoc As XmlDocument = LoadDocument(sFile)
            Dim xnSite As XmlNode = FindSite(xdDoc, sSite)
            ' A missing site sets a message and returns False without saving the file.
            If xnSite Is Nothing Then
                sErrorMsg = resUIMessages.MISSING_FTPSITE_ENTRY_ERRMSG
                Return False
            End If
            xnSite.ParentNode.RemoveChild(xnSite)
            xdDoc.Save(sFile)
            Return True
        Catch ex As Exception
            sErrorMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A sortable time stamp that is also safe in file names: 2024-03-05 14:07:09 gives 20240305140709.
    ''' </summary>
    Public Shared Function DateToString(ByVal dDate As Date) As String
        ' HH is the 24-hour clock, and the invariant culture fixes the digits and calendar, so
        ' text order equals time order.
        Return dDate.ToString("yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Sets an attribute of the node, adding it when it is missing.
    ''' </summary>
    Public Shared Sub UpdateXMLAttrib(ByVal xnNode As XmlNode, ByVal sAttribute As String, ByVal sValue As String, ByVal xdDoc As XmlDocument)
        Dim xaAttrib As XmlAttribute = xnNode.Attributes(sAttribute)
        If xaAttrib Is Nothing Then
            xaAttrib = xdDoc.CreateAttribute(sAttribute)
            xnNode.Attributes.Append(xaAttrib)
        End If
        xaAttrib.Value = sValue
    End Sub

#End Region

#Region "Private Methods"

    Private Shared Function LoadDocument(ByVal sFile As String) As XmlDocument
        If Not File.Exists(sFile) Then Throw New FileNotFoundException(resUIMessages.MISSING_FILE_ERR_MSG_PREFIX + sFile, sFile)
        Dim xdDoc As New XmlDocument
        xdDoc.Load(sFile)
        Return xdDoc
    End Function

    Private Function LoadConfig(ByVal sFile As String) As XmlDocument
        ' Checked first, so an empty path gives the parameter error rather than the missing-file
        ' one. LoadDocument alone skips this check.
        If String.IsNullOrEmpty(sFile) Then Throw New ArgumentException(resUIMessages.PARAMETER_ERROR)
        Return LoadDocument(sFile)
    End Function

    Private Shared Function FindSite(ByVal xdDoc As XmlDocument, ByVal sSite As String) As XmlNode
        ' Returns the first FTPSite whose SiteID text equals sSite. Sites without a SiteID child
        ' are skipped, and duplicates after the first are never reached.
        For Each xnSite As XmlNode In xdDoc.SelectNodes("//" + SITES_NODE + "/" + SITE_NODE)
            If xnSite("SiteID") IsNot Nothing AndAlso xnSite("SiteID").InnerText = sSite Then Return xnSite
        Next
        Return Nothing
    End Function

    Private Sub ReadFlags(ByVal xdDoc As XmlDocument)
        Dim xnRoot As XmlNode = xdDoc.DocumentElement
        ' Each flag passes its current value as the fallback. A missing element, or text such as
        ' "Yes" that Boolean.TryParse rejects, leaves the flag unchanged.
        LogErrors = ReadBoolean(xnRoot, "LogErrors", LogErrors)
        LogMessages = ReadBoolean(xnRoot, "LogMessages", LogMessages)
        LogServiceStatus = ReadBoolean(xnRoot, "LogServiceStatus", LogServiceStatus)
        ThrowErrors = ReadBoolean(xnRoot, "ThrowErrors", ThrowErrors)
        DirtyConfig = ReadBoolean(xnRoot, "DirtyConfig", DirtyConfig)
    End Sub

    Private Sub ReadSite(ByVal xdDoc As XmlDocument, ByVal sSite As String)
        ' A file without FTPSites gets its own message rather than the missing-site one.
        If xdDoc.SelectSingleNode("//" + SITES_NODE) Is Nothing Then Throw New Exception(resUIMessages.MISSING_FTPSITES_NODE_ERRMSG)
        Dim xnSite As XmlNode = FindSite(xdDoc, sSite)
        If xnSite Is Nothing Then Throw New Exception(resUIMessages.MISSING_FTPSITE_ENTRY_ERRMSG)

        Description = ReadText(xnSite, "Description", Description)
        SourceDirectory = ReadText(xnSite, "SourceDirectory", SourceDirectory)
        ' ReadValue throws when the element is absent, while ReadText falls back to its default.
        ' An element that is present but empty returns "" rather than the default, so an empty
        ' MaxFileSize makes Double.Parse throw.
        ServerAddress = ReadValue(xnSite, "ServerAddress")
        TransferType = CType([Enum].Parse(GetType(TransType), ReadValue(xnSite, "TransferType")), TransType)
        TargetDirectory = ReadText(xnSite, "TargetDirectory", TargetDirectory)
        FileExistsAction = CType([Enum].Parse(GetType(FileExistsAct), ReadValue(xnSite, "FileExistsAction")), FileExistsAct)
        MaxFileSize = Double.Parse(ReadText(xnSite, "MaxFileSize", "0"), Globalization.CultureInfo.InvariantCulture)
        Active = ReadBoolean(xnSite, "Active", Active)
        ' Short.Parse uses the current culture and throws on values beyond 32767. For example,
        ' 40000 fails the whole read and sets ConfigOK False.
        FileLockTimeOut = Short.Parse(ReadText(xnSite, "FileLockTimeOut", FileLockTimeOut.ToString()))
        UploadDelay = Short.Parse(ReadText(xnSite, "UploadDelay", UploadDelay.ToString()))
        UseRetries = ReadBoolean(xnSite, "UseRetries", UseRetries)
        RetryIntervalValue = Short.Parse(ReadText(xnSite, "RetryIntervalValue", RetryIntervalValue.ToString()))
        ' Unlike TransferType, a missing RetryPeriod keeps the current value. Enum.Parse is still
        ' case-sensitive on names.
        RetryPeriod = CType([Enum].Parse(GetType(RetryTimeSpans), ReadText(xnSite, "RetryPeriod", RetryPeriod.ToString())), RetryTimeSpans)
        MaxRetries = Short.Parse(ReadText(xnSite, "MaxRetries", MaxRetries.ToString()))
        FileFilter = ReadText(xnSite, "FileFilter", FileFilter)

        ' The credentials are decrypted in this copy of the file only; the file keeps them encrypted.
        If xnSite(CREDENTIALS_NODE) Is Nothing Then
            Dim oEncrypter As New XMLEncrypter
            ' Runs only when the site holds no plain Credentials element. The element must exist
            ' afterwards; otherwise the encrypter's message becomes the error.
            oEncrypter.DecryptNodeValue(xdDoc, sSite, ReadText(xnSite, KEY_NODE, String.Empty), CREDENTIALS_NODE, True)
            If xnSite(CREDENTIALS_NODE) Is Nothing Then Throw New Exception(oEncrypter.ErrorMessage)
        End If
        ' Missing Username or Password children give empty text.
        Username = ReadText(xnSite(CREDENTIALS_NODE), "Username", String.Empty)
        Password = ReadText(xnSite(CREDENTIALS_NODE), "Password", String.Empty)
    End Sub

    ''' <summary>
    ''' A setting the job can't do without: a missing node is a configuration error.
    ''' </summary>
    Private Function ReadValue(ByVal xnParent As XmlNode, ByVal sName As String) As String
        ' The message names both the missing element and the config file path.
        If xnParent(sName) Is Nothing Then Throw New Exception(String.Format(resUIMessages.NODE_NOT_FOUND_ERR_MSG, sName, sXMLConfigFile))
        Return xnParent(sName).InnerText
    End Function

    Private Shared Function ReadText(ByVal xnParent As XmlNode, ByVal sName As String, ByVal sDefault As String) As String
        ' Falls back only when the element is absent; an empty element yields an empty string.
        If xnParent(sName) Is Nothing Then Return sDefault
        Return xnParent(sName).InnerText
    End Function

    Private Shared Function ReadBoolean(ByVal xnParent As XmlNode, ByVal sName As String, ByVal bDefault As Boolean) As Boolean
        Dim bValue As Boolean
        If Boolean.TryParse(ReadText(xnParent, sName, String.Empty), bValue) Then Return bValue
        Return bDefault
    End Function

    Private Shared Sub SetChildValue(ByVal xdDoc As XmlDocument, ByVal xnParent As XmlNode, ByVal sName As String, ByVal sValue As String)
        Dim xnChild As XmlNode = xnParent(sName)
        ' xnParent(sName) is the first child element of that name, so when several exist only that
        ' one is updated. A Nothing value is stored as empty text.
        If xnChild Is Nothing Then xnChild = xnParent.AppendChild(xdDoc.CreateElement(sName))
        xnChild.InnerText = If(sValue, String.Empty)
    End Sub

#End Region

End Class
