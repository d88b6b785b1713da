Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class resUIMessages
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Transport.resUIMessages", GetType(resUIMessages).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property ASCII() As String
            Get
                Return ResourceManager.GetString("ASCII", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BINARY() As String
            Get
                Return ResourceManager.GetString("BINARY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CANCEL_BUTTON() As String
            Get
                Return ResourceManager.GetString("CANCEL_BUTTON", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CANCEL_EMAIL() As String
            Get
                Return ResourceManager.GetString("CANCEL_EMAIL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CANCEL_EMAIL_PROMPT() As String
            Get
                Return ResourceManager.GetString("CANCEL_EMAIL_PROMPT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CANCEL_SMTP() As String
            Get
                Return ResourceManager.GetString("CANCEL_SMTP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CANCEL_SMTP_PROMPT() As String
            Get
                Return ResourceManager.GetString("CANCEL_SMTP_PROMPT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CLOSE_PROMPT() As String
            Get
                Return ResourceManager.GetString("CLOSE_PROMPT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CLOSE_WIZARD() As String
            Get
                Return ResourceManager.GetString("CLOSE_WIZARD", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property COMBO_BIND_ERRMSG_HEADER() As String
            Get
                Return ResourceManager.GetString("COMBO_BIND_ERRMSG_HEADER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property COMBO_BIND_ERRMSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("COMBO_BIND_ERRMSG_PREFIX", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CONFIG_FILE_FILTER() As String
            Get
                Return ResourceManager.GetString("CONFIG_FILE_FILTER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DELETE_EMAIL_TEMPLATE_PROMPT() As String
            Get
                Return ResourceManager.GetString("DELETE_EMAIL_TEMPLATE_PROMPT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DELETE_FTP_SITE() As String
            Get
                Return ResourceManager.GetString("DELETE_FTP_SITE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DELETE_FTP_SITE_TITLE() As String
            Get
                Return ResourceManager.GetString("DELETE_FTP_SITE_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DELETE_LOCAL_FAILED() As String
            Get
                Return ResourceManager.GetString("DELETE_LOCAL_FAILED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DONOTUPLOAD() As String
            Get
                Return ResourceManager.GetString("DONOTUPLOAD", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EMAIL_BODY() As String
            Get
                Return ResourceManager.GetString("EMAIL_BODY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EMAIL_MESSAGE_PREVIEW() As String
            Get
                Return ResourceManager.GetString("EMAIL_MESSAGE_PREVIEW", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EMAIL_MESSAGE_PREVIEW_SUBTITLE() As String
            Get
                Return ResourceManager.GetString("EMAIL_MESSAGE_PREVIEW_SUBTITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EMAIL_MESSAGE_SUBTITLE() As String
            Get
                Return ResourceManager.GetString("EMAIL_MESSAGE_SUBTITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EMAIL_MESSAGE_TITLE() As String
            Get
                Return ResourceManager.GetString("EMAIL_MESSAGE_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EMAIL_SETTINGS_SUBTITLE() As String
            Get
                Return ResourceManager.GetString("EMAIL_SETTINGS_SUBTITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EMAIL_SETTINGS_TITLE() As String
            Get
                Return ResourceManager.GetString("EMAIL_SETTINGS_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FILES_SUBTITLE_DISABLED() As String
            Get
                Return ResourceManager.GetString("FILES_SUBTITLE_DISABLED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FILES_SUBTITLE_ENABLED() As String
            Get
                Return ResourceManager.GetString("FILES_SUBTITLE_ENABLED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FILES_TITLE() As String
            Get
                Return ResourceManager.GetString("FILES_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_ADVANCED_SUBTITLE() As String
            Get
                Return ResourceManager.GetString("FTP_ADVANCED_SUBTITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_ADVANCED_TITLE() As String
            Get
                Return ResourceManager.GetString("FTP_ADVANCED_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_BASIC_SUBTITLE() As String
            Get
                Return ResourceManager.GetString("FTP_BASIC_SUBTITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_BASIC_TITLE() As String
            Get
                Return ResourceManager.GetString("FTP_BASIC_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_TEST_CONNECTION() As String
            Get
                Return ResourceManager.GetString("FTP_TEST_CONNECTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_TEST_CONNECTION_FAILED() As String
            Get
                Return ResourceManager.GetString("FTP_TEST_CONNECTION_FAILED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_TEST_CONNECTION_NO_DELETE() As String
            Get
                Return ResourceManager.GetString("FTP_TEST_CONNECTION_NO_DELETE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_TEST_CONNECTION_NO_WRITE() As String
            Get
                Return ResourceManager.GetString("FTP_TEST_CONNECTION_NO_WRITE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FTP_TEST_CONNECTION_SUCCESSFUL() As String
            Get
                Return ResourceManager.GetString("FTP_TEST_CONNECTION_SUCCESSFUL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_EMAIL_SUBJECT() As String
            Get
                Return ResourceManager.GetString("INVALID_EMAIL_SUBJECT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_EMAIL_SUBJECT_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_EMAIL_SUBJECT_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_EMAIL_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_EMAIL_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_FORM() As String
            Get
                Return ResourceManager.GetString("INVALID_FORM", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_FROM_EMAIL() As String
            Get
                Return ResourceManager.GetString("INVALID_FROM_EMAIL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_IPADDRESS() As String
            Get
                Return ResourceManager.GetString("INVALID_IPADDRESS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_IPADDRESS_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_IPADDRESS_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_PARAM_RCVD() As String
            Get
                Return ResourceManager.GetString("INVALID_PARAM_RCVD", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_RECIPIENT_EMAIL() As String
            Get
                Return ResourceManager.GetString("INVALID_RECIPIENT_EMAIL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_SEND_FILE() As String
            Get
                Return ResourceManager.GetString("INVALID_SEND_FILE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_SEND_FILE_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_SEND_FILE_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_SMTP_PORT() As String
            Get
                Return ResourceManager.GetString("INVALID_SMTP_PORT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_SMTP_PORT_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_SMTP_PORT_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_SMTP_SERVER() As String
            Get
                Return ResourceManager.GetString("INVALID_SMTP_SERVER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_SMTP_SERVER_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_SMTP_SERVER_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_TARGET_DIR() As String
            Get
                Return ResourceManager.GetString("INVALID_TARGET_DIR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_TARGET_DIR_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_TARGET_DIR_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_TO_EMAIL() As String
            Get
                Return ResourceManager.GetString("INVALID_TO_EMAIL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_ZIP_FILE() As String
            Get
                Return ResourceManager.GetString("INVALID_ZIP_FILE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_ZIP_FILE_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_ZIP_FILE_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_ZIP_PASSWORD() As String
            Get
                Return ResourceManager.GetString("INVALID_ZIP_PASSWORD", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property INVALID_ZIP_PASSWORD_TITLE() As String
            Get
                Return ResourceManager.GetString("INVALID_ZIP_PASSWORD_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LOAD_CONFIG_SUCCESS() As String
            Get
                Return ResourceManager.GetString("LOAD_CONFIG_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LOAD_CONFIG_SUCCESS_TITLE() As String
            Get
                Return ResourceManager.GetString("LOAD_CONFIG_SUCCESS_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MISSING_SEND_FILES() As String
            Get
                Return ResourceManager.GetString("MISSING_SEND_FILES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NO_SEND_FILES() As String
            Get
                Return ResourceManager.GetString("NO_SEND_FILES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NO_SEND_FILES_TITLE() As String
            Get
                Return ResourceManager.GetString("NO_SEND_FILES_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NO_SEND_TYPES() As String
            Get
                Return ResourceManager.GetString("NO_SEND_TYPES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NO_SEND_TYPES_TITLE() As String
            Get
                Return ResourceManager.GetString("NO_SEND_TYPES_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NOT_AUTHENTICATED() As String
            Get
                Return ResourceManager.GetString("NOT_AUTHENTICATED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OK_BUTTON() As String
            Get
                Return ResourceManager.GetString("OK_BUTTON", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OPEN_CONFIG_TITLE() As String
            Get
                Return ResourceManager.GetString("OPEN_CONFIG_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OVERWRITE() As String
            Get
                Return ResourceManager.GetString("OVERWRITE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PASSWORD_WITHOUT_USERNAME() As String
            Get
                Return ResourceManager.GetString("PASSWORD_WITHOUT_USERNAME", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PATTERN_FOLDER_BROWSE_TITLE() As String
            Get
                Return ResourceManager.GetString("PATTERN_FOLDER_BROWSE_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property REMARK_SENDER_NAME() As String
            Get
                Return ResourceManager.GetString("REMARK_SENDER_NAME", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SAVE_CONFIG_PROMPT() As String
            Get
                Return ResourceManager.GetString("SAVE_CONFIG_PROMPT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SAVE_CONFIG_PROMPT_TITLE() As String
            Get
                Return ResourceManager.GetString("SAVE_CONFIG_PROMPT_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SAVE_CONFIG_SUCCESS() As String
            Get
                Return ResourceManager.GetString("SAVE_CONFIG_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SAVE_CONFIG_TITLE() As String
            Get
                Return ResourceManager.GetString("SAVE_CONFIG_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SEND_BUTTON() As String
            Get
                Return ResourceManager.GetString("SEND_BUTTON", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SITE_ALREADY_EXISTS() As String
            Get
                Return ResourceManager.GetString("SITE_ALREADY_EXISTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SITE_ALREADY_EXISTS_TITLE() As String
            Get
                Return ResourceManager.GetString("SITE_ALREADY_EXISTS_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SOURCE_DIRECTORY_RQD() As String
            Get
                Return ResourceManager.GetString("SOURCE_DIRECTORY_RQD", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TYPES_SUBTITLE() As String
            Get
                Return ResourceManager.GetString("TYPES_SUBTITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TYPES_TITLE() As String
            Get
                Return ResourceManager.GetString("TYPES_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UPLOAD_PROBLEMS() As String
            Get
                Return ResourceManager.GetString("UPLOAD_PROBLEMS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property USERNAME_IS_REQUIRED() As String
            Get
                Return ResourceManager.GetString("USERNAME_IS_REQUIRED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property USERNAME_IS_REQUIRED_TITLE() As String
            Get
                Return ResourceManager.GetString("USERNAME_IS_REQUIRED_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WIZARD_NAME() As String
            Get
                Return ResourceManager.GetString("WIZARD_NAME", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
