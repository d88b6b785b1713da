Option Strict On
Option Explicit On

Imports System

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
            MyBase.New()
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Transport.resUIMessages", GetType(resUIMessages).Assembly)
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
        
        '''<summary>
        '''  Looks up a localized string similar to Configuration Error.
        '''</summary>
        Friend Shared ReadOnly Property CONFIGURATION_ERROR() As String
            Get
                Return ResourceManager.GetString("CONFIGURATION_ERROR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Encrypted Data entry not found for Site ID: {0}.
        '''</summary>
        Friend Shared ReadOnly Property ENCRYPTED_DATA_ENTRY_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("ENCRYPTED_DATA_ENTRY_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to .
        '''</summary>
        Friend Shared ReadOnly Property ERR_MSG_SUFFIX() As String
            Get
                Return ResourceManager.GetString("ERR_MSG_SUFFIX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The file is being used by another application.
        '''</summary>
        Friend Shared ReadOnly Property EXCLUSIVE_USE_ERR_MSG() As String
            Get
                Return ResourceManager.GetString("EXCLUSIVE_USE_ERR_MSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Could not read file:  .
        '''</summary>
        Friend Shared ReadOnly Property FILE_READ_ERRMSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("FILE_READ_ERRMSG_PREFIX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Files Node Not Found.
        '''</summary>
        Friend Shared ReadOnly Property FILES_NODE_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("FILES_NODE_NOT_FOUND", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to FTP Method.
        '''</summary>
        Friend Shared ReadOnly Property FTP_METHOD_HEADER() As String
            Get
                Return ResourceManager.GetString("FTP_METHOD_HEADER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to FTPRequest Error Message: .
        '''</summary>
        Friend Shared ReadOnly Property FTP_REQUEST_ERR_MSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("FTP_REQUEST_ERR_MSG_PREFIX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to History Log error message:  .
        '''</summary>
        Friend Shared ReadOnly Property HISTORY_LOG_ERR_MSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("HISTORY_LOG_ERR_MSG_PREFIX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File not saved. Invalid parameters..
        '''</summary>
        Friend Shared ReadOnly Property INVALID_XML_WRITE_PARAMS() As String
            Get
                Return ResourceManager.GetString("INVALID_XML_WRITE_PARAMS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Key not provided. Cannot encrypt data..
        '''</summary>
        Friend Shared ReadOnly Property KEY_NOT_PROVIDED() As String
            Get
                Return ResourceManager.GetString("KEY_NOT_PROVIDED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File is too large to transfer..
        '''</summary>
        Friend Shared ReadOnly Property MAX_FILE_SIZE_ERR_MSG() As String
            Get
                Return ResourceManager.GetString("MAX_FILE_SIZE_ERR_MSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing File on Disk: .
        '''</summary>
        Friend Shared ReadOnly Property MISSING_FILE_ERR_MSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("MISSING_FILE_ERR_MSG_PREFIX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to One or more FTP Site IDs referred to in schedules is missing in XML configuration file..
        '''</summary>
        Friend Shared ReadOnly Property MISSING_FTPSITE_ENTRY_ERRMSG() As String
            Get
                Return ResourceManager.GetString("MISSING_FTPSITE_ENTRY_ERRMSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing FTPSites node in XML config file..
        '''</summary>
        Friend Shared ReadOnly Property MISSING_FTPSITES_NODE_ERRMSG() As String
            Get
                Return ResourceManager.GetString("MISSING_FTPSITES_NODE_ERRMSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing Node: {0} in XML config file..
        '''</summary>
        Friend Shared ReadOnly Property MISSING_NODE_ERR_MSG() As String
            Get
                Return ResourceManager.GetString("MISSING_NODE_ERR_MSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No schedule details found: check if XML config file is parsed properly..
        '''</summary>
        Friend Shared ReadOnly Property NO_CONFIG_DETAILS_MSG() As String
            Get
                Return ResourceManager.GetString("NO_CONFIG_DETAILS_MSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Node: {0} not found in  {1}..
        '''</summary>
        Friend Shared ReadOnly Property NODE_NOT_FOUND_ERR_MSG() As String
            Get
                Return ResourceManager.GetString("NODE_NOT_FOUND_ERR_MSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Parameter Error.
        '''</summary>
        Friend Shared ReadOnly Property PARAMETER_ERROR() As String
            Get
                Return ResourceManager.GetString("PARAMETER_ERROR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Remote File Name.
        '''</summary>
        Friend Shared ReadOnly Property REMOTE_FILE_NAME_HEADER() As String
            Get
                Return ResourceManager.GetString("REMOTE_FILE_NAME_HEADER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Request Length.
        '''</summary>
        Friend Shared ReadOnly Property REQUEST_LENGTH_HEADER() As String
            Get
                Return ResourceManager.GetString("REQUEST_LENGTH_HEADER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Server Response: .
        '''</summary>
        Friend Shared ReadOnly Property SERVER_RESPONSE_PREFIX() As String
            Get
                Return ResourceManager.GetString("SERVER_RESPONSE_PREFIX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to 1. {0}.
        '''
        '''2. {1}.
        '''
        '''3. {2}..
        '''</summary>
        Friend Shared ReadOnly Property TEST_CONNECTION_ERRMSG_HEADER() As String
            Get
                Return ResourceManager.GetString("TEST_CONNECTION_ERRMSG_HEADER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Test connection error messages: 
        '''
        '''.
        '''</summary>
        Friend Shared ReadOnly Property TEST_CONNECTION_ERRMSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("TEST_CONNECTION_ERRMSG_PREFIX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connection successful..
        '''</summary>
        Friend Shared ReadOnly Property TEST_CONNECTION_SUCCESS_MESSAGE_CONN_ONLY() As String
            Get
                Return ResourceManager.GetString("TEST_CONNECTION_SUCCESS_MESSAGE_CONN_ONLY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connection and delete successful..
        '''</summary>
        Friend Shared ReadOnly Property TEST_CONNECTION_SUCCESS_MESSAGE_DELETE_OK() As String
            Get
                Return ResourceManager.GetString("TEST_CONNECTION_SUCCESS_MESSAGE_DELETE_OK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connection and write verified; file not deleted (no Delete permission)..
        '''</summary>
        Friend Shared ReadOnly Property TEST_CONNECTION_SUCCESS_MESSAGE_WRITE_BUT_NOT_DELETE() As String
            Get
                Return ResourceManager.GetString("TEST_CONNECTION_SUCCESS_MESSAGE_WRITE_BUT_NOT_DELETE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connection and write successful..
        '''</summary>
        Friend Shared ReadOnly Property TEST_CONNECTION_SUCCESS_MESSAGE_WRITE_OK() As String
            Get
                Return ResourceManager.GetString("TEST_CONNECTION_SUCCESS_MESSAGE_WRITE_OK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unable to construct file name from avaialble pieces..
        '''</summary>
        Friend Shared ReadOnly Property UNABLE_TO_CONSTRUCT_FILENAME_MSG() As String
            Get
                Return ResourceManager.GetString("UNABLE_TO_CONSTRUCT_FILENAME_MSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unable to construct remote filename from available pieces..
        '''</summary>
        Friend Shared ReadOnly Property UNABLE_TO_CONSTRUCT_REMOTE_FILENAME_ERR_MSG() As String
            Get
                Return ResourceManager.GetString("UNABLE_TO_CONSTRUCT_REMOTE_FILENAME_ERR_MSG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Failed to upload File: .
        '''</summary>
        Friend Shared ReadOnly Property UPLOAD_ERRMSG_PREFIX() As String
            Get
                Return ResourceManager.GetString("UPLOAD_ERRMSG_PREFIX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Failed to upload; file has read-only attribute set..
        '''</summary>
        Friend Shared ReadOnly Property UPLOAD_FAILED_FILE_IS_READONLY() As String
            Get
                Return ResourceManager.GetString("UPLOAD_FAILED_FILE_IS_READONLY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Failed to upload File. Final retry. No more retries will be attempted..
        '''</summary>
        Friend Shared ReadOnly Property UPLOAD_FAILED_FINAL_RETRY() As String
            Get
                Return ResourceManager.GetString("UPLOAD_FAILED_FINAL_RETRY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Failed to upload File. Retrying....
        '''</summary>
        Friend Shared ReadOnly Property UPLOAD_FAILED_RETRYING() As String
            Get
                Return ResourceManager.GetString("UPLOAD_FAILED_RETRYING", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Upload Successful..
        '''</summary>
        Friend Shared ReadOnly Property UPLOAD_SUCCESS_MESSAGE() As String
            Get
                Return ResourceManager.GetString("UPLOAD_SUCCESS_MESSAGE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Write successful; Unable to delete file; Please ensure user has delete permission..
        '''</summary>
        Friend Shared ReadOnly Property WRITE_OK_DELETE_FAILED_MSG() As String
            Get
                Return ResourceManager.GetString("WRITE_OK_DELETE_FAILED_MSG", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
