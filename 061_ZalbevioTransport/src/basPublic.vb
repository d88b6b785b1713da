Friend Module basPublic
    Friend Const clsDelimiter As String = ";"
    Friend Const _FTP As String = "ftp://"
	Friend Const _ZIP As String = ".zip"
    ''' <summary>
    ''' Follows the Windows Forms FileDialog.Filter format: the display text, a pipe, then the
    ''' wildcard pattern.
    ''' </summary>
    Friend Const ALL_FILES_FILTER As String = "All files (*.*)|*.*"

    '<SendConfig>
    '  <SendFiles>
    '     <PatternFolder>
    '     <PatternFilter>
    '     <ZipCompress>True/False</ZipCompress>
    '     <SingleZipFile Active="False">
    '       <SingleZipFileName></SingleZipFileName>
    '     </SingleZipFile>
    '     <ZipEncrypt Active="False">
    '      <ZipPassword>
    '     </ZipEncrypt>
    '     <DeleteLocalFiles>True/False</DeleteLocalFiles>
    '  </SendFiles>
    '  <SendFile>
    '    <EmailSettings Active="True/False">
    '     <EmailToList></EmailToList>
    '     <EmailFrom></EmailFrom>
    '     <EmailSubject>Order Reconciliation</EmailSubject>
    '     <EmailBody>Files</EmailBody>
    '    </EmailSettings>
    '    <SMTPSettings Active="True/False">
    '     <Server></Server>
    '     <Port>25</Port>
    '     <SSL>True</SSL>
    '     <UseDefaultCredentials>True</UseDefaultCredentials>
    '     <Username></Username>
    '     <Password></Password>
    '     <ThrottleRate>100</ThrottleRate>
    '    </SMTPSettings>
    '    <FTPSettings Active="True/False">
    '     <ServerAddress></ServerAddress>
    '     <TargetDirectory></TargetDirectory>
    '     <UserName></UserName>
    '     <Password></Password>
    '     <TransferType>0</TransferType>
    '     <FileExists>Overwrite</FileExists>
    '     <UseMaxFileSize>True</UseMaxFileSize>
    '     <MaxFileSize>5</MaxFileSize>
    '     <FileLockTimeout>5</FileLockTimeout>
    '    </FTPSettings>
    '  </SendFile>
    '</SendConfig>

    Friend Const cSendConfig As String = "SendConfig"
    Friend Const cSendFiles As String = "SendFiles"

    Friend Const cPatternFolder As String = "PatternFolder"
    Friend Const cPatternFilter As String = "PatternFilter"
    Friend Const cZipCompress As String = "ZipCompress"
    Friend Const cSingleZipFile As String = "SingleZipFile"
    Friend Const cSingleZipFileName As String = "SingleZipFileName"
    Friend Const cZipEncrypt As String = "ZipEncrypt"
    Friend Const cZipPassword As String = "ZipPassword"
    Friend Const cDeleteLocalFiles As String = "DeleteLocalFiles"

    Friend Const cSendFile As String = "SendFile"
    Friend Const cEmailSettings As String = "EmailSettings"
    ''' <summary>
    ''' An attribute name, not an element. In the sample it appears on SingleZipFile, ZipEncrypt,
    ''' EmailSettings, SMTPSettings and FTPSettings.
    ''' </summary>
    Friend Const cActive As String = "Active"
    Friend Const cEmailToList As String = "EmailToList"
    Friend Const cEmailFrom As String = "EmailFrom"
    Friend Const cEmailSubject As String = "EmailSubject"
    Friend Const cEmailBody As String = "EmailBody"


    Friend Const cSMTPSettings As String = "SMTPSettings"
    Friend Const cServer As String = "Server"
    Friend Const cPort As String = "Port"
    Friend Const cSSL As String = "SSL"
    Friend Const cUseDefaultCredentials As String = "UseDefaultCredentials"
    ''' <summary>
    ''' XML names are case-sensitive, so "Username" here and "UserName" in cFTPUserName match
    ''' different elements: the first matches the SMTP element in the sample and the second matches
    ''' the FTP element.
    ''' </summary>
    Friend Const cUsername As String = "Username"
    Friend Const cPassword As String = "Password"
    Friend Const cThrottleRate As String = "ThrottleRate"


    Friend Const cFTPSettings As String = "FTPSettings"
    Friend Const cServerAddress As String = "ServerAddress"
    Friend Const cTargetDirectory As String = "TargetDirectory"
    Friend Const cFTPUserName As String = "UserName"
    ''' <summary>
    ''' Has the same text as cPassword. The sample uses this name under both SMTPSettings and
    ''' FTPSettings, so the two constants are interchangeable as strings.
    ''' </summary>
    Friend Const cPasswordNode As String = "Password"
    Friend Const cTransferType As String = "TransferType"
    Friend Const cFileExists As String = "FileExists"
    Friend Const cUseMaxFileSize As String = "UseMaxFileSize"
    Friend Const cMaxFileSize As String = "MaxFileSize"
    Friend Const cFileLockTimeout As String = "FileLockTimeout"

    Friend Const cKO4Key As String = "KEY4XXXX"
    Friend Const cKO5Key As String = "KEY5XXXX"
    Friend Const cKO6Key As String = "KEY6XXXX"
    Friend Const cEncryptedPassword As String = "EncryptedPassword"
    ''' <summary>
    ''' This is the name the XML DOM gives text nodes (XmlText.Name), so it identifies a node's text
    ''' child rather than an element.
    ''' </summary>
    Friend Const cNodeText As String = "#text"

    ''' <summary>
    ''' Two distinct multi-character separators. Unlike clsDelimiter, they do not break a split when
    ''' a value contains a semicolon.
    ''' </summary>
    Friend Const cMultiDelim1 As String = "<-@->"
    Friend Const cMultiDelim2 As String = "<-#->"

    Friend Const cOutlook As String = "Outlook.Application"

    Friend Const ccUSEnglishDictName As String = "US-English.dict"
    Friend Const ccCustomDictName As String = "Custom.dict"
    
End Module
