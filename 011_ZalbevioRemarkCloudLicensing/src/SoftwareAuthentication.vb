' Runs the host application's licence check and its cloud software activation, and exposes both to
' COM clients. A request enters at RequestSoftwareAuthentication. That method checks the
' credential format and validates the credentials locally through Security.Manager. When
' activation is enabled, it loads the stored activation file and decides whether the server must
' be contacted. If so, a BackgroundWorker refreshes the server public key and posts an encrypted
' activation request, and its completion routes to HandleActivationResponse or
' HandleActivationErrorResponse. Those raise RequestComplete and can show dialogs and toasts,
' retry through _IsRetryAuthenticationEnabled, or close the calling application, all while sharing
' Cloud.isBusy, Cloud.isSynchronous and Cloud.sourceRequester. A one-shot daily timer re-runs the
' check, and every path that finishes restarts it.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Timers
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports Zalbevio.Remark.Crypto
Imports Zalbevio.Security
Imports Zalbevio.Windows.Dialog
Imports Zalbevio.Remark.Cloud.Common
Imports Zalbevio.Remark.Licensing.Request.Domain

''' <summary>
''' The three constants give the COM class, interface and events identities, so COM clients bind to
''' these values and not to the .NET type name.
''' </summary>
<ComClass(SoftwareAuthentication.ClassId, SoftwareAuthentication.InterfaceId, SoftwareAuthentication.EventsId)>
Public Class SoftwareAuthentication
    Implements IDisposable

    ''' <summary>
    ''' Registered COM clients depend on these identifiers, so changing any of them breaks existing
    ''' registrations.
    ''' </summary>
    Public Const ClassId As String = "EDEE8949-0D05-414E-A3C1-9BE11D52C82A"
    Public Const InterfaceId As String = "684EB1FC-C1AE-47DB-AA10-E9C48A36A67F"
    Public Const EventsId As String = "E8996A5C-6DA3-4F78-8C32-E24028E77278"

    ''' <summary>
    ''' Separates the allowed prefixes inside SerialNumberPrefix. IsSerialNumberFormatValid strips
    ''' and splits on a literal "|" character, so the two have to stay the same character.
    ''' </summary>
    Public Const SerialNumberPrefixDelimiter As String = "|"
    ''' <summary>
    ''' Counted after hyphens are removed. For example, eight groups of four characters joined by
    ''' seven hyphens is 39 characters long, which becomes 32 and passes.
    ''' </summary>
    Private Const AuthenticationCodeLength As Integer = 32
    ''' <summary>
    ''' The serial's trailing part. Any characters in front of these eight are treated as the prefix
    ''' and checked against the allowed prefix list.
    ''' </summary>
    Private Const SerialNumberLength As Integer = 8

    ''' <summary>
    ''' Must be set true before Authenticate, RequestSoftwareAuthentication or
    ''' RequestManualActivation will do anything. While it is false, those calls report
    ''' AssemblyNotAuthenticated or raise NotAuthenticated.
    ''' </summary>
    Private _IsAuthenticated As Boolean

    ''' <summary>
    ''' One lock shared by every instance in the process. Each Security.Manager.Authenticate call in
    ''' this class runs inside SyncLock on it, so only one credential check runs at a time.
    ''' </summary>
    Private Shared oAuthenticationSemaphore As [Object] = New [Object]()

    ''' <summary>
    ''' Raised once a request reaches an outcome. IsActivationEnabled is False on the paths that
    ''' finish without consulting activation data: not authenticated, bad format, activation
    ''' disabled, and the non-activated licence retry.
    ''' </summary>
    Public Event RequestComplete(Result As Request.WebRequestResponse, Response As SoftwareAuthentication.RequestResponse, IsActivationEnabled As Boolean)

    ''' <summary>
    ''' Raised just before a server or manual activation starts. A handler that sets Cancel to True
    ''' stops the request before Cloud.isBusy is set or the worker starts.
    ''' </summary>
    Public Event BeforeRequestActivation(IsSynchronous As Boolean, ByRef Cancel As Boolean)
    Friend Event NotAuthenticated()
    ''' <summary>
    ''' Raised only after the new serial number and authentication code have passed a local
    ''' Security.Manager check, so handlers receive credentials that authenticate.
    ''' </summary>
    Friend Event SoftwareRegistrationChanged(NewSerialNumber As String, NewAuthenticationCode As String)
    ''' <summary>
    ''' Created lazily, only when a request runs synchronously or a retry goes synchronous. It is
    ''' hidden by the worker completion, by the synchronous wait loop and by
    ''' RequestManualActivation.
    ''' </summary>
    Private fProgress As Progress

    ''' <summary>
    ''' Latest server time known to this instance. The ServerTimestamp property only moves it
    ''' forward, and PerformActivationHeartBeat clears it before each daily pass.
    ''' </summary>
    Private _ServerTimestamp As Nullable(Of DateTime)
    Private _Request As Request
    ''' <summary>
    ''' Copied from the last RequestSoftwareAuthentication call. It suppresses toasts and dialogs,
    ''' and in HandleActivationErrorResponse it turns any activation error into closing the calling
    ''' application.
    ''' </summary>
    Private _IsSilent As Boolean
    ''' <summary>
    ''' Set when newly issued credentials or a dialog Retry need another authentication pass. It
    ''' lets exactly one re-entry pass the Cloud.isBusy gate and is cleared as soon as that pass
    ''' starts.
    ''' </summary>
    Private _IsRetryAuthenticationEnabled As Boolean

    Public Sub New(ByVal oRequest As Request)
        _Request = oRequest
        ' Because AutoReset is off, each Start gives a single Elapsed event 24 hours later. The
        ' timer stays quiet until a code path restarts it.
        _ActivationTimer.AutoReset = False ' fire once per start; restarted after each heartbeat
    End Sub

    Friend Property IsAuthenticated() As Boolean
        Get
            Return _IsAuthenticated
        End Get
        Set(value As Boolean)
            _IsAuthenticated = value
        End Set
    End Property

    ''' <summary>
    ''' The maintenance expiration of the stored activation; Nothing before the first
    ''' authentication pass or when the licence has none.
    ''' </summary>
    Public ReadOnly Property MaintenanceExpiration() As Nullable(Of Date)
        Get
            ' MetaData is only available after the activation file has been loaded by an
            ' authentication pass, so both null checks are needed to return Nothing instead of
            ' throwing.
            If _ActivationIO Is Nothing OrElse _ActivationIO.MetaData Is Nothing Then Return Nothing

            Return _ActivationIO.MetaData.DateLicenseMaintenanceExpires
        End Get
    End Property

    ''' <summary>
    ''' Checks the credentials with the security manager, one check at a time in this process.
    ''' </summary>
    Friend Shared Function CheckAuthentication(securityManager As Security.Manager, productCode As String, serialNumber As String, authenticationCode As String) As Boolean
        ' The lock is held only for the Authenticate call. Callers read Feature or Expired from
        ' the same manager afterwards, outside the lock.
        SyncLock oAuthenticationSemaphore
            Return securityManager.Authenticate(productCode, serialNumber, authenticationCode)
        End SyncLock
    End Function

    ''' <summary>
    ''' Convenience overload that takes all three credentials from the requester, using the same
    ''' lock as the overload above.
    ''' </summary>
    Friend Shared Function CheckAuthentication(securityManager As Security.Manager, requester As Requester) As Boolean
        Return CheckAuthentication(securityManager, requester.ProductCode, requester.SerialNumber, requester.AuthenticationCode)
    End Function

    ''' <summary>
    ''' Checks the product credentials locally, with no server contact, and says why they fail:
    ''' the component itself not authenticated, a malformed or refused serial number and code, or
    ''' an expired licence.
    ''' </summary>
    Public Function Authenticate() As AuthenticationResult
        ' Null credentials become empty strings because the format checks call Replace and Trim,
        ' which would throw on Nothing. With empty strings they simply fail as invalid.
        Dim sSerialNumber As String = If(Cloud.sourceRequester.SerialNumber, String.Empty)
        Dim sAuthenticationCode As String = If(Cloud.sourceRequester.AuthenticationCode, String.Empty)

        ' The component check comes first, so an unauthenticated component never reaches
        ' Security.Manager.
        If _IsAuthenticated = False Then Return AuthenticationResult.AssemblyNotAuthenticated

        ' Format is checked before any Security.Manager work. A code of the wrong length or a
        ' serial with an unlisted prefix is reported as invalid credentials without a lookup.
        If Not IsAuthenticationCodeFormatValid(sAuthenticationCode) OrElse Not IsSerialNumberFormatValid(sSerialNumber, If(Cloud.sourceRequester.SerialNumberPrefix, String.Empty)) Then
            Return AuthenticationResult.NewInvalidCredentials(sSerialNumber, sAuthenticationCode)
        End If

        Dim oSecurityManager As New Security.Manager()
        ' On success the result carries whether the licence has the SoftwareActivation feature. A
        ' failed check that the manager reports as expired becomes LicenseExpired with its
        ' expiration date. Any other failure falls through to invalid credentials.
        If CheckAuthentication(oSecurityManager, Cloud.sourceRequester) Then
            Return AuthenticationResult.NewAuthenticated(oSecurityManager.Feature(Security.Manager.Features.SoftwareActivation))
        ElseIf oSecurityManager.Expired Then
            Return AuthenticationResult.NewLicenseExpired(oSecurityManager.ExpirationDate, oSecurityManager.Feature(Security.Manager.Features.SoftwareActivation))
        End If

        Return AuthenticationResult.NewInvalidCredentials(sSerialNumber, sAuthenticationCode)
    End Function

    Friend ReadOnly Property ActivationID() As String
        Get
            ' Returns an empty string rather than Nothing before any activation file has been
            ' loaded, so callers can concatenate or compare without null checks.
            If _ActivationIO Is Nothing Then Return String.Empty
            If _ActivationIO.MetaData Is Nothing Then Return String.Empty

            Return _ActivationIO.MetaData.ActivationID
        End Get
    End Property

    ''' <summary>
    ''' Created on the first authentication pass that has activation enabled, using the requester's
    ''' activation file path. Declaring it WithEvents routes its ReactivateWarning event to
    ''' _ActivationIO_ReactivateWarning.
    ''' </summary>
    Private WithEvents _ActivationIO As ActivationIO

    ''' <summary>
    ''' Created once and reused. Cloud.isBusy keeps a second RunWorkerAsync from starting while a
    ''' request is still running.
    ''' </summary>
    Private WithEvents oAsyncRequestWorker As BackgroundWorker
    ''' <summary>
    ''' Whenever this worker is still busy, it is replaced with a new one, so several warning toasts
    ''' can run and be on screen at once.
    ''' </summary>
    Private WithEvents oAsyncWarningWorker As BackgroundWorker

    ''' <summary>
    ''' The interval is 86,400,000 milliseconds. Elapsed is raised on a thread-pool thread, which is
    ''' why the handler posts the heartbeat back to the request's synchronization context.
    ''' </summary>
    Private WithEvents _ActivationTimer As New System.Timers.Timer(TimeSpan.FromDays(1).TotalMilliseconds)   'simple, non-logging timer to invoke download activation events on a regular basis (every 24 hours)

    Private Const DebugProgressToast As Boolean = False
    Private Const DebugWarningToast As Boolean = False
    ''' <summary>
    ''' Used twice: expiration toasts appear when the licence ends within this many days, and a
    ''' manual activation token is rejected once its server timestamp is more than this many days
    ''' old.
    ''' </summary>
    Private Const LicenseExpirationThresholdDays As Integer = 7

    Private Property ServerTimestamp() As Nullable(Of DateTime)
        Get
            Return _ServerTimestamp
        End Get
        Set(value As Nullable(Of DateTime))

            ' Keeps the newest value. For example, with 10:00 stored, 09:00 is ignored and 11:00
            ' replaces it. Assigning Nothing also leaves a stored value unchanged, because the
            ' comparison with Nothing is not True.
            If _ServerTimestamp.HasValue = True Then
                'update only if the new value is further in the future than the old value
                If value > _ServerTimestamp Then _ServerTimestamp = value
            Else
                _ServerTimestamp = value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Called only from Dispose. It stops and disposes the timer, then hands the latest server
    ''' timestamp to the activation store. Any exception is logged rather than thrown so that
    ''' disposal always completes.
    ''' </summary>
    Private Sub Cleanup()
        Try
            _ActivationTimer.Stop()
            _ActivationTimer.Dispose()

            If _ActivationIO IsNot Nothing Then
                _ActivationIO.Timestamp(_ServerTimestamp)
            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub

    Public Sub ShowManualActivationDialog()
        Try
            Dim oActivationError As New APIActivationError
            ' Not passed on. The dialog below is built from this instance and the current
            ' activation store instead.
            oActivationError.ErrorCode = ActivationError.Unknown

            ' Don't let thread access timer flags while getting manual input
            _ActivationTimer.Stop()

            ' Refresh online status to make sure the current status is correct
            Cloud.sourceRequester.RefreshOnlineStatus(True)

            Using oResponseActivation As New ResponseActivations(Me, _ActivationIO)
                ' Retry together with a token path means the user supplied a manual activation
                ' file. Any other result just closes the dialog.
                If oResponseActivation.ShowDialog(Cloud.sourceRequester.hWnd) = DialogResult.Retry Then
                    ' Take the manual activation token and force an authentication (update to disk and identity);
                    ' in case the user is requesting the activation key for another machine.
                    If String.IsNullOrWhiteSpace(oResponseActivation.ManualActivationToken) = False Then
                        RequestManualActivation(oResponseActivation.ManualActivationToken)
                    End If
                End If
            End Using
        Finally
            ' Runs even if the dialog throws, so the online status is refreshed again and the
            ' daily heartbeat is always re-armed.
            Cloud.sourceRequester.RefreshOnlineStatus()
            _ActivationTimer.Start()
        End Try
    End Sub

    <ComVisible(False)>
    Public Sub RequestSoftwareDeactivation(owner As IWin32Window)
        Try
            Cloud.sourceRequester.hWnd = owner
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try

        RequestSoftwareDeactivation()
    End Sub

    ''' <summary>
    ''' COM-friendly overload that takes a raw window handle. Zero or a negative value clears the
    ''' owner. Control.FromHandle gives Nothing when the handle is not a Windows Forms control, and
    ''' then dialogs have no owner.
    ''' </summary>
    Public Sub RequestSoftwareDeactivation(Optional owner As Int32 = 0)
        Try
            If owner <= 0 Then
                Cloud.sourceRequester.hWnd = Nothing
            Else
                Cloud.sourceRequester.hWnd = Control.FromHandle(New IntPtr(owner))
            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try

        RequestSoftwareDeactivation()
    End Sub

    <ComVisible(False)>
    Private Sub RequestSoftwareDeactivation()
        Try
            ' Deactivation needs the server, so connectivity is checked first. When offline, only
            ' a message is shown and no deactivation dialog opens.
            Cloud.sourceRequester.RefreshOnlineStatus(True)
            If Cloud.sourceRequester.IsOnline = False Then
                Dim eResult As DialogResult = Utilities.ShowMessage(Cloud.sourceRequester.hWnd, My.Resources.DeactivationNoResponseFromServer, My.Resources.ServerCommunicationErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Using oDeactivation As New DeactivateSoftware(Me)
                    Dim eResult As DialogResult = oDeactivation.ShowDialog(Cloud.sourceRequester.hWnd)

                    ' Abort from the deactivation dialog makes this component close the calling
                    ' application.
                    If eResult = DialogResult.Abort Then
                        _Request.CloseCallingApplication()
                    End If
                End Using
            End If
        Finally
            Cloud.sourceRequester.RefreshOnlineStatus()
        End Try

    End Sub

    <ComVisible(False)>
    Public Sub RequestSoftwareAuthentication(IsSilent As Boolean, RunSynchronously As Boolean, Force As Boolean, owner As IWin32Window)
        Try
            Cloud.sourceRequester.hWnd = owner
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try

        RequestSoftwareAuthentication(IsSilent, RunSynchronously, Force)
    End Sub

    ''' <summary>
    ''' COM-friendly overload. Zero or a negative handle clears the owner, and any other value is
    ''' resolved with Control.FromHandle before the shared request runs.
    ''' </summary>
    Public Sub RequestSoftwareAuthentication(IsSilent As Boolean, RunSynchronously As Boolean, Force As Boolean, Optional owner As Int32 = 0)
        Try
            If owner <= 0 Then
                ' No information was provided.
                Cloud.sourceRequester.hWnd = Nothing
            Else
                Cloud.sourceRequester.hWnd = Control.FromHandle(New IntPtr(owner))
            End If
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try

        RequestSoftwareAuthentication(IsSilent, RunSynchronously, Force)
    End Sub

    <ComVisible(False)>
    Public Sub RequestSoftwareAuthentication(IsSilent As Boolean, RunSynchronously As Boolean, Force As Boolean)

        ' Note: This authentication process only verifies credentials using AppAuth.
        ' The only exception to this is when the Serial and AuthN are both INVALID and
        ' Software Activation is enabled.  In this case, activation generate a new set
        ' of credentials that must be used to re-authenticate.
        Try
            ' Both events are raised. NotAuthenticated tells the host why, and RequestComplete
            ' still reports a 401 failure, so anything waiting for a completion is released.
            If _IsAuthenticated = False Then
                Utilities.AddEventLogEntry(My.Resources.AssemblyNotAuthenticated, EventLogEntryType.Error)

                RaiseEvent NotAuthenticated()

                RaiseEvent RequestComplete(Request.WebRequestResponse.Failure, New RequestResponse With {.StatusCode = HttpStatusCode.Unauthorized, .ErrorCode = ActivationError.Unknown}, False)   'throw an event with an error result
                Exit Sub
            Else
                ' While another request is in flight, this call returns silently. A retry flagged
                ' by HandleActivationResponse or by the error dialog is the only case allowed
                ' through.
                If Cloud.isBusy Then
                    If _IsRetryAuthenticationEnabled = False Then
                        ' Allow progress to be handled by the others
                        Exit Sub
                    End If
                End If

                ' Cleared straight away so that only one re-entry per retry request passes the
                ' busy gate.
                _IsRetryAuthenticationEnabled = False

                ' replicate these preliminary checks performed within Request-ProcessActivationRequest
                If Not IsAuthenticationCodeFormatValid(Cloud.sourceRequester.AuthenticationCode) OrElse Not IsSerialNumberFormatValid(Cloud.sourceRequester.SerialNumber, Cloud.sourceRequester.SerialNumberPrefix) Then
                    ' bogus asset detected
                    RaiseEvent RequestComplete(Request.WebRequestResponse.Failure, New RequestResponse With {.StatusCode = HttpStatusCode.Unauthorized, .ErrorCode = ActivationError.Unknown}, False)   'throw an event with an error result
                    Exit Sub
                End If

                Dim oSecurityManager As New Security.Manager()
                Dim bIsAuthenticated As Boolean
                SyncLock oAuthenticationSemaphore
                    bIsAuthenticated = oSecurityManager.Authenticate(Cloud.sourceRequester.ProductCode, Cloud.sourceRequester.SerialNumber, Cloud.sourceRequester.AuthenticationCode)
                End SyncLock

                ' The activation flag is updated only when the credentials authenticate or the
                ' licence is expired. On any other failure the requester keeps its previous value.
                If bIsAuthenticated = True Then
                    Cloud.sourceRequester.IsSoftwareActivationEnabled = oSecurityManager.Feature(Security.Manager.Features.SoftwareActivation)
                Else
                    ' use local copy
                    If oSecurityManager.Expired Then
                        Cloud.sourceRequester.IsSoftwareActivationEnabled = oSecurityManager.Feature(Security.Manager.Features.SoftwareActivation)
                    End If
                End If

                ' Without software activation the result depends only on the local check: 200 if
                ' authenticated, otherwise 401 with SoftwareActivationExpired or Unknown depending
                ' on expiry. No activation file is touched in this case.
                If Cloud.sourceRequester.IsSoftwareActivationEnabled = False Then
                    If bIsAuthenticated = True Then
                        RaiseEvent RequestComplete(Request.WebRequestResponse.Success, New RequestResponse With {.StatusCode = HttpStatusCode.OK, .ErrorCode = ActivationError.Unknown}, False)
                    Else
                        RaiseEvent RequestComplete(Request.WebRequestResponse.Failure, New RequestResponse With {.StatusCode = HttpStatusCode.Unauthorized, .ErrorCode = If(oSecurityManager.Expired = True, ActivationError.SoftwareActivationExpired, ActivationError.Unknown)}, False)
                    End If

                    Exit Sub
                End If

                ' Created only once per instance. Later passes reload the same file object rather
                ' than reopening it.
                If _ActivationIO Is Nothing Then
                    _ActivationIO = New ActivationIO(Cloud.sourceRequester.ActivationFile)
                End If

                ' Continue get Activation Data
                Dim bIsDataLoaded As Boolean = _ActivationIO.Load()

                ' Start the heartbeat after login to ensure the one of the app's frame/window has been initialized and processing Windows Events (for Invoke)
                _ActivationTimer.Stop()
                ' Stopping and then starting resets the 24-hour countdown, so the next heartbeat
                ' comes one full day after this pass.
                _ActivationTimer.Start()

                ' Make sure we at least think that the API web address is initialized (valid)
                If (String.IsNullOrWhiteSpace(Cloud.sourceRequester.APIWebAddress) = False AndAlso Uri.IsWellFormedUriString(Cloud.sourceRequester.APIWebAddress, UriKind.Absolute) = True) = False Then
                    Utilities.AddEventLogEntry(My.Resources.ExceptionInvalidURL, EventLogEntryType.Error)

                    ' Prepare and return an Activation Error Message
                    HandleActivationErrorResponse(HttpStatusCode.ServiceUnavailable, New APIActivationError With {.ErrorCode = ActivationError.BusyOrOffline, .Message = My.Resources.ActivationNoResponseFromServer})
                    Exit Sub
                End If

                ' Stored on the instance because the response handlers and toast methods run later
                ' and read this flag, not the argument.
                _IsSilent = IsSilent

                ' Without Force, the server is skipped unless Cloud allows communication now or
                ' the stored activation needs renewal. A skipped pass reports success, may show an
                ' expiry toast, and clears Cloud.isBusy.
                If Force = False Then
                    If IsCommunicationWithActivationServerRequired() = False Then
                        Dim oRequestResponse As New RequestResponse With {.ErrorCode = ActivationError.Unknown, .StatusCode = HttpStatusCode.OK}
                        HandleActivationNotRequired(oRequestResponse)

                        Cloud.isBusy = False

                        Exit Sub
                    End If
                End If

                Cloud.sourceRequester.RefreshOnlineStatus(True)

                ' Offline with valid credentials is reported as 503 busy/offline. Offline with
                ' failing credentials is reported as 401, marked SoftwareActivationExpired when
                ' the licence has expired.
                If Cloud.sourceRequester.IsOnline = False Then
                    If bIsAuthenticated = True Then
                        HandleActivationErrorResponse(HttpStatusCode.ServiceUnavailable, New APIActivationError With {.ErrorCode = ActivationError.BusyOrOffline, .Message = My.Resources.ActivationNoResponseFromServer})
                    Else
                        HandleActivationErrorResponse(HttpStatusCode.Unauthorized, New APIActivationError With {.ErrorCode = If(oSecurityManager.Expired = True, ActivationError.SoftwareActivationExpired, ActivationError.Unknown), .Message = My.Resources.ActivationNoResponseFromServer})
                    End If

                    Exit Sub
                End If

                ' The request runs asynchronously only when the caller allows it and the stored
                ' activation does not already require activation. Otherwise the call blocks, so a
                ' first run or a lapsed activation cannot continue before the server answers.
                If Not RunSynchronously AndAlso Not _ActivationIO.IsSoftwareActivationRequired(ActivationError.Unknown, ActivationError.Unknown) Then
                    Cloud.isSynchronous = False
                Else
                    ' This is a priming activation gate: so we show it on the very first time.
                    Cloud.isSynchronous = True

                    If fProgress Is Nothing Then
                        fProgress = New Progress
                    End If
                End If

                ' Define a local boolean to match signature
                Dim bCancel As Boolean
                ' The host sees whether this call will block before any worker starts, and can
                ' cancel at no cost because Cloud.isBusy is still unchanged.
                RaiseEvent BeforeRequestActivation(Cloud.isSynchronous, bCancel)

                If bCancel = True Then Exit Sub

                If oAsyncRequestWorker Is Nothing Then
                    oAsyncRequestWorker = New BackgroundWorker()
                End If

                ' Set before the worker starts so that the wait loop below and any re-entrant call
                ' see the request as in flight immediately.
                Cloud.isBusy = True

                ' The activation token is the worker's argument. If it is Nothing, DoWork does
                ' nothing, and the completion handler reports a busy/offline error.
                oAsyncRequestWorker.RunWorkerAsync(Request.SoftwareActivationToken)

                If Cloud.isSynchronous Then
                    If Not _IsSilent Then
                        fProgress.Show()
                    End If

                    ' Pumping messages lets RunWorkerCompleted run on this UI thread. The loop
                    ' ends only when one of the response handlers clears Cloud.isBusy.
                    Do While Cloud.isBusy = True
                        System.Windows.Forms.Application.DoEvents()
                    Loop

                    fProgress.Hide()
                End If
            End If

        Catch ex As Exception
            ' Unexpected errors are logged. With activation enabled they go through the error
            ' dialog path as busy/offline. Without it, a plain 500 failure is reported.
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)

            If Cloud.sourceRequester.IsSoftwareActivationEnabled Then
                HandleActivationErrorResponse(HttpStatusCode.InternalServerError, New APIActivationError With {.ErrorCode = ActivationError.BusyOrOffline, .Message = My.Resources.ActivationNoResponseFromServer})
            Else
                RaiseEvent RequestComplete(Request.WebRequestResponse.Failure, New RequestResponse With {.StatusCode = HttpStatusCode.InternalServerError, .ErrorCode = ActivationError.Unknown}, False)   'throw an event with an error result
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clears the stored activation data and saves it with no server timestamp, so the next check
    ''' finds no valid activation.
    ''' </summary>
    Friend Sub ResetActivationFile()
        If _ActivationIO IsNot Nothing Then
            _ActivationIO.MetaData.Reset()
            Dim bSaveResult As Boolean = _ActivationIO.Save(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Hyphen placement does not matter, only the count of the remaining characters. A null
    ''' argument throws on Replace.
    ''' </summary>
    Public Function IsAuthenticationCodeFormatValid(authenticationCode As String) As Boolean
        authenticationCode = authenticationCode.Replace("-", String.Empty)

        If String.IsNullOrWhiteSpace(authenticationCode) = False AndAlso authenticationCode.Length = AuthenticationCodeLength Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Example: with prefixes "AB|CD", "cd12345678" splits into prefix "cd" and eight serial
    ''' digits, and matches CD regardless of case. An empty entry, as in "AB|", also lets a bare
    ''' 8-character serial match. Anything under 8 characters always fails.
    ''' </summary>
    Public Function IsSerialNumberFormatValid(serialNumber As String, serialNumberPrefix As String) As Boolean
        ' assume the serialNumberPrefix has already been validated

        serialNumber = serialNumber.Trim()
        Dim result As Boolean = False

        If (serialNumber.Length >= SerialNumberLength) Then
            ' True when the prefix list has nothing but delimiters or whitespace. In that case the
            ' serial must be exactly eight characters with no prefix at all.
            If String.IsNullOrWhiteSpace(serialNumberPrefix.Replace("|", String.Empty)) <> False Then
                result = (serialNumber.Length = SerialNumberLength)
            Else
                ' The prefix is everything except the last eight characters, so a 10-character
                ' serial yields a 2-character prefix.
                Dim prefix = serialNumber.Substring(0, serialNumber.Length - SerialNumberLength)
                For Each validPrefix In serialNumberPrefix.Split(New [Char]() {"|"c})
                    If prefix.Equals(validPrefix, StringComparison.InvariantCultureIgnoreCase) Then
                        result = True
                        Exit For
                    End If
                Next

            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Server contact is needed whenever Cloud currently allows it. Otherwise it is needed only
    ''' when the stored activation says activation is required.
    ''' </summary>
    Private Function IsCommunicationWithActivationServerRequired() As Boolean
        If Cloud.IsCommunicationWithActivationServerAllowed(Cloud.sourceRequester) Then
            Return True
        Else
            Return _ActivationIO.IsSoftwareActivationRequired(ActivationError.Unknown, ActivationError.Unknown)
        End If
    End Function

    ''' <summary>
    ''' sActivationKey is a file path chosen in the dialog. The same authentication and busy gates
    ''' as RequestSoftwareAuthentication apply, then the file is parsed and decrypted locally and
    ''' checked against time rules before being applied.
    ''' </summary>
    Private Sub RequestManualActivation(sActivationKey As String)
        Dim bCancel As Boolean

        Try
            If _IsAuthenticated = True Then
                If Cloud.isBusy = False OrElse _IsRetryAuthenticationEnabled = True Then
                    ' If true only let the thread that initiated the Auth Request retry authentication.
                    _IsRetryAuthenticationEnabled = False

                    ' A missing file is reported as an invalid access token through the error
                    ' path, which shows the dialog again unless silent.
                    If File.Exists(sActivationKey) = False Then
                        HandleActivationErrorResponse(HttpStatusCode.BadRequest, New APIActivationError With {.ErrorCode = ActivationError.AccessTokenInvalid, .Message = My.Resources.MissingActivationFile})
                    Else
                        RaiseEvent BeforeRequestActivation(True, bCancel)

                        If bCancel = True Then Exit Sub

                        ' Manual entry request
                        Dim fileContent As String
                        Using sr As StreamReader = New StreamReader(sActivationKey)
                            fileContent = sr.ReadToEnd()
                            sr.Close()
                        End Using

                        Dim oAPIActivationResponse = New APIActivationResponse(fileContent)

                        ' The response Key and IV are decrypted with this component's RSA key and
                        ' then used to build the AES instance that decrypts the token payload.
                        Dim oAES As New AES(Utilities.oRSA.Decrypt(oAPIActivationResponse.Key), Utilities.oRSA.Decrypt(oAPIActivationResponse.IV))
                        Dim oAPIActivationResponseToken As APIActivationResponseToken
                        oAPIActivationResponseToken = New APIActivationResponseToken(oAPIActivationResponse, oAES)

                        Dim dCurrentDate As DateTime = Utilities.DateNowEx()

                        ' Seconds from the token's request time to now. Zero or less means the
                        ' token claims a request time that is not in the past. For example,
                        ' 10:00:05 against a clock of 10:00:00 gives -5 and the token is rejected.
                        If DateDiff(DateInterval.Second, oAPIActivationResponseToken.RequestTimeStamp, dCurrentDate) <= 0 Then
                            ' Activation token is invalid - may NOT be issued in the future.
                            HandleActivationErrorResponse(HttpStatusCode.BadRequest, New APIActivationError With {.ErrorCode = ActivationError.AccessTokenInvalid, .Message = My.Resources.ActivationManualActivationKeyInvalid})

                            ' The rejected key file is deleted so it cannot be offered again,
                            ' except under a debugger.
                            If Not Debugger.IsAttached Then
                                Try
                                    File.Delete(sActivationKey)
                                Catch
                                End Try
                            End If
                        ElseIf DateDiff(DateInterval.Day, oAPIActivationResponseToken.ServerTimestamp, If(_ServerTimestamp.HasValue, _ServerTimestamp.Value, dCurrentDate)) > LicenseExpirationThresholdDays Then
                            ' Activation token is invalid - is too old to reuse.
                            HandleActivationErrorResponse(HttpStatusCode.BadRequest, New APIActivationError With {.ErrorCode = ActivationError.AccessTokenInvalid, .Message = String.Format(My.Resources.ActivationKeyExpired, oAPIActivationResponseToken.ServerTimestamp.AddDays(LicenseExpirationThresholdDays + 1).ToShortDateString)})
                        Else
                            ' Reached only when the token's server time is at most seven days
                            ' before the latest known server time, or before now if none is known.
                            ' For example, eight days earlier gives 8 and is refused, and the
                            ' message dates the key's expiry as server time plus 8 days.
                            HandleActivationResponse(HttpStatusCode.OK, oAPIActivationResponse, oAPIActivationResponseToken)

                            ' Start the heartbeat after login to ensure the one of the app's frame/window has been initialized and processing Windows Events (for Invoke)
                            _ActivationTimer.Stop()
                            _ActivationTimer.Start()
                        End If
                    End If
                End If
            Else
                RaiseEvent NotAuthenticated()
            End If

        Catch ex As Exception
            ' Any failure in reading, parsing or decrypting the file is reported as an invalid
            ' activation token rather than surfacing the exception.
            HandleActivationErrorResponse(HttpStatusCode.BadRequest, New APIActivationError With {.ErrorCode = ActivationError.AccessTokenInvalid, .Message = My.Resources.InvalidActivationToken})
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        Finally
            ' Runs on every path so that a progress form from an earlier synchronous request never
            ' stays on screen.
            If fProgress IsNot Nothing Then
                fProgress.Hide()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes a manual activation request to a file the user chooses, so activation can be done for
    ''' a machine without direct server access. It uses the public key last stored in settings,
    ''' which the worker refreshes on each online request.
    ''' </summary>
    Friend Sub GetManualActivationRequestToken()
        Try
            Using oSaveFileDialog As New SaveFileDialog()
                oSaveFileDialog.Filter = String.Format(My.Resources.ActivationRequestTokenDialogFilter, APIActivationRequestToken.Extension)
                oSaveFileDialog.Title = My.Resources.TitleSaveActivationToken
                Dim oResult = oSaveFileDialog.ShowDialog()

                If oResult = DialogResult.OK Then
                    Dim oActivationRequest = GetManualAPIActivationRequest(My.Settings.ApiPublicKey)
                    Dim oActivationRequestJSON = oActivationRequest.ToString

                    Using sw As StreamWriter = New StreamWriter(oSaveFileDialog.FileName)
                        sw.WriteLine(oActivationRequestJSON)
                        sw.Close()
                    End Using
                End If
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function GetAPIActivationRequest(sPublicKey As String) As APIActivationRequest
        Return GetAPIActivationRequest(sPublicKey, False)
    End Function

    Private Function GetManualAPIActivationRequest(sPublicKey As String) As APIActivationRequest
        Return GetAPIActivationRequest(sPublicKey, True)
    End Function

    ''' <summary>
    ''' Hybrid encryption: the token is encrypted with a fresh AES key and IV made for this request,
    ''' and those are encrypted with the server's RSA public key. This component's own public key is
    ''' included so the response key material can be decrypted with oRSA.
    ''' </summary>
    Private Function GetAPIActivationRequest(sPublicKey As String, bIsManualActivation As Boolean) As APIActivationRequest
        Try
            Dim oAPIActivationToken = New APIActivationRequestToken
            With oAPIActivationToken
                ' Sent without hyphens, matching the length rule in
                ' IsAuthenticationCodeFormatValid.
                .AuthenticationCode = Cloud.sourceRequester.AuthenticationCode.Replace("-", String.Empty)
                .Fingerprint = Cloud.sourceRequester.FingerPrint
                .IsManualActivation = bIsManualActivation
                .IsRunningInVirtualEnvironment = Cloud.sourceRequester.IsRunningInVirtualEnvironment
                .RequestTimeStamp = Utilities.DateNowEx()
                .OperatingSystem = Cloud.sourceRequester.OperatingSystem
                .ProductName = Cloud.sourceRequester.ProductName
                .ProductVersion = Cloud.sourceRequester.ProductVersion
                .SerialNumber = Cloud.sourceRequester.SerialNumber
                .SystemDomain = Cloud.sourceRequester.SystemDomain
                .SystemName = Cloud.sourceRequester.SystemName
                ' The application culture name goes with the request, and the error message
                ' comments elsewhere leave localization to later stages.
                .LocalCulture = My.Application.Culture.Name
            End With

            ' The handshake data contains the server (public key) encrypted AES Key and IV used to
            ' encrypt the secure (payload) portion of the data packet
            Dim oAPIActivationRequest = New APIActivationRequest()
            Dim oAES As New AES()        'create key material specific to this request

            With oAPIActivationRequest
                .IV = Utilities.oRSA.Encrypt(oAES.IV, sPublicKey)
                .Key = Utilities.oRSA.Encrypt(oAES.Key, sPublicKey)
                .PublicKey = Utilities.oRSA.PublicKey
                .Token = oAPIActivationToken.Encrypt(oAES)
            End With

            Return oAPIActivationRequest
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Overload used for online responses, where the token still has to be decrypted from the
    ''' response.
    ''' </summary>
    Private Sub HandleActivationResponse(eStatusCode As HttpStatusCode, oActivationResponse As APIActivationResponse)
        HandleActivationResponse(eStatusCode, oActivationResponse, Nothing)
    End Sub

    ''' <summary>
    ''' Applies a successful activation. The token is decrypted if needed and written to the store
    ''' with confirmation dates and the server time, then credentials are compared. If the server
    ''' issued different credentials that pass locally, a forced re-authentication follows.
    ''' Otherwise the result is reported and the busy flag is cleared.
    ''' </summary>
    Private Sub HandleActivationResponse(eStatusCode As HttpStatusCode, oActivationResponse As APIActivationResponse, oActivationResponseToken As APIActivationResponseToken)
        Dim oRequestResponse As RequestResponse = New RequestResponse
        Dim sNewSerialNumber As String = String.Empty
        Dim sNewAuthenticationCode As String = String.Empty

        Try
            oRequestResponse.StatusCode = eStatusCode
            oRequestResponse.ErrorCode = ActivationError.Unknown

            If oActivationResponseToken Is Nothing Then
                ' Decrypt the downloaded token with the handshake key material.
                Dim oAES As New AES(Utilities.oRSA.Decrypt(oActivationResponse.Key), Utilities.oRSA.Decrypt(oActivationResponse.IV))

                oActivationResponseToken = New APIActivationResponseToken(oActivationResponse, oAES)
            End If

            oRequestResponse.Token = oActivationResponseToken

            ' Loading the token updates the in-memory metadata that the confirmation dates below
            ' are then written into.
            Dim bIsDataLoaded As Boolean = _ActivationIO.Load(oActivationResponseToken)
            _ActivationIO.MetaData.DateLastConfirmedServer = oActivationResponseToken.ServerTimestamp
            _ActivationIO.MetaData.DateLastConfirmedLocal = oActivationResponseToken.RequestTimeStamp

            ' Assigned through the property so an older server time cannot overwrite a newer one.
            ' Save then receives the merged value.
            ServerTimestamp = oActivationResponseToken.ServerTimestamp
            Dim bSaveResult As Boolean = _ActivationIO.Save(_ServerTimestamp)

            ' A case-insensitive difference in either the serial or the code means the server
            ' issued replacement credentials.
            If Cloud.sourceRequester.SerialNumber.Equals(oActivationResponseToken.SerialNumber, StringComparison.InvariantCultureIgnoreCase) = False OrElse Cloud.sourceRequester.AuthenticationCode.Equals(oActivationResponseToken.AuthenticationCode, StringComparison.InvariantCultureIgnoreCase) = False Then
                Dim oSecurityManager As New Security.Manager()
                Dim bIsAuthenticated As Boolean
                SyncLock oAuthenticationSemaphore
                    bIsAuthenticated = oSecurityManager.Authenticate(Cloud.sourceRequester.ProductCode, oActivationResponseToken.SerialNumber, oActivationResponseToken.AuthenticationCode)
                End SyncLock

                If bIsAuthenticated Then
                    ' Current instance is no longer valid.
                    ' Store the authentication flag for retry following activation process.
                    _IsRetryAuthenticationEnabled = oSecurityManager.Feature(Security.Manager.Features.SoftwareActivation)

                    RaiseEvent SoftwareRegistrationChanged(oActivationResponseToken.SerialNumber, oActivationResponseToken.AuthenticationCode)
                Else
                    ' The authentication code is masked in the log, and only the serial number is
                    ' written.
                    Utilities.AddEventLogEntry(String.Format(My.Resources.InvalidCredentialsFromServer, oActivationResponseToken.SerialNumber, "********"), EventLogEntryType.Error)
                End If

            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        Finally
            ' In the Finally block, so a retry or a completion happens even when applying the
            ' response threw. A retry keeps the same silence and synchronous mode.
            If Me._IsRetryAuthenticationEnabled Then
                ' re-authenticate using the newly issued credentials
                RequestSoftwareAuthentication(_IsSilent, Cloud.isSynchronous, True)
            Else
                ' Shows the near-expiry toast only when the stored licence has an expiration date.
                If _ActivationIO.MetaData.DateLicenseExpires Is Nothing = False Then
                    DisplayExpirationToast(_ActivationIO.MetaData.DateLicenseExpires)
                End If

                RaiseEvent RequestComplete(Request.WebRequestResponse.Success, oRequestResponse, True)
                _ActivationTimer.Start()

                ' Cleared last, so a synchronous caller's wait loop exits only after
                ' RequestComplete has been raised and the timer re-armed.
                Cloud.isBusy = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The structure is passed ByRef so the caller's copy becomes 200/Unknown.
    ''' HandleActivationErrorResponse relies on this: after this call, its error check fails and it
    ''' only clears Cloud.isBusy. Only one toast is queued: the invalid-token warning takes
    ''' precedence over the expiry warning.
    ''' </summary>
    Private Sub HandleActivationNotRequired(ByRef requestResponse As RequestResponse)
        If requestResponse.ErrorCode = ActivationError.AccessTokenInvalid Then
            ' access token invalid
            DisplayGenericWarningToast(My.Resources.ActivationManualActivationKeyInvalid)

        ElseIf _ActivationIO.MetaData.DateLicenseExpires Is Nothing = False Then
            DisplayExpirationToast(_ActivationIO.MetaData.DateLicenseExpires)

        End If

        requestResponse.ErrorCode = ActivationError.Unknown
        requestResponse.StatusCode = HttpStatusCode.OK

        RaiseEvent RequestComplete(Request.WebRequestResponse.Success, requestResponse, True)
    End Sub

    ''' <summary>
    ''' Handles every failure, whether from the server or made up locally. It decrypts the token in
    ''' the error, maps it to a RequestResponse, updates the store for 401s, and then shows the
    ''' activation dialog, or closes the application when silent. Cloud.isBusy is cleared on every
    ''' path that finishes, including a rethrown exception.
    ''' </summary>
    Private Sub HandleActivationErrorResponse(eStatusCode As HttpStatusCode, oActivationErrorResponse As APIActivationError)
        Try
            Dim oAES As New AES(Utilities.oRSA.Decrypt(oActivationErrorResponse.Key), Utilities.oRSA.Decrypt(oActivationErrorResponse.IV))
            Dim oAPIActivationResponseToken As New APIActivationResponseToken(oActivationErrorResponse, oAES)
            ' An Unknown error code is reported as BusyOrOffline. For example, a server 500 with
            ' no specific code reaches the host as BusyOrOffline.
            Dim oRequestResponse As New RequestResponse() With {.StatusCode = eStatusCode,
                                                                .ErrorCode = If(oActivationErrorResponse.ErrorCode = ActivationError.Unknown, ActivationError.BusyOrOffline, oActivationErrorResponse.ErrorCode),
                                                                .Token = oAPIActivationResponseToken}

            Select Case eStatusCode
                ' A 401 means the server refused activation. Its token data and server time are
                ' still saved so the refusal persists locally.
                Case HttpStatusCode.Unauthorized
                    Dim bIsDataLoaded As Boolean = _ActivationIO.Load(oAPIActivationResponseToken)
                    ServerTimestamp = oAPIActivationResponseToken.ServerTimestamp
                    _ActivationIO.Save(_ServerTimestamp)
                Case Else
                    ' All other external statuses (successful activation status codes and server failure status codes)

                    ' This is checking if the last download from the server is valid; or if not time for a new activation run
                    Dim oErrorCode As ActivationError
                    ' For other statuses, the stored activation decides whether this failure
                    ' actually blocks use. When activation is still required and the returned code
                    ' is anything other than SoftwareActivationRequired, that code replaces the
                    ' response's code. When activation is not required, the failure only produces
                    ' a toast.
                    If _ActivationIO.IsSoftwareActivationRequired(oErrorCode, oRequestResponse.ErrorCode) Then
                        If oErrorCode <> ActivationError.SoftwareActivationRequired Then
                            oRequestResponse.ErrorCode = oErrorCode
                        End If
                    Else
                        ' Activation is not needed and the response is a failure; so we have a toast here and nothing else
                        HandleActivationNotRequired(oRequestResponse)
                    End If
            End Select

            ' localization shall occur downstream
            If oRequestResponse.StatusCode <> HttpStatusCode.OK OrElse oRequestResponse.ErrorCode <> ActivationError.Unknown Then
                ' to allow access to error message
                oActivationErrorResponse.ErrorCode = oRequestResponse.ErrorCode

                ' Non-silent failures open the activation dialog. Silent ones cannot ask the user,
                ' so they report an activation error and close the calling application.
                If _IsSilent = False Then
                    ' Stopped while the modal dialog is open so the heartbeat cannot start another
                    ' authentication on top of it. It is restarted after the dialog closes.
                    _ActivationTimer.Stop()

                    ' The dialog receives the systems already activated under this licence, or an
                    ' empty list when there is no token.
                    Using oResponseActivation As New ResponseActivations(Me, oActivationErrorResponse, If(oAPIActivationResponseToken Is Nothing = False, oAPIActivationResponseToken.ActivatedSystems, New List(Of APISystem)))
                        Select Case oResponseActivation.ShowDialog(Cloud.sourceRequester.hWnd)
                            Case DialogResult.Retry
                                ' Set before any retry path so the re-entered
                                ' RequestSoftwareAuthentication gets past the busy gate left by
                                ' this request.
                                _IsRetryAuthenticationEnabled = True

                                If String.IsNullOrWhiteSpace(oResponseActivation.ManualActivationToken) = False Then
                                    ' Note: An encrypted Access Token exchanged for new authentication credentials.
                                    RequestManualActivation(oResponseActivation.ManualActivationToken)
                                ElseIf oResponseActivation.IsLicenseChanged Then
                                    ' updated serial/authn from server during activation
                                    Dim oSecurityManager As New Security.Manager()
                                    Dim bIsAuthenticated As Boolean
                                    SyncLock oAuthenticationSemaphore
                                        bIsAuthenticated = oSecurityManager.Authenticate(Cloud.sourceRequester.ProductCode, Cloud.sourceRequester.SerialNumber, Cloud.sourceRequester.AuthenticationCode)
                                    End SyncLock

                                    If bIsAuthenticated = True Then
                                        ' updated credentials are valid
                                        RaiseEvent SoftwareRegistrationChanged(Cloud.sourceRequester.SerialNumber, Cloud.sourceRequester.AuthenticationCode)

                                        ' New credentials that use activation go through a forced,
                                        ' non-silent pass. New credentials without activation
                                        ' finish immediately as a success.
                                        If oSecurityManager.Feature(Security.Manager.Features.SoftwareActivation) Then
                                            ' retry attempt
                                            Cloud.sourceRequester.RefreshOnlineStatus(True)

                                            ' force re-authentication using newly issued credentials
                                            RequestSoftwareAuthentication(False, Cloud.isSynchronous, True)
                                        Else
                                            ' the new license is a Non-Activated level that should launch without manual key (silent) activation
                                            _IsRetryAuthenticationEnabled = False
                                            oRequestResponse.ErrorCode = ActivationError.Unknown
                                            oRequestResponse.StatusCode = HttpStatusCode.OK
                                            RaiseEvent RequestComplete(Request.WebRequestResponse.Success, oRequestResponse, False)
                                            Cloud.isBusy = False
                                        End If
                                    Else
                                        ' Invalid license serial/authentication data from server.  This is actually an internal error.
                                        ' Do NOT attempt to authenticate again!
                                        Utilities.AddEventLogEntry(String.Format(My.Resources.InvalidCredentialsFromServer, Cloud.sourceRequester.SerialNumber, "********"), EventLogEntryType.Error)
                                        ' Credentials changed by the server but failing locally
                                        ' cannot be retried usefully, so the request ends with an
                                        ' activation error and the application is closed.
                                        RaiseEvent RequestComplete(Request.WebRequestResponse.ActivationError, oRequestResponse, True)
                                        _Request.CloseCallingApplication()
                                        Cloud.isBusy = False
                                    End If
                                Else
                                    ' We do not have updated credentials to authenticate.  Just perform the same
                                    ' activation action (most likely a manual activation key request).
                                    Cloud.sourceRequester.RefreshOnlineStatus(True)

                                    ' With no new credentials or token, the same activation is
                                    ' simply forced again in non-silent mode after refreshing
                                    ' connectivity.
                                    RequestSoftwareAuthentication(False, Cloud.isSynchronous, True)
                                End If

                            Case Else
                                ' Any result other than Retry from the dialog ends the
                                ' application.
                                RaiseEvent RequestComplete(Request.WebRequestResponse.ActivationError, oRequestResponse, True)

                                ' Call cleanup and shutdown outside of the instance effected by the network or user input failure.
                                _Request.CloseCallingApplication()
                                Cloud.isBusy = False

                        End Select
                    End Using

                    ' Re-armed after the dialog regardless of which branch ran, including the
                    ' paths that asked the application to close.
                    _ActivationTimer.Start()
                Else
                    ' Activation fail in silent (e.g. start-up activation) can NOT continue 
                    RaiseEvent RequestComplete(Request.WebRequestResponse.ActivationError, oRequestResponse, True)
                    _Request.CloseCallingApplication()
                    Cloud.isBusy = False
                End If
            Else
                ' A response that ended with 200 and Unknown, typically via
                ' HandleActivationNotRequired, needs no dialog, so only the busy flag is cleared.
                Cloud.isBusy = False
            End If

        Catch ex As Exception
            ' Cleared before rethrowing so a synchronous caller's DoEvents loop does not wait
            ' forever on a request that has failed.
            Cloud.isBusy = False
            ' the program shall not activate on a hard error condition
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Queues an expiry toast when the licence ends within seven days, counting whole days from
    ''' today's date to the expiry. For example, expiry five days ahead gives 5 and shows a toast,
    ''' and an expiry already passed gives a negative count and also shows one.
    ''' </summary>
    Private Sub DisplayExpirationToast(dLicenseExpirationDate As Nullable(Of DateTime))
        Try
            If _IsSilent = True Then
                ' Silent startup does not pop up initial warning for license expiration.
            Else
                If dLicenseExpirationDate IsNot Nothing Then
                    ' The ToShortDateString round trip removes the time of day, so the count runs
                    ' from today's midnight.
                    Dim iTotalDays As Long = DateDiff(DateInterval.Day, CDate(Utilities.DateNowEx().ToShortDateString), dLicenseExpirationDate.Value)

                    If iTotalDays <= LicenseExpirationThresholdDays Then
                        If oAsyncWarningWorker Is Nothing OrElse oAsyncWarningWorker.IsBusy = True Then oAsyncWarningWorker = New BackgroundWorker()

                        oAsyncWarningWorker.RunWorkerAsync(dLicenseExpirationDate.Value)
                    End If
                End If

            End If
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Queues a toast with a fixed message, skipped when silent or when the message is blank.
    ''' </summary>
    Private Sub DisplayGenericWarningToast(sMessage As String)
        Try
            If _IsSilent = True Then
                ' Silent startup does not pop up initial warning.
            ElseIf String.IsNullOrWhiteSpace(sMessage) = False Then
                If oAsyncWarningWorker Is Nothing OrElse oAsyncWarningWorker.IsBusy = True Then oAsyncWarningWorker = New BackgroundWorker()

                oAsyncWarningWorker.RunWorkerAsync(sMessage)
            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It first refreshes the server's public key, where failure is only
    ''' logged and the stored key is reused. It then builds the encrypted request and posts it with
    ''' the activation token. The response, or a made-up 500 on failure, becomes e.Result for the
    ''' completion handler.
    ''' </summary>
    Private Sub oAsyncRequestWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles oAsyncRequestWorker.DoWork
        Try
            If e.Argument IsNot Nothing Then
                Dim sSoftwareActivationToken As String = CStr(e.Argument)

                Cloud.isBusy = True 'cannot make another call until this completes

                Using oHttpClient As New HttpClient()
                    ' call worker thread to perform the activate unlock request and then the worker complete routines will post our response event 
                    Dim oHttpResponseMessage As HttpResponseMessage

                    Cloud.InitializeWebClient(oHttpClient)

                    Try
                        oHttpResponseMessage = Cloud.MakeWebRequest(oHttpClient, Cloud.WebRequestType.Get, ApiPublicKey)
                        If oHttpResponseMessage.IsSuccessStatusCode = True Then
                            ' Blocking on Result is acceptable here because this runs on the
                            ' worker thread, not the UI thread.
                            My.Settings.ApiPublicKey = oHttpResponseMessage.Content.ReadAsAsync(Of APIStringItem).Result.Value
                        Else
                            Utilities.AddEventLogEntry(String.Format(My.Resources.ExceptionRequestPublicKey, vbNewLine & Cloud.GetParsedErrorMessage(oHttpResponseMessage.Content.ReadAsStringAsync.Result)), EventLogEntryType.Error)
                        End If

                    Catch ex As Exception
                        Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
                    End Try

                    Try
                        Dim oAPIActivationRequest As APIActivationRequest = GetAPIActivationRequest(My.Settings.ApiPublicKey)
                        oHttpResponseMessage = Cloud.MakeWebRequest(oHttpClient, Cloud.WebRequestType.Create, sSoftwareActivationToken, oAPIActivationRequest)
                        If oHttpResponseMessage.IsSuccessStatusCode = False Then
                            Utilities.AddEventLogEntry(String.Format(My.Resources.ExceptionRequestActivation, vbNewLine & Cloud.GetParsedErrorMessage(oHttpResponseMessage.Content.ReadAsStringAsync.Result)), EventLogEntryType.Error)
                        End If
                    Catch ex As Exception
                        Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
                        ' A made-up 500 with no content makes the completion handler take the
                        ' busy/offline path instead of trying to parse a body.
                        oHttpResponseMessage = New HttpResponseMessage(HttpStatusCode.InternalServerError)
                    End Try

                    ' send the result to the completed event
                    e.Result = oHttpResponseMessage
                End Using
            End If
        Catch ex As Exception
            ' the program shall not activate on a hard error condition
            Cloud.isBusy = False
            Utilities.AddEventLogEntry(Cloud.LastRequestResponse, EventLogEntryType.Error)
            ' A rethrown exception is stored in the completion arguments, and reading e.Result in
            ' the completion handler then throws. Its Catch block turns that into a busy/offline
            ' error response.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the thread that started the worker, which is the UI thread in the synchronous case,
    ''' where the DoEvents loop lets it run. It hides progress and routes to the success or error
    ''' handler by HTTP status.
    ''' </summary>
    Private Sub oAsyncRequestWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles oAsyncRequestWorker.RunWorkerCompleted
        Try
            If fProgress IsNot Nothing Then
                Try
                    fProgress.Hide()
                Catch
                End Try
            End If

            ' No result means DoWork skipped the request because its token argument was Nothing.
            If e.Result IsNot Nothing AndAlso TypeOf e.Result Is HttpResponseMessage Then
                Dim oHttpResponseMessage As HttpResponseMessage = DirectCast(e.Result, HttpResponseMessage)

                If oHttpResponseMessage.IsSuccessStatusCode = True Then
                    HandleActivationResponse(oHttpResponseMessage.StatusCode, oHttpResponseMessage.Content.ReadAsAsync(Of APIActivationResponse).Result)
                ElseIf oHttpResponseMessage.Content IsNot Nothing Then
                    ' A failed status with a body is parsed as the server's structured error, so
                    ' its error code and token reach the dialog.
                    HandleActivationErrorResponse(oHttpResponseMessage.StatusCode, oHttpResponseMessage.Content.ReadAsAsync(Of APIActivationError).Result)
                Else
                    ' We didn't get any response content delivered in the error state.
                    HandleActivationErrorResponse(oHttpResponseMessage.StatusCode, New APIActivationError() With {.ErrorCode = ActivationError.BusyOrOffline, .Message = My.Resources.ActivationNoResponseFromServer})
                End If
            Else
                ' We didn't get a download.
                HandleActivationErrorResponse(HttpStatusCode.BadRequest, New APIActivationError() With {.ErrorCode = ActivationError.BusyOrOffline, .Message = My.Resources.ActivationNoResponseFromServer})
            End If

        Catch ex As Exception
            ' A parse or handler failure is reported as busy/offline with the exception text as
            ' the message, and both the last response and the exception are logged.
            HandleActivationErrorResponse(HttpStatusCode.BadRequest, New APIActivationError() With {.ErrorCode = ActivationError.BusyOrOffline, .Message = ex.Message})
            Utilities.AddEventLogEntry(Cloud.LastRequestResponse, EventLogEntryType.Error)
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Elapsed arrives on a thread-pool thread. Posting to the request's synchronization context
    ''' runs the heartbeat where dialogs and forms can be used. Without one, it runs directly on the
    ''' timer thread.
    ''' </summary>
    Private Sub _ActivationTimer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _ActivationTimer.Elapsed
        Try
            If _Request.RequestThreadContext IsNot Nothing Then
                ' Post through proper sync context (may be hidden or event system is busy)
                _Request.RequestThreadContext.Post(AddressOf PerformActivationHeartBeat, Nothing)
            Else
                ' Invoke on current thread state (ASP.Net edge case where we have no UI/Form)
                PerformActivationHeartBeat(Nothing)
            End If
        Catch ex As Exception
            ' A failed heartbeat is treated as fatal: the user is told and the calling application
            ' is force-closed.
            Utilities.AddEventLogEntry(String.Format(My.Resources.HeartbeatCheckFailed, _Request.RequestThreadContext IsNot Nothing, ex.Message), EventLogEntryType.Error)
            Try
                Utilities.ShowMessage(Cloud.sourceRequester.hWnd, My.Resources.MissingLicenseOrProduct & vbNewLine & My.Resources.MessageForceCloseCallingApplication, My.Resources.HeartbeartTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Catch
                ' Use Hard MessageBox (definitely has to return to main application thread if silent initiated)
                MsgBox(My.Resources.MissingLicenseOrProduct & vbNewLine & My.Resources.MessageForceCloseCallingApplication, MsgBoxStyle.Exclamation, My.Resources.HeartbeartTitle)
            End Try
            ' Called with True here, unlike the other close calls in this class, after the user
            ' has been told.
            _Request.CloseCallingApplication(True)

            ' Cannot make any more Cloud (API) calls or return an async download result
            Cloud.isBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the server time lets this pass store whatever the server now returns, even a value
    ''' earlier than the last one. The pass is non-silent, may run asynchronously, and is not
    ''' forced, so the server is contacted only when needed.
    ''' </summary>
    Friend Sub PerformActivationHeartBeat(state As [Object])
        _ServerTimestamp = Nothing
        RequestSoftwareAuthentication(False, False, False)

        ' Start the heartbeat after login to ensure the one of the app's frame/window has been initialized and processing Windows Events (for Invoke)
        _ActivationTimer.Start()
    End Sub

    ''' <summary>
    ''' The caller counts days from tomorrow, so negative means the licence expires today or has
    ''' expired, and 0 means it expires tomorrow. For example, expiry in five days arrives as 4 and
    ''' uses the dated message.
    ''' </summary>
    Private Shared Function GetLicenseExpirationWarningMessage(daysBeforeExpiration As Long, licenseExpirationDate As DateTime) As String
        Select Case daysBeforeExpiration
            Case Is < 0
                Return My.Resources.LicenseExpiresTodayMessage

            Case 0
                Return My.Resources.LicenseExpiresTomorrowMessage

            Case Else
                Return String.Format(My.Resources.LicenseExpiringSoonMessage, licenseExpirationDate.ToShortDateString)

        End Select
    End Function

    ''' <summary>
    ''' Example: 0 gives the today message and 1 the tomorrow message. 3 formats the date four days
    ''' from now, the first day activation would be overdue.
    ''' </summary>
    Private Shared Function GetLicenseActivationWarningMessage(daysRemaining As Integer) As String
        Select Case daysRemaining
            Case 0
                Return My.Resources.ActivateTodayWarningMessage

            Case 1
                Return My.Resources.ActivateTomorrowWarningMessage

            Case Else
                Dim dCurrentDate As DateTime = Utilities.DateNowEx()
                Return String.Format(My.Resources.ActivateSoonWarningMessage, dCurrentDate.AddDays(daysRemaining + 1).ToShortDateString)

        End Select
    End Function

    ''' <summary>
    ''' Chooses the toast text from the argument's type: a DateTime for licence expiry, an Integer
    ''' for days left to reactivate, a String used as given. The toast is then shown modally on this
    ''' worker thread, and other workers may show theirs at the same time.
    ''' </summary>
    Private Sub oAsyncWarningWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles oAsyncWarningWorker.DoWork
        Try

            If e.Argument IsNot Nothing Then
                Dim sWarningMessage As String = String.Empty
                Dim bIsCritical As Boolean

                Select Case True
                    Case TypeOf e.Argument Is DateTime
                        Dim dLicenseExpirationDate As DateTime = DirectCast(e.Argument, DateTime)
                        ' Counting from tomorrow's date means a licence expiring today gives -1
                        ' and the today message, while the same date would otherwise give 0.
                        Dim dCurrentDate As DateTime = Utilities.DateNowEx().AddDays(1)   'add 1-day for short date (don't display "today" as the expiration date warning)
                        Dim iTotalDays As Long = DateDiff(DateInterval.Day, CDate(dCurrentDate.ToShortDateString), dLicenseExpirationDate)

                        sWarningMessage = GetLicenseExpirationWarningMessage(iTotalDays, dLicenseExpirationDate)
                        bIsCritical = (iTotalDays < 1)

                    Case TypeOf e.Argument Is Integer
                        ' Negative day counts are clamped to 0, so an overdue reactivation shows
                        ' the critical "today" warning.
                        Dim iDaysRemaining As Integer = Math.Max(DirectCast(e.Argument, Integer), 0)
                        Dim dCurrentDate As DateTime = Utilities.DateNowEx()

                        sWarningMessage = GetLicenseActivationWarningMessage(iDaysRemaining)
                        bIsCritical = iDaysRemaining = 0

                    Case TypeOf e.Argument Is String
                        sWarningMessage = CStr(e.Argument)

                End Select

                If String.IsNullOrWhiteSpace(sWarningMessage) = False Then
                    ' A Static local lives for the whole instance, so toasts from several workers
                    ' see one list. Each new toast opens one toast-height above the most recently
                    ' added one, stacking upwards.
                    Static oActiveWarningToasts As New List(Of WarningToast)

                    Using oWarningToast As New WarningToast(sWarningMessage)
                        oWarningToast.IsCritical = bIsCritical

                        SyncLock oActiveWarningToasts
                            If oActiveWarningToasts.Count > 0 Then
                                oWarningToast.StartupLocation = New Point(oActiveWarningToasts.Last.Left, oActiveWarningToasts.Last.Top - oWarningToast.Height)
                            End If

                            oActiveWarningToasts.Add(oWarningToast)
                        End SyncLock

                        ' ShowDialog blocks this worker until the toast closes. The toast is then
                        ' removed so later toasts stack from the remaining ones.
                        Dim oResult As DialogResult = oWarningToast.ShowDialog

                        SyncLock oActiveWarningToasts
                            oActiveWarningToasts.Remove(oWarningToast)
                        End SyncLock
                    End Using
                End If

            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the activation store when reactivation is due within DaysRemaining days. A warning
    ''' is queued only when not silent and when Cloud allows communication or the requester is
    ''' online.
    ''' </summary>
    Private Sub _ActivationIO_ReactivateWarning(DaysRemaining As Integer) Handles _ActivationIO.ReactivateWarning
        Try
            Dim bIsOnline As Boolean = Cloud.IsCommunicationWithActivationServerAllowed(Cloud.sourceRequester) OrElse Cloud.sourceRequester.IsOnline

            If _IsSilent = True OrElse bIsOnline = False Then
                ' Silent startup does not pop up initial warning for license expiration.
                ' Do not re-annoy or latch a suspended client with a re-activate request when going offline
            Else
                If oAsyncWarningWorker Is Nothing OrElse oAsyncWarningWorker.IsBusy = True Then oAsyncWarningWorker = New BackgroundWorker()

                oAsyncWarningWorker.RunWorkerAsync(DaysRemaining)
            End If

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Queues the given number of toasts 250 ms apart, each with the current time as its expiry,
    ''' which produces critical "expires today" warnings.
    ''' </summary>
    Private Sub DebugWarningToasts(ByVal iToastCount As Integer)
        For i As Integer = 1 To iToastCount
            If oAsyncWarningWorker Is Nothing OrElse oAsyncWarningWorker.IsBusy = True Then oAsyncWarningWorker = New BackgroundWorker()

            oAsyncWarningWorker.RunWorkerAsync(DateTime.Now)
            If i < iToastCount Then Threading.Thread.Sleep(250)
        Next
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Guards Cleanup so a second Dispose call does nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Cleanup runs only for an explicit Dispose. The flag is set either way, so later calls
        ' skip Cleanup.
        If Not Me.disposedValue Then
            If disposing Then
                Cleanup()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    ''' <summary>
    ''' A value type, so copies are independent. That is why HandleActivationNotRequired takes it
    ''' ByRef to update the caller's copy. Token stays Nothing for outcomes decided without server
    ''' or manual-file data.
    ''' </summary>
    Public Structure RequestResponse
        Public Property StatusCode() As HttpStatusCode
        ''' <summary>
        ''' ErrorCode is used to communicate when the response is NOT (=>) HTTP.OK
        ''' </summary>
        ''' <remarks></remarks>
        <ComVisible(False)> Public Property ErrorCode() As ActivationError
        <ComVisible(False)> Public Property Token() As APIActivationResponseToken
    End Structure

#End Region

End Class
