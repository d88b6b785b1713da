Imports System.Environment
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices

''' <summary>
''' Form that shows the running and latest product versions, the subscription expiry and a rotating
''' set of HTML banners, and downloads the latest setup file on request. After a successful download
''' it closes with DialogResult.Abort and exposes the setup path, arguments and verb through
''' InstallFile, InstallArguments and InstallVerb.
''' </summary>
Public Class ResponseUpdatesAlerts

#Region " User Defined Enumerations "

    ''' <summary>
    ''' Pairs one banner item with its position in _BannerItems. It is stored in the Tag of that
    ''' banner's indicator button, so BannerChange can recover both the item and its index from the
    ''' sender.
    ''' </summary>
    Private Class Banner
        Public Sub New(Index As Integer)
            _Index = Index
        End Sub

        Public Property Index As Integer
        Public Property Item As WebAPI.Models.APIBannerItem


    End Class

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Raised right after DownloadFileAsync is called, so it fires again on every automatic retry.
    ''' </summary>
    Public Event DownloadStart As DownloadStartEventHandler
    ''' <summary>
    ''' Raised from the Finally block of the completion handler, so it fires after success,
    ''' cancellation and each failed attempt, including ones that will be retried.
    ''' </summary>
    Public Event DownloadComplete As DownloadCompleteEventHandler

#End Region

#Region " User Defined Properties (Public) "

    ''' <summary>
    ''' When True, the load handler skips the version and expiry display, and the browser fills the
    ''' form. If there are no items, a placeholder item is added so something is shown.
    ''' </summary>
    Public Property IsBannerModeOnly As Boolean

    ''' <summary>
    ''' Must be set unless IsBannerModeOnly is True, because the load handler calls CompareTo on it
    ''' against LatestVersion.
    ''' </summary>
    Public Property CurrentVersion As Version

    ''' <summary>
    ''' Sent as the WebClient's credentials; UseDefaultCredentials is switched off first, so only
    ''' these are used.
    ''' </summary>
    Public Property DownloadCredentials As NetworkCredential

    ''' <summary>
    ''' URL handed to DownloadFileAsync; a blank value makes DownloadLatestVersion show an
    ''' invalid-location message instead of downloading.
    ''' </summary>
    Public Property DownloadLocation As String

    ''' <summary>
    ''' Used to detect an update, to build the setup file name, as the ID of the release-notes
    ''' banner, and to choose the checkbox wording in BannerChange.
    ''' </summary>
    Public Property LatestVersion As Version
    ''' <summary>
    ''' Controls whether the download button can be enabled and whether DownloadLatestVersion
    ''' downloads or shows a not-authorised warning.
    ''' </summary>
    Public Property IsDownloadEnabled As Boolean
    ''' <summary>
    ''' Becomes IsDismissable of the release-notes banner, so the hide checkbox appears for it only
    ''' when this is True.
    ''' </summary>
    Public Property IsSilent As Boolean
    Public Property ExpirationDate As Date?

    ''' <summary>
    ''' Inserted as the first banner only when it is not blank and a newer version exists.
    ''' </summary>
    Public Property ReleaseNotes As String

    ''' <summary>
    ''' Order here is the display and rotation order; InitializeBannerSystem truncates this list
    ''' itself to MaxBannerCount items.
    ''' </summary>
    Public Property BannerItems As New List(Of WebAPI.Models.APIBannerItem)

    ''' <summary>
    ''' Returns the live list of IDs whose hide checkbox is ticked; the checkbox handler adds and
    ''' removes entries without creating duplicates.
    ''' </summary>
    Public ReadOnly Property DismissedBanners As List(Of String)
        Get
            Return _DismissedBanners
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string whenever the recorded path does not exist on disk at the moment it
    ''' is read.
    ''' </summary>
    Public ReadOnly Property InstallFile As String
        Get
            If File.Exists(_InstallFile) Then
                Return _InstallFile
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Filled only when a download completes without error after DownloadLatestVersion started it;
    ''' cleared at the start of each download.
    ''' </summary>
    Public ReadOnly Property InstallArguments As String
        Get
            Return _InstallArguments
        End Get
    End Property

    ''' <summary>
    ''' Starts from a literal, is cleared at the start of every download, and is set to
    ''' Constants.cUAC only after a successful download on an OS whose major version is 6 or higher;
    ''' otherwise it stays empty.
    ''' </summary>
    Public ReadOnly Property InstallVerb As String
        Get
            Return _InstallVerb
        End Get
    End Property

#End Region

#Region " User Defined Properties (Private) "


    Private _IsDownloading As Boolean
    Private _InstallVerb As String = GetLiteral(IntegerConstants.c10700)
    Private _InstallArguments As String = String.Empty
    Private _InstallFile As String = String.Empty
    Private _DismissedBanners As New List(Of String)
    ''' <summary>
    ''' Index of the banner on display; tmrBanner_Tick advances and wraps it, and a manual selection
    ''' resets it to the chosen banner.
    ''' </summary>
    Private iCurrentBannerIndex As Integer
    ''' <summary>
    ''' Reset to 0 by the download button and incremented by each failed completion, up to
    ''' MaxDownloadErrorRetryCount.
    ''' </summary>
    Private iErrorRetryCount As Integer
    ''' <summary>
    ''' Cleared at the start of DownloadLatestVersion and set True only after DownloadFileAsync
    ''' returns, so the completion handler prepares an install only for a download that was started.
    ''' </summary>
    Private bIsAutoInstallEnabled As Boolean

    Private iFirstVisibleIconIndex As Integer
    ''' <summary>
    ''' One indicator button per banner, in the same order as _BannerItems, so an index is valid in
    ''' both lists.
    ''' </summary>
    Private oBannerPageLinks As New List(Of RadioButton)
    Private oVisibleIconLocations As New List(Of Point)

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses attach to it; a new instance is assigned for
    ''' every download attempt.
    ''' </summary>
    Private WithEvents oWebClient As System.Net.WebClient

#End Region

#Region " Constant Declarations "

    Private Const HorizontalPadding As Short = 9
    Private Const VerticalPadding As Short = 9
    ''' <summary>
    ''' Width and height, in pixels, of each square banner indicator button.
    ''' </summary>
    Private Const IndicatorSize As Short = 12
    ''' <summary>
    ''' Rotation interval, 3000 ms, between automatic banner changes.
    ''' </summary>
    Private Const BannerDelayMilliseconds As Short = 3000

    ''' <summary>
    ''' Required to trap the JavaScript in which the WebBrowser Control executes generating erronous windows sounds on Win7.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const DisableBrowserSounds As Integer = 21 ' FEATURE_DISABLE_NAVIGATION_SOUNDS.
    ''' <summary>
    ''' Passed as dwFlags so the feature setting applies to the whole process.
    ''' </summary>
    Private Const SetFeatureOnProcess As Integer = 2

    ''' <summary>
    ''' Banners beyond the first 25 are removed from BannerItems, not just hidden.
    ''' </summary>
    Private Const MaxBannerCount As Integer = 25
    ''' <summary>
    ''' Placeholder in the header template that BannerChange replaces with the banner title.
    ''' </summary>
    Private Const BannerTitleKeyword As String = "#title#"

    ''' <summary>
    ''' Number of automatic retries after a failure, so one click leads to at most six attempts.
    ''' </summary>
    Private Const MaxDownloadErrorRetryCount As Integer = 5

#End Region

#Region " Declare Functions "

    ''' <summary>
    ''' Required to trap the JavaScript in which the WebBrowser Control executes generating erronous windows sounds on Win7.
    ''' </summary>
    ''' <param name="FeatureEntry"></param>
    ''' <param name="dwFlags"></param>
    ''' <param name="fEnable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Declare Function CoInternetSetFeatureEnabled Lib "urlmon.dll" (ByVal FeatureEntry As Integer, <MarshalAs(UnmanagedType.U4)> ByVal dwFlags As Integer, ByVal fEnable As Boolean) As Integer

#End Region

#Region "Attached Property Events (Private) "

    ''' <summary>
    ''' Updates the title and progress bar from WebClient progress, falling back to the
    ''' Content-Length header when the total size is unknown.
    ''' </summary>
    Private Sub oWebClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles oWebClient.DownloadProgressChanged
        Dim dFileLength As Double
        Dim dReceivedFileSize As Double
        Dim sLength As String
        Dim dPercentage As Double

        Try

            ' Both byte counts are Int64 values; they are turned into Double through their string
            ' form so the percentage division is not integer division.
            dReceivedFileSize = Double.Parse(e.BytesReceived.ToString())
            dFileLength = Double.Parse(e.TotalBytesToReceive.ToString())

            ' WebClient reports -1 as the total when the length is not known, which sends the code
            ' to the response header instead.
            If dFileLength <= 0 Then
                ' Was unable to get the size from the server response, try the header.
                If Not oWebClient Is Nothing Then
                    If Not oWebClient.ResponseHeaders Is Nothing Then
                        sLength = oWebClient.ResponseHeaders.Get(Constants.cContentLength)
                        If Not String.IsNullOrWhiteSpace(sLength) Then
                            dFileLength = Double.Parse(sLength)
                        End If
                    End If
                End If
            End If

            If dFileLength > 0 Then
                ' For example, 2,621,440 of 10,485,760 bytes gives 25, so the title starts with
                ' "25" and the bar is set to 25; truncation keeps 99.9 at 99.
                dPercentage = dReceivedFileSize / dFileLength * 100
                Me.Text = Integer.Parse(Math.Truncate(dPercentage).ToString()) & " " & String.Format(My.Resources.Resources.Title, sourceRequester.ProductName)
                Me.pgbDownload.Value = Integer.Parse(Math.Truncate(dPercentage).ToString())
            Else
                ' With no known length, shows megabytes received to one decimal: 5,242,880 bytes
                ' divided by 1,048,576 shows 5.0.
                Me.Text = String.Format(My.Resources.Resources.MegaBytesReceived, Math.Round(dReceivedFileSize / 1048576, 1)) & String.Format(My.Resources.Resources.Title, sourceRequester.ProductName)
            End If

            ' Sets the label only when it differs, so it is not rewritten on every progress event.
            If Me.lblDownloadProgress.Text.Equals(My.Resources.Resources.LabelProgressDownloading) = False Then
                Me.lblDownloadProgress.Text = My.Resources.Resources.LabelProgressDownloading
            End If

        Catch ex As Exception
            ' The first asynchronous call will likely fail because it sends a ping without the expected credentials.
            ' The second call succeeds, sends the requisite credentials, which requires the authentication code.
            ' The temporary failures are intentionally ignored and downloading continues as normal.
        End Try
    End Sub

#End Region '/Attached Property Events (Private)

#Region " Event Handlers (Private) "

#Region " Control Event Handlers ( Form ) "

    ''' <summary>
    ''' Fills the version, update and expiry labels, adds the release-notes or placeholder banner,
    ''' then builds the banner indicators; theming runs even if this throws.
    ''' </summary>
    Private Sub frmResponse_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim bHasNew As Boolean
        Dim lDaysUntilExpiration As Long


        Try
            ' The custom UI font is applied unless its name begins with a given literal prefix.
            If uiFont IsNot Nothing Then
                'Implement the UI Font here
                If Not uiFont.Name.StartsWith(GetLiteral(IntegerConstants.c7648)) Then 'Constants.cGacPrefix
                    Me.Font = uiFont
                    Me.chkHideBanner.Font = New Font(uiFont.Name, 10)
                End If
            End If

            If Not _IsBannerModeOnly Then

                ' True when the running version is lower: 2.1.0 against 2.2.0 compares to -1, so
                ' the download button is shown.
                bHasNew = _CurrentVersion.CompareTo(_LatestVersion) < 0

                Me.lblCurrentVersion.Text = String.Format(My.Resources.Resources.LabelCurrentVersion, _CurrentVersion.ToString())
                Me.lblCurrentVersion.BringToFront()

                If bHasNew Then
                    Me.lblResults.Text = String.Format(My.Resources.Resources.LabelCurrentlyRunning, My.Resources.Resources.LabelOlderVersion, String.Format(My.Resources.Resources.LabelNewerVersion, _LatestVersion.ToString()))

                    Me.cmdDownloadInstall.Enabled = _IsDownloadEnabled
                    Me.cmdDownloadInstall.Show()

                    If Not String.IsNullOrWhiteSpace(_ReleaseNotes) Then
                        ' Inserted at index 0 so it is shown first; its ID is the latest version
                        ' string, which BannerChange uses to label the checkbox as suppressing the
                        ' update.
                        _BannerItems.Insert(0, New WebAPI.Models.APIBannerItem() With {.ID = _LatestVersion.ToString(), .Title = My.Resources.Resources.LabelProductReleaseNotes, .Message = _ReleaseNotes, .IsDismissable = _IsSilent})
                    End If
                Else
                    ' The second format argument is empty here, and TrimEnd removes any trailing
                    ' whitespace the format leaves.
                    Me.lblResults.Text = String.Format(My.Resources.Resources.LabelCurrentlyRunning, My.Resources.Resources.LabelLatestVersion, String.Empty).TrimEnd
                End If

                If _ExpirationDate.HasValue Then
                    ' Whole days from today's UTC date to the expiry. Cases are tested in order,
                    ' so "Is < 31" only catches 2 to 30; an expiry 10 days away shows the
                    ' day-count text in orange-red.
                    lDaysUntilExpiration = DateDiff(DateInterval.Day, Date.UtcNow.Date, _ExpirationDate.Value)

                    Select Case lDaysUntilExpiration
                        Case 0
                            Me.lblExpiration.Text = My.Resources.Resources.LabelSubscriptionExpiredToday
                            Me.lblExpiration.ForeColor = Color.Red
                        Case Is < 0
                            Me.lblExpiration.Text = String.Format(My.Resources.Resources.LabelSubscriptionExpired, _ExpirationDate.Value.ToShortDateString())
                            Me.lblExpiration.ForeColor = Color.Red
                        Case 1
                            Me.lblExpiration.Text = My.Resources.Resources.LabelSubscriptionExpiresTomorrow
                            Me.lblExpiration.ForeColor = Color.OrangeRed
                        Case Is < 31
                            Me.lblExpiration.Text = String.Format(My.Resources.Resources.LabelSubscriptionExpiresDays, CStr(lDaysUntilExpiration))
                            Me.lblExpiration.ForeColor = Color.OrangeRed
                        Case Else
                            Me.lblExpiration.Text = String.Format(My.Resources.Resources.LabelSubscriptionExpires, _ExpirationDate.Value.ToShortDateString())
                            Me.lblExpiration.ForeColor = Color.Black
                    End Select
                    Me.lblExpiration.Show()
                Else
                    ' Without an expiry date, a warning appears only when an update exists but
                    ' downloading is not allowed.
                    If bHasNew AndAlso Not _IsDownloadEnabled Then
                        Me.lblExpiration.Text = My.Resources.Resources.LabelNoMaintenance
                        Me.lblExpiration.ForeColor = Color.Red
                        Me.lblExpiration.Show()
                    End If
                End If
            ElseIf _BannerItems.Count = 0 Then
                ' Reached only in banner-only mode with no items; adds a non-dismissable
                ' placeholder so the browser has content.
                _BannerItems.Insert(0, New WebAPI.Models.APIBannerItem() With {.Title = My.Resources.Resources.TitleNoNewNotifications, .Message = String.Empty, .IsDismissable = False})
            End If

            ' The interval must be set before InitializeBannerSystem, which may enable the timer.
            Me.tmrBanner.Interval = BannerDelayMilliseconds
            InitializeBannerSystem()
        Finally

            ' Runs even when loading fails. The colors set afterwards override the theme for the
            ' checkbox and, in non-default themes, for the expiry label.
            Themes.ApplyTheme(Me, Nothing, Nothing, lblResults)

            Me.chkHideBanner.ForeColor = Color.Black

            If Themes.Theme <> Themes.ThemeStyle.Default Then
                Me.lblExpiration.ForeColor = Color.IndianRed
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Rotation pauses while resizing; ResizeEnd resumes it only when there is more than one
    ''' banner.
    ''' </summary>
    Private Sub frmResponse_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        Me.tmrBanner.Enabled = False
    End Sub

    Private Sub frmResponse_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Repositions the indicator buttons on every size change, because they are placed from the
        ' footer width.
        PerformBannerLayout()
    End Sub

    Private Sub frmResponse_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Me.tmrBanner.Enabled = _BannerItems.Count > 1
    End Sub

#End Region '/Control Event Handlers ( Form )

#Region " Control Event Handlers "

    Private Sub cmdDownloadInstall_Click(sender As System.Object, e As System.EventArgs) Handles cmdDownloadInstall.Click
        ' Each manual click starts with a fresh retry budget.
        iErrorRetryCount = 0
        DownloadLatestVersion()
    End Sub

    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
        HideThickButtonBorder(Me.cmdClose, e)
    End Sub

    Private Sub cmdCancel_Paint(sender As Object, e As PaintEventArgs) Handles cmdCancel.Paint
        HideThickButtonBorder(Me.cmdCancel, e)
    End Sub

    Private Sub cmdDownloadInstall_Paint(sender As Object, e As PaintEventArgs) Handles cmdDownloadInstall.Paint
        HideThickButtonBorder(Me.cmdDownloadInstall, e)
    End Sub

    ''' <summary>
    ''' Stops rotation, stops the browser and cancels any download, then waits for both to go idle
    ''' before detaching handlers and disposing the client.
    ''' </summary>
    Private Sub frmResponse_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Dim dsStart As Date

        Try
            dsStart = Date.Now
            Me.tmrBanner.Enabled = False

            If Me.webBanner.IsBusy Then
                Me.webBanner.Stop()
            End If

            If Not oWebClient Is Nothing AndAlso oWebClient.IsBusy Then
                oWebClient.CancelAsync()
            End If

            ' DoEvents lets pending browser and cancellation events run while waiting; the loop
            ' gives up once more than 10 whole seconds have passed.
            Do While Me.webBanner.IsBusy OrElse (Not oWebClient Is Nothing AndAlso oWebClient.IsBusy)
                Application.DoEvents()
                Me.Cursor = Cursors.WaitCursor

                If DateDiff(DateInterval.Second, dsStart, Date.Now) > 10 Then
                    Exit Do
                End If
            Loop

            For Each rdoLink As RadioButton In oBannerPageLinks
                RemoveHandler rdoLink.CheckedChanged, AddressOf BannerChange
                RemoveHandler rdoLink.MouseEnter, AddressOf BannerIconMouseEnter
                RemoveHandler rdoLink.MouseLeave, AddressOf BannerIconMouseLeave
            Next

            If Not oWebClient Is Nothing Then
                oWebClient.Dispose()
            End If

        Catch ex As Exception
            Throw
        Finally
            ' Cleared even when closing throws.
            Cloud.isBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Keeps DismissedBanners in step with the checkbox for the banner whose ID is in the checkbox
    ''' Tag. An empty Tag means BannerChange is setting Checked itself, and that change is ignored.
    ''' </summary>
    Private Sub chkHideBanner_CheckedChanged(sender As Object, e As EventArgs) Handles chkHideBanner.CheckedChanged
        Try
            If Not String.IsNullOrEmpty(CStr(Me.chkHideBanner.Tag)) Then
                If Me.chkHideBanner.Checked Then
                    If _DismissedBanners.Contains(CStr(Me.chkHideBanner.Tag)) = False Then
                        _DismissedBanners.Add(CStr(Me.chkHideBanner.Tag))
                    End If
                ElseIf Not Me.chkHideBanner.Checked Then
                    If _DismissedBanners.Contains(CStr(Me.chkHideBanner.Tag)) Then
                        _DismissedBanners.Remove(CStr(Me.chkHideBanner.Tag))
                    End If
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region '/Control Event Handlers

#Region " Object Event Handlers ( Web Client ) "

    ''' <summary>
    ''' Completion of a download attempt: prepares the install on success, restores the UI on
    ''' cancel, and on error either schedules a retry or reports the failure.
    ''' </summary>
    Private Sub oWebClient_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles oWebClient.DownloadFileCompleted
        Try
            If e.Error Is Nothing Then

                If bIsAutoInstallEnabled Then
                    Me.Activate()
                    Dim sWorkingDirectory As String
                    Dim sBaseInstallPropertyString As String
                    Dim dDirectory As DirectoryInfo


                    ' The new GUID-named folder sits beside the downloaded file and is passed to
                    ' the setup as its /tempfolder.
                    sWorkingDirectory = Path.Combine(Path.GetDirectoryName(_InstallFile), System.Guid.NewGuid.ToString())

                    sBaseInstallPropertyString = "/tempfolder=""" & sWorkingDirectory & """"

                    dDirectory = Directory.CreateDirectory(sWorkingDirectory)


                    ' Serial number and authentication code come from sourceRequester; release
                    ' date, version name and version come from the download's response headers,
                    ' and a missing header formats as empty text.
                    _InstallArguments = sBaseInstallPropertyString & " " & String.Format("/serialnumber={0} /authenticationcode={1} /ProductReleaseDate={2} /ProductVersionName={3} /ProductVersion={4}", _
                                                                                         {sourceRequester.SerialNumber, sourceRequester.AuthenticationCode, oWebClient.ResponseHeaders.Get(Constants.cProductReleaseDate), oWebClient.ResponseHeaders.Get(Constants.cProductVersionName), oWebClient.ResponseHeaders.Get(Constants.cProductVersion)})

                    If Environment.OSVersion.Version.Major >= 6 Then
                        _InstallVerb = Constants.cUAC
                    End If

                    Me.Text = My.Resources.Resources.LabelInstalling
                    ' Abort marks this close as the download-ready case, with InstallFile,
                    ' InstallArguments and InstallVerb already filled.
                    Me.DialogResult = Windows.Forms.DialogResult.Abort
                    Me.Close()
                Else
                    ' Without auto-install, the file is only reported as downloaded.
                    Me.lblDownloadProgress.Text = My.Resources.Resources.LabelProgressDownloadComplete
                    Me.Text = String.Format(My.Resources.Resources.Title, sourceRequester.ProductName)
                    Dim DR As DialogResult = ShowMessage(Me, My.Resources.Resources.MessageDownloadSuccess, My.Resources.Resources.LabelDownloadComplete, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            ElseIf e.Cancelled Then
                ' On cancellation the button is re-enabled according to IsDownloadEnabled, and the
                ' partial file path is forgotten.
                Me.cmdDownloadInstall.Enabled = _IsDownloadEnabled
                _InstallFile = String.Empty
                Me.Text = String.Format(My.Resources.Resources.Title, sourceRequester.ProductName)
            Else
                ' Schedules another attempt through tmrRetry; on the third failure the label reads
                ' 3 of 5.
                If iErrorRetryCount < MaxDownloadErrorRetryCount Then
                    iErrorRetryCount += 1
                    Me.tmrRetry.Enabled = True
                    ' A title still showing progress is replaced with the communication-error
                    ' text; the plain product title is left as it is.
                    If Me.Text.Equals(String.Format(My.Resources.Resources.Title, sourceRequester.ProductName)) = False Then
                        Me.Text = My.Resources.Resources.LabelCommunicationError
                    End If
                    Me.lblDownloadProgress.Text = String.Format(My.Resources.Resources.LabelProgressRetryDownload, CStr(iErrorRetryCount), CStr(MaxDownloadErrorRetryCount))
                Else
                    Me.cmdDownloadInstall.Enabled = _IsDownloadEnabled
                    ' After five retries the user sees the base exception message, and the button
                    ' is re-enabled according to IsDownloadEnabled.
                    Dim DR As DialogResult = ShowMessage(Me, My.Resources.Resources.MessageDownloadFailure & Environment.NewLine & e.Error.GetBaseException().Message, My.Resources.Resources.LabelDownloadFailed, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Text = String.Format(My.Resources.Resources.Title, sourceRequester.ProductName)
                End If
            End If
        Catch ex As Exception
            ' Any exception here clears the install path before rethrowing, so InstallFile reports
            ' nothing.
            _InstallFile = String.Empty
            Throw
        Finally
            RaiseEvent DownloadComplete()
            ' Progress UI is hidden only when no retry is pending, so the bar stays visible across
            ' retries.
            If Not Me.tmrRetry.Enabled Then
                Me.lblDownloadProgress.Hide()
                Me.pgbDownload.Hide()
                Me.pgbDownload.Value = 0

                Me.Cursor = Cursors.Default
            End If
        End Try
    End Sub

    Private Sub pgbDownload_VisibleChanged(sender As Object, e As EventArgs) Handles pgbDownload.VisibleChanged
        ' Cancel replaces Close exactly while the progress bar is visible.
        Me.cmdClose.Visible = Not Me.pgbDownload.Visible
        Me.cmdCancel.Visible = Me.pgbDownload.Visible
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' CancelAsync makes the completion handler run with Cancelled set.
        If oWebClient.IsBusy Then
            oWebClient.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Disables itself before downloading, so each failure causes at most one new attempt per tick.
    ''' </summary>
    Private Sub tmrRetry_Tick(sender As Object, e As EventArgs) Handles tmrRetry.Tick
        If _IsDownloading = False Then
            Me.tmrRetry.Enabled = False
            DownloadLatestVersion()
        End If
    End Sub

#End Region '/ Object Event Handlers ( Web Client )

#Region " Object Event Handlers ( Banner ) "

    ''' <summary>
    ''' Creates one hidden indicator button per banner (after trimming to 25), lays them out,
    ''' selects the first, and starts rotation when there are several; with no banners it shrinks
    ''' the form to the version area.
    ''' </summary>
    Private Sub InitializeBannerSystem()


        Dim rdoLink As RadioButton
        Dim oBanner As Banner
        Dim bHasUpdate As Boolean
        Dim iBannerIndex As Integer


        Try
            ' Detaches handlers from and removes any indicator buttons already on the form before
            ' new ones are created.
            For Each rdoLink In Me.oBannerPageLinks
                RemoveHandler rdoLink.CheckedChanged, AddressOf BannerChange
                RemoveHandler rdoLink.MouseEnter, AddressOf BannerIconMouseEnter
                RemoveHandler rdoLink.MouseLeave, AddressOf BannerIconMouseLeave
                Me.Controls.Remove(rdoLink)
            Next

            ' For example, 30 items become RemoveRange(25, 5), leaving items 0 to 24.
            If _BannerItems.Count > MaxBannerCount Then
                _BannerItems.RemoveRange(MaxBannerCount, _BannerItems.Count - MaxBannerCount)
            End If

            For Each oItem In _BannerItems
                rdoLink = New RadioButton()

                With rdoLink
                    ' The index matches the item's position in both _BannerItems and
                    ' oBannerPageLinks.
                    oBanner = New Banner(iBannerIndex)
                    oBanner.Item = oItem

                    .Tag = oBanner

                    Me.tipMain.SetToolTip(rdoLink, oBanner.Item.Title)

                    ' Stays hidden unless PerformBannerLayout shows it, which happens only with
                    ' more than one banner.
                    .Visible = False
                    .Font = New Font(Me.Font.Name, 8)
                    .Appearance = Appearance.Button


                    .BackColor = Color.FromArgb(205, 211, 217)
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderColor = Color.Black
                    .FlatAppearance.BorderSize = 1
                    .FlatAppearance.CheckedBackColor = Color.FromArgb(86, 106, 123)
                    .FlatAppearance.MouseOverBackColor = Color.FromArgb(184, 189, 195)
                    .FlatAppearance.MouseDownBackColor = .FlatAppearance.CheckedBackColor
                    .Size = New Size(IndicatorSize, IndicatorSize)
                    ' Anchored bottom-right so the buttons stay with the footer when the form
                    ' resizes.
                    .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right

                    .TextAlign = ContentAlignment.MiddleCenter
                    oBannerPageLinks.Add(rdoLink)
                    Me.Controls.Add(rdoLink)
                    AddHandler .CheckedChanged, AddressOf BannerChange
                    AddHandler .MouseEnter, AddressOf BannerIconMouseEnter
                    AddHandler .MouseLeave, AddressOf BannerIconMouseLeave
                End With

                iBannerIndex += 1
            Next

            PerformBannerLayout()

            If _BannerItems.Count > 0 Then
                ' Checking the first button raises BannerChange, which displays that banner.
                oBannerPageLinks(0).Checked = True
                If _BannerItems.Count > 1 Then
                    Me.tmrBanner.Enabled = True
                End If
            ElseIf Not _IsBannerModeOnly Then
                ' Compares sourceRequester.ProductVersion, not CurrentVersion. The form keeps its
                ' width when an update exists, otherwise it becomes 500 wide, and its height ends
                ' just above the browser.
                bHasUpdate = sourceRequester.ProductVersion.CompareTo(_LatestVersion) < 0
                Me.ClientSize = New Size(If(bHasUpdate, Me.ClientSize.Width, 500), webBanner.Top - 1)
                Me.CenterToScreen()
                cmdClose.Text = My.Resources.Resources.LabelOK

                If Not bHasUpdate Then
                    ' With no update, the Close button is centred horizontally.
                    Me.cmdClose.Left = (Me.Width \ 2) - (Me.cmdClose.Width \ 2)
                End If
                Me.webBanner.Hide()
                Me.pnlFooter.Hide()
                Me.chkHideBanner.Hide()
            End If

            If _IsBannerModeOnly Then
                ' In banner-only mode the browser fills the whole form, and the version labels and
                ' Close button are hidden.
                Me.webBanner.Dock = DockStyle.Fill
                Me.webBanner.BringToFront()
                Me.cmdClose.Hide()
                Me.lblResults.Hide()
                Me.lblCurrentVersion.Hide()
                Me.lblExpiration.Hide()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Places the indicators right to left, with the last banner rightmost, stepping by
    ''' DisableBrowserSounds (21) pixels. With a 400-pixel footer and three banners, items 2, 1 and
    ''' 0 land at x 379, 358 and 337, 9 pixels below the footer top.
    ''' </summary>
    Private Sub PerformBannerLayout()
        Dim iPositionY As Integer
        Dim oBannerLink As RadioButton

        Try
            If oBannerPageLinks.Count > 1 Then

                For iBanner = oBannerPageLinks.Count - 1 To 0 Step -1
                    iPositionY += 1

                    oBannerLink = oBannerPageLinks.Item(iBanner)
                    oBannerLink.Location = New Point(pnlFooter.Width - (DisableBrowserSounds * iPositionY), pnlFooter.Top + 9)
                    oBannerLink.Visible = True
                    oBannerLink.BringToFront()
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Clears the previous install outputs, chooses a free setup file name in the Internet cache,
    ''' and starts an asynchronous download with the configured credentials. Failures are handled in
    ''' the completion handler.
    ''' </summary>
    Private Sub DownloadLatestVersion()
        Dim sTempFilename As String
        Dim sSuffix As String

        Try
            bIsAutoInstallEnabled = False
            _InstallFile = String.Empty
            _InstallArguments = String.Empty
            _InstallVerb = String.Empty

            If _IsDownloadEnabled Then

                If Not String.IsNullOrWhiteSpace(_DownloadLocation) Then
                    Dim iFileCount As Integer

                    sSuffix = String.Empty
                    ' Tries the base name first, then adds a numbered suffix for each name whose
                    ' existing file cannot be deleted; the loop ends at the first name that is
                    ' absent or deleted.
                    Do
                        sTempFilename = Path.Combine(Environment.GetFolderPath(SpecialFolder.InternetCache), sourceRequester.ProductName & Constants.cSetup & LatestVersion.ToString() & sSuffix & Constants.cSetupExt)

                        iFileCount += 1
                        sSuffix = Constants.cSpace & Constants.cOpenParen & iFileCount & Constants.cClosedParen
                    Loop While DeleteFileEx(sTempFilename, 5) = False

                    oWebClient = New System.Net.WebClient()
                    oWebClient.UseDefaultCredentials = False
                    oWebClient.Credentials = _DownloadCredentials

                    ' Recorded before the download starts, so cancellation and error paths can
                    ' clear it.
                    _InstallFile = sTempFilename
                    Me.cmdDownloadInstall.Enabled = False

                    oWebClient.DownloadFileAsync(New Uri(_DownloadLocation), _InstallFile)
                    RaiseEvent DownloadStart()

                    ' The progress label and bar are shown only on the first attempt; retries
                    ' reuse the UI that is already visible.
                    If iErrorRetryCount = 0 Then
                        Me.lblDownloadProgress.Text = My.Resources.Resources.LabelProgressInitializeDownload
                        Me.lblDownloadProgress.Show()

                        Me.pgbDownload.Show()
                    End If

                    ' Set only after DownloadFileAsync returned without throwing.
                    bIsAutoInstallEnabled = True
                    Me.Cursor = Cursors.AppStarting
                Else
                    Dim DR As DialogResult = ShowMessage(Me, My.Resources.Resources.LabelInvalidDownloadLocation, My.Resources.Resources.FileNotFoundTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                ShowMessage(Me, My.Resources.Resources.LabelNotAuthorizedToDownload, My.Resources.Resources.AccessDenied, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Without download rights the button is disabled after the warning.
                Me.cmdDownloadInstall.Enabled = False
            End If

        Catch ex As Exception
            _InstallFile = String.Empty
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the file is absent or is deleted within iRetryCount attempts. With 5 and a
    ''' locked file, five attempts fail and the result is False; a count of 0 or less still makes
    ''' one attempt.
    ''' </summary>
    Private Function DeleteFileEx(sFile As String, iRetryCount As Integer) As Boolean
        Try

            DeleteFileEx = True

            If File.Exists(sFile) Then
                DeleteFileEx = False

                Do
                    Try
                        File.Delete(sFile)
                        iRetryCount = 0
                        DeleteFileEx = True
                    Catch ex As Exception
                        iRetryCount -= 1
                    End Try
                Loop While iRetryCount > 0
            End If
        Catch ex As Exception
            DeleteFileEx = False
        End Try
    End Function

    Private Sub NavIconMouseEnter(sender As Object, e As EventArgs)
        Me.tmrBanner.Enabled = False
    End Sub

    Private Sub NavIconMouseLeave(sender As Object, e As EventArgs)
        Me.tmrBanner.Enabled = _BannerItems.Count > 1
    End Sub

    ''' <summary>
    ''' Hovering over an indicator pauses rotation; leaving resumes it only when there are several
    ''' banners.
    ''' </summary>
    Private Sub BannerIconMouseEnter(sender As Object, e As EventArgs)
        Me.tmrBanner.Enabled = False
    End Sub

    Private Sub BannerIconMouseLeave(sender As Object, e As EventArgs)
        Me.tmrBanner.Enabled = _BannerItems.Count > 1
    End Sub

    ''' <summary>
    ''' Runs for every indicator's CheckedChanged, whether checked or unchecked. It clears button
    ''' text, syncs the checkbox with the banner's dismissal state, and renders the banner HTML when
    ''' the browser is idle.
    ''' </summary>
    Private Sub BannerChange(sender As Object, e As EventArgs)
        Dim btnBanner As RadioButton
        Dim oBanner As Banner
        Try
            btnBanner = DirectCast(sender, RadioButton)

            For Each rdoLink As RadioButton In oBannerPageLinks
                rdoLink.Text = String.Empty
            Next

            If TypeOf btnBanner.Tag Is Banner Then
                oBanner = DirectCast(btnBanner.Tag, Banner)

                ' When Val of the timer's Tag is 0, rotation stops and the current index jumps to
                ' this banner.
                If Val(Me.tmrBanner.Tag) = 0 Then
                    Me.tmrBanner.Enabled = False
                    iCurrentBannerIndex = oBanner.Index
                End If

                ' The Tag is emptied first so that setting Checked is ignored by the checkbox
                ' handler; the real ID is stored afterwards.
                Me.chkHideBanner.Tag = String.Empty
                Me.chkHideBanner.Checked = _DismissedBanners.Contains(oBanner.Item.ID)
                Me.chkHideBanner.Tag = oBanner.Item.ID

                If oBanner.Item.IsDismissable Then
                    ' The release-notes banner, whose ID equals the latest version string, gets
                    ' the suppress-update wording; every other dismissable banner gets the dismiss
                    ' wording.
                    Me.chkHideBanner.Text = If(_LatestVersion Is Nothing OrElse Not oBanner.Item.ID.Equals(_LatestVersion.ToString()), My.Resources.Resources.LabelDismissBanner, My.Resources.Resources.LabelSuppressUpdate)
                    Me.chkHideBanner.Show()
                Else
                    Me.chkHideBanner.Hide()
                End If

                If Not Me.webBanner.IsBusy Then
                    ' Navigation sounds are disabled for the process only around the DocumentText
                    ' assignment. The page is the header template with the title substituted,
                    ' followed by the message HTML.
                    CoInternetSetFeatureEnabled(DisableBrowserSounds, SetFeatureOnProcess, True)
                    Me.webBanner.DocumentText = txtHeaderStringContents.Text.Replace(BannerTitleKeyword, oBanner.Item.Title) & oBanner.Item.Message
                    CoInternetSetFeatureEnabled(DisableBrowserSounds, SetFeatureOnProcess, False)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Advances to the next banner, wrapping to the first, unless the browser is busy or the cursor
    ''' is over the banner area.
    ''' </summary>
    Private Sub tmrBanner_Tick(sender As Object, e As EventArgs) Handles tmrBanner.Tick
        Dim oCursorPosition As Point
        Dim bIsHovering As Boolean

        Try
            If Not Me.webBanner.IsBusy Then
                oCursorPosition = System.Windows.Forms.Control.MousePosition
                oCursorPosition = Me.PointToClient(oCursorPosition)

                ' Hovering means the cursor is between the browser top and the footer top and
                ' within the form's width.
                If oCursorPosition.Y >= Me.webBanner.Top AndAlso oCursorPosition.Y <= Me.pnlFooter.Top AndAlso oCursorPosition.X >= 0 AndAlso oCursorPosition.X <= Me.Width Then
                    bIsHovering = True
                End If

                If Not bIsHovering Then
                    ' With 3 banners, index 2 becomes 3, which is not below 3, so the first banner
                    ' is checked and the index returns to 0.
                    iCurrentBannerIndex += 1

                    ' Set before checking the button so BannerChange can see that the timer made
                    ' the change; the Finally block resets it.
                    Me.tmrBanner.Tag = True
                    If iCurrentBannerIndex < _BannerItems.Count Then
                        oBannerPageLinks(iCurrentBannerIndex).Checked = True
                    Else
                        oBannerPageLinks(0).Checked = True
                        iCurrentBannerIndex = 0
                    End If
                Else
                    ' Toggling the timer restarts its interval, so a hovered banner stays for
                    ' another full 3 seconds.
                    Me.tmrBanner.Enabled = False
                    Me.tmrBanner.Enabled = True
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            Me.tmrBanner.Tag = False
        End Try
    End Sub

#End Region '/ Object Event Handlers ( Banner )  

#End Region '/ Object Event Handlers

#Region " User Defined Functions (Public) "

#End Region

#Region " User Defined Functions (Private) "

#End Region

#Region " Delegates "


    ''' <summary>
    ''' Parameterless delegates for the DownloadStart and DownloadComplete events.
    ''' </summary>
    Public Delegate Sub DownloadStartEventHandler()
    Public Delegate Sub DownloadCompleteEventHandler()

#End Region '/ Delegates

End Class
