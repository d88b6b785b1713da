Option Explicit On
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports System.Net.Http
Imports System.Windows.Forms
Imports Zalbevio.Remark.Licensing.Request.Domain.Entity

''' <summary>
''' Software Updates class processes application level methods, properties, and events on behalf of Request
''' </summary>
Public Class SoftwareUpdates

#Region "Events"

#Region "Public Events"

    ''' <summary>
    ''' Indicates that the requested web request is complete.
    ''' </summary>
    ''' <param name="Result">Indicates the result of the request.</param>
    Public Event RequestComplete(ByVal Result As Request.WebRequestResponse)

    ''' <summary>
    ''' Indicates that the software update download request is complete.
    ''' </summary>
    ''' <param name="Result">Indicates the result of the request</param>
    ''' <param name="InstallFile">The local file path to the installer.</param>
    ''' <param name="InstallArguments">Optional. The arguments to launch the installer with.</param>
    ''' <param name="InstallVerb">Optional. The verb to use when running the process. Typically, "Runas" or "Open".</param>
    ''' <param name="IsAutoClose">The calling application needs to close. Use Zalbevio.Remark.Cloud.Licensing.Request.CloseCallingApplication to close the application.</param>
    Public Event DownloadRequestComplete(ByVal Result As Request.WebRequestResponse, ByVal InstallFile As String, ByVal InstallArguments As String, ByVal InstallVerb As String, ByRef IsAutoClose As Boolean)

#End Region

#Region "Friend Events"

    ''' <summary>
    ''' Subscribe to this event to process a WebResponse from a software activation or update request. For ex, the license Expiration Date, or to flag the product as registered for updates.
    ''' </summary>
    Friend Event UpdateSoftwareRegistration(ByVal Response As HttpResponseMessage)

    ''' <summary>
    ''' Indicates that authentication is required
    ''' </summary>
    Friend Event NotAuthenticated()

#End Region

#End Region

#Region "Privates"
    Private _Request As Request
    Private _IsDownloading As Boolean
    Private _IsSilent As Boolean

    Private WithEvents oAsyncRequestWorker As System.ComponentModel.BackgroundWorker
    Private WithEvents fResponse As ResponseUpdatesAlerts
#End Region

#Region "Friends"
    Friend Property IsAuthenticated As Boolean
    ''' <summary>
    ''' When True, the update form is shown with ShowDialog and the completion handler blocks
    ''' until the user closes it.
    ''' </summary>
    Public Property IsModal As Boolean
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Indicates silent mode
    ''' </summary>
    Public ReadOnly Property IsSilent As Boolean
        Get
            Return _IsSilent
        End Get
    End Property

    ''' <summary>
    ''' When latest version > current version, and the notification is silent, and it's previously been dismissed, check dismissed banners list
    ''' </summary>
    Public Property DismissedBanners As List(Of String)
        Get
            ' The list is stored on Cloud rather than in this instance.
            Return Cloud.dismissedBanners
        End Get
        Set(value As List(Of String))
            Cloud.dismissedBanners = value
        End Set
    End Property

    Public Property DismissedBannerNotifications As String
        Get
            ' Duplicates collapse here because fResponse_Disposed appends without checking.
            ' For example, "a", "b", "a" gives "a" & vbVerticalTab & "b".
            Return String.Join(vbVerticalTab, DismissedBanners.Distinct.ToArray)
        End Get
        Set(value As String)
            If value Is Nothing Then value = String.Empty
            ' Nothing is treated as empty. An empty string splits into a list holding one
            ' empty entry, not an empty list.
            Cloud.dismissedBanners = New List(Of String)(value.Split(vbVerticalTab))
        End Set
    End Property

    ''' <summary>
    ''' Returns if software updates is downloading a potential update
    ''' </summary>
    Public ReadOnly Property IsDownloading As Boolean
        Get
            Return _IsDownloading
        End Get
    End Property

#End Region

    ''' <summary>
    ''' New Instance of Request Software Updates from another instance.
    ''' </summary>
    ''' <param name="request">Instance of a Request class to check for product updates.</param>
    ''' <remarks>New instance of SoftwareUpdates class; however, IsAuthenticated is shared by all instances</remarks>
    Public Sub New(ByVal request As Request)
        ' CloseCallingApplication is called on this request after a download when a handler
        ' sets IsAutoClose.
        _Request = request
    End Sub

    ''' <summary>
    ''' Check for the latest version against what is currently running. After checking for updates, if updates are found, the calling application is required to start the closing process if applicable.
    ''' </summary>
    ''' <param name="IsSilent">If True and there is *No* new update to install, the response won't notify the user. If False, the res[ponse will notify the user if no products are available, or if there is an error communication with the remote server.</param>
    ''' <param name="owner">Optional. A valid handle to the owner of the modally displayed form.</param>
    ''' <returns>True if the request was made; otherwise, false.</returns>
    ''' <remarks>If IsSilent is true when an update is found, and IsSilent is true, the response could occur after this message returns. In some cases, the response is silent, but the action is not. Subscribe to the RequestComplete event to determine the status of any error conditions or automation of the action. Subscribe to the DownloadComplete event to get the local file for the installation. To avoid lockups, set IsModal to false in order not lock up the calling application until the response is complete. In some cases, events may be locked; therefore it's advisable to not put any code into the Handles for such things as ValidateLicense, RequestOnlineRefresh, RequestOnlineAdditivePack, or ApplyExpanedData.
    ''' </remarks>
    Public Function RequestLatestVersion(ByVal IsSilent As Boolean, ByVal owner As System.Windows.Forms.IWin32Window) As Boolean
        ' The owner is set before delegating, so the form opened on completion uses it.
        sourceRequester.hWnd = owner
        Return RequestLatestVersion(IsSilent)
    End Function

    ''' <summary>
    ''' Check for the latest version against what is currently running. After checking for updates, if updates are found, the calling application is required to start the closing process if applicable.
    ''' </summary>
    ''' <param name="IsSilent">If True and there is *No* new update to install, the response won't notify the user. If False, the res[ponse will notify the user if no products are available, or if there is an error communication with the remote server.</param>
    ''' <param name="owner">Optional. A valid handle to the owner of the modally displayed form.</param>
    ''' <returns>True if the request was made; otherwise, false.</returns>
    ''' <remarks>If IsSilent is true when an update is found, and IsSilent is true, the response could occur after this message returns. In some cases, the response is silent, but the action is not. Subscribe to the RequestComplete event to determine the status of any error conditions or automation of the action. Subscribe to the DownloadComplete event to get the local file for the installation. To avoid lockups, set IsModal to false in order not lock up the calling application until the response is complete. In some cases, events may be locked; therefore it's advisable to not put any code into the Handles for such things as ValidateLicense, RequestOnlineRefresh, RequestOnlineAdditivePack, or ApplyExpanedData.
    ''' </remarks>
    Public Function RequestLatestVersion(ByVal IsSilent As Boolean, Optional ByVal owner As Int32 = 0) As Boolean
        Try
            ' Zero or negative values leave the owner unchanged. Control.FromHandle returns
            ' Nothing for a handle that is not a Windows Forms control, so hWnd can end up
            ' Nothing. A failure is only logged, and the check still runs.
            If owner > 0 Then sourceRequester.hWnd = Control.FromHandle(New IntPtr(owner))
        Catch ex As Exception
            Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Warning)
            'Unable to set the owner of the web response form; do it silently.
        End Try

        Return RequestLatestVersion(IsSilent)
    End Function


    ''' <summary>
    ''' Check for the latest version against what is currently running. After checking for updates, if updates are found, the calling application is required to start the closing process if applicable.
    ''' </summary>
    ''' <param name="IsSilent">If True and there is *No* new update to install, the response won't notify the user. If False, the res[ponse will notify the user if no products are available, or if there is an error communication with the remote server.</param>
    ''' <returns>True if the request was made; otherwise, false.</returns>
    ''' <remarks>If IsSilent is true when an update is found, and IsSilent is true, the response could occur after this message returns. In some cases, the response is silent, but the action is not. Subscribe to the RequestComplete event to determine the status of any error conditions or automation of the action. Subscribe to the DownloadComplete event to get the local file for the installation. To avoid lockups, set IsModal to false in order not lock up the calling application until the response is complete. In some cases, events may be locked; therefore it's advisable to not put any code into the Handles for such things as ValidateLicense, RequestOnlineRefresh, RequestOnlineAdditivePack, or ApplyExpanedData.
    ''' </remarks>
    Public Function RequestLatestVersion(ByVal IsSilent As Boolean) As Boolean

        ' Raises NotAuthenticated and returns False without contacting the server.
        If _IsAuthenticated = False Then
            'We're not authenticated
            RaiseEvent NotAuthenticated()
            Return False
        End If

        ' Returns True because a check is already running. Calling RunWorkerAsync again on the
        ' busy worker would throw InvalidOperationException.
        If isBusy Then
            'Already Processing.
            Return True 'Don't Exit With False
        End If

        ' These checks throw rather than return False. They run before isBusy is set, so a
        ' failed check leaves the instance free for another call.
        If String.IsNullOrWhiteSpace(sourceRequester.APIWebAddress) OrElse Not Uri.IsWellFormedUriString(sourceRequester.APIWebAddress, UriKind.Absolute) Then Throw New Exception(My.Resources.ExceptionInvalidURL)
        If String.IsNullOrWhiteSpace(sourceRequester.SerialNumber) OrElse String.IsNullOrWhiteSpace(sourceRequester.AuthenticationCode) OrElse sourceRequester.ProductVersion Is Nothing Then Throw New Exception(String.Format(My.Resources.ExceptionMissingCheckForUpdatesRequirements, _
                                                                                                  sourceRequester.SerialNumber, _
                                                                                                  sourceRequester.AuthenticationCode, _
                                                                                                  If(sourceRequester.ProductVersion IsNot Nothing, sourceRequester.ProductVersion.ToString, String.Empty)))
        ' In VB, CInt of a Boolean gives -1 for True and 0 for False, so vm is sent as "-1" or
        ' "0".
        Dim parameters As String = String.Format("?version={0}&serialnumber={1}&authenticationcode={2}&licensekey={3}&fingerprint={4}&os={5}&vm={6}", _
                                                 Utilities.Encode(sourceRequester.ProductVersion.ToString), _
                                                 Utilities.Encode(sourceRequester.SerialNumber), _
                                                 Utilities.Encode(sourceRequester.AuthenticationCode), _
                                                 Utilities.Encode(sourceRequester.LicenseKey), _
                                                 Utilities.Encode(sourceRequester.FingerPrint), _
                                                 Utilities.Encode(My.Computer.Info.OSFullName), _
                                                 Utilities.Encode(CStr(CInt(sourceRequester.IsRunningInVirtualEnvironment))))

        ' Created once and reused for later checks.
        If oAsyncRequestWorker Is Nothing Then oAsyncRequestWorker = New System.ComponentModel.BackgroundWorker

        ' Both are set before the worker starts. RunWorkerCompleted reads _IsSilent, and
        ' isBusy makes a second call during the run return early.
        _IsSilent = IsSilent
        isBusy = True
        oAsyncRequestWorker.RunWorkerAsync("updates/check" & parameters)

        'Indicate success...
        Return True
    End Function

    Private Sub oAsyncRequestWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles oAsyncRequestWorker.DoWork
        Try
            ' e.Result stays Nothing, and RunWorkerCompleted then exits without showing
            ' anything.
            If e.Argument Is Nothing Then Exit Sub
            ' Holds the relative path and query built by RequestLatestVersion.
            Dim imageURL As String = CStr(e.Argument)

            isBusy = True 'Ensure This Is Locked
            Using client As New HttpClient
                InitializeWebClient(client)

                Dim response As HttpResponseMessage
                Try
                    ' A non-success status is logged but still passed on as the result.
                    response = MakeWebRequest(client, WebRequestType.Get, imageURL)

                    'Check for errors
                    If response.IsSuccessStatusCode = False Then Utilities.AddEventLogEntry(String.Format(My.Resources.ExceptionCheckForUpdate, vbCrLf & vbCrLf & GetParsedErrorMessage(response.Content.ReadAsStringAsync.Result)), EventLogEntryType.Error)
                Catch ex As Exception
                    Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
                    ' The synthetic 500 keeps the completion path running. It is treated like
                    ' any failed status: the current version is used and downloads are off.
                    response = New HttpResponseMessage(System.Net.HttpStatusCode.InternalServerError)
                End Try

                e.Result = response
            End Using
        Catch ex As Exception
            isBusy = False
            ' With e.Error set, reading e.Result in RunWorkerCompleted throws. The failure is
            ' therefore handled by that handler's Catch, which logs it and raises
            ' RequestComplete with Failure.
            Throw 'This Will End Up In RunWorkerCompleted
        End Try
    End Sub

    Private Sub oAsyncRequestWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles oAsyncRequestWorker.RunWorkerCompleted

        Try
            If e.Result Is Nothing OrElse TypeOf e.Result Is HttpResponseMessage = False Then Exit Sub

            Dim response As HttpResponseMessage = DirectCast(e.Result, HttpResponseMessage)

            Dim updateItem As APIUpdateItem
            Dim updateAvailable As Boolean
            If response.IsSuccessStatusCode Then
                updateItem = response.Content.ReadAsAsync(Of APIUpdateItem).Result

                ' Raised only for successful responses.
                RaiseEvent UpdateSoftwareRegistration(response)
            Else
                ' The fallback sets LatestVersion to the running version, so updateAvailable
                ' comes out False and only banners can show.
                updateItem = New APIUpdateItem
                With updateItem
                    .LatestVersion = sourceRequester.ProductVersion
                    .IsDownloadEnabled = False
                End With
            End If
            If dismissedBanners.Count > 0 Then
                ' The loop runs backwards so RemoveAt does not shift the indexes still to be
                ' visited. Only banners marked dismissable are removed.
                For ctr As Int32 = updateItem.Banners.Count - 1 To 0 Step -1
                    With updateItem.Banners(ctr)
                        If .IsDismissable AndAlso dismissedBanners.Contains(.ID) Then
                            'Remove From The List
                            updateItem.Banners.RemoveAt(ctr)
                        End If
                    End With
                Next
            End If

            ' True only when the running version is older, e.g. 2.1 against 2.3. Equal or
            ' newer versions give False.
            updateAvailable = (sourceRequester.ProductVersion.CompareTo(updateItem.LatestVersion) < 0)

            If updateAvailable AndAlso _IsSilent AndAlso dismissedBanners.Contains(updateItem.LatestVersion.ToString) Then
                If updateItem.Banners.Count > 0 Then
                    dismissedBanners.Remove(updateItem.LatestVersion.ToString)
                Else
                    updateAvailable = False
                End If
            End If

            ' A silent check with no update and no banners finishes without a form and reports
            ' Success.
            If _IsSilent AndAlso Not updateAvailable AndAlso Not updateItem.Banners.Any Then
                isBusy = False
                RaiseEvent RequestComplete(Request.WebRequestResponse.Success)
                Exit Sub
            End If

            'Display the update form...
            fResponse = New ResponseUpdatesAlerts
            fResponse.IsSilent = _IsSilent
            fResponse.CurrentVersion = sourceRequester.ProductVersion
            fResponse.LatestVersion = updateItem.LatestVersion
            fResponse.ExpirationDate = updateItem.MaintenanceExpirationDate
            fResponse.IsDownloadEnabled = updateItem.IsDownloadEnabled
            ' In silent mode with no update, the form shows banners only.
            fResponse.IsBannerModeOnly = _IsSilent AndAlso updateAvailable = False
            Dim downloadLocation As Uri = Nothing
            Dim parameters As String = String.Format("?productid={0}&version={1}&serialnumber={2}&authenticationcode={3}&licensekey={4}&fingerprint={5}&os={6}&vm={7}", _
                                                     Utilities.Encode(updateItem.ProductID), _
                                                     Utilities.Encode(sourceRequester.ProductVersion.ToString), _
                                                     Utilities.Encode(sourceRequester.SerialNumber), _
                                                     Utilities.Encode(sourceRequester.AuthenticationCode), _
                                                     Utilities.Encode(sourceRequester.LicenseKey), _
                                                     Utilities.Encode(sourceRequester.FingerPrint), _
                                                     Utilities.Encode(sourceRequester.OperatingSystem), _
                                                     Utilities.Encode(CStr(CInt(sourceRequester.IsRunningInVirtualEnvironment))))
            If Uri.TryCreate(New Uri(sourceRequester.APIWebAddress), "updates/download" & parameters, downloadLocation) Then fResponse.DownloadLocation = downloadLocation.ToString
            fResponse.ReleaseNotes = updateItem.ReleaseNotes
            fResponse.BannerItems = updateItem.Banners
            ' ShowDialog blocks until the form closes, and Windows Forms does not dispose a
            ' form shown modally when it closes, so it is disposed here to run
            ' fResponse_Disposed. isBusy is also cleared here.
            If _IsModal Then
                fResponse.ShowDialog(sourceRequester.hWnd)
                fResponse.Dispose()
                isBusy = False 'This is set when nonmodal instead of after
            Else
                ' A form shown with Show is disposed when it closes. fResponse_Disposed then
                ' clears isBusy and raises RequestComplete, so isBusy stays True until that
                ' happens.
                fResponse.Show(sourceRequester.hWnd)
                'Then, this is set when the form disposes.
            End If
        Catch ex As Exception
            ' Clears busy and reports Failure to subscribers before rethrowing.
            isBusy = False
            Utilities.AddEventLogEntry(LastRequestResponse, EventLogEntryType.Error)
            RaiseEvent RequestComplete(Request.WebRequestResponse.Failure)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the form is disposed. Banners the user dismissed are appended to the list kept
    ''' on Cloud.
    ''' </summary>
    Private Sub fResponse_Disposed(sender As Object, e As System.EventArgs) Handles fResponse.Disposed
        Try
            'Save the dismissed banners...
            dismissedBanners.AddRange(fResponse.DismissedBanners)

            fResponse.Hide() 'This may or may not already be hidden...
            'Process the results.
            If fResponse.DialogResult = DialogResult.Abort Then
                ' Reached only when the form ends with DialogResult.Abort. IsAutoClose is
                ' passed ByRef and starts False; a handler sets it to True to have
                ' CloseCallingApplication run.
                Dim IsAutoClose As Boolean
                RaiseEvent DownloadRequestComplete(Request.WebRequestResponse.Success, fResponse.InstallFile, fResponse.InstallArguments, fResponse.InstallVerb, IsAutoClose)
                If IsAutoClose Then _Request.CloseCallingApplication()
            End If
        Finally
            ' Runs even if a DownloadRequestComplete handler throws, so isBusy is cleared and
            ' Success is raised before the exception propagates.
            isBusy = False
            RaiseEvent RequestComplete(Request.WebRequestResponse.Success)
        End Try

    End Sub

    Private Sub fResponse_DownloadComplete() Handles fResponse.DownloadComplete
        _IsDownloading = False
    End Sub

    Private Sub fResponse_DownloadStart() Handles fResponse.DownloadStart
        _IsDownloading = True
    End Sub

End Class
