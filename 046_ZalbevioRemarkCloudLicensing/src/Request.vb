' Exposes a COM-visible front end through which a client configures and drives licence activation,
' software update and customer alert requests, and receives their results as events. A client
' first calls SetRSAContainer, because Initialize returns False while Utilities.oRSA is Nothing.
' Initialize then checks the caller's own credentials through Authenticate, marks the three
' request objects as authenticated and fills the requester held in Cloud. The Activation, Updates
' and Alerts objects each receive this instance and raise events that are handled here and raised
' again under this class's own event names. Credential changes from any of them are written back
' to the same Cloud requester and reported through LicenseCredentialsChanged.
Imports System.Net.Http
Imports System.Runtime.InteropServices

''' <summary>
''' Software Authentication and Software Update Request wrapper class
''' </summary>
<Guid("14116200-CED7-436C-8BA2-C7A0B55A6657"),
 ComClass(Request.ClassId, Request.InterfaceId, Request.EventsId)>
Public Class Request
    Implements IDisposable

    ''' <summary>
    ''' Windows UI Thread Synchronization Context
    ''' </summary>
    Friend RequestThreadContext As Threading.SynchronizationContext = Threading.SynchronizationContext.Current

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "14116200-CED7-436C-8BA2-C7A0B55A6657"
    Public Const InterfaceId As String = "3A5B5BF8-2833-432E-8087-93EF66A8C96D"
    Public Const EventsId As String = "B128D746-9292-4FB7-B388-3FA486FFAB30"
#End Region

#Region "Class Variables"
    ''' <summary>
    ''' Set only by Authenticate. Initialize skips Authenticate once this is True, so a second
    ''' Initialize on the same instance does not check the assembly credentials again.
    ''' </summary>
    Private _isAuthenticated As Boolean
    Private _authenticationStatus As String = My.Resources.AssemblyNotAuthenticated

    ''' <summary>
    ''' Each sub-object is given this instance; WithEvents lets the Handles clauses below receive
    ''' their events for as long as the fields hold these objects.
    ''' </summary>
    Private WithEvents _updates As New SoftwareUpdates(Me)
    Private WithEvents _alerts As New CustomerAlerts(Me)
    Private WithEvents _activation As New SoftwareAuthentication(Me)

    ''' <summary>
    ''' Shared by every Request instance, so Authenticate calls on different instances still run one
    ''' at a time.
    ''' </summary>
    Private Shared _authenticationSemaphore As New Object()
#End Region

#Region "Enumeration Definitions"
    Public Enum WebRequestResponse
        Failure = 1
        Success = 2
        ExitApplication = 4
    End Enum
#End Region

#Region "Custom Event Handlers"
    ''' <summary>
    ''' Raised after new credentials have already been stored in Cloud.sourceRequester, so handlers
    ''' see and can persist the current values.
    ''' </summary>
    Public Delegate Sub LicenseCredentialsChangedEventHandler(ByVal SerialNumber As String, ByVal AuthenticationCode As String)
    ''' <summary>
    ''' Cancel is ByRef; a handler that sets it to True stops CloseCallingApplication from closing
    ''' or killing processes.
    ''' </summary>
    Public Delegate Sub BeforeShutdownEventHandler(ByRef Cancel As Boolean)
    Public Delegate Sub RequestAuthenticationCompleteEventHandler(ByVal Result As WebRequestResponse, ByVal Response As SoftwareAuthentication.RequestResponse, ByVal IsActivationEnabled As Boolean)
    Public Delegate Sub BeforeRequestActivationEventHandler(ByVal IsSynchronous As Boolean, ByRef Cancel As Boolean)

    Public Delegate Sub RequestUpdatesCompleteEventHandler(ByVal Result As WebRequestResponse)
    Public Delegate Sub RequestAlertsCompleteEventHandler(ByVal Result As WebRequestResponse)
    Public Delegate Sub RequestDownloadCompleteEventHandler(ByVal Result As WebRequestResponse, ByVal InstallFile As String, ByVal InstallArguments As String, ByVal InstallVerb As String, ByRef IsAutoClose As Boolean)
#End Region

#Region "Custom Events"
    Public Event LicenseCredentialsChanged As LicenseCredentialsChangedEventHandler
    Public Event BeforeShutdown As BeforeShutdownEventHandler
    Public Event RequestAuthenticationComplete As RequestAuthenticationCompleteEventHandler
    Public Event BeforeRequestActivation As BeforeRequestActivationEventHandler
    Public Event RequestUpdatesComplete As RequestUpdatesCompleteEventHandler
    Public Event RequestAlertsComplete As RequestAlertsCompleteEventHandler
    Public Event RequestDownloadComplete As RequestDownloadCompleteEventHandler
#End Region

#Region "Public Properties"
    Public ReadOnly Property Activation As SoftwareAuthentication
        Get
            Return _activation
        End Get
    End Property

    Public ReadOnly Property Updates As SoftwareUpdates
        Get
            Return _updates
        End Get
    End Property

    Public ReadOnly Property Alerts As CustomerAlerts
        Get
            Return _alerts
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated As Boolean
        Get
            Return _isAuthenticated
        End Get
    End Property

    Public ReadOnly Property AuthenticationStatus As String
        Get
            Return _authenticationStatus
        End Get
    End Property

    Public Property ProductName As String
        Get
            ' ProductName, SerialNumber and AuthenticationCode are held in Cloud.sourceRequester
            ' rather than in this instance, so every Request and request object reads the same
            ' values.
            Return Cloud.sourceRequester.ProductName
        End Get
        Set(value As String)
            Cloud.sourceRequester.ProductName = value
        End Set
    End Property

    Public Property SerialNumber As String
        Get
            Return Cloud.sourceRequester.SerialNumber
        End Get
        Set(value As String)
            Cloud.sourceRequester.SerialNumber = value
        End Set
    End Property

    Public Property AuthenticationCode As String
        Get
            Return Cloud.sourceRequester.AuthenticationCode
        End Get
        Set(value As String)
            ' Dashes are stripped before storing, so "AB-CD-EF" is stored and read back as
            ' "ABCDEF". A Nothing value throws here.
            Cloud.sourceRequester.AuthenticationCode = value.Replace("-", String.Empty)
        End Set
    End Property

    Public ReadOnly Property IsOnline As Boolean
        Get
            Return Cloud.sourceRequester.IsOnline
        End Get
    End Property

    Public ReadOnly Property IsBusy As Boolean
        Get
            Return Cloud.isBusy
        End Get
    End Property

    Public ReadOnly Property IsSynchronous As Boolean
        Get
            Return Cloud.isSynchronous
        End Get
    End Property

    Public Property Theme As Themes.VisualTheme
        Get
            Return Themes.Theme
        End Get
        Set(value As Themes.VisualTheme)
            Themes.Theme = value
        End Set
    End Property
#End Region

#Region "Authentication Method"
    ''' <summary>
    ''' Delegates the check to the security manager under the shared lock, then keeps both its
    ''' result and its status text on this instance. The Return inside SyncLock still releases the
    ''' lock. Exceptions are logged to the event log and rethrown to the caller.
    ''' </summary>
    Public Function Authenticate(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String) As Boolean
        Try
            SyncLock _authenticationSemaphore
                ' Validate our assembly serial number and authentication code
                Dim oSecurity As New Zalbevio.Security.Manager
                _isAuthenticated = oSecurity.Authenticate("Request", sSerialNumber, sAuthenticationCode)
                _authenticationStatus = oSecurity.Status
                Return _isAuthenticated
            End SyncLock
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Throw
        End Try
    End Function
#End Region

#Region "RPC Invoked Initialize Method"
    <ComVisible(False)>
    Public Function Initialize(ByVal AssemblySerialNumber As String, ByVal AssemblyAuthenticationCode As String,
        ByVal SerialNumberPrefix As String, ByVal ProductCode As String, ByVal ProductVersion As String,
        ByVal APIWebAddress As String, ByVal ActivationFile As String) As Boolean
        ' COM clients cannot call this overload; it passes empty product credentials, so the
        ' requester starts with an empty serial number and authentication code.
        Return Initialize(AssemblySerialNumber, AssemblyAuthenticationCode, SerialNumberPrefix, String.Empty, String.Empty, ProductCode, ProductVersion, APIWebAddress, ActivationFile)
    End Function

    Public Function Initialize(ByVal AssemblySerialNumber As String, ByVal AssemblyAuthenticationCode As String,
        ByVal SerialNumberPrefix As String, ByVal ProductSerialNumber As String, ByVal ProductAuthenticationCode As String,
        ByVal ProductCode As String, ByVal ProductVersion As String, ByVal APIWebAddress As String, ByVal ActivationFile As String) As Boolean
        Try
            ' Returns False without logging anything, so SetRSAContainer has to run before
            ' Initialize.
            If Utilities.oRSA Is Nothing Then Return False

            ' Makes resource lookups, such as the exception messages below, use the same culture
            ' as formatting.
            Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.CurrentCulture

            ' Done before any other work, so the synchronization context is captured on the thread
            ' that calls Initialize.
            EnsureUIThreadReference()

            'Check the request serial number and authentication code
            If _isAuthenticated = False Then
                ' The exception message appends the status text the security manager reported,
                ' which tells the caller why the check failed.
                If Authenticate(AssemblySerialNumber, AssemblyAuthenticationCode) = False Then Throw New Exception(My.Resources.ExceptionAssemblyNotAuthorized & vbCrLf & _authenticationStatus)
            End If

            ' The request objects are flagged only after the assembly check above has passed or
            ' had already passed earlier.
            _updates.IsAuthenticated = True
            _alerts.IsAuthenticated = True
            _activation.IsAuthenticated = True

            'Remove all dash
            ProductAuthenticationCode = ProductAuthenticationCode.Replace("-", String.Empty)

            'Fill our request parameters
            If (String.IsNullOrEmpty(APIWebAddress) = True) OrElse
               (String.IsNullOrEmpty(ProductCode) = True) OrElse
               (ProductVersion Is Nothing) Then
                ' ProductVersion may be empty and still pass this test, but New Version then
                ' throws on it; either exception is logged and rethrown by the Catch.
                Throw New ArgumentException(My.Resources.ExceptionInvalidRequestRequirements)
            End If

            With Cloud.sourceRequester
                ' A blank ProductName set before Initialize is replaced by a fixed default; a name
                ' set earlier is kept.
                If String.IsNullOrWhiteSpace(.ProductName) Then
                    .ProductName = "Core Ladder Wizard"
                End If
                ' The placeholder is replaced with the machine name, and a slash is added when
                ' missing: on a machine named BUILD01, "svc/__HOSTNAME/api" becomes
                ' "svc/BUILD01/api/".
                .APIWebAddress = APIWebAddress.Replace("__HOSTNAME", My.Computer.Name)
                If .APIWebAddress.EndsWith("/") = False Then .APIWebAddress += "/"
                .SerialNumber = ProductSerialNumber
                .AuthenticationCode = ProductAuthenticationCode.Replace("-", String.Empty)
                .SerialNumberPrefix = SerialNumberPrefix
                .ProductCode = ProductCode
                .ProductVersion = New Version(ProductVersion)
                .OperatingSystem = My.Computer.Info.OSFullName
                .SystemName = My.Computer.Name
                .ActivationFile = ActivationFile
                .IsRunningInVirtualEnvironment = Utilities.IsRunningInVirtualEnvironment()
                .SystemDomain = System.Security.Principal.WindowsIdentity.GetCurrent.Name
            End With

            ' Called only after every requester field is filled, so the online check runs against
            ' the final address.
            Cloud.sourceRequester.RefreshOnlineStatus()

            'Allow the request to initialize in the UI Thread, for resources and handles management
            System.Windows.Forms.Application.EnableVisualStyles()
            ' Lets pending window messages be handled on the calling thread before Initialize
            ' returns.
            System.Windows.Forms.Application.DoEvents()

            Return True
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Initialize and assign the UI thread synchronization context reference
    ''' </summary>
    Private Sub EnsureUIThreadReference()
        Try
            ' Keeps a context captured at construction or by an earlier call.
            If RequestThreadContext IsNot Nothing Then Return

            ' Current is read while a Progress instance exists, so any context its construction
            ' installs on this thread is captured. Errors are logged but not rethrown, which
            ' leaves RequestThreadContext as Nothing.
            Using New Progress
                'This should be called first during Initialization
                RequestThreadContext = Threading.SynchronizationContext.Current
            End Using
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the force flag to the requester's own online check; failures are logged and rethrown.
    ''' </summary>
    Public Sub RefreshOnlineStatus(ByVal force As Boolean)
        Try
            Cloud.sourceRequester.RefreshOnlineStatus(force)
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Throw
        End Try
    End Sub
#End Region

#Region "Font Management"
    Public Sub SetFont(ByVal FontName As String, ByVal FontSize As Single)
        Try
            ' Zero or negative sizes fall back to 8 points; a positive size is used as given.
            If FontSize <= 0 Then FontSize = 8 'Default Font Size
            Cloud.uiFont = New System.Drawing.Font(FontName, FontSize)
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Hidden from COM because it takes a .NET Font object; COM clients use the name-and-size
    ''' overload instead.
    ''' </summary>
    <ComVisible(False)>
    Public Sub SetFont(ByVal oInputFont As System.Drawing.Font)
        Cloud.uiFont = oInputFont
    End Sub
#End Region

#Region "Helper Methods"
    Public Sub SetRSAContainer(ByVal sRSAContainerName As String)
        Try
            ' Stores the RSA object that Initialize requires to be non-null.
            Utilities.oRSA = Utilities.InstantiateRSA(sRSAContainerName, My.Settings.Containers)
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Throw
        End Try
    End Sub

    Friend Sub CloseCallingApplication()
        CloseCallingApplication(False)
    End Sub

    Friend Sub CloseCallingApplication(ByVal bIsForcedExit As Boolean)
        Try
            ' Finds every process whose name matches the current one, so other running copies of
            ' the same executable are included along with this process.
            Dim cp() As Process = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)

            For Each p As Process In cp
                ' Declared without an initializer, so Visual Basic keeps its value from one loop
                ' pass to the next; once a handler sets it, later processes are also skipped
                ' unless a handler clears it again.
                Dim bCancelShutDown As Boolean
                If (bIsForcedExit = False) Then
                    'Request our client wrapper to run any shutdown activity
                    RaiseEvent BeforeShutdown(bCancelShutDown)
                End If

                'Has the client allowed us to shutdown?
                If bCancelShutDown = False Then
                    ' Processes whose names end with "vshost" are never closed or killed here.
                    If p.ProcessName.EndsWith("vshost") = False Then
                        ' A forced exit kills at once; otherwise the process is first asked to
                        ' close its main window, and it is killed only when that request returns
                        ' False. Activation is disposed before each kill.
                        If bIsForcedExit = True OrElse p.CloseMainWindow() = False Then
                            Activation.Dispose()
                            p.Kill()
                            p.WaitForExit()
                        End If
                    End If
                End If
            Next p
        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failure while closing one process stops the
            ' loop quietly.
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub
#End Region

#Region "Updates Events"
    Private Sub Updates_DownloadRequestComplete(ByVal Result As WebRequestResponse, ByVal InstallFile As String, ByVal InstallArguments As String, ByVal InstallVerb As String, ByRef IsAutoClose As Boolean) Handles _updates.DownloadRequestComplete
        ' IsAutoClose is ByRef, so a value set by this class's handlers flows back to the update
        ' object through this relay.
        RaiseEvent RequestDownloadComplete(Result, InstallFile, InstallArguments, InstallVerb, IsAutoClose)
    End Sub

    Private Sub Updates_NotAuthenticated() Handles _updates.NotAuthenticated
        ' Visual Basic runs event handlers inside RaiseEvent, so this exception goes back to the
        ' code in the update object that raised NotAuthenticated.
        Throw New Exception(My.Resources.ExceptionAssemblyNotAuthorized & vbCrLf & _authenticationStatus)
    End Sub

    Private Sub Updates_RequestComplete(ByVal Result As WebRequestResponse) Handles _updates.RequestComplete
        RaiseEvent RequestUpdatesComplete(Result)
    End Sub

    Private Sub Updates_UpdateSoftwareRegistration(ByVal Response As HttpResponseMessage) Handles _updates.UpdateSoftwareRegistration
        Try
            ' The extracted credentials arrive as an optional key/value pair: Key is stored as the
            ' serial number and Value as the authentication code. When nothing is found, nothing
            ' changes and no event is raised.
            Dim oNewLicense = Cloud.ExtractLicenseCredentials(Response)
            If oNewLicense.HasValue Then
                Cloud.sourceRequester.SerialNumber = oNewLicense.Value.Key
                Cloud.sourceRequester.AuthenticationCode = oNewLicense.Value.Value
                RaiseEvent LicenseCredentialsChanged(oNewLicense.Value.Key, oNewLicense.Value.Value)
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the update object never sees an exception
            ' from this handler.
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub
#End Region

#Region "Alerts Events"
    Private Sub Alerts_NotAuthenticated() Handles _alerts.NotAuthenticated
        Throw New Exception(My.Resources.ExceptionAssemblyNotAuthorized & vbCrLf & _authenticationStatus)
    End Sub

    Private Sub Alerts_RequestComplete(ByVal Result As WebRequestResponse) Handles _alerts.RequestComplete
        RaiseEvent RequestAlertsComplete(Result)
    End Sub

    Private Sub Alerts_UpdateSoftwareRegistration(ByVal Response As HttpResponseMessage) Handles _alerts.UpdateSoftwareRegistration
        Try
            ' Same credential handling as for updates: store both values in the shared requester,
            ' then notify clients.
            Dim oNewLicense = Cloud.ExtractLicenseCredentials(Response)
            If oNewLicense.HasValue Then
                Cloud.sourceRequester.SerialNumber = oNewLicense.Value.Key
                Cloud.sourceRequester.AuthenticationCode = oNewLicense.Value.Value
                RaiseEvent LicenseCredentialsChanged(oNewLicense.Value.Key, oNewLicense.Value.Value)
            End If
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
        End Try
    End Sub
#End Region

#Region "Activation Events"
    Private Sub Activation_BeforeRequestActivation(ByVal IsSynchronous As Boolean, ByRef Cancel As Boolean) Handles _activation.BeforeRequestActivation
        ' Cancel is passed ByRef, so a client that cancels here cancels the activation request in
        ' the activation object.
        RaiseEvent BeforeRequestActivation(IsSynchronous, Cancel)
    End Sub

    Private Sub Activation_NotAuthenticated() Handles _activation.NotAuthenticated
        Throw New Exception(My.Resources.ExceptionAssemblyNotAuthorized & vbCrLf & _authenticationStatus)
    End Sub

    Private Sub Activation_RequestComplete(ByVal Result As WebRequestResponse, ByVal Response As SoftwareAuthentication.RequestResponse, ByVal IsActivationEnabled As Boolean) Handles _activation.RequestComplete
        RaiseEvent RequestAuthenticationComplete(Result, Response, IsActivationEnabled)
    End Sub

    Private Sub Activation_UpdateSoftwareRegistration(ByVal NewSerialNumber As String, ByVal NewAuthenticationCode As String) Handles _activation.SoftwareRegistrationChanged
        ' Unlike the property setter, this writes the code exactly as received, dashes included.
        ' No exception handling is done here, so errors reach the activation object.
        Cloud.sourceRequester.SerialNumber = NewSerialNumber
        Cloud.sourceRequester.AuthenticationCode = NewAuthenticationCode
        RaiseEvent LicenseCredentialsChanged(NewSerialNumber, NewAuthenticationCode)
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Activation is released only on an explicit Dispose; later calls do nothing more.
        If Not Me.disposedValue Then
            If disposing Then
                Activation.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector that no finalizer needs to run for this instance, since
        ' cleanup is already done.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
