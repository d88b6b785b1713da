Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class for the dialogs' messages (WelveVio.resUIMessages). Its
    '''  keys are also read by name: the upper-case names of FTPConfigManager's enum members.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class resUIMessages

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WelveVio.resUIMessages", GetType(resUIMessages).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property ACTIVATE() As String
            Get
                Return ResourceManager.GetString("ACTIVATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ACTIVATE_CONNECTION() As String
            Get
                Return ResourceManager.GetString("ACTIVATE_CONNECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ACTIVATE_CONNECTION_DESC() As String
            Get
                Return ResourceManager.GetString("ACTIVATE_CONNECTION_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ADMIN_RIGHTS_REQUIRED() As String
            Get
                Return ResourceManager.GetString("ADMIN_RIGHTS_REQUIRED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ALREADY_RUNNING() As String
            Get
                Return ResourceManager.GetString("ALREADY_RUNNING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ALREADY_STOPPED() As String
            Get
                Return ResourceManager.GetString("ALREADY_STOPPED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property COMPUTER_DOT() As String
            Get
                Return ResourceManager.GetString("COMPUTER_DOT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONFIG_FILE_BACKED_UP_BAD_SITEID() As String
            Get
                Return ResourceManager.GetString("CONFIG_FILE_BACKED_UP_BAD_SITEID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONFIG_FILE_BACKED_UP_INVALID_XML() As String
            Get
                Return ResourceManager.GetString("CONFIG_FILE_BACKED_UP_INVALID_XML", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONFIG_FILE_COULD_NOT_BE_CREATED_BAD_SITEID() As String
            Get
                Return ResourceManager.GetString("CONFIG_FILE_COULD_NOT_BE_CREATED_BAD_SITEID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONFIG_FILE_COULD_NOT_BE_CREATED_INVALID_XML() As String
            Get
                Return ResourceManager.GetString("CONFIG_FILE_COULD_NOT_BE_CREATED_INVALID_XML", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONFIRMATION_HEADER() As String
            Get
                Return ResourceManager.GetString("CONFIRMATION_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONTINUE_TO_RUN_AS() As String
            Get
                Return ResourceManager.GetString("CONTINUE_TO_RUN_AS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONTINUE_TO_RUN_AS_STARTUP() As String
            Get
                Return ResourceManager.GetString("CONTINUE_TO_RUN_AS_STARTUP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property COULD_NOT_ADD_LOG_ON_SERVICE_RIGHTS() As String
            Get
                Return ResourceManager.GetString("COULD_NOT_ADD_LOG_ON_SERVICE_RIGHTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property COULD_NOT_OPEN_POLICY_SETTINGS() As String
            Get
                Return ResourceManager.GetString("COULD_NOT_OPEN_POLICY_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DELETE_SITE_MESSAGE() As String
            Get
                Return ResourceManager.GetString("DELETE_SITE_MESSAGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIRTY_CONFIG_MSG() As String
            Get
                Return ResourceManager.GetString("DIRTY_CONFIG_MSG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DISABLE() As String
            Get
                Return ResourceManager.GetString("DISABLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DISABLE_CONNECTION() As String
            Get
                Return ResourceManager.GetString("DISABLE_CONNECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DISABLE_CONNECTION_DESC() As String
            Get
                Return ResourceManager.GetString("DISABLE_CONNECTION_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERR_MSG_HEADER() As String
            Get
                Return ResourceManager.GetString("ERR_MSG_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERR_MSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("ERR_MSG_PREFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FILE_DELETE_ERRMSG_HEADER() As String
            Get
                Return ResourceManager.GetString("FILE_DELETE_ERRMSG_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FILE_DELETE_ERRMSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("FILE_DELETE_ERRMSG_PREFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NEW_HEADER() As String
            Get
                Return ResourceManager.GetString("NEW_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NEW_XML_FILE_CREATED_HDR() As String
            Get
                Return ResourceManager.GetString("NEW_XML_FILE_CREATED_HDR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NOT_INSTALLED() As String
            Get
                Return ResourceManager.GetString("NOT_INSTALLED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NO_SITES_EXIST_HDR() As String
            Get
                Return ResourceManager.GetString("NO_SITES_EXIST_HDR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NO_SITES_EXIST_MSG() As String
            Get
                Return ResourceManager.GetString("NO_SITES_EXIST_MSG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NO_SITES_SETUP_HDR() As String
            Get
                Return ResourceManager.GetString("NO_SITES_SETUP_HDR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NO_SITES_SETUP_MSG() As String
            Get
                Return ResourceManager.GetString("NO_SITES_SETUP_MSG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NO_SITE_SELECTED_HDR() As String
            Get
                Return ResourceManager.GetString("NO_SITE_SELECTED_HDR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NO_SITE_SELECTED_MSG() As String
            Get
                Return ResourceManager.GetString("NO_SITE_SELECTED_MSG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPEN_SCM_ERROR_PREFIX() As String
            Get
                Return ResourceManager.GetString("OPEN_SCM_ERROR_PREFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPEN_SERVICE_ERROR_PREFIX() As String
            Get
                Return ResourceManager.GetString("OPEN_SERVICE_ERROR_PREFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PROPERTIES_HEADER() As String
            Get
                Return ResourceManager.GetString("PROPERTIES_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QUERY_SERVICE_CONFIG_FAILED_PREFIX() As String
            Get
                Return ResourceManager.GetString("QUERY_SERVICE_CONFIG_FAILED_PREFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVICE_ERROR_HEADER() As String
            Get
                Return ResourceManager.GetString("SERVICE_ERROR_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVICE_ERROR_PREFIX() As String
            Get
                Return ResourceManager.GetString("SERVICE_ERROR_PREFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVICE_NOT_INSTALLED() As String
            Get
                Return ResourceManager.GetString("SERVICE_NOT_INSTALLED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVICE_PAUSED() As String
            Get
                Return ResourceManager.GetString("SERVICE_PAUSED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVICE_RUNNING() As String
            Get
                Return ResourceManager.GetString("SERVICE_RUNNING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVICE_STARTUP_ERROR_PREFIX() As String
            Get
                Return ResourceManager.GetString("SERVICE_STARTUP_ERROR_PREFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVICE_STOPPED() As String
            Get
                Return ResourceManager.GetString("SERVICE_STOPPED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVICE_UPDATE_HEADER() As String
            Get
                Return ResourceManager.GetString("SERVICE_UPDATE_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STARTING_MSG() As String
            Get
                Return ResourceManager.GetString("STARTING_MSG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property START_FAIL_HEADER() As String
            Get
                Return ResourceManager.GetString("START_FAIL_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property START_FAIL_SUFFIX() As String
            Get
                Return ResourceManager.GetString("START_FAIL_SUFFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property START_SERVICE() As String
            Get
                Return ResourceManager.GetString("START_SERVICE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property START_SERVICE_DESC() As String
            Get
                Return ResourceManager.GetString("START_SERVICE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property START_SUCCESS_HEADER() As String
            Get
                Return ResourceManager.GetString("START_SUCCESS_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property START_SUCCESS_SUFFIX() As String
            Get
                Return ResourceManager.GetString("START_SUCCESS_SUFFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STOPPING_MSG() As String
            Get
                Return ResourceManager.GetString("STOPPING_MSG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STOP_FAIL_HEADER() As String
            Get
                Return ResourceManager.GetString("STOP_FAIL_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STOP_FAIL_SUFFIX() As String
            Get
                Return ResourceManager.GetString("STOP_FAIL_SUFFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STOP_SERVICE() As String
            Get
                Return ResourceManager.GetString("STOP_SERVICE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STOP_SERVICE_DESC() As String
            Get
                Return ResourceManager.GetString("STOP_SERVICE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STOP_SUCCESS_HEADER() As String
            Get
                Return ResourceManager.GetString("STOP_SUCCESS_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STOP_SUCCESS_SUFFIX() As String
            Get
                Return ResourceManager.GetString("STOP_SUCCESS_SUFFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SUCCESSFUL_CHANGE() As String
            Get
                Return ResourceManager.GetString("SUCCESSFUL_CHANGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property THIS_COMPUTER() As String
            Get
                Return ResourceManager.GetString("THIS_COMPUTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UNABLE_TO_CHANGE_SETTINGS() As String
            Get
                Return ResourceManager.GetString("UNABLE_TO_CHANGE_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UNABLE_TO_LOCK_SCM() As String
            Get
                Return ResourceManager.GetString("UNABLE_TO_LOCK_SCM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UNABLE_TO_OPEN_SCM() As String
            Get
                Return ResourceManager.GetString("UNABLE_TO_OPEN_SCM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UNABLE_TO_OPEN_SERVICE() As String
            Get
                Return ResourceManager.GetString("UNABLE_TO_OPEN_SERVICE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property USER_ACCOUNT_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("USER_ACCOUNT_NOT_FOUND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TESTING_CONNECTION() As String
            Get
                Return ResourceManager.GetString("TESTING_CONNECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TEST_RESULTS_HEADER() As String
            Get
                Return ResourceManager.GetString("TEST_RESULTS_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property USERNAME() As String
            Get
                Return ResourceManager.GetString("USERNAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONFIG_ERROR_PREFIX() As String
            Get
                Return ResourceManager.GetString("CONFIG_ERROR_PREFIX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CONFIG_ERROR_HDR() As String
            Get
                Return ResourceManager.GetString("CONFIG_ERROR_HDR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BINARY() As String
            Get
                Return ResourceManager.GetString("BINARY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ASCII() As String
            Get
                Return ResourceManager.GetString("ASCII", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OVERWRITE() As String
            Get
                Return ResourceManager.GetString("OVERWRITE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DONOTUPLOAD() As String
            Get
                Return ResourceManager.GetString("DONOTUPLOAD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SECONDS() As String
            Get
                Return ResourceManager.GetString("SECONDS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MINUTES() As String
            Get
                Return ResourceManager.GetString("MINUTES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HOURS() As String
            Get
                Return ResourceManager.GetString("HOURS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DAYS() As String
            Get
                Return ResourceManager.GetString("DAYS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AUTOMATIC() As String
            Get
                Return ResourceManager.GetString("AUTOMATIC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MANUAL() As String
            Get
                Return ResourceManager.GetString("MANUAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DISABLED() As String
            Get
                Return ResourceManager.GetString("DISABLED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SERVER_ADDRESS_REQUIRED() As String
            Get
                Return ResourceManager.GetString("SERVER_ADDRESS_REQUIRED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SAVE_ERROR_HDR() As String
            Get
                Return ResourceManager.GetString("SAVE_ERROR_HDR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TEST_PASSED() As String
            Get
                Return ResourceManager.GetString("TEST_PASSED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TEST_FAILED() As String
            Get
                Return ResourceManager.GetString("TEST_FAILED", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
