' Holds the shared state and HTTP helpers used to reach a licensing web API on behalf of a
' Requester that describes the product, serial number and machine. Callers set sourceRequester
' first, because InitializeWebClient, ExtractLicenseCredentials and the ping read its address and
' credentials. MakeWebRequest blocks on each async HttpClient call and keeps the body text in
' LastRequestResponse, which GetParsedErrorMessage can turn into readable text. Online status
' comes from a local Security.Manager check followed by a GET to the pinglicense endpoint. A
' failed ping is wrapped in ConnectionFailedException, which logs the failure and may fill
' friendlyPingException for display.
Imports System.Diagnostics.CodeAnalysis
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports Newtonsoft.Json.Linq
Imports Zalbevio.Remark.Cloud.Common
Imports System.ComponentModel

Friend Module Cloud

#Region "Enumerations"
    ''' <summary>
    ''' Picks both the HTTP verb and the body encoding used by MakeWebRequest: DeleteRange is sent
    ''' as a POST with a JSON body, and Authorize as a POST with a form-urlencoded string.
    ''' </summary>
    Friend Enum WebRequestType
        Create

        [Get]

        Update

        Delete

        DeleteRange

        Authorize
    End Enum
#End Region

#Region "Structures"
    ''' <summary>
    ''' Because this is a Structure, every assignment or ByVal pass copies it, so the cached
    ''' fingerprint and the online flag exist only in the copy where they were set.
    ''' </summary>
    Friend Structure Requester

#Region "Properties"

        Friend hWnd As IWin32Window

        Friend ProductVersion As Version

        Friend ProductName As String

        Friend ProductCode As String

        Friend SerialNumber As String

        Friend SerialNumberPrefix As String

        Friend AuthenticationCode As String

        ''' <summary>
        ''' The fingerprint is generated lazily and cached in _FingerPrint. A blank result is
        ''' regenerated on the next read, and Nothing is turned into an empty string first so
        ''' callers never receive Nothing.
        ''' </summary>
        Friend ReadOnly Property FingerPrint() As String
            Get
                If (_FingerPrint Is Nothing) Then
                    _FingerPrint = String.Empty
                End If

                ' With activation disabled, this returns whatever is cached: empty, unless a
                ' fingerprint was generated earlier while activation was enabled.
                If (IsSoftwareActivationEnabled = False) Then
                    Return _FingerPrint
                End If

                If (String.IsNullOrWhiteSpace(_FingerPrint)) Then
                    _FingerPrint = GenerateFingerprint()
                End If

                Return _FingerPrint
            End Get
        End Property
        Private _FingerPrint As String

        Friend SystemName As String

        Friend SystemDomain As String

        Friend OperatingSystem As String

        Friend LicenseKey As String

        Friend APIWebAddress As String

        Friend ActivationFile As String

        Friend IsSoftwareActivationEnabled As Boolean

        ''' <summary>
        ''' Stays False until RefreshOnlineStatus runs on this same copy of the structure.
        ''' </summary>
        Private Property _IsOnline() As Boolean

        Friend ReadOnly Property IsOnline() As Boolean
            Get
                Return _IsOnline
            End Get
        End Property

        Friend IsRunningInVirtualEnvironment As Boolean
#End Region

#Region "Methods"
        ''' <summary>
        ''' Without force, the Security.Manager setting can block the ping, in which case the result
        ''' is False.
        ''' </summary>
        Friend Sub RefreshOnlineStatus()
            RefreshOnlineStatus(False)
        End Sub

        ''' <summary>
        ''' Cloud.IsOnline receives a copy of this instance, but the ping address comes from the
        ''' module's sourceRequester, not from this instance's APIWebAddress.
        ''' </summary>
        Friend Sub RefreshOnlineStatus(ByVal force As Boolean)
            _IsOnline = Cloud.IsOnline(Me, force)
        End Sub
#End Region

    End Structure

#End Region

#Region "Declarations"
    ''' <summary>
    ''' A single lock guards every Security.Manager.Authenticate call in this module, so
    ''' authentication checks from different threads run one at a time.
    ''' </summary>
    Private oAuthenticationSemaphore As New Object()

    Friend isBusy As Boolean

    Friend isSynchronous As Boolean

    ''' <summary>
    ''' Read by InitializeWebClient, ExtractLicenseCredentials and IsLicensingServerAvailable, so it
    ''' must be populated before any of them runs. Its APIWebAddress in particular must not be
    ''' Nothing when the ping is built.
    ''' </summary>
    Friend sourceRequester As Requester = Nothing

    ''' <summary>
    ''' Cleared at the start of every CanPing and filled only when the WebException maps to a
    ''' user-facing message.
    ''' </summary>
    Friend friendlyPingException As String = String.Empty

    Friend uiFont As System.Drawing.Font = Nothing

    Friend dismissedBanners As New List(Of String)
#End Region

#Region "Methods"
    ''' <summary>
    ''' Reset to empty at the start of each MakeWebRequest, so it stays empty when the request
    ''' throws or the request type is unknown.
    ''' </summary>
    Private _LastRequestResponse As String = String.Empty
    Friend ReadOnly Property LastRequestResponse As String
        Get
            Return _LastRequestResponse
        End Get
    End Property

    ''' <summary>
    ''' Returns the pair (serial, authorization) only when the Serial, Authorization and
    ''' Verification headers are all present and non-blank and the verification code checks out.
    ''' Every other outcome, including an exception, returns Nothing.
    ''' </summary>
    Friend Function ExtractLicenseCredentials(ByRef oResponse As HttpResponseMessage) As KeyValuePair(Of String, String)?
        Try
            If (oResponse Is Nothing) Then
                Return Nothing
            End If

            ' Presence is checked first because HttpHeaders.GetValues throws when the header is
            ' absent.
            If (Not oResponse.Headers.Contains("Serial")) OrElse (Not oResponse.Headers.Contains("Authorization")) OrElse (Not oResponse.Headers.Contains("Verification")) Then
                Return Nothing
            End If

            Dim sVerification As String = oResponse.Headers.GetValues("Verification").FirstOrDefault()
            If String.IsNullOrWhiteSpace(sVerification) Then
                Return Nothing
            End If

            Dim sSerial As String = oResponse.Headers.GetValues("Serial").FirstOrDefault()
            Dim sAuthorization As String = oResponse.Headers.GetValues("Authorization").FirstOrDefault()
            If String.IsNullOrWhiteSpace(sSerial) OrElse String.IsNullOrWhiteSpace(sAuthorization) Then
                Return Nothing
            End If

            ' The code is verified against the credentials currently held in sourceRequester, not
            ' against the serial that arrived in this response.
            If Not IsVerificationCodeValid(sourceRequester.SerialNumber, sourceRequester.AuthenticationCode, sVerification) Then
                Return Nothing
            End If

            Return New KeyValuePair(Of String, String)(sSerial, sAuthorization)
        Catch ex As Exception
            AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Must run before the client's first request, since HttpClient rejects a Timeout change after
    ''' a request has started.
    ''' </summary>
    Friend Sub InitializeWebClient(ByRef oWebClient As HttpClient)
        Try
            If (oWebClient IsNot Nothing) Then
                With oWebClient
                    ' The configured timeout is capped at 60 seconds: a setting of 90000 gives
                    ' 60000 ms, while 15000 stays at 15000 ms.
                    .Timeout = TimeSpan.FromMilliseconds(Math.Min(60000, My.Settings.Timeout))
                    .BaseAddress = New Uri(sourceRequester.APIWebAddress)
                    .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                End With
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when communication is forced or allowed and the ping then succeeds.
    ''' Otherwise it returns False without any network traffic.
    ''' </summary>
    Friend Function IsOnline(requester As Requester, force As Boolean) As Boolean
        If (force OrElse IsCommunicationWithActivationServerAllowed(requester)) Then
            Return IsLicensingServerAvailable()
        End If

        Return False
    End Function

    ''' <summary>
    ''' Because IsOnline defaults to False, a requester inside a virtual environment that has never
    ''' been refreshed counts as an offline virtual machine.
    ''' </summary>
    Friend Function IsRunningInOfflineVirtualMachine(requester As Requester) As Boolean
        If (requester.IsRunningInVirtualEnvironment = True) Then
            If (requester.IsOnline = False) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Communication is blocked only when authentication succeeds and the DisableOnlineActivation
    ''' feature is set. A failed authentication or any exception (which is logged) allows it.
    ''' </summary>
    Friend Function IsCommunicationWithActivationServerAllowed(requester As Requester) As Boolean
        Try
            Dim authenticated As Boolean
            Dim oManager As New Security.Manager()
            SyncLock oAuthenticationSemaphore
                authenticated = oManager.Authenticate(requester.ProductCode, requester.SerialNumber, requester.AuthenticationCode)
            End SyncLock

            If (authenticated = False) Then
                Return True
            End If

            Return Not oManager.Feature(Security.Manager.Features.DisableOnlineActivation)
        Catch ex As Exception
            AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
            Return True
        End Try
    End Function

    Friend Function MakeWebRequest(ByRef httpClient As HttpClient, ByVal requestType As WebRequestType, ByVal requestUri As String) As HttpResponseMessage
        Return MakeWebRequest(httpClient, requestType, requestUri, Nothing)
    End Function

    ''' <summary>
    ''' Each async call is waited on through .Result, so the calling thread blocks and task failures
    ''' surface as AggregateException. Create, Update and DeleteRange call GetType on contentObject,
    ''' so they need a non-Nothing object. Authorize expects a string that is already form-encoded.
    ''' </summary>
    Friend Function MakeWebRequest(ByRef httpClient As HttpClient, ByVal requestType As WebRequestType, ByVal requestUri As String, ByVal contentObject As Object) As HttpResponseMessage
        ' Static, so one formatter is created on the first call and reused by every later call.
        Static oFormatterDefaultMediaTypeValue As New JsonMediaTypeFormatter() ' Send all content to/from this method as serialized JSON

        Dim resp As HttpResponseMessage = Nothing
        _LastRequestResponse = String.Empty
        If (requestUri Is Nothing) Then requestUri = String.Empty
        Select Case requestType
            Case WebRequestType.Get
                resp = httpClient.GetAsync(requestUri).Result

            Case WebRequestType.Create
                ' The Using block disposes the request content once the response has been
                ' received.
                Using content As New ObjectContent(contentObject.GetType(), contentObject, oFormatterDefaultMediaTypeValue)
                    resp = httpClient.PostAsync(requestUri, content).Result
                End Using

            Case WebRequestType.Update
                Using content As New ObjectContent(contentObject.GetType(), contentObject, oFormatterDefaultMediaTypeValue)
                    resp = httpClient.PutAsync(requestUri, content).Result
                End Using

            Case WebRequestType.Delete
                resp = httpClient.DeleteAsync(requestUri).Result

            Case WebRequestType.DeleteRange
                Using content As New ObjectContent(contentObject.GetType(), contentObject, oFormatterDefaultMediaTypeValue)
                    resp = httpClient.PostAsync(requestUri, content).Result
                End Using

            Case WebRequestType.Authorize
                Using content As New StringContent(CStr(contentObject), System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")
                    ' Passing Nothing as the CancellationToken gives the default token, which is
                    ' equivalent to no cancellation.
                    resp = httpClient.PostAsync(requestUri, content, Nothing).Result
                End Using

            Case Else
                ' An unrecognised request type returns Nothing without sending anything.
                Return Nothing
        End Select
        ' The body is read whatever the status code, so error bodies also reach
        ' LastRequestResponse; checking the status is left to the caller.
        _LastRequestResponse = GetResponseAsString(resp)

        Return resp
    End Function

    ''' <summary>
    ''' Tries the JSON "message" field, then "error_description", and falls back to the raw text.
    ''' For example, a body with message Serial "X" expired comes back as Serial X expired. Text
    ''' that is not a JSON object, such as Not Found, makes Parse throw and is returned unchanged,
    ''' quotes included.
    ''' </summary>
    Friend Function GetParsedErrorMessage(sResponseContent As String) As String
        Try
            Dim sParsedMessage As String = String.Empty
            If (Not String.IsNullOrWhiteSpace(sResponseContent)) Then
                sParsedMessage = CStr(JObject.Parse(sResponseContent).Item("message"))
                If String.IsNullOrWhiteSpace(sParsedMessage) Then
                    sParsedMessage = CStr(JObject.Parse(sResponseContent).Item("error_description"))
                End If
                If String.IsNullOrWhiteSpace(sParsedMessage) Then sParsedMessage = sResponseContent
            Else
                sParsedMessage = sResponseContent
            End If

            ' Double quotes are also stripped from the raw-text fallback when the JSON parsed but
            ' neither field had content.
            Return sParsedMessage.Replace("""", String.Empty)
        Catch e As Exception
            Return sResponseContent
        End Try
    End Function

    ''' <summary>
    ''' Blocks until the whole body is read; a missing response or missing content gives an empty
    ''' string.
    ''' </summary>
    Private Function GetResponseAsString(response As HttpResponseMessage) As String
        If (response Is Nothing OrElse response.Content Is Nothing) Then
            Return String.Empty
        End If

        Return response.Content.ReadAsStringAsync().Result
    End Function

    Private Function IsLicensingServerAvailable() As Boolean
        ' A slash is added only when needed: an address ending in "/" gets api/pinglicense
        ' appended, and any other address gets /api/pinglicense, so both forms reach the same
        ' endpoint.
        Return CanPing(If(sourceRequester.APIWebAddress.EndsWith("/"), sourceRequester.APIWebAddress & "api/pinglicense", sourceRequester.APIWebAddress & "/api/pinglicense"))
    End Function

    Private Function CanPing(url As String) As Boolean
        Try
            friendlyPingException = String.Empty

            ' GetResponse already throws a WebException for error status codes. The explicit check
            ' covers any remaining non-2xx response, whose exception is caught by the general
            ' handler below and logged together with the URL.
            Using response As HttpWebResponse = CType(CType(WebRequest.Create(url), HttpWebRequest).GetResponse(), HttpWebResponse)
                If (Not IsSuccessStatusCode(response.StatusCode)) Then
                    Throw New Exception(String.Format("Web request returned: {0} - {1}", response.StatusCode, response.StatusDescription))
                End If
            End Using
            Return True
        Catch ex As WebException
            ' Only network-level failures arrive here. The wrapper decides whether a friendly
            ' message exists and always writes a log entry.
            Dim connectionFailure = New ConnectionFailedException(ex)
            If connectionFailure.IsUserFriendly Then
                friendlyPingException = connectionFailure.FriendlyMessage
            End If
            connectionFailure.WriteToEventLog(url)
            Return False
        Catch ex As Exception
            AddEventLogEntry(ex.ToString() & " - " & url, EventLogEntryType.Error)
            Return False
        End Try
    End Function

    Private Function IsSuccessStatusCode(value As HttpStatusCode) As Boolean
        ' Only 200 through 299 count as success: 204 passes, while 304 or 404 fail.
        Return CInt(value) >= 200 AndAlso CInt(value) <= 299
    End Function

    ''' <summary>
    ''' Dashes are stripped, only the last 8 characters of the serial are used, and both codes must
    ''' then be exactly 32 characters. Every failure, including a rejected code, is logged and
    ''' reported as False rather than thrown.
    ''' </summary>
    Private Function IsVerificationCodeValid(sSerialNumber As String, sAuthenticationCode As String, sVerificationCode As String) As Boolean
        Try
            sAuthenticationCode = sAuthenticationCode.Replace("-", String.Empty)
            sVerificationCode = sVerificationCode.Replace("-", String.Empty)
            sSerialNumber = Right(sSerialNumber, 8)

            If (sAuthenticationCode.Length <> 32) Then _
                Throw New ArgumentException(My.Resources.Resources.ExceptionInvalidParameter, My.Resources.Resources.AuthenticationCode)

            If (sVerificationCode.Length <> 32) Then _
                Throw New ArgumentException(My.Resources.Resources.ExceptionInvalidParameter, My.Resources.Resources.VerificationCode)

            If (sSerialNumber.Length <> 8) Then _
                Throw New ArgumentException(My.Resources.Resources.ExceptionInvalidParameter, My.Resources.Resources.SerialNumber)

            ' The product code is the last 8 characters of the 32-character authentication code
            ' (indices 24 through 31).
            Dim sProductCode As String = sAuthenticationCode.Substring(24)

            Dim verified As Boolean
            Dim oManager As New Security.Manager()
            SyncLock oAuthenticationSemaphore
                verified = oManager.Authenticate(sProductCode, sSerialNumber, sVerificationCode)
            End SyncLock

            If (verified = True) Then
                Return verified
            End If

            ' Throwing here routes the manager's status text into the event log through the Catch
            ' below; the caller only sees False.
            Throw New Exception(String.Format(My.Resources.Resources.ExceptionInvalidVerificationCode, oManager.Status))
        Catch e As Exception
            AddEventLogEntry(e.ToString(), EventLogEntryType.Error)
            Return False
        End Try
    End Function

#End Region

End Module

''' <summary>
''' A plain class (it does not inherit Exception) that turns a WebException into its status, an
''' optional HTTP status code, an English log message and, for some statuses, a localized message
''' for the user.
''' </summary>
Public Class ConnectionFailedException

    Public Sub New(ByVal ex As WebException)
        Me._Type = ex.Status
        If TypeOf ex.Response Is HttpWebResponse Then
            Me._StatusCode = CType(ex.Response, HttpWebResponse).StatusCode
        End If

        ' Only ConnectFailure, RequestCanceled and Timeout set FriendlyMessage. Every other status
        ' produces log text only, so IsUserFriendly is False for them.
        Select Case ex.Status
            Case WebExceptionStatus.ConnectFailure
                Me._LogMessage = Me.GetEnglishResource("ConnectFailure is typically a result of the target server refusing to establish the requested connection.")
                Me._FriendlyMessage = My.Resources.Resources.ConnectionExceptionBlocked
            Case WebExceptionStatus.RequestCanceled
                Me._LogMessage = Me.GetEnglishResource("The request was canceled, either by the user calling Abort or ServicePoint.MaxIdleTime was exceeded.")
                Me._FriendlyMessage = My.Resources.Resources.ConnectionExceptionRequestCancelled
            Case WebExceptionStatus.Timeout
                Me._LogMessage = Me.GetEnglishResource("No response was received during the time-out period for a request.")
                Me._FriendlyMessage = My.Resources.Resources.ConnectionExceptionTimeout
            Case WebExceptionStatus.ReceiveFailure, WebExceptionStatus.SendFailure
                Me._LogMessage = Me.GetEnglishResource("A complete request could not be sent to the remote server, or a complete response could not be received from the server.")
            Case WebExceptionStatus.TrustFailure
                Me._LogMessage = Me.GetEnglishResource("A server certificate could not be validated.")
            Case WebExceptionStatus.ConnectionClosed
                Me._LogMessage = Me.GetEnglishResource("The connection was prematurely closed.")
            Case WebExceptionStatus.SecureChannelFailure
                Me._LogMessage = Me.GetEnglishResource("An error occurred while establishing a Secure Sockets Layer (SSL) connection.")
            Case WebExceptionStatus.MessageLengthLimitExceeded
                Me._LogMessage = Me.GetEnglishResource("A message was received that exceeded the specified limit when sending a request or receiving a response from the server.")
            Case WebExceptionStatus.NameResolutionFailure
                Me._LogMessage = Me.GetEnglishResource("The name resolver service could not resolve the host name.")
            Case WebExceptionStatus.ServerProtocolViolation
                ' The looked-up text is used as a format string, with "https" passed as its single
                ' argument.
                Me._LogMessage = String.Format(Me.GetEnglishResource("The server response was not a valid HTTP response. If Use of %s is recommended, try it."), "https")
            Case WebExceptionStatus.ProxyNameResolutionFailure
                Me._LogMessage = Me.GetEnglishResource("The name resolver service could not resolve the proxy host name.")
            Case WebExceptionStatus.PipelineFailure, WebExceptionStatus.ProtocolError, WebExceptionStatus.KeepAliveFailure, WebExceptionStatus.Pending, WebExceptionStatus.UnknownError, WebExceptionStatus.CacheEntryNotFound, WebExceptionStatus.RequestProhibitedByCachePolicy, WebExceptionStatus.RequestProhibitedByProxy
                Me._LogMessage = If(ex.Response IsNot Nothing, ex.Response.ToString, String.Empty)
            Case Else
                Me._LogMessage = If(ex.Response IsNot Nothing, ex.Response.ToString, String.Empty)
        End Select
    End Sub

    Public ReadOnly Property Type() As WebExceptionStatus
        Get
            Return _Type
        End Get
    End Property
    Private _Type As WebExceptionStatus = WebExceptionStatus.UnknownError

    Public ReadOnly Property FriendlyMessage() As String
        Get
            Return _FriendlyMessage
        End Get
    End Property
    Private _FriendlyMessage As String = String.Empty

    ''' <summary>
    ''' CanPing relies on this to decide whether to copy FriendlyMessage into friendlyPingException.
    ''' </summary>
    Public ReadOnly Property IsUserFriendly() As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(Me.FriendlyMessage)
        End Get
    End Property

    Private ReadOnly Property LogMessage() As String
        Get
            Return _LogMessage
        End Get
    End Property
    Private _LogMessage As String = String.Empty

    Private ReadOnly Property StatusCode() As HttpStatusCode?
        Get
            Return _StatusCode
        End Get
    End Property
    Private _StatusCode As HttpStatusCode? = Nothing

    ''' <summary>
    ''' The argument is a resource key. On an English UI culture the current lookup is used;
    ''' otherwise en-US is forced so log text stays English. ResourceManager.GetString returns
    ''' Nothing for a missing key, and an exception gives an empty string.
    ''' </summary>
    Private Function GetEnglishResource(ByVal resourceName As String) As String
        Try
            ' A Static local in an instance method is kept per instance, so the culture test runs
            ' once for each ConnectionFailedException object.
            Static isEnglishCulture As Boolean = System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("en", StringComparison.OrdinalIgnoreCase)

            If isEnglishCulture Then
                Return My.Resources.Resources.ResourceManager.GetString(resourceName)
            Else
                Static resCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo("en-US")

                Return My.Resources.Resources.ResourceManager.GetString(resourceName, resCulture)
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The entry lists the status name, the HTTP status code if known, the URL, the log message
    ''' when it is not blank, a blank line and a support note, and is written as an error.
    ''' </summary>
    Public Sub WriteToEventLog(ByVal url As String)
        Dim builder As New System.Text.StringBuilder()
        builder.AppendLine(Me.Type.ToString())
        If Me.StatusCode IsNot Nothing Then builder.AppendLine(String.Format(My.Resources.Resources.StatusCodeLabel, Me.StatusCode.Value.ToString()))
        builder.AppendLine(url)
        If Not String.IsNullOrWhiteSpace(Me.LogMessage) Then builder.AppendLine(Me.LogMessage)
        builder.AppendLine()
        builder.AppendLine("If you are still having issues, please contact technical support.")
        AddEventLogEntry(builder.ToString(), EventLogEntryType.Error)
    End Sub

End Class
