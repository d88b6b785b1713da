Option Explicit On

Imports System.IO
Imports System.Net
Imports Zalbevio.Remark.Cloud.Updates.WebAPI.Models

''' <summary>
''' This is the response dialog to the user environment.
''' </summary>
''' <remarks></remarks>
Public Class frmResponse

    ''' <summary>
    ''' Encapsulates the properties needed to render a banner.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class Banner
        ''' <summary>
        ''' Index is the item's position in _BannerItems when the indicators are built, which is
        ''' also the position of its radio button in oBannerPageLinks, so tmrBanner_Tick can use it
        ''' to pick the next link.
        ''' </summary>
        Public Sub New(ByVal Index As Integer)
            _Index = Index
        End Sub

        Public Property Index As Integer
        Public Property Item As APIBannerItem
    End Class

    Public Property IsBannerModeOnly As Boolean
    Public Property CurrentVersion As Version
    Public Property DownloadCredentials As NetworkCredential
    Public Property DownloadLocation As String
    Public Property LatestVersion As Version
    Public Property IsDownloadEnabled As Boolean
    Public Property ExpirationDate As DateTime?
    Public Property ReleaseNotes As String
    ''' <summary>
    ''' Banners are shown in list order, so an item inserted at position 0 by frmResponse_Load
    ''' becomes the first page shown; InitializeBannerSystem cuts the list down to MaxBannerCount
    ''' entries before building indicators.
    ''' </summary>
    Public Property BannerItems As New List(Of APIBannerItem)
    ''' <summary>
    ''' Holds the IDs of banners the user ticked to hide. chkHideBanner_CheckedChanged adds and
    ''' removes IDs without duplicates, and BannerChange reads the list to restore the check box
    ''' when a banner is shown again.
    ''' </summary>
    Public ReadOnly Property DismissedBanners As New List(Of String)
    Public ReadOnly Property InstallFile As String
        Get
            ' The disk is checked on every read, so a path whose file was never written or has
            ' since been removed gives an empty string instead of a stale path.
            Return If(File.Exists(_InstallFile), _InstallFile, String.Empty)
        End Get
    End Property

    Public ReadOnly Property InstallArguments As String
        Get
            ' Empty until a download started in install mode completes without error, when it
            ' holds the /b and /v switches built in oWebClient_DownloadFileCompleted.
            Return _InstallArguments
        End Get
    End Property

    Public ReadOnly Property InstallVerb As String
        Get
            ' Starts as "open", is cleared to empty by each call to DownloadLatestVersion, and is
            ' set to "RunAs" only by an auto-install completion on an OS whose major version is 6
            ' or higher.
            Return _InstallVerb
        End Get
    End Property


    Private Const HorizontalPadding As Int16 = 9
    Private Const VerticalPadding As Int16 = 9
    Private Const IndicatorSize As Int16 = 12
    ''' <summary>
    ''' Milliseconds between automatic banner advances; frmResponse_Load assigns it to tmrBanner
    ''' before the banner system can start the timer.
    ''' </summary>
    Private Const BannerDelayMilliseconds As Int16 = 3000
    Private Const DisableBrowserSounds As Integer = 21
    Private Const SetFeatureOnProcess As Integer = 2
    ''' <summary>
    ''' Upper bound on banner pages; items past this count are dropped from the end of the list.
    ''' </summary>
    Private Const MaxBannerCount As Integer = 25
    ''' <summary>
    ''' Placeholder in the header HTML template that BannerChange replaces with the current banner's
    ''' title.
    ''' </summary>
    Private Const BannerTitleKeyword As String = "#title#"
    ''' <summary>
    ''' Number of automatic retries after a failed download before the error is shown; with 5, one
    ''' click can lead to six attempts in all.
    ''' </summary>
    Private Const MaxDownloadErrorRetryCount As Integer = 5

    ''' <summary>
    ''' urlmon feature switch that BannerChange turns on just before setting the browser's document
    ''' text and off again right after; the flags argument is marshalled as an unsigned 32-bit
    ''' value.
    ''' </summary>
    Public Declare Function CoInternetSetFeatureEnabled Lib "urlmon.dll" (ByVal FeatureEntry As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U4)> ByVal dwFlags As Integer, ByVal fEnable As Boolean) As Integer


    Private _InstallVerb As String = "open"
    Private _InstallArguments As String = String.Empty
    Private _InstallFile As String = String.Empty

    ''' <summary>
    ''' Position of the banner currently shown; tmrBanner_Tick advances and wraps it, and
    ''' BannerChange overwrites it when the selection is not flagged by the timer.
    ''' </summary>
    Private iCurrentBannerIndex As Integer
    ''' <summary>
    ''' Failed attempts since the last click on cmdDownloadInstall. The click resets it, the
    ''' completion handler raises it, and while it is nonzero DownloadLatestVersion leaves the
    ''' progress label showing the retry message.
    ''' </summary>
    Private iErrorRetryCount As Integer
    ''' <summary>
    ''' Set only after an async download has started, from the bInstall argument; at completion it
    ''' decides between preparing install arguments and closing, or just reporting success.
    ''' </summary>
    Private bIsAutoInstallEnabled As Boolean
    Private iFirstVisibleIconIndex As Integer
    Private oBannerPageLinks As New List(Of RadioButton)
    Private oVisibleIconLocations As New List(Of Point)
    Private WithEvents oWebClient As WebClient

    ''' <summary>
    ''' The starting point of the dialog used to initialize the user interface.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmResponse_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not IsNothing(oFont) Then
                Me.Font = oFont
                Me.chkHideBanner.Font = New System.Drawing.Font(oFont.Name, 10)
            End If

            ' Version, result and expiration labels apply only in update mode; banner-only mode
            ' skips all of them and only makes sure there is a page to show.
            If Not _IsBannerModeOnly Then
                ' Version.CompareTo is negative only when the current version is older, for
                ' example 1.2 against 1.3; equal or newer versions count as up to date.
                Dim bIsOutOfDate As Boolean = _CurrentVersion.CompareTo(_LatestVersion) < 0

                Me.lblCurrentVersion.Text = String.Format(My.Resources.LabelCurrentVersion, _CurrentVersion.ToString())
                Me.lblCurrentVersion.BringToFront()

                If bIsOutOfDate Then
                    Me.lblResults.Text = String.Format(My.Resources.LabelCurrentlyRunning, My.Resources.LabelOlderVersion, String.Format(My.Resources.LabelNewerVersion, _LatestVersion.ToString()))
                    Me.cmdDownloadInstall.Enabled = _IsDownloadEnabled
                    Me.cmdDownloadInstall.Show()

                    ' The release notes become the first banner. Its ID is the latest version
                    ' string, which lets BannerChange recognise it and label the check box as
                    ' suppressing the update, and whether it can be dismissed follows
                    ' oRequester.IsSilent.
                    If Not String.IsNullOrWhiteSpace(_ReleaseNotes) Then
                        _BannerItems.Insert(
                            0,
                            New APIBannerItem() With {.ID = _LatestVersion.ToString(),
                                .Title = My.Resources.LabelProductReleaseNotes,
                                .Message = _ReleaseNotes,
                                .IsDismissable = oRequester.IsSilent}
                        )
                    End If
                Else
                    ' The second format argument is empty here, and TrimEnd removes the trailing
                    ' whitespace left where that text would have gone.
                    Me.lblResults.Text = String.Format(My.Resources.LabelCurrentlyRunning, My.Resources.LabelLatestVersion, String.Empty).TrimEnd()
                End If

                If _ExpirationDate.HasValue Then
                    ' Whole days from today's UTC date to the expiration date; an expiration ten
                    ' days ahead gives 10 and one three days past gives -3.
                    Dim Remaining As Long = DateDiff(DateInterval.Day, DateTime.UtcNow.Date, _ExpirationDate.Value)
                    ' Cases are tested in order, so 0 and 1 get their own wording before the range
                    ' tests: -3 shows the expired date in red, 10 shows a day count in orange-red,
                    ' and 31 or more shows the plain date in black.
                    Select Case Remaining
                        Case 0
                            Me.lblExpiration.Text = My.Resources.LabelSubscriptionExpiredToday
                            Me.lblExpiration.ForeColor = Color.Red
                        Case Is < 0
                            Me.lblExpiration.Text = String.Format(My.Resources.LabelSubscriptionExpired, _ExpirationDate.Value.ToShortDateString())
                            Me.lblExpiration.ForeColor = Color.Red
                        Case 1
                            Me.lblExpiration.Text = My.Resources.LabelSubscriptionExpiresTomorrow
                            Me.lblExpiration.ForeColor = Color.OrangeRed
                        Case Is < 31
                            Me.lblExpiration.Text = String.Format(My.Resources.LabelSubscriptionExpiresDays, CStr(Remaining))
                            Me.lblExpiration.ForeColor = Color.OrangeRed
                        Case Else
                            Me.lblExpiration.Text = String.Format(My.Resources.LabelSubscriptionExpires, _ExpirationDate.Value.ToShortDateString())
                            Me.lblExpiration.ForeColor = Color.Black
                    End Select

                    Me.lblExpiration.Show()

                ElseIf bIsOutOfDate AndAlso Not _IsDownloadEnabled Then
                    ' With no expiration date, an out-of-date install that may not download gets a
                    ' red no-maintenance notice instead.
                    Me.lblExpiration.Text = My.Resources.LabelNoMaintenance
                    Me.lblExpiration.ForeColor = Color.Red
                    Me.lblExpiration.Show()
                End If

            ElseIf _BannerItems.Count = 0 Then
                ' Banner-only mode with nothing to show gets one placeholder page that cannot be
                ' dismissed, so the browser always has content.
                _BannerItems.Insert(
                    0,
                    New APIBannerItem() With {.Title = My.Resources.TitleNoNewNotifications,
                        .Message = String.Empty,
                        .IsDismissable = False}
                )
            End If

            ' The interval is set before InitializeBannerSystem because that call starts the timer
            ' when there is more than one banner.
            Me.tmrBanner.Interval = BannerDelayMilliseconds
            Call InitializeBannerSystem()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Disabling the timer when resizing the dialog.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmResponse_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeBegin
        ' Rotation stops while the user drags the border, so pages do not change mid-resize.
        Me.tmrBanner.Enabled = False
    End Sub

    ''' <summary>
    ''' Allow the banner display to adjust on resize since the screen space has changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmResponse_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize fires repeatedly during a drag, so the indicators keep their places relative to
        ' the footer's current width.
        Call PerformBannerLayout()
    End Sub

    ''' <summary>
    ''' Re-enable the banner timer if the dialog is resized.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmResponse_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ' Rotation resumes only when there is more than one banner to rotate through.
        Me.tmrBanner.Enabled = _BannerItems.Count > 1
    End Sub

    ''' <summary>
    ''' Initializes a new download request.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdDownloadInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownloadInstall.Click
        ' Each click starts a fresh retry budget; tmrRetry_Tick calls the same method without
        ' resetting the counter.
        iErrorRetryCount = 0
        Call DownloadLatestVersion(True)
    End Sub

    ''' <summary>
    ''' So much job. Such dialog. Much close.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles the closing event of the form to clean up outstanding resources.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmResponse_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Start time for the bounded wait below.
            Dim oCheckPoint As DateTime = DateTime.Now

            Me.tmrBanner.Enabled = False

            ' Stop and cancel are requested first; a cancelled download still reports through
            ' oWebClient_DownloadFileCompleted with Cancelled set.
            If Me.webBanner.IsBusy Then
                Me.webBanner.Stop()
            End If

            If oWebClient IsNot Nothing AndAlso oWebClient.IsBusy Then
                oWebClient.CancelAsync()
            End If

            ' DoEvents pumps messages so the browser and the download completion can finish, and
            ' the loop gives up after more than 10 seconds so closing cannot hang.
            While Me.webBanner.IsBusy OrElse (oWebClient IsNot Nothing AndAlso oWebClient.IsBusy)
                Application.DoEvents()
                Me.Cursor = Cursors.WaitCursor

                If DateDiff(DateInterval.Second, oCheckPoint, DateTime.Now) > 10 Then
                    Exit While
                End If
            End While

            ' Handlers on the indicator buttons built in InitializeBannerSystem are detached
            ' before the form goes away.
            For Each oControl As RadioButton In oBannerPageLinks
                RemoveHandler oControl.CheckedChanged, AddressOf BannerChange
                RemoveHandler oControl.MouseEnter, AddressOf BannerIconMouseEnter
                RemoveHandler oControl.MouseLeave, AddressOf BannerIconMouseLeave
            Next

            If Not oWebClient Is Nothing Then
                oWebClient.Dispose()
            End If

        Catch ex As Exception
            Throw

        Finally
            ' bIsBusy is cleared even when an exception leaves this handler.
            bIsBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Track changes to the display token that is set by the user.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkHideBanner_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHideBanner.CheckedChanged
        Try
            ' An empty tag means BannerChange is setting Checked itself; that change is ignored so
            ' showing a banner never edits DismissedBanners.
            If Not String.IsNullOrEmpty(chkHideBanner.Tag) Then
                If chkHideBanner.Checked AndAlso Not _DismissedBanners.Contains(chkHideBanner.Tag) Then
                    _DismissedBanners.Add(chkHideBanner.Tag)

                ElseIf Not chkHideBanner.Checked AndAlso _DismissedBanners.Contains(chkHideBanner.Tag) Then
                    _DismissedBanners.Remove(chkHideBanner.Tag)
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handle completion of the asynchronous download.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub oWebClient_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles oWebClient.DownloadFileCompleted
        Try
            If e.Error Is Nothing Then
                If bIsAutoInstallEnabled Then
                    Me.Activate()

                    ' The installer gets its own GUID-named folder beside the downloaded file, so
                    ' each install run writes to a fresh, unique directory.
                    Dim oDirectory As String = Path.GetDirectoryName(_InstallFile)
                    Dim oGUID As Guid = Guid.NewGuid()
                    Dim oSubDirectory As String = Path.Combine(oDirectory, oGUID.ToString())
                    Dim oArgumentSettings As String = "/b""" + oSubDirectory + """"

                    Directory.CreateDirectory(oSubDirectory)

                    ' Arguments are /b"<folder>" followed by five /v"NAME=\"value\"" switches: the
                    ' serial number and authentication code from oRequester, and three values from
                    ' this download's response headers. A missing header comes back as Nothing and
                    ' formats as empty text.
                    _InstallArguments = oArgumentSettings + " " + String.Format(
                        "/v""SN=\""{0}\"""" /v""AC=\""{1}\"""" /v""VC=\""{2}\"""" /v""NS=\""{3}\"""" /v""NA=\""{4}\""""",
                            oRequester.SerialNumber,
                            oRequester.AuthenticationCode,
                            oWebClient.ResponseHeaders.Get("X-Remark-Verification-Code"),
                            oWebClient.ResponseHeaders.Get("X-Remark-New-Serial-Number"),
                            oWebClient.ResponseHeaders.Get("X-Remark-New-Authentication-Code")
                        )

                    ' Major version 6 and later use the shell's RunAs verb, which requests
                    ' elevation when the installer starts.
                    If Environment.OSVersion.Version.Major >= 6 Then
                        _InstallVerb = "RunAs"
                    End If

                    Me.Text = My.Resources.LabelInstalling
                    ' Closing with Abort marks a finished auto-install download, unlike closing
                    ' through cmdClose, which sets no result.
                    Me.DialogResult = Windows.Forms.DialogResult.Abort

                    Me.Close()

                Else
                    ' Save-only downloads just report success and restore the normal title without
                    ' the percentage.
                    Me.lblDownloadProgress.Text = My.Resources.LabelProgressDownloadComplete
                    Me.Text = String.Format(My.Resources.Title, oRequester.ProductName)

                    MessageBox.Show(Me, My.Resources.MessageDownloadSuccess, My.Resources.LabelDownloadComplete, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Else
                ' A user cancel re-enables the button and drops the partial path, so InstallFile
                ' reads empty.
                If e.Cancelled Then
                    Me.cmdDownloadInstall.Enabled = _IsDownloadEnabled
                    _InstallFile = String.Empty

                    Me.Text = String.Format(My.Resources.Title, oRequester.ProductName)

                ElseIf iErrorRetryCount < MaxDownloadErrorRetryCount Then
                    ' The first failure raises the count from 0 to 1 and schedules tmrRetry; the
                    ' sixth failure in a row finds 5 here and falls through to the error message.
                    iErrorRetryCount += 1
                    Me.tmrRetry.Enabled = True

                    ' The title changes to the communication error only when it no longer shows
                    ' the plain title, for example while it still shows a download percentage.
                    If Not Me.Text.Equals(String.Format(My.Resources.Title, oRequester.ProductName)) Then
                        Me.Text = My.Resources.LabelCommunicationError
                    End If

                    Me.lblDownloadProgress.Text = String.Format(My.Resources.LabelProgressRetryDownload, CType(iErrorRetryCount, String), CType(MaxDownloadErrorRetryCount, String))
                Else
                    Me.cmdDownloadInstall.Enabled = _IsDownloadEnabled

                    MessageBox.Show(Me, My.Resources.MessageDownloadFailure & vbCrLf & vbCrLf & e.Error.GetBaseException().Message, My.Resources.LabelDownloadFailed, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Text = String.Format(My.Resources.Title, oRequester.ProductName)

                End If
            End If

        Catch ex As Exception
            _InstallFile = String.Empty
            Throw

        Finally
            ' Progress controls stay visible while a retry is pending, so the retry message
            ' remains on screen between attempts.
            IsDownloading = False

            If Not tmrRetry.Enabled Then
                Me.lblDownloadProgress.Hide()
                Me.pgbDownload.Hide()
                Me.pgbDownload.Value = 0

                Me.Cursor = Cursors.Default
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Track the progress of the download.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub oWebClient_DownloadProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs) Handles oWebClient.DownloadProgressChanged
        Try
            ' A total of zero or less means the server sent no length; the title and progress bar
            ' are then left unchanged.
            Dim bIsTotalKnown As Boolean = e.TotalBytesToReceive > 0
            ' Double division does not throw when the total is 0, and the result is only used when
            ' the total is known; 512 of 2048 bytes gives 25, shown as "25% - " before the title.
            Dim dPercentCompleted As Double = Double.Parse(e.BytesReceived.ToString()) / Double.Parse(e.TotalBytesToReceive.ToString()) * 100

            If bIsTotalKnown Then
                Me.Text = Integer.Parse(Math.Truncate(dPercentCompleted).ToString()) & "% - " & String.Format(My.Resources.Title, oRequester.ProductName)
            End If

            If Not Me.lblDownloadProgress.Text.Equals(My.Resources.LabelProgressDownloading) Then
                Me.lblDownloadProgress.Text = My.Resources.LabelProgressDownloading
            End If

            If bIsTotalKnown Then
                Me.pgbDownload.Value = Integer.Parse(Math.Truncate(dPercentCompleted).ToString())
            End If

        Catch ex As Exception
            ' Don't care for now.
        End Try
    End Sub

    ''' <summary>
    ''' Hides the close button and changes the cancel button text to close when downloads are permitted.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pgbDownload_VisibleChanged(sender As Object, e As System.EventArgs) Handles pgbDownload.VisibleChanged
        ' While the progress bar is visible, cmdCancel takes the place of cmdClose.
        Me.cmdClose.Visible = Not Me.pgbDownload.Visible
        Me.cmdCancel.Visible = Me.pgbDownload.Visible
    End Sub


    ''' <summary>
    ''' Initializes the banner system from the banner items.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeBannerSystem()
        ' Validate the number of banners to prevent them from taking over a customer's computer.
        Try
            ' Any existing indicators are detached and removed before the set is rebuilt from
            ' _BannerItems.
            For Each oControl As RadioButton In oBannerPageLinks
                RemoveHandler oControl.CheckedChanged, AddressOf BannerChange
                RemoveHandler oControl.MouseEnter, AddressOf BannerIconMouseEnter
                RemoveHandler oControl.MouseLeave, AddressOf BannerIconMouseLeave

                Me.Controls.Remove(oControl)
            Next

            If _BannerItems.Count > MaxBannerCount Then
                ' With 30 items this removes 5 starting at index 25, leaving 25.
                _BannerItems.RemoveRange(MaxBannerCount, _BannerItems.Count - MaxBannerCount)
            End If

            Dim oBuildItem As RadioButton
            Dim iBuildCount As Integer = 0

            For Each oMessage As APIBannerItem In _BannerItems
                oBuildItem = New RadioButton()

                With oBuildItem
                    ' The tag carries the index and item that BannerChange needs to display this
                    ' page.
                    .Tag = New Banner(iBuildCount) With {.Item = oMessage}
                    tipMain.SetToolTip(oBuildItem, oMessage.Title)
                    ' Buttons stay hidden until PerformBannerLayout places them; with a single
                    ' banner it never does, so no indicator is shown.
                    .Visible = False
                    .Font = New System.Drawing.Font(Me.Font.Name, 8)
                    .Appearance = Appearance.Button
                    .BackColor = Color.FromArgb(205, 211, 217)
                    .FlatStyle = FlatStyle.Flat
                    .FlatAppearance.BorderColor = Color.Black
                    .FlatAppearance.BorderSize = 1
                    .FlatAppearance.CheckedBackColor = Color.FromArgb(86, 106, 123)
                    .FlatAppearance.MouseOverBackColor = Color.FromArgb(184, 189, 195)
                    .FlatAppearance.MouseDownBackColor = .FlatAppearance.CheckedBackColor
                    .Size = New Size(IndicatorSize, IndicatorSize)
                    ' Anchored to the bottom-right so the indicators move with the footer when the
                    ' form resizes.
                    .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom
                    .TextAlign = ContentAlignment.MiddleCenter

                    oBannerPageLinks.Add(oBuildItem)

                    ' All indicators share the form as parent, so checking one unchecks the others
                    ' and only one page is selected at a time.
                    Me.Controls.Add(oBuildItem)

                    AddHandler .CheckedChanged, AddressOf BannerChange
                    AddHandler .MouseEnter, AddressOf BannerIconMouseEnter
                    AddHandler .MouseLeave, AddressOf BannerIconMouseLeave
                End With

                iBuildCount += 1
            Next

            Call PerformBannerLayout()

            If _BannerItems.Count > 0 Then
                ' Checking the first link raises BannerChange, which loads the first banner into
                ' the browser.
                oBannerPageLinks(0).Checked = True

                If _BannerItems.Count > 1 Then
                    tmrBanner.Enabled = True
                End If

            ElseIf Not _IsBannerModeOnly Then
                ' With no banners in update mode, out-of-date is judged from
                ' oRequester.ProductVersion against _LatestVersion.
                Dim bIsOutOfDate As Boolean = oRequester.ProductVersion.CompareTo(_LatestVersion) < 0

                ' The height is cut to just above the browser, hiding the banner area; an
                ' up-to-date install also narrows the form to 500 wide.
                Me.ClientSize = New Size(If(bIsOutOfDate, Me.ClientSize.Width, 500), webBanner.Top - 1)

                Me.CenterToScreen()
                ' The enum's ToString gives the text "OK".
                Me.cmdClose.Text = Windows.Forms.DialogResult.OK.ToString()

                If Not bIsOutOfDate Then
                    ' Centres the button on the form's outer width with integer division; a width
                    ' of 516 and a button 75 wide gives 258 - 37 = 221.
                    Me.cmdClose.Left = (Me.Width \ 2) - Me.cmdClose.Width \ 2
                End If

                Me.webBanner.Hide()
                Me.pnlFooter.Hide()
                Me.chkHideBanner.Hide()
            End If

            If _IsBannerModeOnly Then
                ' Banner-only mode gives the whole form to the browser and hides the update
                ' controls.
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
    ''' Used to calculate the banner layout for any resizing of the dialogs.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PerformBannerLayout()
        Try
            ' Only two or more links are laid out and shown; a lone link stays hidden.
            If oBannerPageLinks.Count > 1 Then
                Dim oControl As RadioButton
                Dim iCounter As Integer = 0

                ' Placement runs from the last link back to the first in steps of 21 pixels from
                ' the footer's right edge; with three links the last sits at width-21, the middle
                ' at width-42 and the first at width-63, so pages read left to right.
                For iIndex As Integer = oBannerPageLinks.Count - 1 To 0 Step -1
                    iCounter += 1
                    oControl = oBannerPageLinks(iIndex)

                    oControl.Location = New Point(pnlFooter.Width - (DisableBrowserSounds * iCounter), pnlFooter.Top + VerticalPadding)
                    oControl.Visible = True

                    oControl.BringToFront()
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Begin downloading the file to the desired location.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DownloadLatestVersion(bInstall As Boolean)
        Try
            Dim sFileName As String
            Dim bError As Boolean
            Dim bShowSaveFileDialog As Boolean

            ' State is reset on every attempt, so a path that fails before the download starts
            ' leaves no install file and auto-install off.
            bIsAutoInstallEnabled = False
            _InstallFile = String.Empty
            _InstallArguments = String.Empty
            _InstallVerb = String.Empty

            If _IsDownloadEnabled Then
                sFileName = String.Empty

                If Not String.IsNullOrWhiteSpace(_DownloadLocation) Then
                    ' The default name joins the product name, "Update", the latest version and
                    ' ".exe"; for version 2.1.0 it ends in "Update2.1.0.exe".
                    Dim sDefaultFileName As String = oRequester.ProductName & "Update" & LatestVersion.ToString() & ".exe"

                    If Not bInstall Then
                        bShowSaveFileDialog = True
                    End If

                    If bInstall Then
                        ' When the download location is an existing local file, its own file name
                        ' is kept.
                        If File.Exists(_DownloadLocation) Then
                            sDefaultFileName = Path.GetFileName(_DownloadLocation)
                        End If

                        ' Install mode downloads into the Internet cache folder and removes any
                        ' earlier copy with the same name first.
                        sFileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.InternetCache), sDefaultFileName)

                        Try
                            If File.Exists(sFileName) Then
                                File.Delete(sFileName)
                            End If

                        Catch ex As Exception
                            ' If the old copy cannot be deleted, the user is asked for a location
                            ' instead.
                            sFileName = String.Empty
                            bShowSaveFileDialog = True
                        End Try
                    End If

                    If bShowSaveFileDialog Then
                        Using oSaveFileDialog As New SaveFileDialog()
                            With oSaveFileDialog
                                .Title = My.Resources.SaveDialogTitle
                                .CheckFileExists = False
                                .FileName = IIf(File.Exists(_DownloadLocation), Path.GetFileName(_DownloadLocation), sDefaultFileName)
                                .Filter = My.Resources.SaveDialogFilter & " (*.*)|*.*"
                                ' The save dialog opens in the temp folder.
                                .InitialDirectory = Path.GetTempPath()

                                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    sFileName = .FileName

                                Else
                                    ' Cancelling the dialog downloads nothing and shows no
                                    ' message.
                                    bError = True
                                End If
                            End With
                        End Using
                    End If

                    If Not bError Then
                        oWebClient = New WebClient()
                        ' Only the supplied credentials are sent, not the signed-in Windows
                        ' identity.
                        oWebClient.UseDefaultCredentials = False
                        oWebClient.Credentials = _DownloadCredentials

                        ' The path is stored before the transfer starts because the completion
                        ' handler derives the installer's folder from it.
                        _InstallFile = sFileName

                        Me.cmdDownloadInstall.Enabled = False
                        ' The transfer runs asynchronously; progress and completion are raised on
                        ' the UI thread through oWebClient's handlers.
                        oWebClient.DownloadFileAsync(New System.Uri(_DownloadLocation), _InstallFile)

                        IsDownloading = True

                        ' On retries the label keeps the retry message set by the completion
                        ' handler.
                        If iErrorRetryCount = 0 Then
                            Me.lblDownloadProgress.Text = My.Resources.LabelProgressInitializeDownload
                            Me.lblDownloadProgress.Show()
                            Me.pgbDownload.Show()
                        End If

                        ' Set after the call returns; since completion is raised on the UI thread,
                        ' the handler cannot run before this method ends.
                        bIsAutoInstallEnabled = bInstall

                        Me.Cursor = Cursors.AppStarting
                    End If

                Else
                    ' An empty or whitespace download location gets an error message and no
                    ' download.
                    MessageBox.Show(Me, My.Resources.LabelInvalidDownloadLocation, My.Resources.FileNotFoundTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Else
                ' Without download permission the button is disabled so the warning is not offered
                ' again.
                MessageBox.Show(Me, My.Resources.LabelNotAuthorizedToDownload, My.Resources.AccessDenied, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.cmdDownloadInstall.Enabled = False
            End If

        Catch ex As Exception
            ' Any failure leaves no install path behind.
            _InstallFile = String.Empty
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Pause the tick when the mouse enters.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NavIconMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        Me.tmrBanner.Enabled = False
    End Sub

    ''' <summary>
    ''' Resume the tick when the mouse leaves the control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NavIconMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        Me.tmrBanner.Enabled = _BannerItems.Count > 1
    End Sub


    Private Sub BannerIconMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' Hovering an indicator pauses rotation so its tooltip title can be read.
        Me.tmrBanner.Enabled = False
    End Sub

    ''' <summary>
    ''' Resume the tick when the mouse leaves the banner icon.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BannerIconMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        ' Rotation resumes only when there is more than one banner.
        Me.tmrBanner.Enabled = _BannerItems.Count > 1
    End Sub

    ''' <summary>
    ''' Handles changes to the current rdbIcon selected for the banner display.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BannerChange(ByVal sender As System.Object, ByVal e As EventArgs)
        Try
            Dim oControl As RadioButton = CType(sender, RadioButton)
            Dim oTemp As RadioButton
            Dim oBanner As Banner


            ' Indicator text is cleared on every link before the selected page is shown.
            For Each oTemp In oBannerPageLinks
                oTemp.Text = String.Empty
            Next

            If TypeOf oControl.Tag Is Banner Then
                oBanner = CType(oControl.Tag, Banner)

                ' Only when Val of tmrBanner.Tag is 0 does a selection stop rotation and record
                ' its index; tmrBanner_Tick sets the tag True before it checks the next link and
                ' resets it to False in Finally.
                If Val(tmrBanner.Tag) = 0 Then
                    tmrBanner.Enabled = False

                    iCurrentBannerIndex = oBanner.Index
                End If

                ' The tag is emptied before Checked is set so chkHideBanner_CheckedChanged ignores
                ' this change, then it is set to the banner's ID so later user clicks update
                ' DismissedBanners.
                chkHideBanner.Tag = String.Empty
                chkHideBanner.Checked = _DismissedBanners.Contains(oBanner.Item.ID)

                chkHideBanner.Tag = oBanner.Item.ID

                If oBanner.Item.IsDismissable Then
                    ' The release-notes banner, whose ID equals the latest version string, gets
                    ' the suppress-update wording; other dismissable banners get the dismiss
                    ' wording.
                    chkHideBanner.Text = If(_LatestVersion IsNot Nothing AndAlso oBanner.Item.ID.Equals(_LatestVersion.ToString()), My.Resources.LabelSuppressUpdate, My.Resources.LabelDismissBanner)
                    chkHideBanner.Show()

                Else
                    chkHideBanner.Hide()
                End If

                ' While the browser is busy, the page text is left as it is for this selection.
                If Not webBanner.IsBusy Then
                    ' The literals match DisableBrowserSounds and SetFeatureOnProcess; the feature
                    ' is switched on only for the document assignment and switched off again
                    ' straight after.
                    CoInternetSetFeatureEnabled(21, 2, True)

                    ' The page is the header template with #title# replaced by the banner title,
                    ' followed by the banner's message HTML.
                    webBanner.DocumentText = txtHeaderStringContents.Text.Replace(BannerTitleKeyword, oBanner.Item.Title) & oBanner.Item.Message

                    CoInternetSetFeatureEnabled(21, 2, False)
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles the tick event for moving the banner and calculating the visible pages.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tmrBanner_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrBanner.Tick
        Try
            If Not webBanner.IsBusy Then
                Dim bTooltipVisible As Boolean
                Dim oCanvasClientPoint As Point

                oCanvasClientPoint = Me.PointToClient(MousePosition)

                ' The pointer counts as hovering when it lies between the browser's top and the
                ' footer's top, anywhere across the form's width.
                If oCanvasClientPoint.Y >= webBanner.Top AndAlso oCanvasClientPoint.Y <= pnlFooter.Top AndAlso oCanvasClientPoint.X >= 0 AndAlso oCanvasClientPoint.X <= Me.Width Then
                    bTooltipVisible = True
                End If

                If Not bTooltipVisible Then
                    iCurrentBannerIndex += 1
                    ' Flags the following selection as made by the timer rather than by the user.
                    tmrBanner.Tag = True

                    ' Past the last page it wraps to the first; with three banners, index 2
                    ' becomes 3, which is not below 3, so link 0 is checked and the index resets
                    ' to 0.
                    If iCurrentBannerIndex < _BannerItems.Count Then
                        oBannerPageLinks(iCurrentBannerIndex).Checked = True

                    Else
                        oBannerPageLinks(0).Checked = True
                        iCurrentBannerIndex = 0
                    End If
                Else
                    ' Toggling Enabled restarts the countdown, so a full interval passes after the
                    ' pointer leaves before the page changes.
                    tmrBanner.Enabled = False
                    tmrBanner.Enabled = True
                End If
            End If

        Catch ex As Exception
            Throw

        Finally
            ' The flag is cleared on every tick, including when an exception propagates.
            tmrBanner.Tag = False
        End Try
    End Sub

    ''' <summary>
    ''' Handle the event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' Cancelling raises DownloadFileCompleted with Cancelled set, which restores the button
        ' and clears the install path.
        If oWebClient.IsBusy Then
            oWebClient.CancelAsync()
        End If
    End Sub

    Private Sub tmrRetry_Tick(sender As Object, e As EventArgs) Handles tmrRetry.Tick
        Try
            ' A retry waits until the previous attempt is no longer downloading, stops its own
            ' timer, and always restarts in install mode.
            If Not IsDownloading Then
                tmrRetry.Enabled = False

                DownloadLatestVersion(True)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
