' Uploads local files to an FTP server and checks that the server accepts connections, writes and
' deletes, using settings copied from an XML configuration file. Construct the controller first,
' which fixes the config and history file paths. Then call ReadConfigFile, because TestConnection
' and UploadFile do nothing but report an error while ConfigOK is False. UploadFile gates the
' file, waits for its lock to clear, optionally checks whether the remote file exists, and hands
' over to PerformUpload, which streams the bytes and records the file in an XML history. Logging
' and rethrowing are decided per call by a freshly read FTPConfigManager, so they follow the
' file's current flags rather than the values copied at ReadConfigFile.
Imports System.IO
Imports System.Net
Imports System.Xml
Imports Zalbevio.Remark.Transport.My.Resources

''' <summary>
''' Instance fields carry results between calls, such as the test flags, the retry count and the
''' pause, so one controller keeps its history of outcomes until it is discarded.
''' </summary>
Public Class FTPController

#Region "Class Scope Variables"

    ''' <summary>
    ''' Bare file names only; the constructor joins them to the shared application data folder.
    ''' </summary>
    Private Const CONFIG_FILE As String = "FTPUtilityConfig.xml"
    Private Const UPLOAD_HISTORY_FILE As String = "FTPUploadHistory.xml"

    ''' <summary>
    ''' Event IDs written to the Windows event log, grouped by kind of message.
    ''' </summary>
    Private Enum EventLogCode
        ServiceStatusMessage = 1900
        TransferMessage = 1910
        TransferError = 1920
        TimeoutMessage = 1930
        GeneralMessage = 1940
        ProgramError = 1990
    End Enum

    ''' <summary>
    ''' Connection settings, filled only by a ReadConfigFile call whose manager reports ConfigOK; a
    ''' failed read leaves earlier values in place.
    ''' </summary>
    Private sServerAddress As String
    Private sUsername As String
    Private sPassword As String
    Private eTransferType As FTPConfigManager.TransType
    Private sTargetDirectory As String
    Private sFileFilter As String
    Private eFileExistsAction As FTPConfigManager.FileExistsAct
    ''' <summary>
    ''' Limit in megabytes; zero or less means no size limit.
    ''' </summary>
    Private dMaxFileSize As Double
    Private sArchiveDirectory As String

    ''' <summary>
    ''' Receives the message of a failed history write, which WriteUploadHistoryItem otherwise
    ''' swallows.
    ''' </summary>
    Private sErrMsg As String
    Private bConfigOK As Boolean

    Private bActive As Boolean
    ''' <summary>
    ''' Number of one-second polls UploadFile makes while waiting for exclusive use of the local
    ''' file.
    ''' </summary>
    Private shFileLockTimeOut As Short
    ''' <summary>
    ''' Seconds to sleep before each upload attempt.
    ''' </summary>
    Private shUploadDelay As Short

    Private bUseRetries As Boolean
    ''' <summary>
    ''' Retry interval count, paired with the unit in eRetryTimeSpan to give iPause.
    ''' </summary>
    Private shRetryIntervalValue As Short
    Private eRetryTimeSpan As FTPConfigManager.RetryTimeSpans
    Private shMaxRetries As Short

    ''' <summary>
    ''' Set by TestConnection; UploadFile and PerformUpload also set the write flag and status.
    ''' </summary>
    Private bConnectivityOK As Boolean
    Private bWritePermissionsOK As Boolean
    Private bDeletePermissionsOK As Boolean
    Private sConnectivityStatus As String
    Private sWritePermissionsStatus As String
    Private sDeletePermissionsStatus As String

    ''' <summary>
    ''' Also True when a DoNotUpload check finds the remote file already present, so a skip counts
    ''' as success.
    ''' </summary>
    Private bTransferOK As Boolean
    Private sRemoteFilename As String
    Private fiLocalFileInfo As FileInfo
    ''' <summary>
    ''' Retry pause in milliseconds; this class only computes it, and waiting is left to the caller
    ''' through RetryPause.
    ''' </summary>
    Private iPause As Integer

    ''' <summary>
    ''' Count of failed attempts; it is only ever incremented in this class.
    ''' </summary>
    Private iTotalTries As Integer

    ''' <summary>
    ''' Paths built once in the constructor; the config path may be replaced by the two-argument
    ''' ReadConfigFile.
    ''' </summary>
    Private sAppDataProductDir As String
    Private sXMLConfigFile As String
    Private sHistoryLogFile As String

#End Region

#Region "Class Property Procedures"

    ''' <summary>
    ''' True only after a successful ReadConfigFile; the other public methods check it first.
    ''' </summary>
    Public ReadOnly Property ConfigOK As Boolean
        Get
            Return bConfigOK
        End Get
    End Property

    Public ReadOnly Property ConnectivityOK As Boolean
        Get
            Return bConnectivityOK
        End Get
    End Property

    Public ReadOnly Property WritePermissionsOK As Boolean
        Get
            Return bWritePermissionsOK
        End Get
    End Property

    Public ReadOnly Property DeletePermissionsOK As Boolean
        Get
            Return bDeletePermissionsOK
        End Get
    End Property

    Public ReadOnly Property ConnectivityStatus As String
        Get
            Return sConnectivityStatus
        End Get
    End Property

    Public ReadOnly Property WritePermissionsStatus As String
        Get
            Return sWritePermissionsStatus
        End Get
    End Property

    Public ReadOnly Property DeletePermissionsStatus As String
        Get
            Return sDeletePermissionsStatus
        End Get
    End Property

    Public ReadOnly Property TransferOK As Boolean
        Get
            Return bTransferOK
        End Get
    End Property

    Public ReadOnly Property UseRetries As Boolean
        Get
            Return bUseRetries
        End Get
    End Property

    Public ReadOnly Property MaxRetries As Short
        Get
            Return shMaxRetries
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds, from the most recent failed upload with retries enabled.
    ''' </summary>
    Public ReadOnly Property RetryPause As Integer
        Get
            Return iPause
        End Get
    End Property

    ''' <summary>
    ''' Number of failed uploads so far; once it reaches MaxRetries, UploadFile skips every further
    ''' file on this instance.
    ''' </summary>
    Public ReadOnly Property TotalTries As Integer
        Get
            Return iTotalTries
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' read the configuration details from the xml configuration file
    ''' </summary>
    ''' <param name="sSiteID"></param>
    ''' <remarks></remarks>
    Public Sub ReadConfigFile(ByVal sSiteID As String)

        ' Uses the config path set in the constructor, or the one from an earlier two-argument
        ' call.
        Try

            ' The manager is given the file path and site ID; its values are copied only when it
            ' reports ConfigOK.
            Dim oConfigManager As New FTPConfigManager(sXMLConfigFile, sSiteID)
            If oConfigManager.ConfigOK Then

                sServerAddress = oConfigManager.ServerAddress
                sUsername = oConfigManager.Username
                sPassword = oConfigManager.Password
                eTransferType = oConfigManager.TransferType
                sTargetDirectory = oConfigManager.TargetDirectory
                eFileExistsAction = oConfigManager.FileExistsAction
                dMaxFileSize = oConfigManager.MaxFileSize

                bActive = oConfigManager.Active
                shFileLockTimeOut = oConfigManager.FileLockTimeOut
                shUploadDelay = oConfigManager.UploadDelay

                'retry parameters
                bUseRetries = oConfigManager.UseRetries
                shRetryIntervalValue = oConfigManager.RetryIntervalValue
                eRetryTimeSpan = oConfigManager.RetryPeriod
                shMaxRetries = oConfigManager.MaxRetries

                sFileFilter = oConfigManager.FileFilter

                bConfigOK = True

            Else
                ' Only bConfigOK changes on this path; fields copied by an earlier successful read
                ' stay as they were.
                TryWriteEvent(resUIMessages.FILE_READ_ERRMSG_PREFIX + sXMLConfigFile + ControlChars.CrLf + ControlChars.CrLf + oConfigManager.ErrorMessage, EventLogEntryType.Warning, EventLogCode.GeneralMessage)
                bConfigOK = False
            End If

        Catch ex As Exception
            ' Any exception, including one from the manager's constructor, is logged
            ' unconditionally and marks the configuration as unusable.
            TryWriteEvent(resUIMessages.FILE_READ_ERRMSG_PREFIX + ex.Message, EventLogEntryType.Error, EventLogCode.ProgramError)
            bConfigOK = False
        End Try

    End Sub

    ''' <summary>
    ''' read the configuration details from the xml configuration file
    ''' </summary>
    ''' <param name="sConfigFilePath"></param>
    ''' <param name="sSiteID"></param>
    ''' <remarks></remarks>
    Public Sub ReadConfigFile(ByVal sConfigFilePath As String, ByVal sSiteID As String)

        ' Same as the one-argument overload except that the config path can be replaced first.
        Try

            'replace our config file path if they passed it in from a file other than the default path
            If (Not String.IsNullOrEmpty(sConfigFilePath)) Then
                ' The replacement persists, so every later FTPConfigManager this controller
                ' creates reads this file.
                sXMLConfigFile = sConfigFilePath
            End If

            Dim oConfigManager As New FTPConfigManager(sXMLConfigFile, sSiteID)
            If oConfigManager.ConfigOK Then

                sServerAddress = oConfigManager.ServerAddress
                sUsername = oConfigManager.Username
                sPassword = oConfigManager.Password
                eTransferType = oConfigManager.TransferType
                sTargetDirectory = oConfigManager.TargetDirectory
                eFileExistsAction = oConfigManager.FileExistsAction
                dMaxFileSize = oConfigManager.MaxFileSize

                bActive = oConfigManager.Active
                shFileLockTimeOut = oConfigManager.FileLockTimeOut
                shUploadDelay = oConfigManager.UploadDelay

                'retry parameters
                bUseRetries = oConfigManager.UseRetries
                shRetryIntervalValue = oConfigManager.RetryIntervalValue
                eRetryTimeSpan = oConfigManager.RetryPeriod
                shMaxRetries = oConfigManager.MaxRetries

                sFileFilter = oConfigManager.FileFilter

                bConfigOK = True

            Else
                TryWriteEvent(resUIMessages.FILE_READ_ERRMSG_PREFIX + sXMLConfigFile + ControlChars.CrLf + ControlChars.CrLf + oConfigManager.ErrorMessage, EventLogEntryType.Warning, EventLogCode.GeneralMessage)
                bConfigOK = False
            End If

        Catch ex As Exception
            TryWriteEvent(resUIMessages.FILE_READ_ERRMSG_PREFIX + ex.Message, EventLogEntryType.Error, EventLogCode.ProgramError)
            bConfigOK = False
        End Try

    End Sub

    ''' <summary>
    ''' test the config settings and network permissions on remote file server
    ''' </summary>
    ''' <param name="bWithWritePermission"></param>
    ''' <remarks></remarks>
    Public Sub TestConnection(ByVal bWithWritePermission As Boolean)

        ' The flags and status strings are only assigned here, never cleared first, so values left
        ' by an earlier call remain and the WebException handler appends to them.
        If (bConfigOK) Then

            Dim frqFTPRequest As System.Net.FtpWebRequest
            Dim frpFTPResponse As System.Net.FtpWebResponse
            Dim sTestFileName As String
            Dim bTestWriteOK As Boolean

            'write permission test is enabled, build a new random filename to use for testing the file permissions
            sTestFileName = System.Guid.NewGuid().ToString + ".test"

            Try
                If (bWithWritePermission) Then
                    ' The local name is reduced to its file name and placed under the configured
                    ' target directory.
                    Dim sRemoteFilename As String = MakeRemoteFileName(sTestFileName, False)
                    If (Not String.IsNullOrEmpty(sRemoteFilename)) Then
                        ' STOR with a content length of 0 and no request stream written asks the
                        ' server to create an empty file.
                        frqFTPRequest = MakeFTPRequest(sRemoteFilename, "STOR", 0)
                        If (frqFTPRequest IsNot Nothing) Then
                            frpFTPResponse = frqFTPRequest.GetResponse()
                            ' 226 ClosingData means the server finished the store, so write access
                            ' is proven.
                            If (frpFTPResponse.StatusCode = FtpStatusCode.ClosingData) Then
                                bTestWriteOK = True
                                bWritePermissionsOK = True
                                sWritePermissionsStatus = resUIMessages.TEST_CONNECTION_SUCCESS_MESSAGE_WRITE_OK
                            Else
                                ' A new manager is read from the file only to decide whether to
                                ' log.
                                Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                                If oCfg.ConfigOK AndAlso oCfg.LogMessages Then
                                    TryWriteEvent(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + ControlChars.CrLf + ControlChars.CrLf + frpFTPResponse.StatusDescription, EventLogEntryType.Information, EventLogCode.GeneralMessage)
                                End If
                                bWritePermissionsOK = False
                                sWritePermissionsStatus = frpFTPResponse.StatusDescription
                            End If
                            'close the test response
                            frpFTPResponse.Close()
                        End If

                        'if permission test is OK, test write permission by deleting our permission test file
                        If (bTestWriteOK) Then
                            ' The delete step runs only when the probe file was created, and
                            ' removes it.
                            frqFTPRequest = MakeFTPRequest(sRemoteFilename, "DELE", 0)
                            If (frqFTPRequest IsNot Nothing) Then
                                frpFTPResponse = frqFTPRequest.GetResponse()
                                ' 250 FileActionOK confirms the delete.
                                If (frpFTPResponse.StatusCode = FtpStatusCode.FileActionOK) Then
                                    Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                                    If oCfg.ConfigOK AndAlso oCfg.LogMessages Then
                                        TryWriteEvent(resUIMessages.TEST_CONNECTION_SUCCESS_MESSAGE_DELETE_OK, EventLogEntryType.Information, EventLogCode.GeneralMessage)
                                    End If
                                    bDeletePermissionsOK = True
                                    sDeletePermissionsStatus = resUIMessages.TEST_CONNECTION_SUCCESS_MESSAGE_DELETE_OK
                                Else
                                    Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                                    If oCfg.ConfigOK AndAlso oCfg.LogMessages Then
                                        TryWriteEvent(resUIMessages.TEST_CONNECTION_SUCCESS_MESSAGE_WRITE_BUT_NOT_DELETE + sTestFileName, EventLogEntryType.Warning, EventLogCode.GeneralMessage)
                                    End If
                                    bDeletePermissionsOK = False
                                    ' The probe name is added so the leftover file can be found
                                    ' and removed by hand.
                                    sDeletePermissionsStatus = resUIMessages.TEST_CONNECTION_SUCCESS_MESSAGE_WRITE_BUT_NOT_DELETE + sTestFileName
                                End If
                                'close the test response
                                frpFTPResponse.Close()
                            End If
                        End If
                    Else
                        Throw New System.Exception(resUIMessages.UNABLE_TO_CONSTRUCT_FILENAME_MSG)
                    End If
                Else
                    Dim sRemoteFilename As String = MakeRemoteFileName(String.Empty, False)
                    If (Not String.IsNullOrEmpty(sRemoteFilename)) Then
                        ' PWD is a read-only check of login and path; 257 PathnameCreated is the
                        ' normal reply to it.
                        frqFTPRequest = MakeFTPRequest(sRemoteFilename, "PWD", 0)
                        If (frqFTPRequest IsNot Nothing) Then
                            frpFTPResponse = frqFTPRequest.GetResponse()
                            If (frpFTPResponse.StatusCode = FtpStatusCode.PathnameCreated) Then
                                Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                                If oCfg.ConfigOK AndAlso oCfg.LogMessages Then
                                    TryWriteEvent(resUIMessages.TEST_CONNECTION_SUCCESS_MESSAGE_CONN_ONLY, EventLogEntryType.Information, EventLogCode.GeneralMessage)
                                End If
                                bConnectivityOK = True
                                sConnectivityStatus = resUIMessages.TEST_CONNECTION_SUCCESS_MESSAGE_CONN_ONLY
                            Else
                                Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                                If oCfg.ConfigOK AndAlso oCfg.LogMessages Then
                                    TryWriteEvent(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + frpFTPResponse.StatusDescription, EventLogEntryType.Information, EventLogCode.GeneralMessage)
                                End If
                                bConnectivityOK = False
                                sConnectivityStatus = frpFTPResponse.StatusDescription
                            End If
                            'close the test response
                            frpFTPResponse.Close()
                        End If
                    Else
                        Throw New System.Exception(resUIMessages.UNABLE_TO_CONSTRUCT_FILENAME_MSG)
                    End If
                End If

            Catch ex As WebException
                ' FtpWebRequest raises WebException for error replies, and a non-null Response
                ' carries the server's status text.
                If (ex.Response IsNot Nothing) Then
                    Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                    If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                        TryWriteEvent(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + ex.Message, EventLogEntryType.Error, EventLogCode.TransferError)
                    End If
                    If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                        Throw New Exception(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + ex.Message)
                    End If
                    ' Each area not yet marked OK gets the exception text appended, with the
                    ' server description on a new line when present.
                    If (Me.bConnectivityOK = False) Then
                        Me.sConnectivityStatus += ex.Message
                        Dim rfrThisResponse As System.Net.FtpWebResponse = ex.Response
                        If Not String.IsNullOrEmpty(rfrThisResponse.StatusDescription) Then
                            Me.sConnectivityStatus += ControlChars.CrLf + resUIMessages.SERVER_RESPONSE_PREFIX + rfrThisResponse.StatusDescription
                        End If
                    End If
                    If (Me.bWritePermissionsOK = False) Then
                        Me.sWritePermissionsStatus += ex.Message
                        Dim rfrThisResponse As System.Net.FtpWebResponse = ex.Response
                        If Not String.IsNullOrEmpty(rfrThisResponse.StatusDescription) Then
                            Me.sWritePermissionsStatus += ControlChars.CrLf + resUIMessages.SERVER_RESPONSE_PREFIX + rfrThisResponse.StatusDescription
                        End If
                    End If
                    If (Me.bDeletePermissionsOK = False) Then
                        Me.sDeletePermissionsStatus += ex.Message
                        Dim rfrThisResponse As System.Net.FtpWebResponse = ex.Response
                        If Not String.IsNullOrEmpty(rfrThisResponse.StatusDescription) Then
                            Me.sDeletePermissionsStatus += ControlChars.CrLf + resUIMessages.SERVER_RESPONSE_PREFIX + rfrThisResponse.StatusDescription
                        End If
                    End If
                    ' Write succeeded but delete failed, so the probe file name is appended for
                    ' cleanup.
                    If (bWritePermissionsOK And Not bDeletePermissionsOK) Then
                        Me.sDeletePermissionsStatus += resUIMessages.WRITE_OK_DELETE_FAILED_MSG + ControlChars.CrLf + sTestFileName
                    End If
                Else
                    If (Me.bConnectivityOK = False) Then Me.sConnectivityStatus += ex.Message
                    If (Me.bWritePermissionsOK = False) Then Me.sWritePermissionsStatus += ex.Message
                    If (Me.bDeletePermissionsOK = False) Then Me.sDeletePermissionsStatus += ex.Message
                End If
            Catch ex As Exception
                Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                    TryWriteEvent(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + ex.Message, EventLogEntryType.Error, EventLogCode.TransferError)
                End If
                If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                    Throw New Exception(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + ex.Message)
                End If
                ' Unlike the WebException handler, these assignments replace any earlier status
                ' text.
                If (Me.bConnectivityOK = False) Then Me.sConnectivityStatus = ex.Message
                If (Me.bWritePermissionsOK = False) Then Me.sWritePermissionsStatus = ex.Message
                If (Me.bDeletePermissionsOK = False) Then Me.sDeletePermissionsStatus = ex.Message
                If (bWritePermissionsOK And Not bDeletePermissionsOK) Then
                    Me.sDeletePermissionsStatus += resUIMessages.WRITE_OK_DELETE_FAILED_MSG + ControlChars.CrLf + sTestFileName
                End If
            End Try

        Else

            ' When ThrowErrors is set the throw below happens first and the message box is not
            ' shown.
            Dim oCfg As New FTPConfigManager(sXMLConfigFile)
            If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                TryWriteEvent(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + resUIMessages.NO_CONFIG_DETAILS_MSG, EventLogEntryType.Error, EventLogCode.ProgramError)
            End If
            If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                Throw New Exception(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + resUIMessages.NO_CONFIG_DETAILS_MSG)
            End If
            ' A modal message box, so this branch needs an interactive session.
            MsgBox(resUIMessages.TEST_CONNECTION_ERRMSG_PREFIX + resUIMessages.NO_CONFIG_DETAILS_MSG, MsgBoxStyle.Critical, resUIMessages.TEST_CONNECTION_ERRMSG_HEADER)

        End If

    End Sub

    ''' <summary>
    ''' upload the input file to the remote file server
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <remarks></remarks>
    Public Sub UploadFile(ByVal sFileName As String)
        ' Keeps the history write enabled.
        UploadFile(sFileName, False)
    End Sub


    ''' <summary>
    ''' Gates in order: configuration, not read-only, filter match, retries remaining, lock
    ''' released, size limit, then the existing-file check.
    ''' </summary>
    Public Sub UploadFile(ByVal sFileName As String, ByVal bSkipHistoryWrite As Boolean)

        If (bConfigOK) Then

            Dim ftpRequest As FtpWebRequest = Nothing
            Dim ftpResponse As FtpWebResponse = Nothing

            ' Reset per call so the properties describe only this attempt.
            bTransferOK = False
            bWritePermissionsOK = True
            sWritePermissionsStatus = String.Empty

            'retrieve the local fileinfo details
            fiLocalFileInfo = New FileInfo(sFileName)

            'only upload the file if it is not read only, otherwise log a warning
            If ((fiLocalFileInfo.Attributes And System.IO.FileAttributes.ReadOnly) <> System.IO.FileAttributes.ReadOnly) Then

                'is the filter OK
                If ((String.Compare(Path.GetExtension(sFileFilter), fiLocalFileInfo.Extension.ToLower) = 0 OrElse String.Compare(sFileFilter, "*.*") = 0)) Then
                    'has the file failed to upload previously?
                    If (Not Me.bUseRetries OrElse (Me.bUseRetries AndAlso Me.iTotalTries < Me.shMaxRetries)) Then

                        ' Reached only when the file is not read-only, its lowercased extension
                        ' equals the filter's (a filter of *.pdf matches Report.PDF) or the filter
                        ' is *.*, and retries are off or TotalTries is below MaxRetries; otherwise
                        ' the method returns without logging or throwing.
                        Try
                            'pause between each job before uploading to manage network traffic
                            If (shUploadDelay > 0) Then
                                ' For example, a delay of 5 sleeps 5000 ms.
                                System.Threading.Thread.Sleep(1000 * shUploadDelay)
                            End If

                            'Is the file ready to upload? ie. is the file locked by another application, has the writer released it?
                            Dim iIterationCounter As Integer = 0
                            ' Stops as soon as an exclusive open succeeds or the poll count
                            ' reaches the timeout. With a timeout of 10, a file freed while the
                            ' counter is 9 leaves 9 < 10 and proceeds, while ten failed polls
                            ' leave 10 and raise the lock error. With a timeout of 0 the loop
                            ' never runs and the file is always treated as locked.
                            While (iIterationCounter < Me.shFileLockTimeOut AndAlso GetExclusiveFileUse(sFileName) = False)
                                iIterationCounter += 1
                                System.Threading.Thread.Sleep(1000)
                            End While

                            'was file released - not locked - before the timeout expired?
                            If (iIterationCounter < Me.shFileLockTimeOut) Then

                                'the maximum file size is given in MB = 1024 * 1024 bytes
                                'once unlocked - is the file smaller than the maxfilesize? - upload
                                'otherwise to throw an exception to alert the Administrator to the problem
                                If (Me.dMaxFileSize <= 0 OrElse fiLocalFileInfo.Length <= (Me.dMaxFileSize * 1024 * 1024)) Then

                                    'set up the new remote filename
                                    sRemoteFilename = MakeRemoteFileName(sFileName, False)
                                    ' A size limit of 2 accepts files up to 2 * 1024 * 1024 =
                                    ' 2,097,152 bytes. An empty name means MakeRemoteFileName
                                    ' failed without throwing.
                                    If (Not String.IsNullOrEmpty(sRemoteFilename)) Then

                                        ' Stays True unless the existing-file check proves the
                                        ' file is on the server or fails in another way.
                                        Dim iProceed As Boolean = True
                                        If (Me.eFileExistsAction = FTPConfigManager.FileExistsAct.DoNotUpload) Then

                                            ' NLST on the full file URL lists only that file, so a
                                            ' successful data transfer means it exists.
                                            ftpRequest = MakeFTPRequest(sRemoteFilename, WebRequestMethods.Ftp.ListDirectory, 0)
                                            ' Nothing converts to the enum's zero value, so the
                                            ' handler below can tell whether a status was captured
                                            ' before the exception.
                                            Dim eStatusCode As FtpStatusCode = Nothing
                                            If ftpRequest IsNot Nothing Then

                                                Try

                                                    ftpResponse = ftpRequest.GetResponse()
                                                    eStatusCode = ftpResponse.StatusCode

                                                    ' A data-channel status on the listing means the
                                                    ' name was found; skipping counts as a successful
                                                    ' transfer so no retry is counted.
                                                    If (eStatusCode = FtpStatusCode.ClosingData OrElse eStatusCode = FtpStatusCode.OpeningData OrElse eStatusCode = FtpStatusCode.DataAlreadyOpen) Then
                                                        'do not upload - close the response
                                                        iProceed = False
                                                        ' No retry is counted and the upload is not
                                                        ' attempted.
                                                        bTransferOK = True
                                                    End If

                                                    'close the response
                                                    ftpResponse.Close()

                                                    If (iProceed) Then
                                                        If (ftpResponse.StatusCode = FtpStatusCode.ClosingData OrElse ftpResponse.StatusCode = FtpStatusCode.OpeningData) Then
                                                            iProceed = False
                                                            bTransferOK = True 'set ok
                                                        End If
                                                    End If

                                                Catch exWebFile As WebException

                                                    'an exception occured try to interpret the userstate
                                                    If eStatusCode <> Nothing Then
                                                        ' 550 ActionNotTakenFileUnavailable means the file
                                                        ' is absent, which is the only failure that lets the
                                                        ' upload go ahead.
                                                        iProceed = (eStatusCode = FtpStatusCode.ActionNotTakenFileUnavailable)
                                                        'if it failed once, check the status of the response as well
                                                        If (iProceed = False AndAlso ftpResponse IsNot Nothing) Then
                                                            iProceed = (ftpResponse.StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable)
                                                        End If
                                                    Else
                                                        'check the status in the web exception
                                                        Dim exResponse As FtpWebResponse = exWebFile.Response
                                                        ' With no captured status, the same 550 test is made
                                                        ' on the exception's own response.
                                                        iProceed = (exResponse IsNot Nothing AndAlso exResponse.StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable)
                                                    End If

                                                    'if did not find a match thrown an error
                                                    If Not iProceed Then
                                                        ' The wrapped message goes to the outer catch, where
                                                        ' it is logged and counted as a failed try.
                                                        Throw New System.Exception(exWebFile.Message)
                                                    End If

                                                End Try

                                            End If

                                        End If

                                        ' With any other FileExistsAction the check is skipped and
                                        ' iProceed stays True.
                                        If iProceed Then
                                            'Perform the upload
                                            PerformUpload(bTransferOK, sRemoteFilename, fiLocalFileInfo, bSkipHistoryWrite)
                                        End If

                                    Else
                                        'throw an exception
                                        Throw New Exception(resUIMessages.UNABLE_TO_CONSTRUCT_FILENAME_MSG)
                                    End If
                                Else
                                    'throw an exception because file is too big to upload 
                                    Throw New Exception(String.Format(resUIMessages.MAX_FILE_SIZE_ERR_MSG, fiLocalFileInfo.FullName, String.Format("{0:#,###;;zero}", Decimal.Round(CDec(fiLocalFileInfo.Length / 1024 / 1024), 2)), String.Format("{0:#,###;;zero}", Me.dMaxFileSize)))
                                End If
                            Else
                                'throw an exception because file failed to release within the timeout period
                                Throw New Exception(String.Format(resUIMessages.EXCLUSIVE_USE_ERR_MSG, sFileName, Me.shFileLockTimeOut.ToString))
                            End If

                        Catch ex As Exception

                            ' Every failure above ends here, including a too-large file, a lock
                            ' timeout and errors rethrown by PerformUpload.
                            Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                            If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                                TryWriteEvent(resUIMessages.UPLOAD_ERRMSG_PREFIX + ex.Message, EventLogEntryType.Error, EventLogCode.TransferError)
                            End If
                            If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                                ' A ThrowErrors exception leaves here, before the retry
                                ' bookkeeping below runs. IIf adds the prefix only when an inner
                                ' layer has not already added it.
                                Throw New Exception(IIf(ex.Message.Contains(resUIMessages.UPLOAD_ERRMSG_PREFIX), ex.Message, resUIMessages.UPLOAD_ERRMSG_PREFIX + Space(1) + ex.Message))
                            End If

                            'if retry timers are active, set the retry period, increment the retry count
                            If (Me.bUseRetries AndAlso Not bTransferOK) Then

                                ' bTransferOK is still False on failure, so exactly one try is
                                ' counted per failed call.
                                Me.iTotalTries += 1

                                Select Case Me.eRetryTimeSpan
                                    Case FTPConfigManager.RetryTimeSpans.Seconds
                                        ' For example, 5 with Minutes gives 5 * 1000 * 60 =
                                        ' 300,000 ms.
                                        Me.iPause = Me.shRetryIntervalValue * 1000
                                    Case FTPConfigManager.RetryTimeSpans.Minutes
                                        Me.iPause = Me.shRetryIntervalValue * 1000 * 60
                                    Case FTPConfigManager.RetryTimeSpans.Hours
                                        Me.iPause = Me.shRetryIntervalValue * 1000 * 60 * 60
                                    Case FTPConfigManager.RetryTimeSpans.Days
                                        Me.iPause = Me.shRetryIntervalValue * 1000 * 60 * 60 * 24
                                End Select

                                If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                                    ' With MaxRetries 3, the first and second failures log the
                                    ' retrying message, and the third, where TotalTries becomes 3,
                                    ' logs the final-retry message.
                                    If (Me.iTotalTries < Me.shMaxRetries) Then
                                        TryWriteEvent(String.Format(resUIMessages.UPLOAD_FAILED_RETRYING, fiLocalFileInfo.FullName, Me.shRetryIntervalValue.ToString, Me.eRetryTimeSpan.ToString, Me.iTotalTries.ToString, Me.shMaxRetries.ToString), EventLogEntryType.Warning, EventLogCode.TransferError)
                                    Else
                                        TryWriteEvent(String.Format(resUIMessages.UPLOAD_FAILED_FINAL_RETRY, fiLocalFileInfo.FullName, Me.iTotalTries.ToString, Me.shMaxRetries.ToString), EventLogEntryType.Warning, EventLogCode.TimeoutMessage)
                                    End If
                                End If
                                If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                                    If (Me.iTotalTries < Me.shMaxRetries) Then
                                        Throw New System.Exception(String.Format(resUIMessages.UPLOAD_FAILED_RETRYING, fiLocalFileInfo.FullName, Me.shRetryIntervalValue.ToString, Me.eRetryTimeSpan.ToString, Me.iTotalTries.ToString, Me.shMaxRetries.ToString))
                                    Else
                                        Throw New System.Exception(String.Format(resUIMessages.UPLOAD_FAILED_FINAL_RETRY, fiLocalFileInfo.FullName, Me.iTotalTries.ToString, Me.shMaxRetries.ToString))
                                    End If
                                End If
                            End If
                        End Try
                    End If
                End If
            Else
                'log a warning that the file is in a read-only state
                Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                ' A read-only file is refused with a warning and no retry is counted.
                If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                    TryWriteEvent(String.Format(resUIMessages.UPLOAD_FAILED_FILE_IS_READONLY, fiLocalFileInfo.FullName), EventLogEntryType.Warning, EventLogCode.TimeoutMessage)
                End If
                If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                    Throw New System.Exception(String.Format(resUIMessages.UPLOAD_FAILED_FILE_IS_READONLY, fiLocalFileInfo.FullName))
                End If
            End If

        Else

            ' Without a successful ReadConfigFile nothing is attempted; unlike TestConnection, no
            ' message box is shown.
            Dim oCfg As New FTPConfigManager(sXMLConfigFile)
            If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                TryWriteEvent(resUIMessages.UPLOAD_ERRMSG_PREFIX + resUIMessages.NO_CONFIG_DETAILS_MSG, EventLogEntryType.Error, EventLogCode.ProgramError)
            End If
            If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                Throw New System.Exception(resUIMessages.UPLOAD_ERRMSG_PREFIX + resUIMessages.NO_CONFIG_DETAILS_MSG)
            End If

        End If

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' performs the file upload
    ''' </summary>
    ''' <param name="bTransferOK"></param>
    ''' <param name="sRemoteFilename"></param>
    ''' <param name="fiLocalFileInfo"></param>
    ''' <remarks></remarks>
    Private Sub PerformUpload(ByRef bTransferOK As Boolean, ByRef sRemoteFilename As String, ByRef fiLocalFileInfo As FileInfo, ByVal bSkipHistoryWrite As Boolean)

        ' The ByRef arguments are the caller's own fields, so setting bTransferOK here updates the
        ' controller's TransferOK.
        Try

            'build the upload request
            Dim ftpRequest As FtpWebRequest = MakeFTPRequest(sRemoteFilename, WebRequestMethods.Ftp.UploadFile, fiLocalFileInfo.Length)
            ' A Nothing request means MakeFTPRequest already logged the failure, and the method
            ' returns with bTransferOK unchanged.
            If (ftpRequest IsNot Nothing) Then

                Dim ftpResponse As FtpWebResponse

                'stream the file off the disk
                Const BUFFER_SIZE As Integer = 2048
                ' The local file is opened before the request stream, so it must be closed by hand
                ' if the request stream cannot be obtained.
                Dim fsLocalStream As FileStream = fiLocalFileInfo.OpenRead
                Dim byBuffer(BUFFER_SIZE - 1) As Byte
                Dim iBytesRead As Integer

                Dim stmRequestStream As Stream = Nothing
                ' Getting the request stream opens the connection and data channel; a failure here
                ' rethrows after releasing the local file.
                Try
                    stmRequestStream = ftpRequest.GetRequestStream
                Catch
                    fsLocalStream.Close()
                    Throw
                End Try

                Try

                    'loop until we read the entire file, we transfer it to the ftp stream.
                    iBytesRead = fsLocalStream.Read(byBuffer, 0, BUFFER_SIZE)
                    ' The first block is written before the loop, so a zero-length file sends
                    ' nothing and skips the loop. Looping continues only while the last read
                    ' filled the buffer: a 5,000-byte file goes as 2048, 2048 and 904 bytes,
                    ' stopping because 904 < 2048.
                    stmRequestStream.Write(byBuffer, 0, iBytesRead)
                    While iBytesRead >= BUFFER_SIZE
                        iBytesRead = fsLocalStream.Read(byBuffer, 0, BUFFER_SIZE)
                        ' An exact multiple of 2048 ends here on the extra read that returns 0.
                        If iBytesRead = 0 Then
                            'nothing has been read, bail out of the loop
                            Exit While
                        End If
                        stmRequestStream.Write(byBuffer, 0, iBytesRead)
                    End While

                Catch ex As Exception

                    ' A copy failure is logged here, then either wrapped or rethrown to the outer
                    ' handlers.
                    Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                    If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                        TryWriteEvent(resUIMessages.UPLOAD_ERRMSG_PREFIX + Space(1) + ex.Message, EventLogEntryType.Error, EventLogCode.ProgramError)
                    End If
                    If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                        Throw New Exception(IIf(ex.Message.Contains(resUIMessages.UPLOAD_ERRMSG_PREFIX), ex.Message, resUIMessages.UPLOAD_ERRMSG_PREFIX + Space(1) + ex.Message))
                    End If
                    ' Rethrows the original exception when ThrowErrors is off, so the caller still
                    ' sees the failure.
                    Throw

                Finally
                    'make sure you close the response stream
                    stmRequestStream.Close()
                    ' Closing the request stream ends the upload data, which the GetResponse call
                    ' below needs before the server sends its final reply.
                    stmRequestStream.Dispose()

                    'make sure you close the file stream
                    fsLocalStream.Close()
                    fsLocalStream.Dispose()

                End Try

                'Wait for the response from the Ftp connection
                ftpResponse = ftpRequest.GetResponse

                'look for the closing data response
                If (ftpResponse.StatusCode = FtpStatusCode.ClosingData) Then

                    ' 226 ClosingData is the only status counted as success; any other leaves
                    ' bTransferOK False so UploadFile counts nothing but the caller sees
                    ' TransferOK False.
                    Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                    If oCfg.ConfigOK AndAlso oCfg.LogMessages Then
                        TryWriteEvent(String.Format(resUIMessages.UPLOAD_SUCCESS_MESSAGE, fiLocalFileInfo.Name), EventLogEntryType.Information, EventLogCode.TransferMessage)
                    End If

                    'if successful apply output write - not skipped
                    If (Not bSkipHistoryWrite) Then
                        ' A history failure is kept inside WriteUploadHistoryItem and does not
                        ' undo the successful transfer.
                        WriteUploadHistoryItem(fiLocalFileInfo)
                    End If

                    bTransferOK = True

                Else

                    'otherwise log an unsuccessful transfer error
                    Dim oCfg As New FTPConfigManager(sXMLConfigFile)
                    ' This failure is gated by LogMessages, not LogErrors, and is logged only as a
                    ' warning.
                    If oCfg.ConfigOK AndAlso oCfg.LogMessages Then
                        TryWriteEvent(resUIMessages.UPLOAD_ERRMSG_PREFIX + ControlChars.CrLf + ControlChars.CrLf + ftpResponse.StatusDescription, EventLogEntryType.Warning, EventLogCode.TransferError)
                    End If

                End If

                'close the response
                ftpResponse.Close()

            End If

        Catch exWeb As WebException

            ' The response can be Nothing when the request failed before the server replied.
            Dim exWebResponse As FtpWebResponse = exWeb.Response

            ' Only a 530 NotLoggedIn reply marks write permission as failed; other web errors
            ' leave it True as UploadFile set it.
            Me.bWritePermissionsOK = Not (exWebResponse IsNot Nothing AndAlso exWebResponse.StatusCode = FtpStatusCode.NotLoggedIn)
            If Not bWritePermissionsOK Then
                Me.sWritePermissionsStatus = exWeb.Message
            End If

            Dim oCfg As New FTPConfigManager(sXMLConfigFile)
            If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                TryWriteEvent(resUIMessages.UPLOAD_ERRMSG_PREFIX + Space(1) + exWeb.Message, EventLogEntryType.Error, EventLogCode.ProgramError)
            End If
            If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                Throw New Exception(IIf(exWeb.Message.Contains(resUIMessages.UPLOAD_ERRMSG_PREFIX), exWeb.Message, resUIMessages.UPLOAD_ERRMSG_PREFIX + Space(1) + exWeb.Message))
            End If
            ' Rethrows into UploadFile's catch, where the failed try is counted.
            Throw

        Catch ex As Exception

            Dim oCfg As New FTPConfigManager(sXMLConfigFile)
            If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                TryWriteEvent(resUIMessages.UPLOAD_ERRMSG_PREFIX + Space(1) + ex.Message, EventLogEntryType.Error, EventLogCode.ProgramError)
            End If
            If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                Throw New Exception(IIf(ex.Message.Contains(resUIMessages.UPLOAD_ERRMSG_PREFIX), ex.Message, resUIMessages.UPLOAD_ERRMSG_PREFIX + Space(1) + ex.Message))
            End If
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Return boolean value indicating whether the input file name is ready for exclusive use.
    ''' </summary>
    ''' <param name="FilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetExclusiveFileUse(ByVal FilePath As String) As Boolean
        ' Opens the file for append with FileShare.None, which succeeds only when no other process
        ' holds it open and the file is writable.
        Dim fsFs As Stream = Nothing
        Try
            ' FileMode.Append creates a missing file; WriteUploadHistoryItem tests File.Exists
            ' first so its probe does not create the history file.
            fsFs = File.Open(FilePath, FileMode.Append, FileAccess.Write, FileShare.None)
            fsFs.Close()
            Return True
        Catch ex As Exception
            Return False
        Finally
            If fsFs IsNot Nothing Then fsFs.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' write the upload history item
    ''' </summary>
    ''' <param name="oFileInfo"></param>
    ''' <remarks></remarks>
    Private Sub WriteUploadHistoryItem(ByVal oFileInfo As FileInfo)

        ' Keeps one File element per lowercased local path under the Files root, adding new paths
        ' and updating size and modified date for repeats.
        Try

            'is the file ready to use
            Dim iIterationCounter As Integer = 0
            ' Waits at most 60 one-second polls for another writer to release an existing history
            ' file, then continues whether or not it is free.
            While (iIterationCounter < 60 AndAlso File.Exists(sHistoryLogFile) AndAlso GetExclusiveFileUse(sHistoryLogFile) = False)
                iIterationCounter += 1
                System.Threading.Thread.Sleep(1000)
            End While

            'does the xml file exist? - then load it
            Dim oConfigManager As New FTPConfigManager(sXMLConfigFile)
            Dim bOK As Boolean = File.Exists(Me.sHistoryLogFile)
            ' A missing history file is created with a Files root; if that fails the exception
            ' below records the path.
            If (Not bOK) Then bOK = oConfigManager.CreateBlankXMLFile(Me.sHistoryLogFile, "Files", True)
            If bOK Then

                Dim xdXMLDoc As New XmlDocument
                xdXMLDoc.Load(Me.sHistoryLogFile)

                ' The name is lowercased both here and when written, so C:\Out\A.PDF and
                ' c:\out\a.pdf share one entry.
                Dim sXPath As String = "//File[@Name=" + Chr(34) + oFileInfo.FullName.ToLower + Chr(34) + "]"

                'search for the history item
                Dim xnHistoryItem As XmlNode
                xnHistoryItem = xdXMLDoc.SelectSingleNode(sXPath)

                'did we find it?
                If xnHistoryItem Is Nothing Then

                    'add the history item 
                    sXPath = "//Files"
                    Dim xnFiles As XmlNode
                    ' The first Files element anywhere in the document receives new entries.
                    xnFiles = xdXMLDoc.SelectSingleNode(sXPath)

                    If xnFiles IsNot Nothing Then

                        'create the xml define complex object as a document fragment
                        Dim srtStringWriter As New StringWriter()
                        ' The element is written as text and parsed into a fragment, so the writer
                        ' produces the escaping for attribute values.
                        Dim srtXMLTextWriter As New XmlTextWriter(srtStringWriter)

                        'create the document fragment
                        Dim xfdStringDoc As XmlDocumentFragment = xdXMLDoc.CreateDocumentFragment()
                        'build the <File></File> element
                        srtXMLTextWriter.WriteStartElement("File")

                        'add the file name
                        srtXMLTextWriter.WriteAttributeString("Name", oFileInfo.FullName.ToLower)

                        'add the file size
                        srtXMLTextWriter.WriteAttributeString("Size", oFileInfo.Length.ToString())

                        'add the date modified
                        srtXMLTextWriter.WriteAttributeString("DateModified", FTPConfigManager.DateToString(oFileInfo.LastWriteTime))

                        'close the parent elements
                        srtXMLTextWriter.WriteFullEndElement()

                        'insert the complex element (constructed above) into the document
                        xfdStringDoc.InnerXml = srtStringWriter.ToString

                        ' Appending the fragment moves its File element into the document.
                        xnFiles.AppendChild(xfdStringDoc)

                    Else
                        Throw New System.Exception(resUIMessages.FILES_NODE_NOT_FOUND)
                    End If

                Else
                    'update them if they are different
                    Call FTPConfigManager.UpdateXMLAttrib(xnHistoryItem, "Size", oFileInfo.Length.ToString, xdXMLDoc)
                    ' Existing entries keep their Name and receive the current size and date.
                    Call FTPConfigManager.UpdateXMLAttrib(xnHistoryItem, "DateModified", FTPConfigManager.DateToString(oFileInfo.LastWriteTime), xdXMLDoc)
                End If

                'save and release the xml document
                xdXMLDoc.Save(Me.sHistoryLogFile)
                xdXMLDoc = Nothing
            Else
                Throw New System.Exception(resUIMessages.HISTORY_LOG_ERR_MSG_PREFIX + Me.sHistoryLogFile)
            End If

        Catch ex As Exception
            ' Every error ends here and is neither logged nor rethrown.
            Me.sErrMsg = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' returns a populated ftp request object
    ''' </summary>
    ''' <param name="sRemoteFileName"></param>
    ''' <param name="sFTPMethod"></param>
    ''' <param name="lContentLength"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeFTPRequest(ByVal sRemoteFileName As String, ByVal sFTPMethod As String, ByVal lContentLength As Long) As FtpWebRequest

        ' Each call builds a new single-use request; on failure it returns Nothing unless
        ' ThrowErrors rethrows.
        Try

            ' The created request is assigned to the FtpWebRequest return value, so a URL with a
            ' scheme other than ftp fails the cast and lands in the catch.
            MakeFTPRequest = FtpWebRequest.Create(sRemoteFileName)
            MakeFTPRequest.Credentials = New Net.NetworkCredential(sUsername, sPassword)

            MakeFTPRequest.Method = sFTPMethod
            ' Without keep-alive the control connection closes after each request, so the STOR and
            ' DELE of one test use separate logins.
            MakeFTPRequest.KeepAlive = False
            ' Binary mode for the Binary transfer type, ASCII mode for any other value.
            MakeFTPRequest.UseBinary = (eTransferType = FTPConfigManager.TransType.Binary)
            ' Callers pass 0 for tests and listings and the local file length for uploads.
            MakeFTPRequest.ContentLength = lContentLength

        Catch ex As Exception

            Dim sErrMsg As String = resUIMessages.FTP_REQUEST_ERR_MSG_PREFIX + ControlChars.CrLf +
                resUIMessages.REMOTE_FILE_NAME_HEADER + sRemoteFileName + ControlChars.CrLf +
                resUIMessages.FTP_METHOD_HEADER + sFTPMethod + ControlChars.CrLf +
                resUIMessages.REQUEST_LENGTH_HEADER + lContentLength.ToString + ControlChars.CrLf + ControlChars.CrLf +
                resUIMessages.ERR_MSG_SUFFIX
            Dim oCfg As New FTPConfigManager(sXMLConfigFile)
            If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                TryWriteEvent(sErrMsg + ex.Message, EventLogEntryType.Error, EventLogCode.ProgramError)
            End If
            If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                Throw New Exception(sErrMsg + ex.Message)
            End If
            ' Callers treat Nothing as already reported and skip the request.
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' returns a fully qualified remote ftp file name
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeRemoteFileName(ByVal sFileName As String, ByVal bRootFolderOnly As Boolean) As String

        Try

            ' Strips one leading slash or backslash and stores the result back in the field, so
            ' later calls see the shortened value. A Nothing directory raises here and returns
            ' String.Empty through the catch.
            If (sTargetDirectory.StartsWith("/") OrElse sTargetDirectory.StartsWith(Path.DirectorySeparatorChar)) Then
                sTargetDirectory = sTargetDirectory.Substring(1)
            End If

            'do we need to change the seperator chars for remote path name courtesy of the client operating system?
            sTargetDirectory = sTargetDirectory.Replace("/"c, Path.DirectorySeparatorChar)

            Dim sRemoteFileName As String
            If (String.IsNullOrEmpty(sTargetDirectory) OrElse bRootFolderOnly) Then
                ' Path.GetFileName drops local folders, so only the leaf name reaches the server;
                ' an empty name leaves just the folder URL.
                sRemoteFileName = Path.Combine("ftp://" + Me.sServerAddress, Path.GetFileName(sFileName))
            Else
                sRemoteFileName = Path.Combine(Path.Combine("ftp://" + Me.sServerAddress, sTargetDirectory), Path.GetFileName(sFileName))
            End If

            ' Path.Combine joins with the local separator, so every separator, including those in
            ' the server part, is turned back into a forward slash for the URL.
            sRemoteFileName = sRemoteFileName.Replace(Path.DirectorySeparatorChar, "/"c)

            Return sRemoteFileName

        Catch ex As Exception

            Dim sErrMsg As String = String.Format(resUIMessages.UNABLE_TO_CONSTRUCT_REMOTE_FILENAME_ERR_MSG, sFileName + ControlChars.CrLf + ControlChars.CrLf)
            Dim oCfg As New FTPConfigManager(sXMLConfigFile)
            If oCfg.ConfigOK AndAlso oCfg.LogErrors Then
                TryWriteEvent(sErrMsg + ex.Message, EventLogEntryType.Error, EventLogCode.ProgramError)
            End If
            If oCfg.ConfigOK AndAlso oCfg.ThrowErrors Then
                Throw New Exception(sErrMsg + ex.Message)
            End If
            ' An empty result is how callers learn that the name could not be built.
            Return String.Empty

        End Try

    End Function

    ''' <summary>
    ''' gracefully attempt to write a windows event log entry
    ''' </summary>
    ''' <param name="sMessage"></param>
    ''' <param name="oEventType"></param>
    ''' <param name="iEventID"></param>
    ''' <remarks></remarks>
    Private Sub TryWriteEvent(ByVal sMessage As String, ByVal oEventType As System.Diagnostics.EventLogEntryType, ByVal iEventID As Integer)

        ' Any failure writing the entry is swallowed, so logging never stops an upload or a test.
        Try

            ' Writes to the local Application log under the source name shown; creating an
            ' unregistered source can fail, and that failure is ignored too.
            Dim oEventLog As New EventLog("Application", My.Computer.Name, "Remark FTP Utility")
            oEventLog.WriteEntry(sMessage, oEventType, iEventID)
            oEventLog.Dispose()

        Catch
            'do nothing
        End Try

    End Sub

#End Region

#Region "New Public Methods"

    ''' <summary>
    ''' populate the class level config file and history file paths when the controller is created
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        'share application settings between users
        'get the general application and appdata paths
        sAppDataProductDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                          My.Application.Info.CompanyName + "\" +
                                          My.Application.Info.ProductName + "\" +
                                          My.Application.Info.Version.Major.ToString)

        'load the config and history file names
        sXMLConfigFile = Path.Combine(sAppDataProductDir, CONFIG_FILE)
        ' Both files sit under CommonApplicationData\Company\Product\MajorVersion, for example
        ' ending in \3 for any 3.x build, so every user shares one configuration and one history.
        sHistoryLogFile = Path.Combine(sAppDataProductDir, UPLOAD_HISTORY_FILE)

        ' The UI culture is set to the regional culture so the resUIMessages strings resolve for
        ' that language; a failure is rethrown with an empty message and the original as inner
        ' exception.
        Try
            'set the current culture info and ui culture info for language internationalization processing
            System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentCulture
        Catch ex As System.Exception
            'return a user defined error
            Throw New System.Exception(String.Empty, ex)
        End Try

    End Sub

#End Region

End Class
