Imports System.ComponentModel
Imports System.Net
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models

Imports Newtonsoft.Json

''' <summary>
''' COM clients bind to these three GUIDs, so changing any of them breaks callers that are
''' already registered against this class.
''' </summary>
<ComClass(CustomerAlerts.ClassId, CustomerAlerts.InterfaceId, CustomerAlerts.EventsId)>
Public Class CustomerAlerts

    Public Delegate Sub RequestCompleteEventHandler(ByVal Result As Request.WebRequestResponse)
    Public Event RequestComplete As RequestCompleteEventHandler
    Friend Delegate Sub UpdateSoftwareRegistrationEventHandler(Response As HttpResponseMessage)
    Friend Event UpdateSoftwareRegistration As UpdateSoftwareRegistrationEventHandler
    Friend Delegate Sub NotAuthenticatedEventHandler()
    Friend Event NotAuthenticated As NotAuthenticatedEventHandler

    Public Const ClassId As String = "CD970169-966E-4DF1-874A-7A9DB746693C"
    Public Const InterfaceId As String = "FEDE518C-791A-4DC0-951D-41FB4D418E90"
    Public Const EventsId As String = "23ECB5A7-EE36-4EB6-8D00-3A6EDCEC3B69"

    Private _Request As Request
    Private _IsSilent As Boolean
    Private WithEvents oAsyncRequestWorker As BackgroundWorker
    Private _IsAuthenticated As Boolean


#Region "Properties"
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

    Public ReadOnly Property IsSilent As Boolean
        Get
            Return _IsSilent
        End Get
    End Property

    ''' <summary>
    ''' Manages the list of dismissed alerts across all instances of this library within the current process.
    ''' </summary>
    <ComVisible(False)>
    Public Property DismissedBanners As List(Of String)
        Get
            ' Backed by the shared Cloud list, so every instance in the process reads and
            ' changes the same dismissals.
            Return Cloud.dismissedBanners
        End Get
        Set(value As List(Of String))
            ' Replaces the shared list for all instances, not just this one.
            Cloud.dismissedBanners = value
        End Set
    End Property

    ''' <summary>
    ''' Manages the list of dismissed alerts across all instances of this library within the current process.
    ''' </summary>
    Public Property DismissedBannerAlerts As String
        Get
            ' Joined with vertical tab (ChrW(11)) as the separator, with duplicates dropped.
            ' For example, {"a", "b", "a"} becomes "a" & ChrW(11) & "b". An ID that contains
            ' ChrW(11) would split into two IDs when read back.
            Return String.Join(ChrW(11), Cloud.dismissedBanners.Distinct.ToArray)
        End Get
        Set(value As String)
            ' A Nothing value throws here. The round trip only works if the string came from
            ' the getter's format.
            Cloud.dismissedBanners = New List(Of String)(value.Split(New Char() {ChrW(11)}))
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Checks for alerts and notifications.
    ''' </summary>
    ''' <param name="IsSilent">Determines whethe to fetch and show all notifications--including those that have already been dismissed--or just the ones that haven't already been dismissed.</param>
    ''' <param name="owner">Sets the owner of any UI elements rendered as a result of the notifications that are received. This allows centering your windows to the appropriate screen and parent window, and allows the UI to respect modality.</param>
    ''' <returns></returns>
    ''' <exception cref="Exception"></exception>
    <ComVisible(False)>
    Public Function RequestAlerts(ByVal IsSilent As Boolean, ByVal owner As IWin32Window) As Boolean
        Try
            ' The owner is stored on the shared requester, so the most recent caller's window
            ' owns the dialog.
            Cloud.sourceRequester.hWnd = owner
            Return RequestAlerts(IsSilent)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks for alerts and notifications.
    ''' </summary>
    ''' <param name="IsSilent">Determines whethe to fetch and show all notifications--including those that have already been dismissed--or just the ones that haven't already been dismissed.</param>
    ''' <param name="owner">Sets the owner of any UI elements rendered as a result of the notifications that are received. This allows centering your windows to the appropriate screen and parent window, and allows the UI to respect modality.</param>
    ''' <returns></returns>
    ''' <exception cref="Exception"></exception>
    Public Function RequestAlerts(ByVal IsSilent As Boolean, Optional owner As Integer = Nothing) As Boolean
        Try
            ' Integer Nothing is 0, so only positive handles are applied. Zero or negative
            ' keeps whatever owner was set before. Control.FromHandle returns Nothing for a
            ' handle that isn't a .NET control, which leaves the dialog without an owner.
            If owner > Nothing Then
                Select Case True
                    Case Else
                        Cloud.sourceRequester.hWnd = Control.FromHandle(New IntPtr(owner))
                End Select
            End If
            Return RequestAlerts(IsSilent)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks for alerts and notifications.
    ''' </summary>
    ''' <returns>A Boolean indicating whether or not the call was accepted and an attempt was made. It does not indicate the success state of the operation. True = Successfully Queued for Request;False otherwise</returns>
    <ComVisible(False)>
    Public Function RequestAlerts(ByVal IsSilent As Boolean) As Boolean
        Try

            ' When not authenticated, no request is made and the function returns its default
            ' False after raising NotAuthenticated.
            If _IsAuthenticated Then
                Select Case True
                    ' isBusy is shared across instances. A call made while a request is
                    ' running returns True without updating _IsSilent.
                    Case Cloud.isBusy
                        'One is already included in the queue--a new one is not needed.
                        Return True
                    Case Else
                        Select Case True
                            Case Not String.IsNullOrWhiteSpace(Cloud.sourceRequester.APIWebAddress) AndAlso System.Uri.IsWellFormedUriString(Cloud.sourceRequester.APIWebAddress, UriKind.Absolute)
                                Select Case True
                                    ' LicenseKey and FingerPrint are sent but not required to
                                    ' be present.
                                    Case Not String.IsNullOrWhiteSpace(Cloud.sourceRequester.SerialNumber) AndAlso Not String.IsNullOrWhiteSpace(Cloud.sourceRequester.AuthenticationCode) AndAlso Cloud.sourceRequester.ProductVersion IsNot Nothing
                                        Dim sQuery As String = String.Format(
                    "v={0}&serial={1}&authcode={2}&key={3}&fingerprint={4}&OS={5}&IsVirtualMachine={6}",
                    Utilities.Encode(Cloud.sourceRequester.ProductVersion.ToString()),
                    Utilities.Encode(Cloud.sourceRequester.SerialNumber),
                    Utilities.Encode(Cloud.sourceRequester.AuthenticationCode),
                    Utilities.Encode(Cloud.sourceRequester.LicenseKey),
                    Utilities.Encode(Cloud.sourceRequester.FingerPrint),
                    Utilities.Encode(My.Computer.Info.OSFullName),
                    Utilities.Encode(CStr(CType(Cloud.sourceRequester.IsRunningInVirtualEnvironment, Int32))))

                                        If oAsyncRequestWorker Is Nothing Then oAsyncRequestWorker = New BackgroundWorker

                                        ' Must be set before the worker starts, because
                                        ' RunWorkerCompleted reads it to decide whether an
                                        ' empty result still shows the dialog.
                                        _IsSilent = IsSilent
                                        ' Set before starting so that a second call arriving
                                        ' in between takes the isBusy branch instead of
                                        ' calling RunWorkerAsync on a busy worker.
                                        Cloud.isBusy = True
                                        oAsyncRequestWorker.RunWorkerAsync("customeralerts.php?" & sQuery)
                                        RequestAlerts = True
                                    Case Else
                                        Throw New Exception(My.Resources.ExceptionInvalidRequestRequirements)
                                End Select
                            Case Else
                                Throw New Exception(My.Resources.ExceptionInvalidURL)
                        End Select
                        Return RequestAlerts
                End Select
            Else
                RaiseEvent NotAuthenticated()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "Async"
    Private Sub oAsyncRequestWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles oAsyncRequestWorker.DoWork
        Try
            ' With no argument, e.Result stays Nothing and the completed handler raises no
            ' RequestComplete.
            If e.Argument Is Nothing Then Return

            Dim sQuery As String = CStr(e.Argument)

            Cloud.isBusy = True
            Using oWebClient As New HttpClient

                With oWebClient
                    Dim oWebResponse As HttpResponseMessage
                    InitializeWebClient(oWebClient)
                    Try
                        oWebResponse = MakeWebRequest(oWebClient, WebRequestType.Get, sQuery)
                        ' A non-success response is logged but still passed on, so the
                        ' completed handler reports Failure.
                        If Not oWebResponse.IsSuccessStatusCode Then Utilities.AddEventLogEntry(String.Format(My.Resources.ExceptionRetrieveNotifications, "Could not check for alerts and notifications. The request was not successful. " & GetParsedErrorMessage(oWebResponse.Content.ReadAsStringAsync.Result)), EventLogEntryType.Error)
                    Catch ex As Exception
                        Utilities.AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
                        ' Exceptions become a 500 response so that completion reports Failure
                        ' instead of an error.
                        oWebResponse = New HttpResponseMessage(HttpStatusCode.InternalServerError)
                    End Try
                    e.Result = oWebResponse
                End With
            End Using

        Catch ex As Exception
            ' Cleared before rethrowing so a failed run does not block later requests.
            Cloud.isBusy = False
            Throw
        End Try
    End Sub
    Private Sub oAsyncRequestWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles oAsyncRequestWorker.RunWorkerCompleted
        Try
            Select Case True
                ' Null or unexpected results raise no event; only the Finally block runs.
                Case e.Result Is Nothing
                Case Not TypeOf (e.Result) Is HttpResponseMessage
                Case Else
                    With CType(e.Result, HttpResponseMessage)

                        If Not .IsSuccessStatusCode Then
                            RaiseEvent RequestComplete(Zalbevio.Remark.Cloud.Licensing.Request.WebRequestResponse.Failure)
                            Return
                        End If

                        ' Raised only for successful responses, and before the body is read as
                        ' banners.
                        RaiseEvent UpdateSoftwareRegistration(CType(e.Result, HttpResponseMessage))

#Region "Read Banners"

                        ' If the body is not a banner list, this throws and no RequestComplete
                        ' is raised; the Finally block still clears isBusy.
                        Dim oBannerItems As List(Of APIBannerItem) = .Content.ReadAsAsync(Of List(Of APIBannerItem))().Result

                        If dismissedBanners.Any Then
                            ' Walks backwards so that RemoveAt does not shift items that have
                            ' not been visited yet. The ID match ignores case. Pruning IDs the
                            ' service no longer returns keeps the list from growing. Version
                            ' strings, kept by the update check, stay.
                            For index As Int32 = dismissedBanners.Count - 1 To 0 Step -1
                                Dim strBanner As String = dismissedBanners(index)
                                Dim dismissedVersion As System.Version = Nothing
                                If Not System.Version.TryParse(strBanner, dismissedVersion) AndAlso oBannerItems.Find(Function(_Banner) String.Compare(_Banner.ID, strBanner, True) = 0) Is Nothing Then
                                    'No longer shows in the banner list. There's been an update. Remove it.
                                    dismissedBanners.RemoveAt(index)
                                End If
                            Next
                            For index As Int32 = oBannerItems.Count - 1 To 0 Step -1
                                ' Non-dismissable banners are always shown, even if their ID
                                ' is in the list.
                                If oBannerItems(index).IsDismissable Then
                                    If dismissedBanners.Contains(oBannerItems(index).ID) Then
                                        'It was dismissed already. Don't show it.
                                        oBannerItems.RemoveAt(index)
                                    End If
                                End If
                            Next
                        End If

                        ' When not silent, the dialog is shown even when no banners are left.
                        If oBannerItems.Any OrElse Not _IsSilent Then
                            Using oBanneringUI As ResponseUpdatesAlerts = New ResponseUpdatesAlerts
                                oBanneringUI.IsSilent = _IsSilent
                                oBanneringUI.IsBannerModeOnly = True
                                oBanneringUI.CurrentVersion = sourceRequester.ProductVersion
                                oBanneringUI.BannerItems = oBannerItems
                                oBanneringUI.ShowDialog(sourceRequester.hWnd)
                                ' New dismissals are appended without a duplicate check; the
                                ' string export applies Distinct.
                                dismissedBanners.AddRange(oBanneringUI.DismissedBanners)
                                ' Returning inside Using disposes the dialog, and the Finally
                                ' block still runs.
                                RaiseEvent RequestComplete(Zalbevio.Remark.Cloud.Licensing.Request.WebRequestResponse.Success)
                                Return
                            End Using
                        End If

#End Region

                        ' Reached only in silent mode with no banners left, so success is
                        ' reported without any UI.
                        RaiseEvent RequestComplete(Zalbevio.Remark.Cloud.Licensing.Request.WebRequestResponse.Success)

                    End With
            End Select

        Finally
            ' Cleared on every path so that later calls are not swallowed by the isBusy check.
            isBusy = False
            Utilities.AddEventLogEntry(LastRequestResponse, EventLogEntryType.Error)
        End Try

    End Sub

#End Region

End Class
