' Exposes licensing, authentication, update, alert and deactivation services to COM hosts by
' wrapping a single Request object and re-raising its completion events as host-facing events.
' Credentials and display settings are pushed into the shared Methods store and into the request
' before each operation, so Initialize and RefreshProperties must run before Authenticate,
' AuthenticateLicense or InitializeFeatures do anything meaningful. Authentication state lives in
' _status, which the synchronous path sets directly and the interactive path sets from the
' RequestAuthenticationComplete handler. Hosts take part through ByRef events: they supply an
' owner window handle, veto shutdown and delay update installs.
Imports System.ComponentModel
Imports System.Environment
Imports System.EventArgs
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports DevComponents.DotNetBar
Imports Zalbevio.Remark.Cloud.Licensing
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports Zalbevio.Remark.Exceptions.Handler
Imports Zalbevio.Remark.Licensing.Request.Domain
Imports Zalbevio.Remark.Security

''' <summary>
''' The three GUIDs are the identities COM clients bind to for the class, its interface and its
''' event interface, so registered clients stop resolving the type if any of them changes.
''' </summary>
<ComClass(SoftwareLicensing.ClassId, SoftwareLicensing.InterfaceId, SoftwareLicensing.EventsId)>
Public Class SoftwareLicensing
    Implements IDisposable

    ''' <summary>
    ''' Invalid is the zero member, so a fresh instance reports Invalid until authentication runs;
    ''' SilentExit means the user declined a prompt or the request ended without wanting further UI.
    ''' </summary>
    Public Enum AuthenticationStatus
        Invalid
        Valid
        KeyNotFound
        Expired
        [Error]
        SilentExit
    End Enum

    ''' <summary>
    ''' The chosen theme is stored both in Methods and on the request by RefreshProperties, so
    ''' dialogs from either side share it.
    ''' </summary>
    Public Enum WindowsVisualTheme
       Metro
       Windows10
       Windows10Purple
       Windows10NightVision
    End Enum

    ''' <summary>
    ''' Cancel is ByRef so a host handler can set it to True and the value flows back through
    ''' Request_BeforeShutdown to the request.
    ''' </summary>
    Public Delegate Sub BeforeSoftwareShutdownEventHandler(ByRef cancel As Boolean)

    Public Delegate Sub DismissedBannersChangedEventHandler(dismissedBanners As String)

    Public Delegate Sub FeaturesChangedEventHandler(activeFeatures As Scripting.Dictionary)

    Public Delegate Sub LicenseCredentialsChangedEventHandler(serialNumber As String, authenticationCode As String)

    ''' <summary>
    ''' The handler writes a window handle into owner; callers pass _mainFormHandle, so the host's
    ''' answer becomes the owner for later dialogs and error reports.
    ''' </summary>
    Public Delegate Sub OwnerFormRequestedEventHandler(ByRef owner As Integer)

    Public Delegate Sub RequestAlertsCompletedEventHandler(alertsExist As Boolean)

    Public Delegate Sub RequestAuthenticationCompletedEventHandler()

    Public Delegate Sub RequestUpdatesCompletedEventHandler(updateExists As Boolean)

    ''' <summary>
    ''' delayInstall is ByRef: after an "install now" choice it arrives False, and a host that sets
    ''' it True makes Request_RequestDownloadComplete cancel the automatic close.
    ''' </summary>
    Public Delegate Sub SoftwareUpdateDownloadCompletedEventHandler(success As Boolean, ByRef delayInstall As Boolean)

    Public Delegate Sub SoftwareUpdateHelpRequestedEventHandler()

    Public Const ClassId As String = "8e1c1a05-8b4f-4a15-8749-4d2b40a91e27"
    Public Const EventsId As String = "fd195776-20b1-41ac-aa6b-51df3d8515ea"
    Public Const InterfaceId As String = "18f3fed8-b931-413f-b296-c98488c922b9"

    ' NOTE: the public developer key for the LicensingInterop could not be changed because the original is hardcoded
    ' in lots of C++ code that uses this DLL - changing it broke (lots!) of code
    Private Const RequestEngineSerial As String = "YOUR_REQUEST_ENGINE_SERIAL"
    Private Const RequestEngineAuthentication As String = "YOUR_REQUEST_ENGINE_AUTHENTICATION_CODE"

    Public Event LicenseCredentialsChanged As LicenseCredentialsChangedEventHandler

    Public Event RequestAlertsCompleted As RequestAlertsCompletedEventHandler

    Public Event RequestUpdatesCompleted As RequestUpdatesCompletedEventHandler

    Public Event DismissedBannersChanged As DismissedBannersChangedEventHandler

    Public Event SoftwareUpdateDownloadCompleted As SoftwareUpdateDownloadCompletedEventHandler

    Public Event FeaturesChanged As FeaturesChangedEventHandler

    Public Event BeforeSoftwareShutdown As BeforeSoftwareShutdownEventHandler

    Public Event SoftwareUpdateHelpRequested As SoftwareUpdateHelpRequestedEventHandler

    Public Event RequestAuthenticationCompleted As RequestAuthenticationCompletedEventHandler

    Public Event OwnerFormRequested As OwnerFormRequestedEventHandler

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive every completion the request raises; it is
    ''' created with the object and disposed in Dispose.
    ''' </summary>
    Private WithEvents _request As New Request

    ''' <summary>
    ''' Owner handle used for error reporting and dialogs; it is refreshed from the host through
    ''' OwnerFormRequested or taken from an explicit owner argument.
    ''' </summary>
    Private _mainFormHandle As IntPtr
    ''' <summary>
    ''' Set only after InitializeFeatures completes without an exception, so a failed attempt is
    ''' retried on the next authentication call.
    ''' </summary>
    Private _featuresInitialized As Boolean
    Private _serialNumber As String = String.Empty
    Private _authenticationCode As String = String.Empty
    ''' <summary>
    ''' Filled by Request_RequestDownloadComplete with the trimmed install file, arguments and verb
    ''' once a download succeeds.
    ''' </summary>
    Private _pendingSoftwareUpdate As New SoftwareUpdateInstall
    ''' <summary>
    ''' Starts one day before construction, so the license reads as already expired until
    ''' InitializeFeatures or the setter supplies a real date.
    ''' </summary>
    Private _licenseExpiration As Date = Date.Now.Subtract(New TimeSpan(1, 0, 0, 0))
    ''' <summary>
    ''' Written by AuthenticateLicense, reset to Invalid by Authenticate, and set from the
    ''' authentication-complete handler.
    ''' </summary>
    Private _status As AuthenticationStatus

    ''' <summary>
    ''' Recomputed on every authentication completion; True only when activation is enabled, the
    ''' token is not activated and the request is offline.
    ''' </summary>
    Private _isOnDemandManualActivationEnabled As Boolean
    Private _isSoftwareActivationEnabled As Boolean

    Private _cultureName As String = String.Empty

    Public Property CultureName As String
        Get
            Return _cultureName
        End Get
        Set(value As String)
            _cultureName = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the shared Methods value set by RefreshProperties, which is also what
    ''' RefreshCredentialsForRequest copies into the request.
    ''' </summary>
    Public ReadOnly Property SerialNumber As String
        Get
            Return Methods.SerialNumber
        End Get
    End Property

    Public ReadOnly Property AuthenticationCode As String
        Get
            Return Methods.AuthenticationCode
        End Get
    End Property

    Public ReadOnly Property IsOnDemandManualActivationEnabled As Boolean
        Get
            Return _isOnDemandManualActivationEnabled
        End Get
    End Property

    Public Property LicenseExpiration As Date
        Get
            Return _licenseExpiration
        End Get
        Set(value As Date)
            _licenseExpiration = value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through to the request; there is no local copy, so the value lives only on _request.
    ''' </summary>
    Public Property IsZalbevioApp As Boolean
        Get
            Return _request.IsZalbevioApp
        End Get

        Set(value As Boolean)
            _request.IsZalbevioApp = value
        End Set
    End Property

    Public ReadOnly Property Status As AuthenticationStatus
        Get
            Return _status
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the request, so it reflects whatever background operation the request is
    ''' running.
    ''' </summary>
    Public ReadOnly Property IsBusy As Boolean
        Get
            Return _request.IsBusy
        End Get
    End Property

    Public ReadOnly Property IsOnline As Boolean
        Get
            Return _request.IsOnline
        End Get
    End Property

    Public ReadOnly Property IsSoftwareActivationEnabled As Boolean
        Get
            Return _isSoftwareActivationEnabled
        End Get
    End Property

    Public ReadOnly Property PendingSoftwareUpdate As SoftwareUpdateInstall
        Get
            Return _pendingSoftwareUpdate
        End Get
    End Property

    ''' <summary>
    ''' When the activation carries no maintenance date this returns New Date(), that is 1 January
    ''' 0001, so check IsMaintenanceExpirationEnabled before trusting the value.
    ''' </summary>
    Public ReadOnly Property MaintenanceExpiration As Date
        Get
            Return If(_request.Activation.MaintenanceExpiration Is Nothing,
                New Date(),
                _request.Activation.MaintenanceExpiration.GetValueOrDefault)
        End Get
    End Property

    Public ReadOnly Property IsMaintenanceExpirationEnabled As Boolean
        Get
            Return _request.Activation.MaintenanceExpiration.HasValue
        End Get
    End Property


    'REMARK-1793: When VB.NET loads up an assembly that has a reference to the old Newtonsoft.Json 6.0.0.0 assembly, but the
    'actual assembly file for it is named Newtonsoft.Json-6.dll (to disambiguate it from the version that Entity Framework 6
    'requires at the same path), this handler is used to help resolve what VB.NET can not
    Private Function ResolveLegacyJsonAssembly(ByVal sender As Object, ByVal e As System.ResolveEventArgs) As Assembly
        ' Any failure here is reported and Nothing is returned, which lets the runtime continue
        ' its normal resolution failure instead of throwing from the event.
        Try
            If e.Name.StartsWith("Newtonsoft.Json, Version=6.0.0.0", StringComparison.OrdinalIgnoreCase) Then
                ' The file is loaded from the application's own folder under its renamed file
                ' name.
                Return Assembly.LoadFrom(Path.Combine(My.Application.Info.DirectoryPath, "Newtonsoft.Json-6.dll"))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the request's own initialization result, or False if anything throws before or
    ''' during it.
    ''' </summary>
    Public Function Initialize(productName As String, productVersion As String, productCode As String, serialPrefix As String, serialNumber As String, authenticationCode As String, Optional licensingURL As String = "", Optional activationFile As String = "", Optional dismissedBanners As String = "", Optional fontName As String = "Segue UI", Optional fontSize As Single = 8.25, Optional isRTL As Boolean = False, Optional theme As WindowsVisualTheme = WindowsVisualTheme.Windows10NightVision) As Boolean
        ' A Static local in an instance method is kept per instance, so the resolve handler is
        ' attached once for each SoftwareLicensing object rather than once per process.
        Static s_jsonDllResolveSubcribed As Boolean
        Try
            If Not s_jsonDllResolveSubcribed Then
                ' The handler must be in place before the request is initialized, because request
                ' code may be the first to need the renamed JSON assembly.
                AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveLegacyJsonAssembly
                s_jsonDllResolveSubcribed = True
            End If

            ' Credentials and display settings are stored first so that Methods already holds them
            ' when the product values and the request are set up.
            RefreshProperties(serialNumber, authenticationCode, dismissedBanners, fontName, fontSize, isRTL, theme)
            Methods.ProductName = productName
            Methods.ProductCode = productCode
            Methods.SerialPrefix = serialPrefix
            ' A blank or whitespace URL leaves Methods.LicensingURL at its current value, and that
            ' value is what is passed to the request below.
            If Not String.IsNullOrWhiteSpace(licensingURL) Then
                Methods.LicensingURL = licensingURL
            End If

            _request.ProductName = productName

            ' The request engine constants identify this wrapper to the request layer, separately
            ' from the product serial and code the host supplied.
            Return _request.Initialize(RequestEngineSerial, RequestEngineAuthentication, serialPrefix, serialNumber, authenticationCode, productCode, productVersion, Methods.LicensingURL, activationFile, _cultureName)
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Also called by Request_LicenseCredentialsChanged with only the two credentials, so the
    ''' optional arguments take their defaults there and font, size, RTL, theme and dismissed
    ''' banners are set back to those defaults.
    ''' </summary>
    Public Sub RefreshProperties(serialNumber As String, authenticationCode As String, Optional dismissedBanners As String = "", Optional fontName As String = "Segue UI", Optional fontSize As Single = 8.25, Optional isRTL As Boolean = False, Optional theme As WindowsVisualTheme = WindowsVisualTheme.Windows10NightVision)
        Try
            Methods.SerialNumber = serialNumber
            Methods.AuthenticationCode = authenticationCode
            Methods.FontName = fontName
            Methods.FontSize = fontSize
            Methods.isRTL = isRTL
            Methods.Theme = theme
            _request.SetFont(fontName, fontSize)
            _request.Theme = theme
            ' A Nothing value is stored as an empty string, so the request never receives a null
            ' banner list.
            _request.Updates.DismissedBannerNotifications = If(dismissedBanners, String.Empty)
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
        End Try
    End Sub

    ''' <summary>
    ''' Works on cleaned copies of the arguments; a Nothing argument makes Trim or Replace throw,
    ''' which ends in the error message box and False.
    ''' </summary>
    Public Function ValidateCredentials(serialNumber As String, authenticationCode As String) As Boolean
        Try
            serialNumber = serialNumber.Trim()
            ' Dashes are stripped before the format check, so "ABCD-1234" is checked and validated
            ' as "ABCD1234".
            authenticationCode = authenticationCode.Replace("-", String.Empty)
            ' Format checks run first and return False for malformed input without making the full
            ' validation call; the serial check also uses the configured serial prefix.
            If Not _request.Activation.IsAuthenticationCodeFormatValid(authenticationCode) OrElse Not _request.Activation.IsSerialNumberFormatValid(serialNumber, Methods.SerialPrefix) Then
                Return False
            End If

            ' The cleaned values are validated against the product code from Initialize, not
            ' against the stored credentials.
            Return Request.ValidateCredentials(Methods.ProductCode, serialNumber, authenticationCode)
        Catch ex As Exception
            ' Unlike most methods here, failures are shown to the user and written to the event
            ' log instead of going to ExceptionHandler.Handle.
            MessageBoxEx.Show(String.Format(My.Resources.Resources.ExceptionAuthenticationGenericFailure, vbCrLf & vbCrLf & ex.Message), Methods.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the host for the current owner handle first so the deactivation request has a parent
    ''' window.
    ''' </summary>
    Public Sub Deactivate()
        Try
            RaiseEvent OwnerFormRequested(_mainFormHandle)
            _request.Activation.RequestSoftwareDeactivation(_mainFormHandle)
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
        End Try
    End Sub

    Public Sub ShowManualActivationDialog()
        Try
            _request.Activation.ShowManualActivationDialog()
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
        End Try
    End Sub

    ''' <summary>
    ''' Synchronous path: the authentication result is mapped and handled here, with
    ''' canResolveIssuesViaActivation False, so expired and invalid licenses always reach their
    ''' Yes/No dialogs.
    ''' </summary>
    Public Function AuthenticateLicense() As Boolean
        Try
            ' The request is given the current Methods credentials before features or
            ' authentication are checked.
            RefreshCredentialsForRequest()
            If Not _featuresInitialized Then InitializeFeatures()
            Dim authenticationResult As AuthenticationResult = _request.Activation.Authenticate()
            ' If the user answers No to a dialog, the status becomes SilentExit and the method
            ' returns False.
            _status = HandleAuthenticationStatus(GetStatusFromAuthenticationResult(authenticationResult), False)
            Return _status = AuthenticationStatus.Valid

        Catch ex As Exception
            MessageBoxEx.Show(String.Format(My.Resources.Resources.ExceptionAuthenticationGenericFailure, vbCrLf & vbCrLf & ex.Message), Methods.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An explicit nonzero owner wins; zero asks the host for one through OwnerFormRequested.
    ''' </summary>
    Public Function Authenticate(isSilent As Boolean, Optional owner As Integer = 0) As Boolean
        Try
            If owner = 0 Then
                RaiseEvent OwnerFormRequested(_mainFormHandle)
            Else
                _mainFormHandle = owner
            End If

            RefreshCredentialsForRequest()

            If Not _featuresInitialized Then InitializeFeatures()

            ' Reset so that the return below is True only if the authentication-complete handler
            ' sets Valid while RequestSoftwareAuthentication is running; if that handler has not
            ' run when the call returns, the result is False.
            _status = AuthenticationStatus.Invalid

            _request.Activation.RequestSoftwareAuthentication(isSilent,
                True,
                False,
                _mainFormHandle)

            Return _status = AuthenticationStatus.Valid
        Catch ex As Exception
            MessageBoxEx.Show(String.Format(My.Resources.Resources.ExceptionAuthenticationGenericFailure, vbCrLf & vbCrLf & ex.Message), Methods.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The host is asked for _mainFormHandle, which is used for error reports, while the owner
    ''' argument itself goes to the request.
    ''' </summary>
    Public Function RequestLatestVersion(isSilent As Boolean, Optional owner As Integer = 0) As Boolean
        Try
            RaiseEvent OwnerFormRequested(_mainFormHandle)
            RefreshCredentialsForRequest()
            ' The outcome also arrives later through Request_RequestUpdatesComplete, which raises
            ' RequestUpdatesCompleted.
            Return _request.Updates.RequestLatestVersion(isSilent, owner)
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as RequestLatestVersion, with the outcome reported through
    ''' Request_RequestAlertsComplete.
    ''' </summary>
    Public Function RequestAlerts(isSilent As Boolean, Optional owner As Integer = 0) As Boolean
        Try
            RaiseEvent OwnerFormRequested(_mainFormHandle)
            RefreshCredentialsForRequest()
            Return _request.Alerts.RequestAlerts(isSilent, owner)
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the feature map the host receives: every value of Manager.Features is a key, and each
    ''' is enabled only if the stored credentials validate and the manager grants that feature.
    ''' </summary>
    Public Sub InitializeFeatures()
        Try
            Dim activeFeatures As New Scripting.Dictionary
            Dim securityManager As New Manager
            ' The security manager is filled by this validation call, so its features and
            ' expiration date are read only afterwards.
            Dim isValidCredentials = Request.ValidateCredentials(securityManager, Methods.ProductCode, SerialNumber, AuthenticationCode)
            For Each feature As Integer In System.Enum.GetValues(GetType(Manager.Features))
                ' With invalid credentials every feature is False, so the host still gets a
                ' complete map rather than an empty one.
                activeFeatures.Item(feature) = If(isValidCredentials, securityManager.Feature(feature), False)
            Next

            ' Replaces the initial one-day-past default that the expired-license dialog displays.
            LicenseExpiration = securityManager.ExpirationDate
            RaiseEvent FeaturesChanged(activeFeatures)
            activeFeatures = Nothing
            ' Reached only if nothing above threw; on failure the host is asked for an owner
            ' handle before the error is reported, and the flag stays False.
            _featuresInitialized = True
        Catch ex As Exception
            RaiseEvent OwnerFormRequested(_mainFormHandle)
            ExceptionHandler.Handle(ex, _mainFormHandle)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the Methods credentials, which may have changed through RefreshProperties or a
    ''' credentials-changed event, into the request before each call that uses them.
    ''' </summary>
    Private Sub RefreshCredentialsForRequest()
        _request.SerialNumber = Me.SerialNumber
        _request.AuthenticationCode = Me.AuthenticationCode
    End Sub

    ''' <summary>
    ''' The checks run in a fixed priority order and the first true flag wins; for example, a result
    ''' that is both missing a hardware key and expired maps to KeyNotFound.
    ''' </summary>
    Private Function GetStatusFromAuthenticationResult(authenticationResult As AuthenticationResult) As AuthenticationStatus
        If authenticationResult.IsAssemblyNotAuthenticated Then
            Return AuthenticationStatus.Invalid
        ElseIf authenticationResult.IsMissingHardwareKey Then
            Return AuthenticationStatus.KeyNotFound
        ElseIf authenticationResult.IsLicenseNotAuthenticated Then
            ' A license that is not authenticated maps to Error, which HandleAuthenticationStatus
            ' treats like Invalid.
            Return AuthenticationStatus.Error
        ElseIf authenticationResult.IsInvalidCredentials Then
            Return AuthenticationStatus.Invalid
        ElseIf authenticationResult.IsLicenseExpired Then
            Return AuthenticationStatus.Expired
        Else
            ' When none of the specific flags is set, only an explicit IsAuthenticated gives
            ' Valid.
            Return If(authenticationResult.IsAuthenticated, AuthenticationStatus.Valid, AuthenticationStatus.Invalid)
        End If
    End Function

    ''' <summary>
    ''' Only maintenance expiry and a detached hardware key get specific statuses; every other
    ''' activation error counts as Invalid.
    ''' </summary>
    Private Function GetStatusFromErrorCode(activationError As ActivationError) As AuthenticationStatus
        Select Case activationError
            Case ActivationError.MaintenanceExpired
                Return AuthenticationStatus.Expired
            Case ActivationError.HardwareKeyNotAttached
                Return AuthenticationStatus.KeyNotFound
            Case Else
                Return AuthenticationStatus.Invalid
        End Select
    End Function

    ''' <summary>
    ''' Turns a raw status into the final one, showing a Yes/No dialog where needed; No gives
    ''' SilentExit, and Yes falls through to return the original status unchanged.
    ''' </summary>
    Private Function HandleAuthenticationStatus(status As AuthenticationStatus, canResolveIssuesViaActivation As Boolean) As AuthenticationStatus
        Select Case status
            Case AuthenticationStatus.Valid
                Return status
            Case AuthenticationStatus.KeyNotFound
                If ShowHardwareKeyMissingDialog() <> DialogResult.Yes Then
                    Return AuthenticationStatus.SilentExit
                Else
                    Exit Select
                End If
            ' When activation can resolve the problem, Expired is returned without a dialog so the
            ' activation flow can handle it.
            Case AuthenticationStatus.Expired
                If canResolveIssuesViaActivation Then
                    Return status
                End If
                If ShowLicenseExpiredDialog() <> DialogResult.Yes Then
                    Return AuthenticationStatus.SilentExit
                Else
                    Exit Select
                End If
            Case Else
                ' Error, Invalid and SilentExit arrive here; with both credentials blank no dialog
                ' is shown, so a first run without a license returns Invalid silently.
                If Not String.IsNullOrWhiteSpace(SerialNumber) OrElse Not String.IsNullOrWhiteSpace(AuthenticationCode) Then
                    If Not canResolveIssuesViaActivation Then
                        If ShowInvalidLicenseDialog() <> DialogResult.Yes Then
                            Return AuthenticationStatus.SilentExit
                        Else
                            Exit Select
                        End If
                    Else
                        Exit Select
                    End If
                Else
                    Exit Select
                End If
        End Select

        Return status
    End Function

    Private Function ShowLicenseExpiredDialog() As DialogResult
        ' Inserts the license expiration as a short date and makes Yes the default button.
        Return MessageBoxEx.Show(String.Format(My.Resources.Resources.PromptRegistrationExpired, LicenseExpiration.ToShortDateString) & vbCrLf & vbCrLf & My.Resources.Resources.PromptUpdateRegistrationSubtitle, Methods.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
    End Function

    Private Function ShowHardwareKeyMissingDialog() As DialogResult
        Return MessageBoxEx.Show(My.Resources.Resources.PromptMissingHardwareKey & vbCrLf & vbCrLf & My.Resources.Resources.PromptUpdateRegistrationSubtitle, Methods.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
    End Function

    Private Function ShowInvalidLicenseDialog() As DialogResult
        Return MessageBoxEx.Show(My.Resources.Resources.PromptInvalidLicense & vbCrLf & vbCrLf & My.Resources.Resources.PromptUpdateRegistrationSubtitle, Methods.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
    End Function

    ''' <summary>
    ''' Pushes the new credentials into Methods and the request first, so they are already stored
    ''' when the host's handler runs.
    ''' </summary>
    Private Sub Request_LicenseCredentialsChanged(SerialNumber As String, AuthenticationCode As String) Handles _request.LicenseCredentialsChanged
        RefreshProperties(SerialNumber, AuthenticationCode)
        RaiseEvent LicenseCredentialsChanged(SerialNumber, AuthenticationCode)
    End Sub

    Private Sub Request_RequestAlertsComplete(Result As Request.WebRequestResponse) Handles _request.RequestAlertsComplete
        Try
            Select Case Result
                ' NotFound tells the user there is nothing new only if the request was not silent.
                Case Request.WebRequestResponse.NotFound
                    If Not _request.Alerts.IsSilent Then
                        MessageBoxEx.Show(Methods.GetMainForm(_mainFormHandle), My.Resources.Resources.PromptMessageNoNotifications, My.Resources.Resources.PromptTitleNotifications, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Case Request.WebRequestResponse.Success
                    ' The updated banner list is read from the Updates component and sent to the
                    ' host so it can store it.
                    RaiseEvent DismissedBannersChanged(_request.Updates.DismissedBannerNotifications)
            End Select
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
        Finally
            ' Runs on every path, including exceptions, and reports True only for Success.
            RaiseEvent RequestAlertsCompleted(Result = Request.WebRequestResponse.Success)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the alerts handler, with the update-specific message and completion event.
    ''' </summary>
    Private Sub Request_RequestUpdatesComplete(Result As Request.WebRequestResponse) Handles _request.RequestUpdatesComplete
        Try
            Select Case Result
                Case Request.WebRequestResponse.NotFound
                    If Not _request.Updates.IsSilent Then
                        MessageBoxEx.Show(Methods.GetMainForm(_mainFormHandle), My.Resources.Resources.PromptMessageNoUpdates, My.Resources.Resources.PromptTitleSoftwareUpdate, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Case Request.WebRequestResponse.Success
                    RaiseEvent DismissedBannersChanged(_request.Updates.DismissedBannerNotifications)
            End Select
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
        Finally
            RaiseEvent RequestUpdatesCompleted(Result = Request.WebRequestResponse.Success)
        End Try
    End Sub

    ''' <summary>
    ''' IsAutoClose is ByRef back to the request: True means the request should close the
    ''' application so the installer can run.
    ''' </summary>
    Private Sub Request_RequestDownloadComplete(Result As Request.WebRequestResponse, InstallFile As String, InstallArguments As String, InstallVerb As String, ByRef IsAutoClose As Boolean) Handles _request.RequestDownloadComplete
        Dim isAutoClose_ As Boolean
        Try
            ' On failure the host is told with False values; the delay flag is a literal here, so
            ' any host change to it is discarded.
            If Result <> Request.WebRequestResponse.Success Then
                MessageBoxEx.Show(Form.ActiveForm, My.Resources.Resources.PromptSoftwareDownloadFailed, My.Resources.Resources.PromptTitleSoftwareUpdate, MessageBoxButtons.OK, MessageBoxIcon.Error)
                RaiseEvent SoftwareUpdateDownloadCompleted(False, False)
                Return
            End If

            _pendingSoftwareUpdate.InstallFile = InstallFile.Trim
            _pendingSoftwareUpdate.Arguments = InstallArguments.Trim
            _pendingSoftwareUpdate.Verb = InstallVerb.Trim

            ' The prompt offers two choices: the middle button returns Abort for install now and
            ' the right returns Ignore for install later.
            Using prompt As New CustomPrompt
                prompt.DialogType = CustomPrompt.DialogTypes.Help
                prompt.ShowRememberOption = False
                CType(prompt, Form).Text = My.Resources.Resources.PromptTitleDownloadComplete
                prompt.Message = String.Format(My.Resources.Resources.PromptMessageSuccessfulDownload, vbCrLf & vbCrLf)
                prompt.ButtonLeft.Hide()
                prompt.ButtonMiddle.Text = My.Resources.Resources.PromptResponseInstallNow
                prompt.ButtonMiddle.DialogResult = DialogResult.Abort
                prompt.ButtonMiddle.Show()
                prompt.ButtonRight.Text = My.Resources.Resources.PromptResponseInstallLater
                prompt.ButtonRight.DialogResult = DialogResult.Ignore
                prompt.ButtonRight.Show()
                ' Help requests from the prompt are forwarded to the host as
                ' SoftwareUpdateHelpRequested.
                AddHandler prompt.HelpRequested, New HelpEventHandler(AddressOf SoftwareUpdateHelpRequest)
                ' Only an "install now" choice sets IsAutoClose; closing the prompt any other way
                ' gives False.
                IsAutoClose = CType(prompt, Form).ShowDialog = DialogResult.Abort
                ' The delay flag starts as the opposite of the user's choice, so after "install
                ' later" it is already True and after "install now" it is False unless the host
                ' sets it.
                isAutoClose_ = Not IsAutoClose
                RemoveHandler prompt.HelpRequested, New HelpEventHandler(AddressOf SoftwareUpdateHelpRequest)
            End Using

            ' isAutoClose_ is passed ByRef, so a host handler can set it to True to hold back an
            ' immediate install.
            RaiseEvent SoftwareUpdateDownloadCompleted(Result = Request.WebRequestResponse.Success, isAutoClose_)

            ' The user chose to install now but the host asked to wait, so auto-close is cancelled
            ' and the user is told why.
            If IsAutoClose Then
                If isAutoClose_ Then
                    ' The host application asked to delay the installation
                    IsAutoClose = False
                    MessageBoxEx.Show(Form.ActiveForm, String.Format(My.Resources.Resources.PromptInMiddleOfWorking, vbCrLf & vbCrLf), My.Resources.Resources.PromptTitleInstallDelayed, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            ' On an exception the host is still notified, with success and delay both False.
            ExceptionHandler.Handle(ex, _mainFormHandle)
            RaiseEvent SoftwareUpdateDownloadCompleted(False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets _status for Authenticate, which reads it once RequestSoftwareAuthentication returns.
    ''' </summary>
    Private Sub Request_RequestAuthenticationComplete(Result As Request.WebRequestResponse, Response As SoftwareAuthentication.RequestResponse, IsActivationEnabled As Boolean) Handles _request.RequestAuthenticationComplete
        Try
            _isOnDemandManualActivationEnabled = False
            _isSoftwareActivationEnabled = IsActivationEnabled
            If Result = Request.WebRequestResponse.Success Then
                ' When Token is Nothing the null-propagated value is empty and the flag ends up
                ' False; it can only be True while offline.
                _isOnDemandManualActivationEnabled = If(IsActivationEnabled, Not Response.Token?.IsActivated, False) _
                    AndAlso Not _request.IsOnline
                _status = AuthenticationStatus.Valid
                Return
            End If

            ' The response is tested as a bit flag, so any result that has the SilentExit bit set
            ' ends here without a dialog.
            If (Result And Request.WebRequestResponse.SilentExit) = Request.WebRequestResponse.SilentExit Then
                _status = AuthenticationStatus.SilentExit
                Return
            End If

            ' IsActivationEnabled is passed as canResolveIssuesViaActivation, so when activation
            ' is available an expired license and invalid credentials skip their dialogs.
            _status = HandleAuthenticationStatus(GetStatusFromErrorCode(Response.ErrorCode), IsActivationEnabled)
        Catch ex As Exception
            ExceptionHandler.Handle(ex, _mainFormHandle)
        Finally
            ' Always raised, so the host is notified even when mapping or a dialog throws.
            RaiseEvent RequestAuthenticationCompleted()
        End Try
    End Sub

    Private Sub Request_BeforeShutdown(ByRef Cancel As Boolean) Handles _request.BeforeShutdown
        ' Cancel is passed straight through by reference so the host's veto reaches the request.
        RaiseEvent BeforeSoftwareShutdown(Cancel)
    End Sub

    ''' <summary>
    ''' Bridges the prompt's HelpRequested event to the argument-less event COM hosts subscribe to.
    ''' </summary>
    Private Sub SoftwareUpdateHelpRequest(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        RaiseEvent SoftwareUpdateHelpRequested()
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeated Dispose calls do nothing after the first.
        If Me.disposedValue Then Return

        If disposing Then
            ' The request is released only on an explicit Dispose, not when disposing is False.
            _request.Dispose()
        End If

        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls
#End Region
End Class
