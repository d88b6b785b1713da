Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Cloud.Licensing.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AccessDenied() As String
            Get
                Return ResourceManager.GetString("AccessDenied", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivateSoonWarningMessage() As String
            Get
                Return ResourceManager.GetString("ActivateSoonWarningMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivateTodayWarningMessage() As String
            Get
                Return ResourceManager.GetString("ActivateTodayWarningMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivateTomorrowWarningMessage() As String
            Get
                Return ResourceManager.GetString("ActivateTomorrowWarningMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationClockRollback() As String
            Get
                Return ResourceManager.GetString("ActivationClockRollback", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationCredentialsChanged() As String
            Get
                Return ResourceManager.GetString("ActivationCredentialsChanged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationDeactivated() As String
            Get
                Return ResourceManager.GetString("ActivationDeactivated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationGenericServerError() As String
            Get
                Return ResourceManager.GetString("ActivationGenericServerError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationIsRequiredMessage() As String
            Get
                Return ResourceManager.GetString("ActivationIsRequiredMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationKeyDialogFilter() As String
            Get
                Return ResourceManager.GetString("ActivationKeyDialogFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationKeyExpired() As String
            Get
                Return ResourceManager.GetString("ActivationKeyExpired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationManualActivationKeyInvalid() As String
            Get
                Return ResourceManager.GetString("ActivationManualActivationKeyInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationMissingHardwareKey() As String
            Get
                Return ResourceManager.GetString("ActivationMissingHardwareKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationNoActivationsAllowed() As String
            Get
                Return ResourceManager.GetString("ActivationNoActivationsAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationNoActivationsAvailable() As String
            Get
                Return ResourceManager.GetString("ActivationNoActivationsAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationNoResponseFromServer() As String
            Get
                Return ResourceManager.GetString("ActivationNoResponseFromServer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationOfflineSessionExpired() As String
            Get
                Return ResourceManager.GetString("ActivationOfflineSessionExpired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationOnlyActivationInUse() As String
            Get
                Return ResourceManager.GetString("ActivationOnlyActivationInUse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequestTokenDialogFilter() As String
            Get
                Return ResourceManager.GetString("ActivationRequestTokenDialogFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredForOfflineVM() As String
            Get
                Return ResourceManager.GetString("ActivationRequiredForOfflineVM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredHaveKeyLink() As String
            Get
                Return ResourceManager.GetString("ActivationRequiredHaveKeyLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredHaveKeyLinkLabel() As String
            Get
                Return ResourceManager.GetString("ActivationRequiredHaveKeyLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredRequestManualLink() As String
            Get
                Return ResourceManager.GetString("ActivationRequiredRequestManualLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredRequestManualLinkLabel() As String
            Get
                Return ResourceManager.GetString("ActivationRequiredRequestManualLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredTransferLink() As String
            Get
                Return ResourceManager.GetString("ActivationRequiredTransferLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredTransferLinkLabel() As String
            Get
                Return ResourceManager.GetString("ActivationRequiredTransferLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationScreenshotSuccess() As String
            Get
                Return ResourceManager.GetString("ActivationScreenshotSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationSystemConfigChanged() As String
            Get
                Return ResourceManager.GetString("ActivationSystemConfigChanged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationThanksForChoosing() As String
            Get
                Return ResourceManager.GetString("ActivationThanksForChoosing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationTitleActivate() As String
            Get
                Return ResourceManager.GetString("ActivationTitleActivate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationTitleDeactivated() As String
            Get
                Return ResourceManager.GetString("ActivationTitleDeactivated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationTitleMissingHardwareKey() As String
            Get
                Return ResourceManager.GetString("ActivationTitleMissingHardwareKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationTitleReactivate() As String
            Get
                Return ResourceManager.GetString("ActivationTitleReactivate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AssemblyNotAuthenticated() As String
            Get
                Return ResourceManager.GetString("AssemblyNotAuthenticated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuthenticationCode() As String
            Get
                Return ResourceManager.GetString("AuthenticationCode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChangeCredentialsLinkLabel() As String
            Get
                Return ResourceManager.GetString("ChangeCredentialsLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ClipboardCopyFailed() As String
            Get
                Return ResourceManager.GetString("ClipboardCopyFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionBlocked() As String
            Get
                Return ResourceManager.GetString("ConnectionExceptionBlocked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionRequestCancelled() As String
            Get
                Return ResourceManager.GetString("ConnectionExceptionRequestCancelled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionTimeout() As String
            Get
                Return ResourceManager.GetString("ConnectionExceptionTimeout", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContactSupportLink() As String
            Get
                Return ResourceManager.GetString("ContactSupportLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContactSupportLinkLabel() As String
            Get
                Return ResourceManager.GetString("ContactSupportLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CopyInstructionsLink() As String
            Get
                Return ResourceManager.GetString("CopyInstructionsLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CopyInstructionsLinkLabel() As String
            Get
                Return ResourceManager.GetString("CopyInstructionsLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeactivationNoResponseFromServer() As String
            Get
                Return ResourceManager.GetString("DeactivationNoResponseFromServer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionAssemblyNotAuthorized() As String
            Get
                Return ResourceManager.GetString("ExceptionAssemblyNotAuthorized", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionCheckForUpdate() As String
            Get
                Return ResourceManager.GetString("ExceptionCheckForUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidCredentials() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidCredentials", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidParameter() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidParameter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRequestRequirements() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidRequestRequirements", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidURL() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidURL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidVerificationCode() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidVerificationCode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingCheckForUpdatesRequirements() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingCheckForUpdatesRequirements", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionReadDriveSerial() As String
            Get
                Return ResourceManager.GetString("ExceptionReadDriveSerial", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionRequestActivation() As String
            Get
                Return ResourceManager.GetString("ExceptionRequestActivation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionRequestPublicKey() As String
            Get
                Return ResourceManager.GetString("ExceptionRequestPublicKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionRetrieveNotifications() As String
            Get
                Return ResourceManager.GetString("ExceptionRetrieveNotifications", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExtendActivationManualLinkLabel() As String
            Get
                Return ResourceManager.GetString("ExtendActivationManualLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileNotFoundTitle() As String
            Get
                Return ResourceManager.GetString("FileNotFoundTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeartbeartTitle() As String
            Get
                Return ResourceManager.GetString("HeartbeartTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeartbeatCheckFailed() As String
            Get
                Return ResourceManager.GetString("HeartbeatCheckFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidActivationToken() As String
            Get
                Return ResourceManager.GetString("InvalidActivationToken", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidCredentialsFromServer() As String
            Get
                Return ResourceManager.GetString("InvalidCredentialsFromServer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelCommunicationError() As String
            Get
                Return ResourceManager.GetString("LabelCommunicationError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelCurrentVersion() As String
            Get
                Return ResourceManager.GetString("LabelCurrentVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelCurrentlyRunning() As String
            Get
                Return ResourceManager.GetString("LabelCurrentlyRunning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelDismissBanner() As String
            Get
                Return ResourceManager.GetString("LabelDismissBanner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelDownloadComplete() As String
            Get
                Return ResourceManager.GetString("LabelDownloadComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelDownloadFailed() As String
            Get
                Return ResourceManager.GetString("LabelDownloadFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelInstalling() As String
            Get
                Return ResourceManager.GetString("LabelInstalling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelInvalidDownloadLocation() As String
            Get
                Return ResourceManager.GetString("LabelInvalidDownloadLocation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelLatestVersion() As String
            Get
                Return ResourceManager.GetString("LabelLatestVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelNewerVersion() As String
            Get
                Return ResourceManager.GetString("LabelNewerVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelNoMaintenance() As String
            Get
                Return ResourceManager.GetString("LabelNoMaintenance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelNotAuthorizedToDownload() As String
            Get
                Return ResourceManager.GetString("LabelNotAuthorizedToDownload", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelOK() As String
            Get
                Return ResourceManager.GetString("LabelOK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelOlderVersion() As String
            Get
                Return ResourceManager.GetString("LabelOlderVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProductReleaseNotes() As String
            Get
                Return ResourceManager.GetString("LabelProductReleaseNotes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProgressDownloadComplete() As String
            Get
                Return ResourceManager.GetString("LabelProgressDownloadComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProgressDownloading() As String
            Get
                Return ResourceManager.GetString("LabelProgressDownloading", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProgressInitializeDownload() As String
            Get
                Return ResourceManager.GetString("LabelProgressInitializeDownload", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProgressRetryDownload() As String
            Get
                Return ResourceManager.GetString("LabelProgressRetryDownload", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpired() As String
            Get
                Return ResourceManager.GetString("LabelSubscriptionExpired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpiredToday() As String
            Get
                Return ResourceManager.GetString("LabelSubscriptionExpiredToday", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpires() As String
            Get
                Return ResourceManager.GetString("LabelSubscriptionExpires", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpiresDays() As String
            Get
                Return ResourceManager.GetString("LabelSubscriptionExpiresDays", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpiresTomorrow() As String
            Get
                Return ResourceManager.GetString("LabelSubscriptionExpiresTomorrow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSuppressUpdate() As String
            Get
                Return ResourceManager.GetString("LabelSuppressUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LicenseExpiresTodayMessage() As String
            Get
                Return ResourceManager.GetString("LicenseExpiresTodayMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LicenseExpiresTomorrowMessage() As String
            Get
                Return ResourceManager.GetString("LicenseExpiresTomorrowMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LicenseExpiringSoonMessage() As String
            Get
                Return ResourceManager.GetString("LicenseExpiringSoonMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ManualActivationLinkLabel() As String
            Get
                Return ResourceManager.GetString("ManualActivationLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ManualActivationScreenshotSuccess() As String
            Get
                Return ResourceManager.GetString("ManualActivationScreenshotSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MegaBytesReceived() As String
            Get
                Return ResourceManager.GetString("MegaBytesReceived", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageCopyURL() As String
            Get
                Return ResourceManager.GetString("MessageCopyURL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageDownloadFailure() As String
            Get
                Return ResourceManager.GetString("MessageDownloadFailure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageDownloadSuccess() As String
            Get
                Return ResourceManager.GetString("MessageDownloadSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageForceCloseCallingApplication() As String
            Get
                Return ResourceManager.GetString("MessageForceCloseCallingApplication", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingActivationFile() As String
            Get
                Return ResourceManager.GetString("MissingActivationFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingLicenseOrProduct() As String
            Get
                Return ResourceManager.GetString("MissingLicenseOrProduct", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OldSystemMetaData() As String
            Get
                Return ResourceManager.GetString("OldSystemMetaData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenActivationKeyDialogTitle() As String
            Get
                Return ResourceManager.GetString("OpenActivationKeyDialogTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReactivateMessage() As String
            Get
                Return ResourceManager.GetString("ReactivateMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RenewActivationMessage() As String
            Get
                Return ResourceManager.GetString("RenewActivationMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RenewActivationSubtitle() As String
            Get
                Return ResourceManager.GetString("RenewActivationSubtitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RsaDecryptionException() As String
            Get
                Return ResourceManager.GetString("RsaDecryptionException", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveActivationRequestFileLink() As String
            Get
                Return ResourceManager.GetString("SaveActivationRequestFileLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveActivationRequestFileLinkLabel() As String
            Get
                Return ResourceManager.GetString("SaveActivationRequestFileLinkLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SerialNumber() As String
            Get
                Return ResourceManager.GetString("SerialNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServerCommunicationErrorTitle() As String
            Get
                Return ResourceManager.GetString("ServerCommunicationErrorTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatusCodeLabel() As String
            Get
                Return ResourceManager.GetString("StatusCodeLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Title() As String
            Get
                Return ResourceManager.GetString("Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleNoNewNotifications() As String
            Get
                Return ResourceManager.GetString("TitleNoNewNotifications", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleSaveActivationToken() As String
            Get
                Return ResourceManager.GetString("TitleSaveActivationToken", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Today() As String
            Get
                Return ResourceManager.GetString("Today", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tomorrow() As String
            Get
                Return ResourceManager.GetString("Tomorrow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferLicenseFailedMessage() As String
            Get
                Return ResourceManager.GetString("TransferLicenseFailedMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VerificationCode() As String
            Get
                Return ResourceManager.GetString("VerificationCode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VerifyInternetConnectivity() As String
            Get
                Return ResourceManager.GetString("VerifyInternetConnectivity", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
