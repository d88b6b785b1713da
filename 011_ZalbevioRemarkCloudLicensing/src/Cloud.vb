' Talks to a remote licensing web service over HTTP and keeps the shared state those calls rely
' on. sourceRequester supplies the base address and the current credentials, so it must be set
' before most members run. InitializeWebClient configures an HttpClient, and MakeWebRequest maps a
' WebRequestType to an HTTP verb, blocks for the reply and caches its body. GetParsedErrorMessage
' turns that body into readable text. Reachability runs Requester.RefreshOnlineStatus, then
' IsOnline, an optional policy check, and a health ping whose WebException is wrapped in
' ConnectionFailedException for logging and a friendly message. ExtractLicenseCredentials accepts
' replacement credentials from response headers only after their verification code checks out
' against the current ones.
Imports System.Globalization
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Threading
Imports Zalbevio.Remark.Security
Imports Zalbevio.Remark.Cloud.Licensing.SoftwareAuthentication

Module [Cloud]

#Region "Fields"

    ''' <summary>
    ''' Route of the licence service that returns its RSA public key (APIStringItem).
    ''' </summary>
    Friend Const ApiPublicKey As String = "RequestPublicKey"

    Friend isBusy As Boolean
    Friend isSynchronous As Boolean
    ''' <summary>
    ''' Read by InitializeWebClient, IsLicensingServerAvailable, ExtractLicenseCredentials and
    ''' IsCommunicationWithActivationServerAllowed. Requester is a Structure, so assigning it here
    ''' stores a copy, and later changes to the caller's variable are not seen.
    ''' </summary>
    Friend sourceRequester As Requester = Nothing
    ''' <summary>
    ''' Cleared at the start of every CanPing and set only when the WebException maps to a localized
    ''' message. Empty afterwards means either success or a failure with no friendly text.
    ''' </summary>
    Friend friendlyPingException As String = String.Empty
    Friend uiFont As Font = Nothing
    Friend dismissedBanners As New List(Of String)

    ''' <summary>
    ''' Cleared at the start of each MakeWebRequest and filled only after a response arrives. It
    ''' stays empty for an unknown request type or when the call throws.
    ''' </summary>
    Private _LastRequestResponse As String = String.Empty

    Friend ReadOnly Property LastRequestResponse As String
        Get
            Return _LastRequestResponse
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns the (new serial, new authentication code) pair only when all three headers are
    ''' present and non-blank and the verification code passes. Anything else, including an
    ''' exception, gives Nothing. The parameter is never reassigned, so ByRef leaves the caller's
    ''' reference as it was.
    ''' </summary>
    Friend Function ExtractLicenseCredentials(ByRef oResponse As HttpResponseMessage) As KeyValuePair(Of String, String)?
        Try
            ' Presence is checked first because HttpHeaders.GetValues throws for a header that is
            ' missing.
            If oResponse Is Nothing OrElse
                Not oResponse.Headers.Contains("X-Remark-New-Serial-Number") OrElse
                Not oResponse.Headers.Contains("X-Remark-New-Authentication-Code") OrElse
                Not oResponse.Headers.Contains("X-Remark-Verification-Code") Then
                Return Nothing
            End If

            'bail if the verification code is not returned...
            Dim sVerificationCode = oResponse.Headers.GetValues("X-Remark-Verification-Code").FirstOrDefault()
            If String.IsNullOrWhiteSpace(sVerificationCode) Then
                Return Nothing
            End If

            Dim sNewSerialNumber = oResponse.Headers.GetValues("X-Remark-New-Serial-Number").FirstOrDefault()
            Dim sNewAuthenticationCode = oResponse.Headers.GetValues("X-Remark-New-Authentication-Code").FirstOrDefault()

            'bail if the new credentials are not returned...
            If String.IsNullOrWhiteSpace(sNewSerialNumber) OrElse String.IsNullOrWhiteSpace(sNewAuthenticationCode) Then
                Return Nothing
            End If

            'validate code to ensure we were not pwned...
            If Not IsVerificationCodeValid(sourceRequester.SerialNumber, sourceRequester.AuthenticationCode, sVerificationCode) Then
                Return Nothing
            End If

            Return New KeyValuePair(Of String, String)(sNewSerialNumber, sNewAuthenticationCode)
        Catch ex As Exception
            AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Must run on a fresh client before any request is sent, because HttpClient rejects changes to
    ''' Timeout and BaseAddress after its first request. Each call also appends another Accept
    ''' entry.
    ''' </summary>
    Friend Sub InitializeWebClient(ByRef oWebClient As HttpClient)
        If oWebClient Is Nothing Then Return
        With oWebClient
            ' Caps the configured timeout at 60 seconds. For example, a setting of 120000 gives
            ' 60000 ms, while 30000 stays 30000.
            .Timeout = TimeSpan.FromMilliseconds(Math.Min(60000, My.Settings.Timeout))
            ' Relative URIs passed to MakeWebRequest resolve against this address.
            .BaseAddress = New Uri(sourceRequester.APIWebAddress)
            .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
        End With
    End Sub

    ''' <summary>
    ''' When force is True the policy check is skipped and the health endpoint is always pinged.
    ''' When force is False and policy forbids contact, the result is False without any network
    ''' traffic.
    ''' </summary>
    Friend Function IsOnline(requester As Requester, force As Boolean) As Boolean
        If Not force AndAlso Not IsCommunicationWithActivationServerAllowed(requester) Then
            Return False
        End If

        Return IsLicensingServerAvailable()
    End Function

    ''' <summary>
    ''' Reads the cached IsOnline, so the answer is only current after RefreshOnlineStatus has run
    ''' on this same instance.
    ''' </summary>
    Friend Function IsRunningInOfflineVirtualMachine(requester As Requester) As Boolean
        Return requester.IsRunningInVirtualEnvironment AndAlso
               Not requester.IsOnline
    End Function

    ''' <summary>
    ''' Defaults to allowing contact. True comes back when authentication of sourceRequester fails
    ''' or anything throws, and only an authenticated Manager with the DesktopOfflineActivation
    ''' feature makes it False.
    ''' </summary>
    Friend Function IsCommunicationWithActivationServerAllowed(requester As Requester) As Boolean
        Try
            Dim oManager = New Manager()
            If Not CheckAuthentication(oManager, sourceRequester) Then
                Return True
            End If

            Return Not oManager.Feature(Manager.Features.DesktopOfflineActivation)
        Catch ex As Exception
            AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
            Return True
        End Try
    End Function


    ''' <summary>
    ''' MakeWebRequest maps these as follows: Create and DeleteRange POST a JSON body, Update PUTs a
    ''' JSON body, Get and Delete send no body, and Authorize POSTs a form-encoded string.
    ''' </summary>
    Friend Enum WebRequestType
        Create
        [Get]
        Update
        Delete
        DeleteRange
        Authorize
    End Enum


    ''' <summary>
    ''' Passes no content, so this overload suits only Get and Delete; the body-carrying types call
    ''' contentObject.GetType().
    ''' </summary>
    Friend Function MakeWebRequest(ByRef httpClient As HttpClient, requestType As WebRequestType, requestUri As String) As HttpResponseMessage
        Return MakeWebRequest(httpClient, requestType, requestUri, Nothing)
    End Function

    ''' <summary>
    ''' Blocks on each task's Result, so transport failures surface as AggregateException. A
    ''' non-success HTTP status does not throw; the response is returned as is with its body cached.
    ''' </summary>
    Friend Function MakeWebRequest(ByRef httpClient As HttpClient, requestType As WebRequestType, requestUri As String, contentObject As Object) As HttpResponseMessage
        Dim hrm As HttpResponseMessage = Nothing
        ' A Static local in a module function, so one formatter is created and shared by every
        ' call.
        Static oFormat As New JsonMediaTypeFormatter()

        _LastRequestResponse = String.Empty

        'Contract between Licensing Service and this component expects a string, but VB.NET may pass it as nothing.
        If requestUri Is Nothing Then
            requestUri = String.Empty
        End If

        Select Case requestType
            Case WebRequestType.[Get]
                hrm = httpClient.GetAsync(requestUri).Result
            Case WebRequestType.Create
                ' Serializes contentObject as JSON using its runtime type. The content is disposed
                ' once the response has been received.
                Using oPayload As New ObjectContent(contentObject.GetType(), contentObject, oFormat)
                    hrm = httpClient.PostAsync(requestUri, oPayload).Result
                End Using
            Case WebRequestType.Update
                Using oPayload As New ObjectContent(contentObject.GetType(), contentObject, oFormat)
                    hrm = httpClient.PutAsync(requestUri, oPayload).Result
                End Using
            Case WebRequestType.Delete
                hrm = httpClient.DeleteAsync(requestUri).Result
            Case WebRequestType.DeleteRange
                Using oPayload As New ObjectContent(contentObject.GetType(), contentObject, oFormat)
                    hrm = httpClient.PostAsync(requestUri, oPayload).Result
                End Using
            Case WebRequestType.Authorize
                ' contentObject must already be a form-encoded string such as
                ' key=value&key2=value2; CStr only converts it and does no encoding.
                Using content As New StringContent(CStr(contentObject), Encoding.UTF8, "application/x-www-form-urlencoded")
                    hrm = httpClient.PostAsync(requestUri, content, CancellationToken.None).Result
                End Using
            Case Else
                ' Returns before the body is read, so LastRequestResponse stays empty.
                Return Nothing
        End Select

        ' Reads the body right away so callers can inspect it through LastRequestResponse, even
        ' for error statuses.
        _LastRequestResponse = GetResponseAsString(hrm)

        Return hrm
    End Function

    ''' <summary>
    ''' Picks error_description, then Message, then the raw text, and splits sentences onto separate
    ''' lines. For example, {"error_description":"Key expired. Renew it."} becomes "Key expired."
    ''' and "Renew it." on two lines. Non-JSON input such as an HTML page makes Parse throw, so it
    ''' comes back unchanged.
    ''' </summary>
    Friend Function GetParsedErrorMessage(sResponseContent As String) As String
        Try
            Dim sBody As String = String.Empty
            If Not String.IsNullOrWhiteSpace(sResponseContent) Then
                'Newtonsoft.Json.Linq is used for parsing the HTTP response (of type JSON).
                'All attempts to parse responses from the web service are encapsulated in a try/catch since the web service could send something
                '   the desktop component hasn't been QA'd to understand.
                'Error description comes back OAuth style (error_description).
                'This was formatted OData style earlier (Message), so we kept falling back to this, just in case.
                sBody = CType(Newtonsoft.Json.Linq.JObject.Parse(sResponseContent)("error_description"), String)
                If String.IsNullOrWhiteSpace(sBody) Then
                    sBody = CType(Newtonsoft.Json.Linq.JObject.Parse(sResponseContent)("Message"), String)
                End If
                If String.IsNullOrWhiteSpace(sBody) Then
                    ' Nothing as input falls through here, Replace then throws, and the catch
                    ' returns Nothing.
                    sBody = sResponseContent
                End If
            Else
                'if actually nothing is returned from the Web service, then let's ensure that the friendly message is set.
                sBody = sResponseContent
            End If

            'replacing '. ' with carriage return characters in attempt to create new lines to break up error message
            Return sBody.Replace(". ", "." & vbCrLf)
        Catch ex As Exception
            'If unhandled exception occured, just display whatever the content is.
            Return sResponseContent
        End Try

    End Function

    Private Function GetResponseAsString(response As HttpResponseMessage) As String
        If response Is Nothing OrElse
           response.Content Is Nothing Then
            Return String.Empty
        End If

        ' Blocks until the whole body has been read.
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Private Function IsLicensingServerAvailable() As Boolean
        ' Keeps exactly one slash before health. A base ending in /api becomes .../api/health, and
        ' one ending in /api/ just has health appended.
        Dim uri As String = If(sourceRequester.APIWebAddress.EndsWith("/"), sourceRequester.APIWebAddress & "health", sourceRequester.APIWebAddress & "/health")
        Return CanPing(uri)
    End Function

    ''' <summary>
    ''' Sends a plain GET with HttpWebRequest and reports True only for a 2xx reply. A WebException
    ''' is wrapped for a friendly message and is always logged. Any other failure, including the
    ''' manual status check below, is logged with the URL and gives False.
    ''' </summary>
    Private Function CanPing(url As String) As Boolean
        Try
            friendlyPingException = String.Empty

            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                If Not IsSuccessStatusCode(response.StatusCode) Then
                    Throw New Exception(String.Format("{0}: {1}", response.StatusCode, response.StatusDescription))
                End If
            End Using
            Return True
        Catch ex As WebException
            Dim cfe = New ConnectionFailedException(ex)
            If cfe.IsUserFriendly Then
                friendlyPingException = cfe.FriendlyMessage
            End If
            cfe.WriteToEventLog(url)
            Return False
        Catch ex As Exception
            AddEventLogEntry(ex.ToString() & vbCrLf & url, EventLogEntryType.Error)
            Return False
        End Try
    End Function

    Private Function IsSuccessStatusCode(value As HttpStatusCode) As Boolean
        ' Accepts 200 through 299 inclusive.
        Return value >= HttpStatusCode.OK AndAlso value <= CType(299, HttpStatusCode)
    End Function

    ''' <summary>
    ''' Normalizes before checking: dashes are removed from both codes and only the last 8
    ''' characters of the serial are kept. Right returns a shorter serial whole, so it then fails
    ''' the length check. Both codes must be 32 characters, and the key is the authentication code's
    ''' final 8 (Substring(24) of 32). Every failure raises internally, is logged, and maps to
    ''' False.
    ''' </summary>
    Private Function IsVerificationCodeValid(sSerialNumber As String, sAuthenticationCode As String, sVerificationCode As String) As Boolean
        Try
            sAuthenticationCode = sAuthenticationCode.Replace("-", String.Empty)
            sVerificationCode = sVerificationCode.Replace("-", String.Empty)
            sSerialNumber = Right(sSerialNumber, 8)
            If sAuthenticationCode.Length <> 32 Then
                Throw New ArgumentException(My.Resources.ExceptionInvalidParameter, My.Resources.AuthenticationCode)
            End If
            If sVerificationCode.Length <> 32 Then
                Throw New ArgumentException(My.Resources.ExceptionInvalidParameter, My.Resources.VerificationCode)
            End If
            If sSerialNumber.Length <> 8 Then
                Throw New ArgumentException(My.Resources.ExceptionInvalidParameter, My.Resources.SerialNumber)
            End If
            Dim key As String = sAuthenticationCode.Substring(24)

            Dim sec = New Manager()
            Dim bSecCheck As Boolean = CheckAuthentication(sec, key, sSerialNumber, sVerificationCode)
            If Not bSecCheck Then
                ' Includes the Manager's status in the logged message so the failure reason is
                ' kept.
                Throw New Exception(String.Format(My.Resources.ExceptionInvalidVerificationCode, sec.Status))
            End If

            Return bSecCheck
        Catch ex As Exception
            AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
            Return False
        End Try
    End Function

#End Region

#Region "Types"

    ''' <summary>
    ''' A value type, so every assignment or argument pass copies it. Cached values such as IsOnline
    ''' and FingerPrint change only on the instance whose member was invoked.
    ''' </summary>
    Friend Structure Requester
        Friend hWnd As IWin32Window
        Friend ProductVersion As Version
        Friend ProductName As String
        Friend ProductCode As String
        Friend SerialNumber As String
        Friend SerialNumberPrefix As String
        Friend AuthenticationCode As String
        Private _FingerPrint As String

        ''' <summary>
        ''' When activation is disabled, returns whatever is stored (empty by default) without
        ''' generating anything. When it is enabled, generates the fingerprint once and caches it in
        ''' this instance.
        ''' </summary>
        Friend ReadOnly Property FingerPrint() As String
            Get
                If _FingerPrint Is Nothing Then
                    _FingerPrint = String.Empty
                End If

                If Not IsSoftwareActivationEnabled Then
                    Return _FingerPrint
                End If

                If String.IsNullOrWhiteSpace(_FingerPrint) Then
                    _FingerPrint = GenerateFingerprint()
                End If

                Return _FingerPrint
            End Get
        End Property

        Friend SystemName As String
        Friend SystemDomain As String
        Friend OperatingSystem As String
        Friend LicenseKey As String
        Friend APIWebAddress As String
        Friend ActivationFile As String
        Friend IsSoftwareActivationEnabled As Boolean
        Friend IsZalbevioApp As Boolean

#Region "IsOnline Property"
        'BACKING FIELD
        Private __IsOnline As Boolean

        'PROPERTY
        'Member: do not directly access backing field; use this property.
        Private Property _IsOnline() As Boolean
            Get
                Return __IsOnline
            End Get
            Set(value As Boolean)
                __IsOnline = value
            End Set
        End Property

        ''' <summary>
        ''' False until RefreshOnlineStatus has run on this instance.
        ''' </summary>
        Friend ReadOnly Property IsOnline() As Boolean
            Get
                Return _IsOnline
            End Get
        End Property
#End Region
        Friend IsRunningInVirtualEnvironment As Boolean

        Friend Sub RefreshOnlineStatus()
            RefreshOnlineStatus(False)
        End Sub

        Friend Sub RefreshOnlineStatus(force As Boolean)
            ' Me is passed by value, so Cloud.IsOnline receives a copy; only the result is stored
            ' back into this instance.
            _IsOnline = [Cloud].IsOnline(Me, force)
        End Sub
    End Structure

#End Region

End Module

''' <summary>
''' Turns a WebException into its status, an optional HTTP status code, an English log message and
''' an optional localized message for display. Only ConnectFailure, RequestCanceled and Timeout
''' assign a friendly message, so IsUserFriendly can be true only for those.
''' </summary>
Public Class ConnectionFailedException

#Region "Constructor"

    Public Sub New(ex As WebException)
        _Type = ex.Status

        ' A response exists only when the server replied. For example, a ProtocolError carrying a
        ' 404 records NotFound.
        If TypeOf ex.Response Is HttpWebResponse Then
            _StatusCode = DirectCast(ex.Response, HttpWebResponse).StatusCode
        End If

        Select Case ex.Status
            Case WebExceptionStatus.ConnectFailure
                _LogMessage = GetEnglishResource("ConnectionExceptionBlocked")
                _FriendlyMessage = My.Resources.ConnectionExceptionBlocked
            Case WebExceptionStatus.RequestCanceled
                _LogMessage = GetEnglishResource("ConnectionExceptionRequestCancelled")
                _FriendlyMessage = My.Resources.ConnectionExceptionRequestCancelled
            Case WebExceptionStatus.Timeout
                _LogMessage = GetEnglishResource("ConnectionExceptionTimeout")
                _FriendlyMessage = My.Resources.ConnectionExceptionTimeout
            Case WebExceptionStatus.ReceiveFailure, WebExceptionStatus.SendFailure
                _LogMessage = GetEnglishResource("ConnectionExceptionSendReceive")
            Case WebExceptionStatus.TrustFailure
                _LogMessage = GetEnglishResource("ConnectionExceptionTrustFailure")
            Case WebExceptionStatus.ConnectionClosed
                _LogMessage = GetEnglishResource("ConnectionExceptionConnectionClosed")
            Case WebExceptionStatus.SecureChannelFailure
                _LogMessage = GetEnglishResource("ConnectionExceptionSecureChannelFailure")
            Case WebExceptionStatus.MessageLengthLimitExceeded
                _LogMessage = GetEnglishResource("ConnectionExceptionMessageLength")
            Case WebExceptionStatus.NameResolutionFailure
                _LogMessage = GetEnglishResource("ConnectionExceptionNameResolutionFailure")
            Case WebExceptionStatus.ServerProtocolViolation
                ' The resource is a format string, and this argument fills its placeholder.
                _LogMessage = String.Format(GetEnglishResource("ConnectionExceptionServerProtocolViolation"), "http://www.ietf.org.")
            Case WebExceptionStatus.ProxyNameResolutionFailure
                _LogMessage = GetEnglishResource("ConnectionExceptionProxyNameResolutionFailure")
            Case WebExceptionStatus.PipelineFailure, WebExceptionStatus.ProtocolError, WebExceptionStatus.KeepAliveFailure, WebExceptionStatus.Pending, WebExceptionStatus.UnknownError, WebExceptionStatus.CacheEntryNotFound, WebExceptionStatus.RequestProhibitedByCachePolicy, WebExceptionStatus.RequestProhibitedByProxy
                ' Uses the response's string form when a response exists, otherwise the exception
                ' message.
                _LogMessage = If(ex.Response IsNot Nothing, ex.Response.ToString(), ex.Message)
            Case Else
                _LogMessage = If(ex.Response IsNot Nothing, ex.Response.ToString(), ex.Message)
        End Select
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Keeps event-log text in English whatever the UI language, and returns empty if the lookup
    ''' throws. Static locals in an instance method hold one value per object, so the culture is
    ''' read on this instance's first call.
    ''' </summary>
    Private Function GetEnglishResource(resourceName As String) As String
        Try
            Static useDefaultResources As Boolean = Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("en", StringComparison.OrdinalIgnoreCase)
            ' Any English UI culture, such as en-GB, uses the current resources directly. Any
            ' other culture looks up en-US explicitly.
            If useDefaultResources Then
                Return My.Resources.ResourceManager.GetString(resourceName)
            End If

            Static englishLanguageCulture As CultureInfo = CultureInfo.GetCultureInfo("en-US")
            Return My.Resources.ResourceManager.GetString(resourceName, englishLanguageCulture)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Writes one Error entry made of the status name, an optional status-code line, the URL, any
    ''' log message, a blank line and a reference line.
    ''' </summary>
    Public Sub WriteToEventLog(url As String)
        Dim oBuilder As New StringBuilder()
        oBuilder.AppendLine(Type.ToString())

        If StatusCode.HasValue Then
            oBuilder.AppendLine(String.Format(My.Resources.StatusCodeLabel, StatusCode.Value.ToString()))
        End If

        oBuilder.AppendLine(url)
        If Not String.IsNullOrWhiteSpace(LogMessage) Then
            oBuilder.AppendLine(LogMessage)
        End If
        oBuilder.AppendLine()
        oBuilder.AppendLine("Refer to 'https://docs.microsoft.com/en-us/dotnet/framework/network-programming/understanding-webrequest-problems-and-exceptions'")

        AddEventLogEntry(oBuilder.ToString(), EventLogEntryType.[Error])
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Type() As System.Net.WebExceptionStatus
        Get
            Return _Type
        End Get
    End Property
    ''' <summary>
    ''' Overwritten by the constructor with the exception's status.
    ''' </summary>
    Dim _Type As WebExceptionStatus = WebExceptionStatus.UnknownError

    Public ReadOnly Property FriendlyMessage() As String
        Get
            Return _FriendlyMessage
        End Get
    End Property
    Dim _FriendlyMessage As String = String.Empty

    ''' <summary>
    ''' True only when a non-blank localized message was assigned.
    ''' </summary>
    Public ReadOnly Property IsUserFriendly() As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(FriendlyMessage)
        End Get
    End Property

    Private ReadOnly Property LogMessage() As String
        Get
            Return _LogMessage
        End Get
    End Property
    Private _LogMessage As String = String.Empty

    Private ReadOnly Property StatusCode() As System.Nullable(Of System.Net.HttpStatusCode)
        Get
            Return _StatusCode
        End Get
    End Property
    ''' <summary>
    ''' Stays Nothing unless the exception carried an HttpWebResponse.
    ''' </summary>
    Private _StatusCode As System.Nullable(Of HttpStatusCode)

#End Region

End Class
