' Acts as the licensing client's entry point: each Request owns an update helper, an alert helper
' and an activation helper, and re-raises their events as its own public events. Initialize must
' run after SetRSAContainer and before any request work. It authenticates the library, marks the
' three helpers as authenticated, and fills Cloud.sourceRequester with address, product and
' machine details, then refreshes online status. Credentials returned by any helper go through
' UpdateRequesterCredentials, which writes them into that shared requester and raises
' LicenseCredentialsChanged. Authentication checks are serialised on a single shared lock object.
Imports System.Drawing
Imports System.Net.Http
Imports System.Runtime.ExceptionServices
Imports System.Security.Principal
Imports System.Threading
Imports System.Web.UI
Imports System.Windows.Forms
Imports Zalbevio.Remark.Security.Manager

Public Class Request : Implements IDisposable

    ''' <summary>
    ''' Each value is a distinct power of two, from 1 to 32, so values can be tested or combined
    ''' bitwise.
    ''' </summary>
    Public Enum WebRequestResponse
        Failure = 1
        Success = 2
        ExitApplication = 4
        ActivationError = 8
        NotFound = 16
        SilentExit = 32
    End Enum

    ''' <summary>
    ''' Route of the licence service that takes an activation request (APIActivationRequest).
    ''' </summary>
    Friend Const SoftwareActivationToken As String = "RequestActivation"

    Public Delegate Sub LicenseCredentialsChangedEventHandler(
        ByVal SerialNumber As String,
        ByVal AuthenticationCode As String)

    ''' <summary>
    ''' Cancel is ByRef so a handler can set it to True and stop a non-forced
    ''' CloseCallingApplication from closing the process.
    ''' </summary>
    Public Delegate Sub BeforeShutdownEventHandler(ByRef Cancel As Boolean)

    Public Delegate Sub RequestAuthenticationCompleteEventHandler(
        Result As WebRequestResponse,
        Response As SoftwareAuthentication.RequestResponse,
        IsActivationEnabled As Boolean)

    ''' <summary>
    ''' Relayed unchanged from the activation helper; Cancel stays ByRef end to end, so a
    ''' subscriber's choice reaches the helper that raised the original event.
    ''' </summary>
    Public Delegate Sub BeforeRequestActivationEventHandler(
        ByVal IsSynchronous As Boolean,
        ByRef Cancel As Boolean)

    Public Delegate Sub RequestUpdatesCompleteEventHandler(Result As WebRequestResponse)
    Public Delegate Sub RequestAlertsCompleteEventHandler(Result As WebRequestResponse)

    ''' <summary>
    ''' IsAutoClose is ByRef here and in the relay handler, so a value set by a subscriber flows
    ''' back to the SoftwareUpdates instance that raised the event.
    ''' </summary>
    Public Delegate Sub RequestDownloadCompleteEventHandler(
         Result As WebRequestResponse,
         InstallFile As String,
         InstallArguments As String,
         InstallVerb As String,
         ByRef IsAutoClose As Boolean)

    ''' <summary>
    ''' Holds the SynchronizationContext of the thread that created this instance. On a thread
    ''' without a context it is Nothing, and EnsureUIThreadReference tries again during Initialize.
    ''' </summary>
    Friend RequestThreadContext As SynchronizationContext = SynchronizationContext.Current

    ''' <summary>
    ''' Shared, so Authenticate and both ValidateCredentials overloads are serialised across every
    ''' Request instance, not just within one.
    ''' </summary>
    Private Shared ReadOnly AuthenticationSemaphore As New Object
    Private _isAuthenticated As Boolean
    ''' <summary>
    ''' Keeps the not-authenticated resource text until Authenticate replaces it with the manager's
    ''' Status. The not-authorised exceptions thrown elsewhere append whichever text is current.
    ''' </summary>
    Private _authenticationStatus As String = My.Resources.AssemblyNotAuthenticated

    Public Event LicenseCredentialsChanged As LicenseCredentialsChangedEventHandler

    Public Event BeforeShutdown As BeforeShutdownEventHandler

    Public Event RequestAuthenticationComplete As RequestAuthenticationCompleteEventHandler
    Public Event BeforeRequestActivation As BeforeRequestActivationEventHandler

    Public Event RequestUpdatesComplete As RequestUpdatesCompleteEventHandler
    Public Event RequestAlertsComplete As RequestAlertsCompleteEventHandler

    Public Event RequestDownloadComplete As RequestDownloadCompleteEventHandler

    Public ReadOnly Property Activation() As SoftwareAuthentication
        Get
            Return AppActivation
        End Get
    End Property
    Public ReadOnly Property Updates() As SoftwareUpdates
        Get
            Return AppUpdates
        End Get
    End Property
    Public ReadOnly Property Alerts() As CustomerAlerts
        Get
            Return AppAlerts
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated() As Boolean
        Get
            Return _isAuthenticated
        End Get
    End Property
    Public ReadOnly Property AuthenticationStatus() As String
        Get
            Return _authenticationStatus
        End Get
    End Property

    ''' <summary>
    ''' These properties hold no state of their own; they read and write Cloud.sourceRequester,
    ''' which Initialize also fills.
    ''' </summary>
    Public Property IsZalbevioApp() As Boolean
        Get
            Return Cloud.sourceRequester.IsZalbevioApp
        End Get
        Set(value As Boolean)
            Cloud.sourceRequester.IsZalbevioApp = value
        End Set
    End Property

    Public Property ProductName() As String
        Get
            Return Cloud.sourceRequester.ProductName
        End Get
        Set(ByVal value As String)
            Cloud.sourceRequester.ProductName = value
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            Return Cloud.sourceRequester.SerialNumber
        End Get
        Set(ByVal value As String)
            Cloud.sourceRequester.SerialNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Null, empty or whitespace values are ignored, so the previous code is kept. Otherwise
    ''' hyphens are removed, so "AB-CD-EF" is stored as "ABCDEF".
    ''' </summary>
    Public Property AuthenticationCode() As String
        Get
            Return Cloud.sourceRequester.AuthenticationCode
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrWhiteSpace(value) Then
                Cloud.sourceRequester.AuthenticationCode = value.Replace("-", String.Empty)
            End If
        End Set
    End Property

    Public ReadOnly Property IsOnline() As Boolean
        Get
            Return Cloud.sourceRequester.IsOnline
        End Get
    End Property

    Public ReadOnly Property IsBusy() As Boolean
        Get
            Return Cloud.isBusy
        End Get
    End Property

    Public ReadOnly Property IsSynchronous() As Boolean
        Get
            Return Cloud.isSynchronous
        End Get
    End Property

    Public Property Theme() As Licensing.Themes.VisualTheme
        Get
            Return Licensing.Themes.Theme
        End Get
        Set(ByVal value As Licensing.Themes.VisualTheme)
            Licensing.Themes.Theme = value
        End Set
    End Property

    Public ReadOnly Property SystemFingerprint() As String
        Get
            Return _SystemFingerprint
        End Get
    End Property
    Private ReadOnly _SystemFingerprint As System.String

    ''' <summary>
    ''' The helpers each receive this instance, and the fingerprint is computed once here and then
    ''' only read.
    ''' </summary>
    Sub New()

        AppUpdates = New SoftwareUpdates(Me)
        AppAlerts = New CustomerAlerts(Me)
        AppActivation = New SoftwareAuthentication(Me)
        _SystemFingerprint = Utilities.GenerateFingerprint()

    End Sub

    ''' <summary>
    ''' Authenticates under the shared lock using a new Security.Manager and a fixed product code.
    ''' Both the boolean result and the manager's Status are stored for later use. If
    ''' CheckAuthentication throws, the stored flag and status keep their previous values, and the
    ''' exception is logged and rethrown.
    ''' </summary>
    Public Function Authenticate(ByVal sSerialNumber As System.String, ByVal sAuthenticationCode As System.String) As System.Boolean
        Try

            SyncLock AuthenticationSemaphore
                Dim sm As New Security.Manager

                ' Check run-time authentication:
                _isAuthenticated = SoftwareAuthentication.CheckAuthentication(sm, "47D4b0B2", sSerialNumber, sAuthenticationCode)

                ' With the alternative approach we store the Security.Manager property 
                ' because the AuthenticationStatus may be checked again in this Request
                ' class if the assembly has not or does not authenticate.
                _authenticationStatus = sm.Status

                ' Return the authentication setting 
                ' for this run-time instance:
                Return _isAuthenticated
            End SyncLock

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)

            Throw
        End Try
    End Function

    ''' <summary>
    ''' The nested SyncLock on the same object in the other overload does not deadlock, because
    ''' Monitor locks are re-entrant on the owning thread.
    ''' </summary>
    Public Shared Function ValidateCredentials(ByVal sProductCode As System.String, ByVal sSerialNumber As System.String, ByVal sAuthenticationCode As System.String) As System.Boolean
        Try

            SyncLock AuthenticationSemaphore
                Return ValidateCredentials(New Security.Manager, sProductCode, sSerialNumber, sAuthenticationCode)
            End SyncLock

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passing in a manager lets the caller read its Status after the check, as Authenticate does
    ''' with its own instance.
    ''' </summary>
    Public Shared Function ValidateCredentials(ByVal securityManager As Security.Manager, ByVal sProductCode As System.String, ByVal sSerialNumber As System.String, ByVal sAuthenticationCode As System.String) As System.Boolean
        Try

            SyncLock AuthenticationSemaphore
                Return SoftwareAuthentication.CheckAuthentication(securityManager, sProductCode, sSerialNumber, sAuthenticationCode)
            End SyncLock

        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)

            Throw
        End Try
    End Function

    Public Function Initialize(ByVal AssemblySerialNumber As String,
                                ByVal AssemblyAuthenticationCode As String,
                                ByVal SerialNumberPrefix As String,
                                ByVal ProductCode As String,
                                ByVal ProductVersion As String,
                                ByVal APIWebAddress As String,
                                ByVal ActivationFile As String
                               ) As Boolean

        ' Supplies empty product serial number, product code and culture, so the requester's
        ' serial number and authentication code are set to empty strings.
        Return Initialize(AssemblySerialNumber, AssemblyAuthenticationCode, SerialNumberPrefix, String.Empty, String.Empty, ProductCode, ProductVersion, APIWebAddress, ActivationFile, "")

    End Function

    Public Function Initialize(ByVal AssemblySerialNumber As String,
                               ByVal AssemblyAuthenticationCode As String,
                               ByVal SerialNumberPrefix As String,
                               ByVal ProductSerialNumber As String,
                               ByVal ProductAuthenticationCode As String,
                               ByVal ProductCode As String,
                               ByVal ProductVersion As String,
                               ByVal APIWebAddress As String,
                               ByVal ActivationFile As String,
                               Optional ByVal CultureName As String = ""
                              ) As System.Boolean

        Try
            'Verify the RSA certificate exists
            If Utilities.oRSA Is Nothing Then
                Return False
            End If

            ' A blank culture name copies the thread's current culture into the UI culture. An
            ' unknown name throws from the CultureInfo constructor, and the error is then logged
            ' and rethrown by the catch below.
            If String.IsNullOrWhiteSpace(CultureName) Then
                Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.CurrentCulture
            Else
                Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(CultureName)
            End If

            ' Runs before authentication and any UI, so RequestThreadContext is settled before
            ' helpers can raise events.
            EnsureUIThreadReference()

            ' After one successful authentication, later calls skip the check. A failure throws
            ' with the stored status text appended after two line breaks.
            If Not _isAuthenticated AndAlso
               Not Authenticate(AssemblySerialNumber, AssemblyAuthenticationCode) Then

                Throw New System.Exception(My.Resources.ExceptionAssemblyNotAuthorized & ControlChars.NewLine & ControlChars.NewLine & _authenticationStatus)
            End If

            ' The helpers are marked authenticated only once the library check above has passed.
            AppUpdates.IsAuthenticated = True
            AppAlerts.IsAuthenticated = True
            AppActivation.IsAuthenticated = True

            If Not String.IsNullOrWhiteSpace(ProductAuthenticationCode) Then
                ProductAuthenticationCode = ProductAuthenticationCode.Replace("-", String.Empty)
            End If

            ' ProductVersion is only checked for Nothing here. An empty or malformed version
            ' string gets through and throws at the Version constructor below, inside the same
            ' catch.
            If String.IsNullOrEmpty(APIWebAddress) _
                OrElse String.IsNullOrEmpty(ProductCode) _
                OrElse ProductVersion Is Nothing Then

                Throw New ArgumentException(My.Resources.ExceptionInvalidRequestRequirements)
            End If

            With Cloud.sourceRequester
                ' This unqualified assignment goes through this class's property, which writes the
                ' same requester as the With block.
                IsZalbevioApp = True
                .APIWebAddress = APIWebAddress.Replace("localhost", My.Computer.Name)
                ' A product name set earlier through the ProductName property is kept; the default
                ' applies only when the name is blank.
                If String.IsNullOrWhiteSpace(.ProductName) Then .ProductName = "Remark" 'DN default
                If Not (.APIWebAddress.EndsWith("/")) Then .APIWebAddress &= "/"
                .SerialNumber = ProductSerialNumber 'Do not use "sanitized" value here; we want to preserve the string format e.g. DN-1234-5678
                ' Unlike the AuthenticationCode property, this assignment always writes, even for
                ' an empty code, after stripping hyphens.
                .AuthenticationCode = ProductAuthenticationCode.Replace("-", String.Empty)
                .SerialNumberPrefix = SerialNumberPrefix
                .ProductCode = ProductCode
                .ProductVersion = New System.Version(ProductVersion)
                .OperatingSystem = My.Computer.Info.OSFullName
                .SystemName = My.Computer.Name
                .ActivationFile = ActivationFile
                .IsRunningInVirtualEnvironment = Licensing.Utilities.IsRunningInVirtualEnvironment()
                .SystemDomain = WindowsIdentity.GetCurrent.Name
            End With
            ' Called only after the address and product details are set, since the online check
            ' works from the requester's settings.
            Cloud.sourceRequester.RefreshOnlineStatus()

            ' DoEvents processes any window messages already queued before control returns to the
            ' caller.
            Application.EnableVisualStyles()
            Application.DoEvents()

            Return True

        Catch ex As Exception

            Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Does nothing if a context is already captured. Otherwise it constructs a Progress instance
    ''' and reads SynchronizationContext.Current while that instance is alive, since creating a
    ''' Windows Forms control can install a context on the current thread. Errors are only logged,
    ''' leaving the field Nothing.
    ''' </summary>
    Private Sub EnsureUIThreadReference()
        Try

            If (Me.RequestThreadContext IsNot Nothing) Then
                Exit Sub
            End If

            Using oprogress = New Progress
                Me.RequestThreadContext = SynchronizationContext.Current
            End Using

        Catch ex As Exception
            Licensing.Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The force flag is passed straight to the requester; errors are logged and rethrown.
    ''' </summary>
    Public Sub RefreshOnlineStatus(ByVal force As Boolean)
        Try

            Cloud.sourceRequester.RefreshOnlineStatus(force)

        Catch ex As Exception
            Licensing.Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)

            Throw
        End Try
    End Sub

    Public Sub SetFont(ByVal FontName As String, ByVal FontSize As Single)
        Try
            ' Sizes of zero or below fall back to 8 points, so SetFont("Arial", 0) yields an 8pt
            ' font.
            If FontSize <= 0 Then FontSize = 8.0

            Cloud.uiFont = New Font(FontName, FontSize)

        Catch ex As Exception
            Licensing.Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores the given font as is, Nothing included, with no checks.
    ''' </summary>
    Public Sub SetFont(ByVal oInputFont As Font)
        Cloud.uiFont = oInputFont
    End Sub

    ''' <summary>
    ''' Must run before Initialize, which returns False while Utilities.oRSA is Nothing.
    ''' </summary>
    Public Sub SetRSAContainer(ByVal sRSAContainerName As String)
        Try
            Utilities.oRSA = Licensing.Utilities.InstantiateRSA(sRSAContainerName, My.Settings.Containers)

        Catch ex As Exception
            Licensing.Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)

            Throw
        End Try
    End Sub

    Friend Sub CloseCallingApplication()
        CloseCallingApplication(isForcedExit:=False)
    End Sub

    ''' <summary>
    ''' The array holds only the current process, so the loop body runs once. A non-forced call
    ''' first lets BeforeShutdown subscribers cancel, then tries CloseMainWindow. If that returns
    ''' False, for example when there is no main window, it falls back to disposing activation and
    ''' killing the process, as a forced call does immediately. Process names ending in "vshost" are
    ''' never closed, and any exception is logged and swallowed.
    ''' </summary>
    Friend Sub CloseCallingApplication(ByVal isForcedExit As Boolean)
        Dim aProcess() As Process
        Dim nProcess As Integer

        Dim bCancel As Boolean
        Try
            ' Only the calling process: other processes sharing its name (under Mono, every
            ' mono process) are left running.
            aProcess = {Process.GetCurrentProcess()}
            For nProcess = 0 To aProcess.Length - 1
                Dim oProcess As Process = aProcess(nProcess)
                ' A forced exit skips the event, so bCancel stays False and cannot block the kill.
                If Not isForcedExit Then
                    RaiseEvent BeforeShutdown(bCancel)
                End If

                If Not bCancel AndAlso
                   Not (oProcess.ProcessName.EndsWith("vshost")) Then

                    If isForcedExit OrElse Not oProcess.CloseMainWindow() Then
                        Activation.Dispose()

                        oProcess.Kill()
                        oProcess.WaitForExit()
                    End If
                End If
            Next

        Catch ex As Exception
            Licensing.Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)

        End Try
    End Sub

    Private Sub Updates_DownloadRequestComplete(
        Result As WebRequestResponse,
        InstallFile As String,
        InstallArguments As String,
        InstallVerb As String,
        ByRef IsAutoClose As Boolean) Handles AppUpdates.DownloadRequestComplete

        RaiseEvent RequestDownloadComplete(Result, InstallFile, InstallArguments, InstallVerb, IsAutoClose)
    End Sub

    ''' <summary>
    ''' The exception is thrown inside the helper's RaiseEvent call, so it propagates into whichever
    ''' helper method raised NotAuthenticated.
    ''' </summary>
    Private Sub Updates_NotAuthenticated() Handles AppUpdates.NotAuthenticated
        Throw New System.Exception(My.Resources.ExceptionAssemblyNotAuthorized & ControlChars.NewLine & ControlChars.NewLine & _authenticationStatus)
    End Sub

    Private Sub Updates_RequestComplete(
        Result As WebRequestResponse) Handles AppUpdates.RequestComplete

        RaiseEvent RequestUpdatesComplete(Result)
    End Sub

    ''' <summary>
    ''' Update and alert responses share one parser, so credentials returned by either service reach
    ''' the requester the same way.
    ''' </summary>
    Private Sub Updates_UpdateSoftwareRegistration(Response As System.Net.Http.HttpResponseMessage) Handles AppUpdates.UpdateSoftwareRegistration
        TryParseLicenseCredentials(Response)
    End Sub

    Private Sub Alerts_UpdateSoftwareRegistration(response As HttpResponseMessage) Handles AppAlerts.UpdateSoftwareRegistration
        TryParseLicenseCredentials(response)
    End Sub

    Private Sub Alerts_NotAuthenticated() Handles AppAlerts.NotAuthenticated
        Throw New System.Exception(My.Resources.ExceptionAssemblyNotAuthorized & ControlChars.NewLine & ControlChars.NewLine & _authenticationStatus)
    End Sub

    Private Sub Alerts_RequestComplete(Result As WebRequestResponse) Handles AppAlerts.RequestComplete
        RaiseEvent RequestAlertsComplete(Result)
    End Sub

    ''' <summary>
    ''' Checks the response for a updated account license credentials data
    ''' </summary>
    ''' <param name="response">Response to check for updated account license credentials</param>
    Private Sub TryParseLicenseCredentials(ByVal response As System.Net.Http.HttpResponseMessage)

        Try

            ' A missing response, or one with no credentials, leaves the requester unchanged and
            ' raises no event.
            If (response Is Nothing) Then Exit Sub

            Dim account = Cloud.ExtractLicenseCredentials(response)
            If Not account.HasValue Then Exit Sub

            ' The pair's Key is used as the serial number and its Value as the authentication
            ' code.
            UpdateRequesterCredentials(account.Value.Key, account.Value.Value)

        Catch ex As Exception
            ' Errors are logged and not rethrown, so a malformed response never breaks the
            ' helper's request that delivered it.
            Licensing.Utilities.AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
            ' IGNORE
        End Try
    End Sub

    Private Sub Activation_BeforeRequestActivation(IsSynchronous As Boolean, ByRef Cancel As Boolean) Handles AppActivation.BeforeRequestActivation
        RaiseEvent BeforeRequestActivation(IsSynchronous, Cancel)
    End Sub

    Private Sub Activation_NotAuthenticated() Handles AppActivation.NotAuthenticated
        Throw New System.Exception(My.Resources.ExceptionAssemblyNotAuthorized & ControlChars.NewLine & ControlChars.NewLine & _authenticationStatus)
    End Sub

    Private Sub Activation_RequestComplete(
        Result As WebRequestResponse,
        Response As SoftwareAuthentication.RequestResponse,
        IsActivationEnabled As Boolean) Handles AppActivation.RequestComplete

        RaiseEvent RequestAuthenticationComplete(Result, Response, IsActivationEnabled)
    End Sub

    Private Sub Activation_UpdateSoftwareRegistration(
        ByVal NewSerialNumber As String,
        ByVal NewAuthenticationCode As String
        ) Handles AppActivation.SoftwareRegistrationChanged
        ' Activation delivers serial number and code already separated, so no response parsing is
        ' needed here.
        UpdateRequesterCredentials(NewSerialNumber, NewAuthenticationCode)
    End Sub

    ''' <summary>
    ''' Writes directly to the requester, bypassing the AuthenticationCode property's blank check
    ''' and hyphen removal, then notifies subscribers with the same values.
    ''' </summary>
    Private Sub UpdateRequesterCredentials(serialNumber As String, authenticationCode As String)
        Cloud.sourceRequester.SerialNumber = serialNumber
        Cloud.sourceRequester.AuthenticationCode = authenticationCode
        RaiseEvent LicenseCredentialsChanged(serialNumber, authenticationCode)
    End Sub

#Region "Destructors"

    ''' <summary>
    ''' WithEvents enables the Handles clauses above; all three fields are assigned once in the
    ''' constructor.
    ''' </summary>
    Private WithEvents AppUpdates As SoftwareUpdates

    Private WithEvents AppAlerts As CustomerAlerts

    Private WithEvents AppActivation As SoftwareAuthentication


    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the activation helper is disposed; disposedValue makes any later call a no-op.
        If Not Me.disposedValue Then
            If disposing Then
                Me.Activation.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
