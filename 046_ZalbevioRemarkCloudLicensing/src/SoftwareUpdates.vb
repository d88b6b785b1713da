' Checks a licensing web API for a newer product version and for banner notices, and shows the
' result in a ResponseUpdatesAlerts form. RequestLatestVersion validates the requester settings,
' builds a query string and hands it to a BackgroundWorker, whose DoWork performs the HTTP GET and
' whose completion handler filters banners, decides whether anything is worth showing and opens
' the form modally or modelessly. The form's Disposed handler records dismissed banners, may raise
' DownloadRequestComplete, and raises RequestComplete. The isBusy flag and the
' Cloud.dismissedBanners list are shared across these steps. IsAuthenticated must be True before a
' check, or only NotAuthenticated is raised.
Imports System
Imports System.ComponentModel
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Exposes the class to COM under the three GUID constants below, which must stay fixed for COM
''' clients to keep binding.
''' </summary>
<ComClass(SoftwareUpdates.ClassId, SoftwareUpdates.InterfaceId, SoftwareUpdates.EventsId)>
Public Class SoftwareUpdates

#Region "COM GUIDs"
	Public Const ClassId As String = "CC25414C-2FC8-46C2-BCF3-54D455689005"
	Public Const InterfaceId As String = "CDD07661-BF0F-495C-A2EA-4F253D72C689"
	Public Const EventsId As String = "B517D228-D517-403F-B8D4-5EAE0441B71E"
#End Region

#Region "Public Delegates, Events, and Properties"

	''' <summary>
	''' Raised with Success when a check ends with nothing to show or its form is disposed, and with
	''' Failure when the completion handler throws.
	''' </summary>
	Public Delegate Sub RequestCompleteEventHandler(ByVal Result As Request.WebRequestResponse)
	Public Event RequestComplete As RequestCompleteEventHandler

	''' <summary>
	''' A handler sets IsAutoClose to True to have the calling application closed through the
	''' Request after the install file is handed over.
	''' </summary>
	Public Delegate Sub DownloadRequestCompleteEventHandler(ByVal Result As Request.WebRequestResponse, ByVal InstallFile As String, ByVal InstallArguments As String, ByVal InstallVerb As String, ByRef IsAutoClose As Boolean)
	Public Event DownloadRequestComplete As DownloadRequestCompleteEventHandler

       ''' <summary>
       ''' Raised only for successful responses, after the update item has been read from the
       ''' content.
       ''' </summary>
       Friend Delegate Sub UpdateSoftwareRegistrationEventHandler(Response As HttpResponseMessage)
       Friend Event UpdateSoftwareRegistration As UpdateSoftwareRegistrationEventHandler

       ''' <summary>
       ''' Raised in place of a web request when IsAuthenticated is False.
       ''' </summary>
       Friend Delegate Sub NotAuthenticatedEventHandler()
       Friend Event NotAuthenticated As NotAuthenticatedEventHandler

       Private _Request As Request
	Private _IsDownloading As Boolean
	Private _IsSilent As Boolean
	''' <summary>
	''' Created on the first check and reused afterwards; WithEvents lets the Handles clauses below
	''' bind to it.
	''' </summary>
	Private WithEvents oAsyncRequestWorker As BackgroundWorker
	''' <summary>
	''' Replaced with a new form each time results are shown, and the Handles clauses follow the new
	''' instance.
	''' </summary>
	Private WithEvents fResponse As ResponseUpdatesAlerts
	Private _IsAuthenticated As Boolean
	Private _IsModal As Boolean

	Public Sub New(ByVal request As Request)
		_Request = request
	End Sub

	Friend Property IsAuthenticated As Boolean
		Get
			Return _IsAuthenticated
		End Get
		Set(value As Boolean)
			_IsAuthenticated = value
		End Set
	End Property

	Public Property IsModal As Boolean
		Get
			Return _IsModal
		End Get
		Set(value As Boolean)
			_IsModal = value
		End Set
	End Property

	Public ReadOnly Property IsSilent As Boolean
		Get
			Return _IsSilent
		End Get
	End Property

	<ComVisible(False)>
	Public Property DismissedBanners As List(Of String)
           Get
			Return Cloud.dismissedBanners
           End Get
           Set(value As List(Of String))
			Cloud.dismissedBanners = value
           End Set
       End Property

	''' <summary>
	''' String form of the dismissed list for COM callers, with entries separated by ChrW(11) and
	''' duplicates removed; for example {"A","B","A"} becomes "A", ChrW(11), "B".
	''' </summary>
	Public Property DismissedBannerNotifications As String
           Get
			Return String.Join(ChrW(11), Cloud.dismissedBanners.Distinct.ToArray)
           End Get
           Set(value As String)
               ' Nothing is treated as an empty string, which Split turns into a list holding one
               ' empty entry.
               If value Is Nothing Then value = String.Empty
			Cloud.dismissedBanners = New List(Of String)(value.Split(ChrW(11)))
		End Set
       End Property

       Public ReadOnly Property IsDownloading As Boolean
           Get
			Return _IsDownloading
           End Get
       End Property

#End Region

       <ComVisible(False)>
       Public Function RequestLatestVersion(ByVal IsSilent As Boolean, ByVal owner As System.Windows.Forms.IWin32Window) As Boolean
           Try
               sourceRequester.hWnd = owner
               Return RequestLatestVersion(IsSilent)
           Catch ex As Exception
               Throw
           End Try
       End Function

       ''' <summary>
       ''' COM-friendly overload taking a window handle as an Integer; zero or negative keeps the
       ''' current owner.
       ''' </summary>
       Public Function RequestLatestVersion(ByVal IsSilent As Boolean, Optional owner As Integer = 0) As Boolean
           Try
               If owner > 0 Then
                   ' Control.FromHandle yields Nothing when the handle is not a Windows Forms
                   ' control, so the owner can end up Nothing.
                   sourceRequester.hWnd = Control.FromHandle(New IntPtr(owner))
               End If
           Catch ex As Exception
               ' A failure to resolve the owner is only logged as a warning and the check still
               ' proceeds.
               Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Warning)
           End Try
           Return RequestLatestVersion(IsSilent)
       End Function

       <ComVisible(False)>
       Public Function RequestLatestVersion(ByVal IsSilent As Boolean) As Boolean
           ' Checks run in order: authentication, busy state, address validity, then required
           ' credentials; the last two throw synchronously to the caller.
           If Not _IsAuthenticated Then
               RaiseEvent NotAuthenticated()
               Return False
           End If

           ' True here means a check is already in progress, not that a new one was started.
           If isBusy Then Return True

           If String.IsNullOrWhiteSpace(sourceRequester.APIWebAddress) OrElse Not Uri.IsWellFormedUriString(sourceRequester.APIWebAddress, UriKind.Absolute) Then Throw New Exception(My.Resources.Resources.ExceptionInvalidURL)

           If String.IsNullOrWhiteSpace(sourceRequester.SerialNumber) OrElse String.IsNullOrWhiteSpace(sourceRequester.AuthenticationCode) OrElse sourceRequester.ProductVersion Is Nothing Then
               Throw New Exception(String.Format(My.Resources.Resources.ExceptionMissingCheckForUpdatesRequirements, sourceRequester.SerialNumber, sourceRequester.AuthenticationCode, If(sourceRequester.ProductVersion IsNot Nothing, sourceRequester.ProductVersion.ToString, String.Empty)))
           End If

           'Construct the query string
           Dim querystring As String = String.Format("ProductVersion={0}&SerialNumber={1}&AuthenticationCode={2}&LicenseKey={3}&FingerPrint={4}&OperatingSystem={5}&IsRunningInVirtualEnvironment={6}", _
                                                     Utilities.Encode(sourceRequester.ProductVersion.ToString), _
                                                     Utilities.Encode(sourceRequester.SerialNumber), _
                                                     Utilities.Encode(sourceRequester.AuthenticationCode), _
                                                     Utilities.Encode(sourceRequester.LicenseKey), _
                                                     Utilities.Encode(sourceRequester.FingerPrint), _
                                                     Utilities.Encode(My.Computer.Info.OSFullName), _
                                                     Utilities.Encode(CStr(CInt(sourceRequester.IsRunningInVirtualEnvironment))))

           'Create the background worker for invoking the web request asynchronously.
           If oAsyncRequestWorker Is Nothing Then oAsyncRequestWorker = New BackgroundWorker

           ' Saved for the completion handler, which decides whether to show anything based on it.
           _IsSilent = IsSilent
           ' Set before RunWorkerAsync so that a second call returns early instead of making the
           ' busy worker throw.
           isBusy = True
           oAsyncRequestWorker.RunWorkerAsync(APIAppControllerPath & querystring)
           Return True
       End Function

       ''' <summary>
       ''' Runs on a worker thread; the query string arrives as e.Argument.
       ''' </summary>
       Private Sub oAsyncRequestWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles oAsyncRequestWorker.DoWork
           Try
               If e.Argument IsNot Nothing Then
                   Dim request As String = CStr(e.Argument)
                   isBusy = True
                   Using client As New HttpClient()
                       InitializeWebClient(client)

                       Dim response As HttpResponseMessage
                       Try
                           response = MakeWebRequest(client, WebRequestType.Get, request)
                           ' A non-success response is logged but still passed on, so the
                           ' completion handler takes its fallback path.
                           If Not response.IsSuccessStatusCode Then Utilities.AddEventLogEntry(String.Format(My.Resources.Resources.ExceptionCheckForUpdate, APIAppControllerPath & GetParsedErrorMessage(response.Content.ReadAsStringAsync.Result)), EventLogEntryType.Error)
                       Catch ex As Exception
                           Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
                           ' A thrown request is turned into a 500 response, so the completion
                           ' handler sees a failed status rather than an exception.
                           response = New HttpResponseMessage(System.Net.HttpStatusCode.InternalServerError)
                       End Try

                       ' The response outlives the HttpClient disposed at End Using and becomes
                       ' the completed event's Result.
                       e.Result = response
                   End Using
               End If
           Catch
               isBusy = False
               Throw
           End Try
       End Sub

       ''' <summary>
       ''' Runs on the thread that started the worker, which lets it show forms.
       ''' </summary>
       Private Sub oAsyncRequestWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles oAsyncRequestWorker.RunWorkerCompleted
           Try
               If e.Result IsNot Nothing Then
                   If TypeOf e.Result Is HttpResponseMessage Then
                       Dim httpResponseMsg As HttpResponseMessage = CType(e.Result, HttpResponseMessage)
                       Dim avaliableUpdates As WebAPI.Models.APIUpdateItem
                       If httpResponseMsg.IsSuccessStatusCode Then
                           avaliableUpdates = httpResponseMsg.Content.ReadAsAsync(Of WebAPI.Models.APIUpdateItem).Result
                           RaiseEvent UpdateSoftwareRegistration(httpResponseMsg)
                       Else
                           ' Fallback item whose LatestVersion equals the current version, so no
                           ' update is reported and download is disabled.
                           avaliableUpdates = New WebAPI.Models.APIUpdateItem
                           avaliableUpdates.LatestVersion = sourceRequester.ProductVersion
                           avaliableUpdates.IsDownloadEnabled = False
                       End If

                       'remove any dismissed (closed) banners from the new ones (if they are not dismissable and versions do not change, no worries - already given an alert for this)
                       If Cloud.dismissedBanners.Count > 0 Then
                           ' Walks backwards so RemoveAt does not shift the banners still to be
                           ' visited; banners that are not dismissable are kept even if their ID
                           ' was dismissed.
                           For iCount As Integer = avaliableUpdates.Banners.Count - 1 To 0 Step -1
                               With avaliableUpdates.Banners.Item(iCount)
                                   If .IsDismissable Then
                                       If Cloud.dismissedBanners.Contains(.ID) Then avaliableUpdates.Banners.RemoveAt(iCount)
                                   End If
                               End With
                           Next
                       End If

                       'determine if the latest version is a new version
                       Dim isNewVersionExists As Boolean = sourceRequester.ProductVersion.CompareTo(avaliableUpdates.LatestVersion) < 0

                       'if we are silent, only notify if new version or banners
                       If isNewVersionExists AndAlso _IsSilent Then
                           ' The dismissed list also holds version strings. For example, with
                           ' latest "2.0" dismissed and no banners, a silent check treats the
                           ' version as not new and shows nothing; with banners present, "2.0" is
                           ' removed from the list and the form shows both.
                           If Cloud.dismissedBanners.Contains(avaliableUpdates.LatestVersion.ToString) Then
                               'only a banner dismissal negates a silent new version
                               If avaliableUpdates.Banners.Count > 0 Then
                                   Cloud.dismissedBanners.Remove(avaliableUpdates.LatestVersion.ToString)
                               Else
                                   isNewVersionExists = False
                               End If
                           End If
                       End If

                       'check for software updates
                       If Not _IsSilent OrElse isNewVersionExists OrElse avaliableUpdates.Banners.Any Then
                           ' A form is shown for any non-silent check, or for a silent one with a
                           ' new version or remaining banners.
                           fResponse = New ResponseUpdatesAlerts
                           fResponse.IsSilent = _IsSilent
                           fResponse.CurrentVersion = sourceRequester.ProductVersion
                           fResponse.LatestVersion = avaliableUpdates.LatestVersion
                           fResponse.ExpirationDate = avaliableUpdates.MaintenanceExpirationDate
                           fResponse.IsDownloadEnabled = avaliableUpdates.IsDownloadEnabled
                           ' Banner-only mode applies when a silent check found banners but no new
                           ' version.
                           fResponse.IsBannerModeOnly = _IsSilent AndAlso Not isNewVersionExists

                           Dim uriDownload As Uri = Nothing
                           ' The download query repeats the credentials and adds the product ID
                           ' from the response.
                           Dim download As String = String.Format(APIAppControllerDownloadQueryString, _
                                                                  Utilities.Encode(avaliableUpdates.ProductID), _
                                                                  Utilities.Encode(sourceRequester.ProductVersion.ToString), _
															   Utilities.Encode(sourceRequester.SerialNumber), _
															   Utilities.Encode(sourceRequester.AuthenticationCode), _
															   Utilities.Encode(sourceRequester.LicenseKey), _
															   Utilities.Encode(sourceRequester.FingerPrint), _
															   Utilities.Encode(sourceRequester.OperatingSystem), _
															   Utilities.Encode(CStr(CInt(sourceRequester.IsRunningInVirtualEnvironment))))
                           ' Resolved against APIWebAddress, already validated in
                           ' RequestLatestVersion; if TryCreate fails, DownloadLocation stays
                           ' unset.
                           If Uri.TryCreate(New Uri(sourceRequester.APIWebAddress), APIAppControllerPath & download, uriDownload) Then fResponse.DownloadLocation = uriDownload.ToString
                           fResponse.ReleaseNotes = avaliableUpdates.ReleaseNotes
                           fResponse.BannerItems = avaliableUpdates.Banners

                           ' Modal display blocks until the user closes the form, and Dispose then
                           ' runs fResponse_Disposed. For a modeless form, isBusy stays True until
                           ' that form is disposed.
                           If _IsModal Then
                               Dim d As DialogResult = fResponse.ShowDialog(sourceRequester.hWnd)
                               fResponse.Dispose()
                               isBusy = False
                           Else
                               fResponse.Show(sourceRequester.hWnd)
                           End If
                       Else
                           ' Nothing to show, so the check completes here without a form.
                           isBusy = False
                           RaiseEvent RequestComplete(Request.WebRequestResponse.Success)
                       End If
                   End If
               End If
           Catch ex As Exception
               ' Clears the busy state and reports Failure before rethrowing, so callers are not
               ' left waiting.
               isBusy = False
               Utilities.AddEventLogEntry(LastRequestResponse, EventLogEntryType.Error)
               RaiseEvent RequestComplete(Request.WebRequestResponse.Failure)
               Throw
           End Try
       End Sub

	''' <summary>
	''' Runs for both modal and modeless forms when they are disposed, and completes the check.
	''' </summary>
	Private Sub fResponse_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles fResponse.Disposed
		Dim b As Boolean
		Try
               ' Banners dismissed in the form are merged into the shared list and filtered out of
               ' later checks.
               Cloud.dismissedBanners.AddRange(fResponse.DismissedBanners)
               fResponse.Hide()

			'Check to see if the user wants to accept the software update download.
			If fResponse.DialogResult = DialogResult.Abort Then
				'Kick off the product installation automatically.
				RaiseEvent DownloadRequestComplete(Request.WebRequestResponse.Success, fResponse.InstallFile, fResponse.InstallArguments, fResponse.InstallVerb, b)
				' Stays False unless a DownloadRequestComplete handler sets it through the ByRef
				' argument.
				If b Then _Request.CloseCallingApplication()
			End If
           Catch ex As Exception
               Throw
           Finally
               ' The Finally block clears the busy state and raises RequestComplete even when a
               ' handler above throws.
               isBusy = False
               RaiseEvent RequestComplete(Request.WebRequestResponse.Success)
           End Try
	End Sub

	Private Sub fResponse_DownloadComplete() Handles fResponse.DownloadComplete
		' IsDownloading reflects the form's download progress between DownloadStart and
		' DownloadComplete.
		_IsDownloading = False
	End Sub

	Private Sub fResponse_DownloadStart() Handles fResponse.DownloadStart
		_IsDownloading = True
	End Sub

   End Class
