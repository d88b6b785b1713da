' Checks a web API for newer product versions and for notification banners, running each GET on
' its own BackgroundWorker and showing the results in a frmResponse form. A caller first fills
' oRequester, then calls RequestLatestVersion or RequestNotifications. These validate the
' requester, build a relative query URI, raise bIsBusy and queue the worker. DoWork sends the
' request through MakeWebRequest and passes the HttpResponseMessage through e.Result, and
' RunWorkerCompleted filters dismissed banners, decides whether to show the form, and reports back
' through OwnerClass.RequestCompleteDelegate. bIsBusy, oDismissedBanners and the
' sNewSerial/sNewAuthentication pair are module-wide state shared by both request paths and by the
' form's close handler.
#Region "Compiler Directives"

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region "Imports Directives"
Imports Zalbevio.Remark.Cloud.Updates.WebAPI.Models
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Web
#End Region

#Region "Custom Attributes/Custome COM Interop"

#End Region

Module Cloud
    ''' <summary>
    ''' Created on first use in RequestLatestVersion; declared WithEvents so the Handles clauses
    ''' below attach DoWork and RunWorkerCompleted once the field is assigned.
    ''' </summary>
    Private WithEvents oRequestLatestVersionWorker As System.ComponentModel.BackgroundWorker
    Private WithEvents oRequestNotificationsWorker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Shared by both request paths: while it is True, either Request method returns True without
    ''' queueing anything. It is cleared by the completion handlers, by error paths, or by
    ''' fSoftwareUpdate_FormClosed when the update form was shown modeless.
    ''' </summary>
    Friend bIsBusy As Boolean
    ''' <summary>
    ''' Emptied at the start of each request and set, together with sNewAuthentication, only by
    ''' UpdateRegistration once a returned registration passes verification.
    ''' </summary>
    Friend sNewSerial As String
    Friend sNewAuthentication As String
    ''' <summary>
    ''' Held in a WithEvents field so a modeless form outlives RunWorkerCompleted and its FormClosed
    ''' event still reaches fSoftwareUpdate_FormClosed.
    ''' </summary>
    Friend WithEvents fSoftwareUpdate As frmResponse
    ''' <summary>
    ''' Holds banner IDs and version strings the user dismissed. Banner IDs filter incoming banners,
    ''' and a version string suppresses a silent update prompt for that version.
    ''' </summary>
    Friend oDismissedBanners As New List(Of String)
    Private _OwnerClass As SoftwareUpdate
    Private _IsDownloading As Boolean
    ''' <summary>
    ''' A Structure, so assigning it copies all fields; worker threads read this module copy for the
    ''' base address, so it must be filled before a request is started.
    ''' </summary>
    Friend oRequester As Requester
    Friend oFont As Font = Nothing

#Region "Public Properties"
    Friend Property OwnerClass As SoftwareUpdate
        Get
            Return _OwnerClass
        End Get
        Set(ByVal value As SoftwareUpdate)
            _OwnerClass = value
        End Set
    End Property
    Friend Property IsDownloading() As Boolean
        Get
            Return _IsDownloading
        End Get
        Set(ByVal Value As Boolean)
            _IsDownloading = Value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Strips dashes and keeps the last 8 characters of the serial, then requires 32, 32 and 8
    ''' characters. The last 8 characters of the authentication code become the key passed with the
    ''' serial to Authenticate. Every failure, whether wrong length or rejected authentication, is
    ''' logged and turned into False, so callers never see an exception. Example: a 36-character
    ''' code with four dashes becomes 32 characters, and Substring(24) yields its final 8.
    ''' </summary>
    Private Function IsVerificationCodeValid(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String, ByVal sVerificationCode As String) As Boolean
        Try
            sAuthenticationCode = sAuthenticationCode.Replace("-", String.Empty)
            sVerificationCode = sVerificationCode.Replace("-", String.Empty)
            ' Right returns the whole string when it is shorter than 8 characters, so a short
            ' serial fails the length check below instead of being padded.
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

            Dim bReturn As Boolean

            Dim sKey As String = sAuthenticationCode.Substring(24)
            Dim oLicence As New Zalbevio.Security.Manager
            bReturn = oLicence.Authenticate(sKey, sSerialNumber, sVerificationCode)
            ' The security manager's Status is put into the logged message; the Catch below
            ' converts this throw into a False result.
            If Not bReturn Then Throw New Exception(String.Format(My.Resources.ExceptionInvalidVerificationCode, oLicence.Status))

            Return bReturn
        Catch ex As Exception
            AddEventLogEntry(ex.Message, EventLogEntryType.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Authorize posts a form-urlencoded string; Create and DeleteRange both POST the object as
    ''' JSON, Update PUTs it, and Get and Delete send no body.
    ''' </summary>
    Friend Enum WebRequestType
        Create
        [Get]
        Update
        Delete
        DeleteRange
        Authorize
    End Enum
    Friend Structure Requester
        Friend hWnd As System.Windows.Forms.IWin32Window
        Friend ProductVersion As System.Version
        Friend ProductName As String
        Friend SerialNumber As String
        Friend AuthenticationCode As String
        Friend FingerPrint As String
        Friend LicenseKey As String
        Friend APIWebAddress As String
        Friend IsSilent As Boolean
        Friend IsModal As Boolean
    End Structure

    ''' <summary>
    ''' Content-free overload for Get and Delete requests.
    ''' </summary>
    Friend Function MakeWebRequest(ByRef oWeb As HttpClient, ByVal eType As WebRequestType, ByVal sRequestURI As String) As HttpResponseMessage
        Return MakeWebRequest(oWeb, eType, sRequestURI, Nothing)
    End Function
    ''' <summary>
    ''' Blocks on each task's Result, so it must run off the UI thread; in this module only the
    ''' BackgroundWorker DoWork handlers call it. Create, Update and DeleteRange call GetType on the
    ''' content, so they need a non-Nothing object. Any failure, including the AggregateException
    ''' that Result raises for a failed task, is rethrown to the caller.
    ''' </summary>
    Friend Function MakeWebRequest(ByRef oWeb As HttpClient, ByVal eType As WebRequestType, ByVal sRequestURI As String, ByVal oContentObject As Object) As HttpResponseMessage
        Try
            Dim oResponse As HttpResponseMessage = Nothing

            ' Static, so one JSON formatter is built on first call and reused by every later call.
            Static oFormatter As New JsonMediaTypeFormatter

            ' An empty relative URI resolves to the client's BaseAddress itself.
            If sRequestURI Is Nothing Then sRequestURI = String.Empty

            Select Case eType
                Case WebRequestType.Authorize
                    Using oContent As New StringContent(CStr(oContentObject), Encoding.UTF8, "application/x-www-form-urlencoded")
                        oResponse = oWeb.PostAsync(sRequestURI, oContent).Result
                    End Using
                Case WebRequestType.Get
                    oResponse = oWeb.GetAsync(sRequestURI).Result
                Case WebRequestType.Create
                    Using oContent As New ObjectContent(oContentObject.GetType, oContentObject, oFormatter)
                        oResponse = oWeb.PostAsync(sRequestURI, oContent).Result
                    End Using
                Case WebRequestType.Update
                    Using oContent As New ObjectContent(oContentObject.GetType, oContentObject, oFormatter)
                        oResponse = oWeb.PutAsync(sRequestURI, oContent).Result
                    End Using
                Case WebRequestType.Delete
                    oResponse = oWeb.DeleteAsync(sRequestURI).Result
                Case WebRequestType.DeleteRange
                    Using oContent As New ObjectContent(oContentObject.GetType, oContentObject, oFormatter)
                        oResponse = oWeb.PostAsync(sRequestURI, oContent).Result
                    End Using
            End Select

            Return oResponse
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Blank or Nothing values become an empty string instead of being encoded, so optional
    ''' parameters such as licensekey still appear in the query with an empty value.
    ''' HttpUtility.UrlEncode turns a space into a plus sign, so "1.2 3" becomes "1.2+3".
    ''' </summary>
    Friend Function Encode(ByVal sValue As String, ByVal eEncoding As Text.Encoding) As String
        If Not String.IsNullOrWhiteSpace(sValue) Then
            Return HttpUtility.UrlEncode(sValue, eEncoding)
        Else
            Return String.Empty
        End If
    End Function
    Friend Function Encode(ByVal sValue As String) As String
        Return Encode(sValue, Encoding.UTF8)
    End Function

    ''' <summary>
    ''' Tries the JSON field error_description, then Message, then the raw text. Content that is not
    ''' a JSON object makes Parse throw, and the Catch returns the raw text unchanged.
    ''' </summary>
    Friend Function GetParsedErrorMessage(ByVal sResponseContent As String) As String
        Try
            Dim sReturn As String = String.Empty
            If Not String.IsNullOrWhiteSpace(sResponseContent) Then
                Dim ojBody As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(sResponseContent)
                ' A missing property yields Nothing, which the blank checks below treat as absent,
                ' so the next fallback is tried.
                sReturn = CStr(ojBody.Item("error_description"))
                If String.IsNullOrWhiteSpace(sReturn) Then sReturn = CStr(ojBody.Item("Message"))
                If String.IsNullOrWhiteSpace(sReturn) Then sReturn = sResponseContent
            Else
                sReturn = sResponseContent
            End If

            ' Puts each sentence on its own line for the event log, for example "Bad key. Retry."
            ' becomes "Bad key." and "Retry." on separate lines.
            Return sReturn.Replace(". ", "." + vbCrLf)
        Catch ex As Exception
            Return sResponseContent
        End Try
    End Function

    ''' <summary>
    ''' Returns True both when a check is queued and when another request is already running, so the
    ''' caller cannot tell the two apart. A bad address or missing serial, code or version throws
    ''' instead.
    ''' </summary>
    Friend Function RequestLatestVersion() As Boolean
        Try
            If Not bIsBusy Then
                sNewSerial = String.Empty
                sNewAuthentication = String.Empty

                ' Only an absolute, well-formed address passes, which keeps New Uri in DoWork from
                ' failing on it.
                If Not String.IsNullOrWhiteSpace(oRequester.APIWebAddress) AndAlso Uri.IsWellFormedUriString(oRequester.APIWebAddress, UriKind.Absolute) Then
                    If Not String.IsNullOrWhiteSpace(oRequester.SerialNumber) AndAlso Not String.IsNullOrWhiteSpace(oRequester.AuthenticationCode) AndAlso Not oRequester.ProductVersion Is Nothing Then
                        Dim sArguments As String = String.Format("?version={0}&serialnumber={1}&authenticationcode={2}&licensekey={3}&fingerprint={4}&os={5}", Encode(oRequester.ProductVersion.ToString), Encode(oRequester.SerialNumber), Encode(oRequester.AuthenticationCode), Encode(oRequester.LicenseKey), Encode(oRequester.FingerPrint), Encode(My.Computer.Info.OSFullName))

                        If oRequestLatestVersionWorker Is Nothing Then
                            oRequestLatestVersionWorker = New System.ComponentModel.BackgroundWorker
                        End If
                        ' The flag is raised on the calling thread before the worker starts, so a
                        ' second call made before DoWork runs is already refused.
                        bIsBusy = True
                        oRequestLatestVersionWorker.RunWorkerAsync("updates/check" + sArguments)
                        Return True
                    Else
                        Throw New Exception(My.Resources.ExceptionInvalidRequestRequirements)
                    End If
                Else
                    Throw New Exception(My.Resources.ExceptionInvalidURL)
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same checks and query as RequestLatestVersion but against banners/check on a separate
    ''' worker. Because bIsBusy is shared, a notification check is refused while an update check is
    ''' running, and the reverse.
    ''' </summary>
    Friend Function RequestNotifications() As Boolean
        Try
            If Not bIsBusy Then
                sNewSerial = String.Empty
                sNewAuthentication = String.Empty

                If Not String.IsNullOrWhiteSpace(oRequester.APIWebAddress) AndAlso Uri.IsWellFormedUriString(oRequester.APIWebAddress, UriKind.Absolute) Then
                    If Not String.IsNullOrWhiteSpace(oRequester.SerialNumber) AndAlso Not String.IsNullOrWhiteSpace(oRequester.AuthenticationCode) AndAlso Not oRequester.ProductVersion Is Nothing Then
                        Dim sArguments As String = String.Format("?version={0}&serialnumber={1}&authenticationcode={2}&licensekey={3}&fingerprint={4}&os={5}", Encode(oRequester.ProductVersion.ToString), Encode(oRequester.SerialNumber), Encode(oRequester.AuthenticationCode), Encode(oRequester.LicenseKey), Encode(oRequester.FingerPrint), Encode(My.Computer.Info.OSFullName))

                        If oRequestNotificationsWorker Is Nothing Then
                            oRequestNotificationsWorker = New System.ComponentModel.BackgroundWorker
                        End If
                        bIsBusy = True
                        oRequestNotificationsWorker.RunWorkerAsync("banners/check" + sArguments)
                        Return True
                    Else
                        Throw New Exception(My.Resources.ExceptionInvalidRequestRequirements)
                    End If
                Else
                    Throw New Exception(My.Resources.ExceptionInvalidURL)
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Event Handlers"
    Private Sub oRequestLatestVersionWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles oRequestLatestVersionWorker.DoWork
        Try
            If Not e.Argument Is Nothing Then
                Dim sRequestURI As String = CStr(e.Argument)
                ' The busy flag is already raised when the request is queued, and is set
                ' again here on the worker thread.
                bIsBusy = True
                Using oWebClient As New HttpClient
                    ' The configured timeout is capped at 60000 milliseconds, one minute.
                    oWebClient.Timeout = TimeSpan.FromMilliseconds(Math.Min(60000, My.Settings.Timeout))
                    oWebClient.BaseAddress = New Uri(oRequester.APIWebAddress)
                    oWebClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

                    Dim oWebResponse As HttpResponseMessage
                    Try
                        ' Make the GET request:
                        oWebResponse = MakeWebRequest(oWebClient, WebRequestType.Get, sRequestURI)

                        ' Check to see if the request failed:
                        If Not oWebResponse.IsSuccessStatusCode Then
                            ' A non-success response is logged but still handed on, and the
                            ' completion handler uses its status code to choose the fallback path.
                            AddEventLogEntry(String.Format(My.Resources.ExceptionCheckForUpdate, vbCrLf + vbCrLf + GetParsedErrorMessage(oWebResponse.Content.ReadAsStringAsync.Result)), EventLogEntryType.Error)
                        End If
                    Catch ex As Exception
                        AddEventLogEntry(ex.Message, EventLogEntryType.Error)
                        ' Any request exception becomes a synthetic 500 response, so
                        ' RunWorkerCompleted takes the failure branch rather than receiving an
                        ' error.
                        oWebResponse = New HttpResponseMessage(Net.HttpStatusCode.InternalServerError)
                    End Try
                    e.Result = oWebResponse
                End Using
            End If
        Catch ex As Exception
            ' Clears the busy flag before rethrowing so a failed worker does not block every later
            ' request.
            bIsBusy = False
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' On success, reads the update item and checks the response headers for a new registration. On
    ''' failure, builds a fallback item whose latest version equals the current one, so no update is
    ''' offered and the form, if shown, reports the current version.
    ''' </summary>
    Private Sub oRequestLatestVersionWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles oRequestLatestVersionWorker.RunWorkerCompleted
        Try
            If Not e.Result Is Nothing AndAlso TypeOf e.Result Is HttpResponseMessage Then
                Dim oResponse As HttpResponseMessage = CType(e.Result, HttpResponseMessage)
                Dim oItem As APIUpdateItem
                If oResponse.IsSuccessStatusCode Then
                    oItem = oResponse.Content.ReadAsAsync(Of APIUpdateItem)().Result
                    UpdateRegistration(oResponse)
                Else
                    oItem = New APIUpdateItem
                    oItem.LatestVersion = oRequester.ProductVersion
                    oItem.IsDownloadEnabled = False
                End If

                If oDismissedBanners.Count > 0 Then
                    ' Walks backwards so RemoveAt does not shift banners not yet visited; only
                    ' dismissable banners are dropped.
                    For X As Int32 = oItem.Banners.Count - 1 To 0 Step -1
                        With oItem.Banners.Item(X)
                            If .IsDismissable AndAlso oDismissedBanners.Contains(.ID) Then
                                oItem.Banners.RemoveAt(X)
                            End If
                        End With
                    Next
                End If

                ' True when the server version is newer: current 2.1.0 against latest 2.3.0 gives
                ' CompareTo below 0, so an update is offered.
                Dim bUpdate As Boolean = oRequester.ProductVersion.CompareTo(oItem.LatestVersion) < 0
                ' In silent mode a dismissed version string suppresses the prompt only when no
                ' banners remain. If banners exist, the prompt still shows and the version is
                ' removed from the dismissed list, so it can be offered again later.
                If bUpdate AndAlso oRequester.IsSilent AndAlso oDismissedBanners.Contains(oItem.LatestVersion.ToString) Then
                    'Its silent and the use wants to dismiss this banner forever
                    If oItem.Banners.Count <= 0 Then
                        bUpdate = False
                    Else
                        oDismissedBanners.Remove(oItem.LatestVersion.ToString)
                    End If
                End If

                ' The form is shown for an interactive check, when an update exists, or when
                ' banners remain. A silent check with nothing to show just clears the flag and
                ' reports Complete_UpdateCheck.
                If Not oRequester.IsSilent OrElse bUpdate OrElse oItem.Banners.Count > 0 Then
                    fSoftwareUpdate = New frmResponse
                    fSoftwareUpdate.CurrentVersion = oRequester.ProductVersion
                    fSoftwareUpdate.LatestVersion = oItem.LatestVersion
                    fSoftwareUpdate.ExpirationDate = oItem.ExpirationDate
                    fSoftwareUpdate.IsDownloadEnabled = oItem.IsDownloadEnabled

                    ' Silent checks with no newer version show only the banners.
                    fSoftwareUpdate.IsBannerModeOnly = oRequester.IsSilent AndAlso Not bUpdate

                    Dim oFileURI As Uri = Nothing
                    ' The download URL repeats the requester's query fields and adds the product
                    ' ID returned by the server.
                    Dim sArguments As String = String.Format("?productid={0}&version={1}&serialnumber={2}&authenticationcode={3}&licensekey={4}&fingerprint={5}&os={6}", Encode(oItem.ProductID), Encode(oRequester.ProductVersion.ToString), Encode(oRequester.SerialNumber), Encode(oRequester.AuthenticationCode), Encode(oRequester.LicenseKey), Encode(oRequester.FingerPrint), Encode(My.Computer.Info.OSFullName))
                    ' If TryCreate fails, DownloadLocation is left unset on the form.
                    If Uri.TryCreate(New Uri(oRequester.APIWebAddress), "updates/download" + sArguments, oFileURI) Then
                        fSoftwareUpdate.DownloadLocation = oFileURI.ToString
                    End If
                    fSoftwareUpdate.ReleaseNotes = oItem.ReleaseNotes
                    fSoftwareUpdate.BannerItems = oItem.Banners
                    ' Closing the dialog also raises FormClosed, whose handler reports the outcome
                    ' and clears the flag. In the modeless case the flag stays raised until that
                    ' handler runs.
                    If oRequester.IsModal Then
                        fSoftwareUpdate.ShowDialog(oRequester.hWnd)
                        fSoftwareUpdate.Dispose()
                        bIsBusy = False
                    Else
                        fSoftwareUpdate.Show(oRequester.hWnd)
                    End If
                Else
                    bIsBusy = False
                    If Not _OwnerClass Is Nothing Then
                        _OwnerClass.RequestCompleteDelegate(SoftwareUpdate.WebRequestResponse.Complete_UpdateCheck)
                    End If
                End If
            End If

        Catch ex As Exception
            bIsBusy = False
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the update-check DoWork, but failures are logged with the notifications message.
    ''' </summary>
    Private Sub oRequestNotificationsWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles oRequestNotificationsWorker.DoWork
        Try
            If Not e.Argument Is Nothing Then
                Dim sRequestURI As String = CStr(e.Argument)
                bIsBusy = True
                Using oWebClient As New HttpClient
                    oWebClient.Timeout = TimeSpan.FromMilliseconds(Math.Min(60000, My.Settings.Timeout))
                    oWebClient.BaseAddress = New Uri(oRequester.APIWebAddress)
                    oWebClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

                    Dim oWebResponse As HttpResponseMessage
                    Try
                        ' Make the GET request:
                        oWebResponse = MakeWebRequest(oWebClient, WebRequestType.Get, sRequestURI)

                        ' Check to see if the request failed:
                        If Not oWebResponse.IsSuccessStatusCode Then
                            AddEventLogEntry(String.Format(My.Resources.ExceptionRetrieveNotifications, vbCrLf + vbCrLf + GetParsedErrorMessage(oWebResponse.Content.ReadAsStringAsync.Result)), EventLogEntryType.Error)
                        End If
                    Catch ex As Exception
                        AddEventLogEntry(ex.Message, EventLogEntryType.Error)
                        oWebResponse = New HttpResponseMessage(Net.HttpStatusCode.InternalServerError)
                    End Try

                    e.Result = oWebResponse
                End Using
            End If
        Catch ex As Exception
            bIsBusy = False
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' On success, records any new registration, prunes the dismissed list, removes dismissed
    ''' banners and shows the banner form when anything remains or the check is interactive, then
    ''' reports Complete_NotifyCheck. On failure it reports Error_NotifyCheck. The Finally clears
    ''' the busy flag on every path.
    ''' </summary>
    Private Sub oRequestNotificationsWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles oRequestNotificationsWorker.RunWorkerCompleted
        Try
            If Not e.Result Is Nothing AndAlso TypeOf e.Result Is HttpResponseMessage Then
                Dim oResponse As HttpResponseMessage = CType(e.Result, HttpResponseMessage)

                If oResponse.IsSuccessStatusCode Then
                    UpdateRegistration(oResponse)

                    Dim oItems As List(Of APIBannerItem) = oResponse.Content.ReadAsAsync(Of List(Of APIBannerItem))().Result
                    'Forget dismissed banners that are no longer sent, then remove the dismissed ones from the incoming banners
                    If oDismissedBanners.Count > 0 Then
                        For X As Int32 = oDismissedBanners.Count - 1 To 0 Step -1
                            Dim sDismissedID As String = oDismissedBanners.Item(X)
                            Dim oDismissedVersion As System.Version = Nothing
                            ' Entries that parse as a Version are always kept because they belong
                            ' to update prompts. Other IDs are kept only while the server still
                            ' sends a banner with that ID, compared case-insensitively. With
                            ' dismissed entries 2.3.0 and promo-a and no banners returned, promo-a
                            ' is forgotten and 2.3.0 stays.
                            If Not System.Version.TryParse(sDismissedID, oDismissedVersion) AndAlso oItems.Find(Function(_Banner As APIBannerItem) String.Compare(_Banner.ID, sDismissedID, True) = 0) Is Nothing Then
                                oDismissedBanners.RemoveAt(X)
                            End If
                        Next
                        For X As Int32 = oItems.Count - 1 To 0 Step -1
                            With oItems.Item(X)
                                ' Contains uses the list's default, case-sensitive string
                                ' comparison.
                                If .IsDismissable AndAlso oDismissedBanners.Contains(.ID) Then
                                    oItems.RemoveAt(X)
                                End If
                            End With
                        Next

                    End If

                    If oItems.Count > 0 OrElse Not oRequester.IsSilent Then
                        ' The form is shown modally and disposed by Using, so its DismissedBanners
                        ' are copied before the block ends.
                        Using oform As New frmResponse
                            oform.IsBannerModeOnly = True
                            oform.CurrentVersion = oRequester.ProductVersion
                            oform.BannerItems = oItems
                            oform.ShowDialog(oRequester.hWnd)
                            oDismissedBanners.AddRange(oform.DismissedBanners)
                            If Not _OwnerClass Is Nothing Then
                                _OwnerClass.RequestCompleteDelegate(SoftwareUpdate.WebRequestResponse.Complete_NotifyCheck)
                            End If
                        End Using
                    Else
                        If Not _OwnerClass Is Nothing Then
                            _OwnerClass.RequestCompleteDelegate(SoftwareUpdate.WebRequestResponse.Complete_NotifyCheck)
                        End If
                    End If
                Else
                    'Error Messages were displayed within the request
                    If Not _OwnerClass Is Nothing Then
                        _OwnerClass.RequestCompleteDelegate(SoftwareUpdate.WebRequestResponse.Error_NotifyCheck)
                    End If
                End If
            End If

        Catch ex As Exception
            Throw
        Finally
            bIsBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when all three registration headers are present and non-blank. The verification
    ''' code is checked against the current serial and authentication code, not the new ones. Only
    ''' on success are the new values stored in sNewSerial and sNewAuthentication for the caller to
    ''' pick up.
    ''' </summary>
    Private Sub UpdateRegistration(ByRef oResponse As HttpResponseMessage)
        Try
            If Not oResponse Is Nothing AndAlso oResponse.Headers.Contains("X-Remark-New-Serial-Number") AndAlso oResponse.Headers.Contains("X-Remark-New-Authentication-Code") AndAlso oResponse.Headers.Contains("X-Remark-Verification-Code") Then
                Dim sVerificationCode As String = oResponse.Headers.GetValues("X-Remark-Verification-Code").FirstOrDefault
                If Not String.IsNullOrWhiteSpace(sVerificationCode) Then
                    Dim sNewSerialNumber As String = oResponse.Headers.GetValues("X-Remark-New-Serial-Number").FirstOrDefault
                    Dim sNewAuthenticationCode As String = oResponse.Headers.GetValues("X-Remark-New-Authentication-Code").FirstOrDefault
                    If Not String.IsNullOrWhiteSpace(sNewSerialNumber) AndAlso Not String.IsNullOrWhiteSpace(sNewAuthenticationCode) AndAlso IsVerificationCodeValid(oRequester.SerialNumber, oRequester.AuthenticationCode, sVerificationCode) Then
                        sNewSerial = sNewSerialNumber
                        sNewAuthentication = sNewAuthenticationCode
                    End If
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Records the banners dismissed on the form. A DialogResult of Abort means the user accepted
    ''' the install, and the owner receives the install file, arguments and verb; any other result
    ''' reports Complete_UpdateCheck.
    ''' </summary>
    Private Sub fSoftwareUpdate_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles fSoftwareUpdate.FormClosed
        ' Starts False and is only read after the owner call, so it can become True only if
        ' RequestCompleteDelegate takes it by reference.
        Dim bSaveShutdown As Boolean
        Try
            oDismissedBanners.AddRange(fSoftwareUpdate.DismissedBanners)
            fSoftwareUpdate.Hide()
            If fSoftwareUpdate.DialogResult = Windows.Forms.DialogResult.Abort Then
                If Not _OwnerClass Is Nothing Then
                    _OwnerClass.RequestCompleteDelegate(SoftwareUpdate.WebRequestResponse.Action_UserAccepted_NewVersion_Install, fSoftwareUpdate.InstallFile, fSoftwareUpdate.InstallArguments, fSoftwareUpdate.InstallVerb, bSaveShutdown)
                End If

                If bSaveShutdown Then
                    ' Asks the main window of every process with this process's name to close,
                    ' skipping names ending in vshost.
                    Dim oProcesses As Process() = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)
                    For Each oProcess As Process In oProcesses
                        If Not oProcess.ProcessName.EndsWith("vshost") Then
                            oProcess.CloseMainWindow()
                        End If
                    Next

                End If
            Else
                If Not _OwnerClass Is Nothing Then
                    _OwnerClass.RequestCompleteDelegate(SoftwareUpdate.WebRequestResponse.Complete_UpdateCheck)
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            ' Clears the busy flag that a modeless update form left raised.
            bIsBusy = False
        End Try
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Inserts an event log entry into the Application event log
    ''' If the caller does not have access permissions, the entry is not written to the event log
    ''' </summary>
    Private Sub AddEventLogEntry(ByVal sMessage As String, ByVal eType As EventLogEntryType)
        ' Blank messages are skipped, and any exception from writing is swallowed so logging
        ' cannot interrupt the caller; the product name is used as the event source.
        Try
            If Not String.IsNullOrWhiteSpace(sMessage) Then
                EventLog.WriteEntry(My.Application.Info.ProductName, sMessage, eType)
            End If

        Catch ex As Exception
            'Not much we can do here
        End Try

    End Sub

#End Region

End Module
