Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringDecoder.Decode(1), GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AccessDenied() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(80), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivateSoonWarningMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(105), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivateTodayWarningMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(158), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivateTomorrowWarningMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(213), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationClockRollback() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(274), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationCredentialsChanged() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(321), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationDeactivated() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(378), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationGenericServerError() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(421), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationIsRequiredMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(478), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationKeyDialogFilter() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(533), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationKeyExpired() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(584), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationLicenseNotValid() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(625), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationManualActivationKeyInvalid() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(676), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationNoActivationsAllowed() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(749), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationNoActivationsAvailable() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(810), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationNoResponseFromServer() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(875), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationOfflineSessionExpired() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(936), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationOnlyActivationInUse() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(999), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationPleaseContactSupport() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1058), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequestTokenDialogFilter() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1119), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredForOfflineVM() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1188), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredHaveKeyLink() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1249), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredHaveKeyLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1308), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredRequestManualLink() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1377), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredRequestManualLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1448), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredTransferLink() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1529), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationRequiredTransferLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1590), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationScreenshotSuccess() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1661), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationSystemConfigChanged() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1716), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationThanksForChoosing() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1775), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationTitleActivate() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1830), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationTitleDeactivated() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1877), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivationTitleReactivate() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1930), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AssemblyNotAuthenticated() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(1981), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuthenticationCode() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2030), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChangeCredentialsLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2067), resourceCulture)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property ChatWhite24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(StringDecoder.Decode(2120), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClipboardCopyFailed() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2143), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionBlocked() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2182), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionConnectionClosed() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2235), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionMessageLength() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2306), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionNameResolutionFailure() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2371), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionProxyNameResolutionFailure() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2452), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionRequestCancelled() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2543), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionSecureChannelFailure() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2614), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionSendReceive() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2693), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionServerProtocolViolation() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2754), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionTimeout() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2839), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionExceptionTrustFailure() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2892), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContactSupportLink() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2955), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContactSupportLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(2992), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CopyInstructionsLink() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3039), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CopyInstructionsLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3080), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeactivationNoResponseFromServer() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3131), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionAssemblyNotAuthorized() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3196), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionCheckForUpdate() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3257), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionConnectionFailed() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3304), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInsufficientPermissions() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3355), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidCredentials() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3420), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidParameter() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3475), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRequestRequirements() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3526), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidURL() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3597), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidVerificationCode() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3636), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingCheckForUpdatesRequirements() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3701), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionReadDriveSerial() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3788), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionRequestActivation() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3837), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionRequestPublicKey() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3890), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionRetrieveLicense() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3941), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionRetrieveNotifications() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(3990), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExtendActivationManualLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4051), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileNotFoundTitle() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4114), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeartbeartTitle() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4149), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeartbeatCheckFailed() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4180), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidActivationToken() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4221), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidCredentialsFromServer() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4266), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelCommunicationError() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4323), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelCurrentlyRunning() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4370), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelCurrentVersion() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4413), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelDismissBanner() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4452), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelDownloadComplete() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4489), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelDownloadFailed() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4532), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelInstalling() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4571), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelInvalidDownloadLocation() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4602), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelLatestVersion() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4659), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelNewerVersion() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4696), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelNoMaintenance() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4731), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelNotAuthorizedToDownload() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4768), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelOK() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4825), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelOlderVersion() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4840), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProductReleaseNotes() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4875), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProgressDownloadComplete() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4924), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProgressDownloading() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(4983), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProgressInitializeDownload() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5032), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelProgressRetryDownload() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5095), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpired() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5148), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpiredToday() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5197), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpires() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5256), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpiresDays() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5305), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSubscriptionExpiresTomorrow() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5362), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSuppressUpdate() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5427), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LaunchActivationSiteFailed() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5466), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LicenseExpiresTodayMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5519), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LicenseExpiresTomorrowMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5572), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LicenseExpiringSoonMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5631), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ManualActivationLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5684), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ManualActivationScreenshotSuccess() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5735), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MegaBytesReceived() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5802), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageCopyURL() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5837), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageDownloadFailure() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5866), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageDownloadSuccess() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5911), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageForceCloseCallingApplication() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(5956), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingActivationFile() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6027), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingLicenseOrProduct() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6070), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OldSystemMetaData() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6117), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenActivationKeyDialogTitle() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6152), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReactivateMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6209), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RenewActivationMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6244), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RenewActivationSubtitle() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6289), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveActivationRequestFileLink() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6336), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveActivationRequestFileLinkLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6395), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveDialogFilter() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6464), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveDialogTitle() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6497), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SerialNumber() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6528), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServerCommunicationErrorTitle() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6553), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StatusCodeLabel() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6612), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Title() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6643), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleAccessDenied() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6654), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleNoNewNotifications() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6689), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleSaveActivationToken() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6736), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Today() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6785), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tomorrow() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6796), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferLicenseConfirmation() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6813), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferLicenseFailedMessage() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6868), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnexpectedManualActivationError() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6925), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VerificationCode() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(6988), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VerifyInternetConnectivity() As String
            Get
                Return ResourceManager.GetString(StringDecoder.Decode(7021), resourceCulture)
            End Get
        End Property
    End Module
End Namespace
