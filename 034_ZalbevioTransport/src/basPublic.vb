''' <summary>
''' Gathers the assembly-wide Friend string constants: names for the send, compression, email, SMTP
''' and FTP configuration settings, plus delimiters, a file dialog filter and tag markers. The
''' module has no behavior, and every value is a compile-time constant.
''' </summary>
Module basPublic

#Region "Constants"

    ''' <summary>
    ''' A semicolon separates entries when several addresses share one string, so a value in the
    ''' form "first;second" holds two entries.
    ''' </summary>
    Friend Const EMAIL_ADDRESS_DELIMITER As String = ";"

    ' FTP Constants
    Friend Const FTP_PREFIX As String = "ftp://"

    'Zip constants
    Friend Const ZIP_EXTENSION As String = ".zip"

    ''' <summary>
    ''' Follows the Windows file dialog filter form "label|pattern": the text before the pipe is
    ''' what the dialog shows, and the text after it is the wildcard match.
    ''' </summary>
    Friend Const ALL_FILES_FILTER As String = "All files (*.*)|*.*"

    ' Configuration file node constants
    Friend Const CONFIG_NODE_NAME As String = "SendConfig"

    ' Send Files Node constants
    Friend Const SEND_FILES As String = "SendFiles"

    Friend Const PATTERN_FOLDER As String = "PatternFolder"
    Friend Const PATTERN_FILTER As String = "PatternFilter"

    ' Compression Node constants
    Friend Const COMPRESS_FILES As String = "ZipCompress"

    Friend Const SINGLE_FILE As String = "SingleZipFile"
    Friend Const SINGLE_FILE_NAME As String = "SingleZipFileName"

    Friend Const PASSWORD_PROTECT As String = "ZipEncrypt"
    Friend Const ZIP_PASSWORD As String = "ZipPassword"

    Friend Const DELETE_LOCAL As String = "DeleteLocalFiles"

    Friend Const SEND_FILE As String = "SendFile"

    ' Email constants
    Friend Const EMAIL_NODE_NAME As String = "EmailSettings"
    Friend Const ACTIVE_ATTRIBUTE As String = "Active"

    Friend Const EMAIL_TO_LIST As String = "EmailToList"
    Friend Const EMAIL_FROM As String = "EmailFrom"
    Friend Const EMAIL_SUBJECT As String = "EmailSubject"
    Friend Const EMAIL_BODY As String = "EmailBody"

    ' SMTP settings
    Friend Const SMTP_NODE_NAME As String = "SMTPSettings"

    Friend Const SMTP_SERVER As String = "Server"
    Friend Const SMTP_PORT As String = "Port"
    Friend Const SMTP_SSL As String = "SSL"
    Friend Const SMTP_DEFAULT_CREDENTIALS As String = "UseDefaultCredentials"
    Friend Const SMTP_USERNAME As String = "Username"
    Friend Const SMTP_PASSWORD As String = "Password"
    Friend Const SMTP_THROTTLE_RATE As String = "ThrottleRate"

    ' FTP constants
    Friend Const FTP_NODE_NAME As String = "FTPSettings"

    Friend Const FTP_SERVER_ADDRESS As String = "ServerAddress"
    Friend Const FTP_TARGET_DIRECTORY As String = "TargetDirectory"
    Friend Const FTP_USERNAME As String = "UserName"
    Friend Const FTP_PASSWORD As String = "Password"
    Friend Const FTP_TRANSFER_TYPE As String = "TransferType"
    Friend Const FTP_FILE_EXISTS As String = "FileExists"
    Friend Const FTP_USE_MAX_FILE_SIZE As String = "UseMaxFileSize"
    Friend Const FTP_MAX_FILE_SIZE As String = "MaxFileSize"
    Friend Const FTP_FILE_LOCK_TIMEOUT As String = "FileLockTimeout"

    ' Password Constants
    Friend Const TDES1 As String = "CHANGE01"
    Friend Const TDES2 As String = "CHANGE02"
    Friend Const TDES3 As String = "CHANGE03"

    Friend Const PASSWORD_ENCRYPT As String = "EncryptedPassword"
    ''' <summary>
    ''' "#text" is the name the .NET XML DOM gives to text nodes, so it can be compared with a
    ''' node's Name to pick out its text content.
    ''' </summary>
    Friend Const XML_TEXT As String = "#text"

    ' For sites property creation
    Friend Const SITE_ATTRIBUTE_DELIMITER As String = "<-@->"
    ''' <summary>
    ''' Both site markers are multi-character and differ in their middle character, so splitting a
    ''' string on one marker never cuts through the other.
    ''' </summary>
    Friend Const SITE_DELIMITER As String = "<-#->"

    ' Outlook
    Friend Const OUTLOOKAPPID As String = "Outlook.Application"

    ' Spell Checker
    Friend Const DEFAULT_MAIN_DICTIONARY As String = "US-English.dict"
    Friend Const DEFAULT_CUSTOM_DICTIONARY As String = "Custom.dict"

    ''' <summary>
    ''' The template element names are separate from the EmailSubject and EmailBody setting names,
    ''' so the two sets of names cannot be mixed up.
    ''' </summary>
    Friend Const EMAIL_TEMPLATE_XML_ELEMENT As String = "EmailTemplate"
    Friend Const EMAIL_TEMPLATE_BODY_XML_ELEMENT As String = "MessageBody"
    Friend Const EMAIL_TEMPLATE_SUBJECT_XML_ELEMENT As String = "MessageSubject"

    Friend Const PIPE_FORMAT_START_TAG As String = "["
    Friend Const PIPE_FORMAT_END_TAG As String = "]"

    ''' <summary>
    ''' The merge start tag begins with the same "[" as the pipe format start tag, so a plain search
    ''' for "[" also stops at the start of every merge tag.
    ''' </summary>
    Friend Const MERGE_START_TAG As String = "[+"
    Friend Const MERGE_END_TAG As String = "+]"

#End Region

End Module
