Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Net.Http
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Shows the result of an update check as a dialog: it compares the running and latest versions,
''' shows the subscription expiry, and rotates a set of HTML banner messages in an embedded browser.
''' Load fills the labels, may put the release notes first in BannerItems, and then calls
''' InitializeBannerSystem. InitializeBannerSystem makes one small radio button per banner, and
''' checking a button drives BannerChange, which renders that banner. A timer advances the selection
''' and shares iCurrentBannerIndex with BannerChange. The download button starts an asynchronous
''' WebClient download with bounded retries. After a successful download, the dialog closes with
''' Abort and exposes InstallFile, InstallArguments and InstallVerb for launching the installer.
''' </summary>
Public Class ResponseUpdatesAlerts

    ''' <summary>
    ''' Stored in each banner radio button's Tag so BannerChange can recover both the banner's
    ''' position in BannerItems and the item to render.
    ''' </summary>
    Private Class Banner
        Public Property Index As Integer
        Public Property Item As WebAPI.Models.APIBannerItem

        Public Sub New(Index As Integer)
            Me.Index = Index
        End Sub
    End Class

    Private Const HorizontalPadding As Short = 9S
    Private Const VerticalPadding As Short = 9S
    Private Const IndicatorSize As Short = 12S
    ''' <summary>
    ''' Interval of the rotation timer, so each banner stays up for three seconds before the next
    ''' one is selected.
    ''' </summary>
    Private Const BannerDelayMilliseconds As Short = 3000
    Private Const DisableBrowserSounds As Integer = 21
    Private Const SetFeatureOnProcess As Integer = &H2
    ''' <summary>
    ''' Banners beyond this count are cut from BannerItems before any buttons are built.
    ''' </summary>
    Private Const MaxBannerCount As Integer = 25
    Private Const BannerTitleKeyword As String = "#title#"
    Private Const BannerSocialMediaKeyword As String = "#social-media-links#"
    ''' <summary>
    ''' Download errors beyond this count stop the automatic retries and report the failure instead.
    ''' </summary>
    Private Const MaxDownloadErrorRetryCount As Integer = 5

    Public Event DownloadStart()
    Public Event DownloadComplete()

    ''' <summary>
    ''' One radio button per banner, in the same order as BannerItems, so index i of this list
    ''' selects BannerItems(i).
    ''' </summary>
    Private oBannerPageLinks As New List(Of RadioButton)
    Private oVisibleIconLocations As New List(Of Point)

    ''' <summary>
    ''' Index of the banner being shown. The rotation timer advances it, and BannerChange resets it
    ''' when the user picks a banner directly.
    ''' </summary>
    Private iCurrentBannerIndex As Integer
    ''' <summary>
    ''' Counts automatic retries of the current download. The download button resets it to zero, and
    ''' a value of zero also tells DownloadLatestVersion that this is a first attempt.
    ''' </summary>
    Private iErrorRetryCount As Integer
    ''' <summary>
    ''' Set only after DownloadFileAsync has been started without an exception, so a successful
    ''' completion can go on to prepare the install.
    ''' </summary>
    Private bIsAutoInstallEnabled As Boolean
    Private iFirstVisibleIconIndex As Integer

#Region "Public Properties"
    Public Property IsBannerModeOnly As Boolean
    Public Property CurrentVersion As Version
    Public Property DownloadCredentials As NetworkCredential
    Public Property DownloadLocation As String
    Public Property LatestVersion As Version
    Public Property IsDownloadEnabled As Boolean
    Public Property IsSilent As Boolean
    Public Property ExpirationDate As DateTime?
    Public Property ReleaseNotes As String
    Public Property BannerItems As New List(Of WebAPI.Models.APIBannerItem)

    Private _IsDownloading As Boolean
    Private _InstallVerb As String = "open"
    Private _InstallArguments As String = String.Empty
    Private _InstallFile As String = String.Empty

    ''' <summary>
    ''' IDs of banners the user has ticked to hide. The hide checkbox adds and removes IDs, and each
    ''' entry appears at most once.
    ''' </summary>
    Public ReadOnly Property DismissedBanners As New List(Of String)

    ''' <summary>
    ''' Returns the downloaded setup path only while that file exists on disk, and an empty string
    ''' otherwise.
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
    Public ReadOnly Property InstallArguments As String
        Get
            Return _InstallArguments
        End Get
    End Property
    Public ReadOnly Property InstallVerb As String
        Get
            Return _InstallVerb
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Native switch used around each banner render to turn the browser feature named by
    ''' DisableBrowserSounds on for the process, and then off again.
    ''' </summary>
    <DllImport("urlmon.dll")>
    Public Shared Function CoInternetSetFeatureEnabled(FeatureEntry As Integer, <MarshalAs(UnmanagedType.U4)> dwFlags As Integer, fEnable As Boolean) As Integer
    End Function

    ''' <summary>
    ''' Declared WithEvents so its completion and progress handlers below are wired automatically. A
    ''' new client is created for every download attempt.
    ''' </summary>
    Private WithEvents oWebClient As WebClient

    ''' <summary>
    ''' Outside banner-only mode, this fills the version and expiry labels and may add a
    ''' release-notes banner. In banner-only mode with no banners, it adds a placeholder. The theme
    ''' is applied in Finally, so the dialog is styled even if setup throws.
    ''' </summary>
    Private Sub frmResponse_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            If uiFont IsNot Nothing AndAlso Not uiFont.Name.StartsWith("Segoe UI") Then
                MyBase.Font = uiFont
                chkHideBanner.Font = New System.Drawing.Font(uiFont.Name, 10)
            End If

            If Not _IsBannerModeOnly Then
                'get the current version of the program and if it is older than the latest, then display a missing update message
                Dim bUpdateAvailable As Boolean = _CurrentVersion.CompareTo(_LatestVersion) < 0

                lblCurrentVersion.Text = String.Format(My.Resources.LabelCurrentVersion, _CurrentVersion.ToString)
                lblCurrentVersion.BringToFront()

                If bUpdateAvailable Then
                    lblResults.Text = String.Format(My.Resources.LabelCurrentlyRunning, My.Resources.LabelOlderVersion, String.Format(My.Resources.LabelNewerVersion, _LatestVersion.ToString()))
                    cmdDownloadInstall.Enabled = _IsDownloadEnabled
                    cmdDownloadInstall.Show()

                    'add the release notes as a new banner item using the latest version as its identifier
                    If Not String.IsNullOrWhiteSpace(_ReleaseNotes) Then
                        ' The release notes become the first banner, with the latest version
                        ' string as their ID. Dismissing this banner therefore records that
                        ' version, and BannerChange labels its checkbox as suppressing the update.
                        _BannerItems.Insert(0, New WebAPI.Models.APIBannerItem() With
                         {.ID = _LatestVersion.ToString(),
                         .Title = My.Resources.LabelProductReleaseNotes,
                         .Message = _ReleaseNotes,
                         .IsDismissable = _IsSilent})
                    End If
                Else
                    lblResults.Text = String.Format(My.Resources.LabelCurrentlyRunning, My.Resources.LabelLatestVersion, String.Empty).TrimEnd()
                End If

                If _ExpirationDate.HasValue Then
                    ' Whole days from today (UTC) to the expiry date. For an expiry ten days
                    ' ahead, iDays is 10 and falls to Case < 31, giving the orange-red "expires in
                    ' days" text. For a date three days past, iDays is -3 and hits Case < 0.
                    Dim iDays As Long = DateDiff(DateInterval.Day, DateTime.UtcNow.Date, _ExpirationDate.Value)
                    Select Case iDays
                        Case 0
                            lblExpiration.Text = My.Resources.LabelSubscriptionExpiredToday
                            lblExpiration.ForeColor = Color.Red
                        Case < 0
                            lblExpiration.Text = String.Format(My.Resources.LabelSubscriptionExpired, _ExpirationDate.Value.ToShortDateString())
                            lblExpiration.ForeColor = Color.Red
                        Case 1
                            lblExpiration.Text = My.Resources.LabelSubscriptionExpiresTomorrow
                            lblExpiration.ForeColor = Color.OrangeRed
                        Case < 31
                            lblExpiration.Text = String.Format(My.Resources.LabelSubscriptionExpiresDays, CStr(iDays))
                            lblExpiration.ForeColor = Color.OrangeRed
                        Case Else
                            lblExpiration.Text = String.Format(My.Resources.LabelSubscriptionExpires, _ExpirationDate.Value.ToShortDateString())
                            lblExpiration.ForeColor = Color.Black
                    End Select

                    lblExpiration.Show()
                ElseIf bUpdateAvailable AndAlso Not _IsDownloadEnabled Then
                    lblExpiration.Text = My.Resources.LabelNoMaintenance
                    lblExpiration.ForeColor = Color.Red
                    lblExpiration.Show()
                End If
            ElseIf _BannerItems.Count = 0 Then
                _BannerItems.Insert(0, New WebAPI.Models.APIBannerItem() With
                 {.Title = My.Resources.TitleNoNewNotifications,
                  .Message = String.Empty,
                  .IsDismissable = False})
            End If

            ' The interval is set before InitializeBannerSystem, because that method may start the
            ' timer when there is more than one banner.
            tmrBanner.Interval = BannerDelayMilliseconds

            'build the banner news system
            InitializeBannerSystem()
        Finally
            Themes.ApplyTheme(Me, Nothing, Nothing, lblResults)

            ' we want the hide checkbox to have a plain and simple black font
            chkHideBanner.ForeColor = Color.Black
            If Themes.Theme <> Themes.VisualTheme.Metro Then
                lblExpiration.ForeColor = Color.IndianRed
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rotation pauses while the form is being resized. ResizeEnd resumes it only when there is
    ''' more than one banner to cycle through.
    ''' </summary>
    Private Sub frmResponse_ResizeBegin(sender As System.Object, e As System.EventArgs) Handles Me.ResizeBegin
        tmrBanner.Enabled = False
    End Sub

    Private Sub frmResponse_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        PerformBannerLayout()
    End Sub

    Private Sub frmResponse_ResizeEnd(sender As System.Object, e As System.EventArgs) Handles Me.ResizeEnd
        tmrBanner.Enabled = (_BannerItems.Count > 1)
    End Sub

    Private Sub cmdDownloadInstall_Click(sender As System.Object, e As System.EventArgs) Handles cmdDownloadInstall.Click
        ' A click by the user starts a fresh download, so the retry budget is reset to the full
        ' count.
        iErrorRetryCount = 0

        DownloadLatestVersion()
    End Sub

    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
        HideThickButtonBorder(cmdClose, e)
    End Sub

    Private Sub cmdCancel_Paint(sender As Object, e As PaintEventArgs) Handles cmdCancel.Paint
        HideThickButtonBorder(cmdCancel, e)
    End Sub

    Private Sub cmdDownloadInstall_Paint(sender As Object, e As PaintEventArgs) Handles cmdDownloadInstall.Paint
        HideThickButtonBorder(cmdDownloadInstall, e)
    End Sub

    ''' <summary>
    ''' Stops rotation, then stops or cancels any browser load or download in progress. It pumps
    ''' messages until both are idle or about ten seconds have passed, so the completion handlers
    ''' can run before the event handlers are detached and the client is disposed.
    ''' </summary>
    Private Sub frmResponse_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim oStartTime As DateTime = DateTime.Now
            'close this dialogue and cancel any active downloads
            tmrBanner.Enabled = False

            If webBanner.IsBusy Then
                webBanner.Stop()
            End If

            If oWebClient IsNot Nothing AndAlso oWebClient.IsBusy Then
                oWebClient.CancelAsync()
            End If

            ' DoEvents lets the asynchronous completion callbacks run on this UI thread, which is
            ' what allows IsBusy to become false.
            While (webBanner.IsBusy OrElse (oWebClient IsNot Nothing AndAlso oWebClient.IsBusy))
                System.Windows.Forms.Application.DoEvents()
                Cursor = Cursors.WaitCursor

                ' Wait a max of 10 seconds for the browser to finish...
                If (DateDiff(DateInterval.Second, oStartTime, Date.Now) > 10) Then
                    Exit While
                End If
            End While

            'release resources, though the Garbage Collector should handle them anyway
            For Each oButton As RadioButton In oBannerPageLinks
                RemoveHandler oButton.CheckedChanged, AddressOf BannerChange
                RemoveHandler oButton.MouseEnter, AddressOf BannerIconMouseEnter
                RemoveHandler oButton.MouseLeave, AddressOf BannerIconMouseLeave
            Next

            If oWebClient IsNot Nothing Then oWebClient.Dispose()
        Finally
            isBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Keeps DismissedBanners in step with the checkbox for the banner shown. The checkbox Tag
    ''' holds that banner's ID, and an empty Tag makes the handler ignore the change.
    ''' </summary>
    Private Sub chkHideBanner_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkHideBanner.CheckedChanged
        If CStr(chkHideBanner.Tag) <> String.Empty Then
            If chkHideBanner.Checked AndAlso Not _DismissedBanners.Contains(CStr(chkHideBanner.Tag)) Then
                _DismissedBanners.Add(CStr(chkHideBanner.Tag))
            ElseIf Not chkHideBanner.Checked AndAlso _DismissedBanners.Contains(CStr(chkHideBanner.Tag)) Then
                _DismissedBanners.Remove(CStr(chkHideBanner.Tag))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs once per download attempt and has three outcomes. Success prepares the install or
    ''' reports completion. Cancellation resets the button and the install path. An error schedules
    ''' a retry through tmrRetry until MaxDownloadErrorRetryCount is reached. In every outcome
    ''' DownloadComplete is raised, and the progress UI is hidden unless a retry is pending.
    ''' </summary>
    Private Sub oWebClient_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles oWebClient.DownloadFileCompleted
        Try
            'check for a download error
            If e.Error Is Nothing Then
                If bIsAutoInstallEnabled Then
                    'activate the window so the user knows the event is about to happen
                    Activate()

                    'initialize the process details
                    Dim sLogPath As String = Path.Combine(Path.GetDirectoryName(_InstallFile), Guid.NewGuid.ToString())
                    Dim sLogArgument As String = "/b""" & sLogPath & """"
                    ' The serial number and authentication code come from the requester. The
                    ' verification code and the new serial and code come from the download's
                    ' response headers. A header that is absent gives Nothing and an empty quoted
                    ' value.
                    Directory.CreateDirectory(sLogPath)

                    'send the upgrade variables in this format: /v"param=\"value\"" /v"param2=\"value2\""
                    'the first slash before v provides the ability to escape both the inner double quotes and the spaces in the value
                    'the second slash before the v provides the ability to escape the inner double quotes 'only' since this is wrapped in more double quotes that do not need to be escaped
                    _InstallArguments = String.Concat(sLogArgument, " ", String.Format("/v""SN=\""{0}\"""" /v""AC=\""{1}\"""" /v""VC=\""{2}\"""" /v""NS=\""{3}\"""" /v""NA=\""{4}\""""", _
                        sourceRequester.SerialNumber, _
                        sourceRequester.AuthenticationCode, _
                        oWebClient.ResponseHeaders.Get("X-Remark-Verification-Code"), _
                        oWebClient.ResponseHeaders.Get("X-Remark-New-Serial-Number"), _
                        oWebClient.ResponseHeaders.Get("X-Remark-New-Authentication-Code")))

                    ' On Windows major version 6 and later, the RunAs verb is set so launching the
                    ' installer prompts for elevation. Otherwise the verb stays empty, because
                    ' DownloadLatestVersion cleared it.
                    If System.Environment.OSVersion.Version.Major >= 6 Then
                        'the Run As verb can be used to prompt for elevation and UAC.
                        _InstallVerb = "RunAs"
                    End If

                    Text = My.Resources.LabelInstalling
                    ' The Abort result marks that the install should follow. The install file,
                    ' arguments and verb properties now hold everything needed to start it.
                    DialogResult = System.Windows.Forms.DialogResult.Abort
                    Close()
                Else
                    lblDownloadProgress.Text = My.Resources.LabelProgressDownloadComplete
                    Text = String.Format(My.Resources.Title, sourceRequester.ProductName)
                    ShowMessage(Me, My.Resources.MessageDownloadSuccess, My.Resources.LabelDownloadComplete, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf e.Cancelled Then
                cmdDownloadInstall.Enabled = _IsDownloadEnabled
                _InstallFile = String.Empty
                Text = String.Format(My.Resources.Title, sourceRequester.ProductName)
            Else
                ' For example, after the third failure the count becomes 3 and the label shows
                ' retry 3 of 5. The sixth failure shows the base error message instead and
                ' re-enables the button.
                If iErrorRetryCount < MaxDownloadErrorRetryCount Then
                    iErrorRetryCount += 1
                    tmrRetry.Enabled = True

                    ' The title is changed to the communication-error text only when it is not
                    ' already the plain product title.
                    If Not Text.Equals(String.Format(My.Resources.Title, sourceRequester.ProductName)) Then Text = My.Resources.LabelCommunicationError
                    lblDownloadProgress.Text = String.Format(My.Resources.LabelProgressRetryDownload, CStr(iErrorRetryCount), CStr(MaxDownloadErrorRetryCount))
                Else
                    cmdDownloadInstall.Enabled = _IsDownloadEnabled
                    ShowMessage(Me, My.Resources.MessageDownloadFailure + vbNewLine + vbNewLine + e.Error.GetBaseException().Message, My.Resources.LabelDownloadFailed, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Text = String.Format(My.Resources.Title, sourceRequester.ProductName)
                End If
            End If
        Catch ex As Exception
            ' An exception clears the install path, so InstallFile cannot point at a partial
            ' download, and is then rethrown.
            _InstallFile = String.Empty
            Throw
        Finally
            'fire the download completed event
            RaiseEvent DownloadComplete()

            ' When tmrRetry is enabled, another attempt is coming, so the progress bar, label and
            ' cursor stay as they are.
            If (Not tmrRetry.Enabled) Then
                lblDownloadProgress.Hide()
                pgbDownload.Hide()
                pgbDownload.Value = 0
                Cursor = Cursors.Default
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows progress as a percentage when the total size is known. When the server gives no
    ''' length, a size response header is tried. Without either, the megabytes received so far are
    ''' shown. Any exception is swallowed so a progress update cannot end the download.
    ''' </summary>
    Private Sub oWebClient_DownloadProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs) Handles oWebClient.DownloadProgressChanged
        Try
            Dim dbBytesReceived As Double = Double.Parse(e.BytesReceived.ToString())
            Dim dbTotalBytes As Double = Double.Parse(e.TotalBytesToReceive.ToString())
            If dbTotalBytes <= 0 AndAlso oWebClient IsNot Nothing AndAlso oWebClient.ResponseHeaders IsNot Nothing Then
                Dim sUpdateSize As String = oWebClient.ResponseHeaders.Get("X-Remark-Update-Size")
                If Not String.IsNullOrWhiteSpace(sUpdateSize) Then
                    dbTotalBytes = Double.Parse(sUpdateSize)
                End If
            End If

            ' For example, 512 bytes of 2048 gives 25, which appears as "25% - " before the title
            ' and as the progress bar value.
            If (dbTotalBytes > 0) Then
                Dim dbPercentage As Double = (dbBytesReceived / dbTotalBytes) * 100

                Me.Text = Int32.Parse(Math.Truncate(dbPercentage).ToString()) & "% - " & String.Format(My.Resources.Title, sourceRequester.ProductName)
                pgbDownload.Value = Integer.Parse(Math.Truncate(dbPercentage).ToString())
            Else
                ' 1048576 bytes is one mebibyte, so 3,250,000 bytes shows as 3.1.
                Dim dbMegaBytesReceived As Double = Math.Round(dbBytesReceived / 1048576, 1)
                Me.Text = String.Format(My.Resources.MegaBytesReceived, dbMegaBytesReceived) & String.Format(My.Resources.Title, sourceRequester.ProductName)
            End If

            If Not lblDownloadProgress.Text.Equals(My.Resources.LabelProgressDownloading) Then lblDownloadProgress.Text = My.Resources.LabelProgressDownloading
        Catch ex As Exception
            ' Misc exceptions... possibly divide by zero + others. Prevent this from crashing the app.
        End Try
    End Sub

    ''' <summary>
    ''' The Cancel button replaces the Close button for as long as the progress bar is visible, that
    ''' is, while a download is in progress.
    ''' </summary>
    Private Sub pgbDownload_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles pgbDownload.VisibleChanged
        cmdClose.Visible = Not pgbDownload.Visible
        cmdCancel.Visible = pgbDownload.Visible 'encase a user attempts to tab here using the keyboard...
    End Sub

    ''' <summary>
    ''' Cancellation is asynchronous. DownloadFileCompleted then runs with Cancelled set and resets
    ''' the form.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        If oWebClient.IsBusy Then
            oWebClient.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Starts the next attempt of a failed download, and disables the timer first so each retry
    ''' fires only once.
    ''' </summary>
    Private Sub tmrRetry_Tick(sender As System.Object, e As System.EventArgs) Handles tmrRetry.Tick
        If Not _IsDownloading Then
            tmrRetry.Enabled = False
            DownloadLatestVersion()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the banner buttons from BannerItems and lays them out. Checking the first button
    ''' makes BannerChange render it, and rotation starts only when there are at least two banners.
    ''' With no banners, and outside banner-only mode, the form shrinks to the area above the
    ''' browser.
    ''' </summary>
    Private Sub InitializeBannerSystem()
        Dim iIndex As Integer

        'remove all old links
        For Each oButton As RadioButton In oBannerPageLinks
            RemoveHandler oButton.CheckedChanged, AddressOf BannerChange
            RemoveHandler oButton.MouseEnter, AddressOf BannerIconMouseEnter
            RemoveHandler oButton.MouseLeave, AddressOf BannerIconMouseLeave
            Controls.Remove(oButton)
        Next

        ' For example, 30 items lose the last 5, indexes 25 to 29, so only the first 25 get
        ' buttons.
        If _BannerItems.Count > MaxBannerCount Then
            _BannerItems.RemoveRange(MaxBannerCount, _BannerItems.Count - MaxBannerCount)
        End If

        For Each oItem As WebAPI.Models.APIBannerItem In _BannerItems
            Dim oLink As New RadioButton

            With oLink
                ' The Banner records the item's position in the list, which the rotation timer
                ' uses as its index into oBannerPageLinks.
                .Tag = New Banner(iIndex) With {.Item = oItem}
                tipMain.SetToolTip(oLink, oItem.Title)

                'initialize some of the icon properties
                .Visible = False
                .Font = New Drawing.Font(Me.Font.Name, 8)
                .Appearance = Appearance.Button
                .BackColor = Color.FromArgb(205, 211, 217)
                .FlatStyle = FlatStyle.Flat
                .FlatAppearance.BorderColor = Color.Black
                .FlatAppearance.BorderSize = 1
                .FlatAppearance.CheckedBackColor = Color.FromArgb(86, 106, 123)
                .FlatAppearance.MouseOverBackColor = Color.FromArgb(184, 189, 195)
                .FlatAppearance.MouseDownBackColor = .FlatAppearance.CheckedBackColor
                .Size = New Size(IndicatorSize, IndicatorSize)
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
                .TextAlign = ContentAlignment.MiddleCenter
                oBannerPageLinks.Add(oLink)
                Controls.Add(oLink)

                'set up some events
                AddHandler .CheckedChanged, AddressOf BannerChange
                AddHandler .MouseEnter, AddressOf BannerIconMouseEnter
                AddHandler .MouseLeave, AddressOf BannerIconMouseLeave
            End With

            iIndex += 1
        Next

        'position the banner icons within the control
        PerformBannerLayout()

        If _BannerItems.Count > 0 Then
            ' Checking the button raises CheckedChanged, and that is what renders the first banner
            ' through BannerChange.
            oBannerPageLinks(0).Checked = True
            If _BannerItems.Count > 1 Then
                tmrBanner.Enabled = True
            End If
        Else
            If Not _IsBannerModeOnly Then
                Dim bUpdateAvailable As Boolean = sourceRequester.ProductVersion.CompareTo(_LatestVersion) < 0
                ' The height is cut to the top of the browser, so the empty banner area
                ' disappears. The width is set to 500 only when no update is offered. In that case
                ' the Close button, now labelled OK, is centred.
                Me.ClientSize = New Size(If(bUpdateAvailable, Me.ClientSize.Width, 500), webBanner.Top - 1)
                Me.CenterToScreen()
                cmdClose.Text = My.Resources.LabelOK
                If Not bUpdateAvailable Then
                    cmdClose.Left = Me.Width \ 2 - cmdClose.Width \ 2
                End If
                webBanner.Hide()
                pnlFooter.Hide()
                chkHideBanner.Hide()
            End If
        End If

        ' Banner-only mode fills the form with the browser and hides the version, expiry and close
        ' controls.
        If _IsBannerModeOnly Then
            webBanner.Dock = DockStyle.Fill
            webBanner.BringToFront()
            cmdClose.Hide()
            lblResults.Hide()
            lblCurrentVersion.Hide()
            lblExpiration.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Places the buttons right to left from the footer's right edge, with the last banner
    ''' rightmost. A single banner gets no visible button, because there is nothing to switch to.
    ''' </summary>
    Private Sub PerformBannerLayout()
        Dim iColumnIndex As Integer

        If oBannerPageLinks.Count > 1 Then
            For iIndex As Integer = oBannerPageLinks.Count - 1 To 0 Step -1
                iColumnIndex += 1
                Dim oButton As RadioButton = oBannerPageLinks(iIndex)
                oButton.Location = New Point(pnlFooter.Width - (DisableBrowserSounds * iColumnIndex), pnlFooter.Top + HorizontalPadding)
                oButton.Visible = True
                oButton.BringToFront()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears the install outputs, checks permission and the download URL, picks a file name that
    ''' is not in use, and starts an asynchronous download. The outcome arrives later in
    ''' DownloadFileCompleted. Exceptions clear the install path and are rethrown.
    ''' </summary>
    Private Sub DownloadLatestVersion()
        Try
            bIsAutoInstallEnabled = False
            _InstallFile = String.Empty
            _InstallArguments = String.Empty
            _InstallVerb = String.Empty

            'perform basic checks on the user and on the update URL
            If _IsDownloadEnabled Then
                If Not String.IsNullOrWhiteSpace(_DownloadLocation) Then
                    'define the default download and install file path
                    Dim sInstallFile As String
                    Dim sSuffix As String = String.Empty
                    Dim iCount As Integer

                    'prevent overwriting pre-existing setup file
                    Do
                        ' Candidate names in the internet cache folder are
                        ' ProductUpdate<version>.exe, then "... (1).exe", "... (2).exe" and so on.
                        ' A name is used once any existing file at that path has been deleted or
                        ' no file was there.
                        sInstallFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.InternetCache), sourceRequester.ProductName & "Update" & LatestVersion.ToString() & sSuffix & ".exe")
                        iCount += 1
                        sSuffix = " (" & iCount & ")"
                    Loop Until DeleteFileEx(sInstallFile, 5)

                    'build the HTTP GET client for download
                    oWebClient = New WebClient

                    'set the crentials for the request
                    oWebClient.UseDefaultCredentials = False
                    oWebClient.Credentials = _DownloadCredentials

                    'send the asynchronous GET request to the server
                    _InstallFile = sInstallFile
                    cmdDownloadInstall.Enabled = False
                    ' The install path is set before the call, because the completion handler
                    ' builds the log folder from it.
                    oWebClient.DownloadFileAsync(New Uri(_DownloadLocation), _InstallFile)
                    RaiseEvent DownloadStart()

                    ' The progress label and bar are shown only on the first attempt. During
                    ' retries they are still visible, because the completion handler does not hide
                    ' them while a retry is pending.
                    If iErrorRetryCount = 0 Then
                        lblDownloadProgress.Text = My.Resources.LabelProgressInitializeDownload
                        lblDownloadProgress.Show()
                        pgbDownload.Show()
                    End If

                    bIsAutoInstallEnabled = True
                    Cursor = Cursors.AppStarting
                Else
                    ShowMessage(Me, My.Resources.LabelInvalidDownloadLocation, My.Resources.FileNotFoundTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                ShowMessage(Me, My.Resources.LabelNotAuthorizedToDownload, My.Resources.AccessDenied, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmdDownloadInstall.Enabled = False
            End If
        Catch ex As Exception
            _InstallFile = String.Empty
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the file is absent or has been deleted. Otherwise it tries File.Delete up
    ''' to iRetryCount times and returns False if every attempt throws.
    ''' </summary>
    Private Function DeleteFileEx(ByVal sFile As String, ByVal iRetryCount As Integer) As Boolean
        Try
            Dim bSuccess As Boolean = True

            If File.Exists(sFile) Then
                bSuccess = False

                Do
                    Try
                        File.Delete(sFile)
                        iRetryCount = 0
                        bSuccess = True
                    Catch
                        ' Each failed delete uses up one attempt. A successful delete sets the
                        ' count to zero so the loop ends.
                        iRetryCount -= 1
                    End Try
                Loop Until iRetryCount <= 0
            End If

            Return bSuccess
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "Banner and Link Control Events"
    Private Sub NavIconMouseEnter(sender As Object, e As EventArgs)
        tmrBanner.Enabled = False
    End Sub

    Private Sub NavIconMouseLeave(sender As Object, e As EventArgs)
        tmrBanner.Enabled = (_BannerItems.Count > 1)
    End Sub

    ''' <summary>
    ''' Hovering over a banner button pauses rotation, so the user can choose without the selection
    ''' moving under the pointer.
    ''' </summary>
    Private Sub BannerIconMouseEnter(sender As Object, e As EventArgs)
        tmrBanner.Enabled = False
    End Sub

    Private Sub BannerIconMouseLeave(sender As Object, e As EventArgs)
        tmrBanner.Enabled = (_BannerItems.Count > 1)
    End Sub

    ''' <summary>
    ''' Runs on every CheckedChanged of a banner button, so it fires for the button being unchecked
    ''' as well as the one being checked. It updates the dismiss checkbox for the banner in that
    ''' button's Tag, and renders the banner when the browser is idle.
    ''' </summary>
    Private Sub BannerChange(sender As Object, e As EventArgs)
        Dim oLink As RadioButton = CType(sender, RadioButton)

        'hide all the links
        For Each oButton As RadioButton In oBannerPageLinks
            oButton.Text = String.Empty
        Next

        'update the banner HTML contents if the user actually clicked on the link
        If TypeOf oLink.Tag Is Banner Then
            Dim oBanner As Banner = CType(oLink.Tag, Banner)

            ' A zero value of the timer Tag, its state outside a tick, treats the change as a user
            ' choice. Rotation stops and the index follows the chosen banner.
            If Val(tmrBanner.Tag) = 0 Then
                tmrBanner.Enabled = False
                iCurrentBannerIndex = oBanner.Index
            End If

            ' The Tag is cleared before Checked is set, so the CheckedChanged handler ignores this
            ' programmatic change. It then gets the new banner's ID for the user's later clicks.
            chkHideBanner.Tag = String.Empty
            chkHideBanner.Checked = _DismissedBanners.Contains(oBanner.Item.ID)
            chkHideBanner.Tag = oBanner.Item.ID

            If oBanner.Item.IsDismissable Then
                ' The release-notes banner, whose ID equals the latest version, gets the
                ' suppress-update wording. Other dismissable banners get the dismiss wording.
                chkHideBanner.Text = If(LatestVersion IsNot Nothing AndAlso oBanner.Item.ID.Equals(LatestVersion.ToString()), My.Resources.LabelSuppressUpdate, My.Resources.LabelDismissBanner)
                chkHideBanner.Show()
            Else
                chkHideBanner.Hide()
            End If

            'prevent browser sounds and the dreaded <bgsound> tag from playing. 
            'Unfortunately, this will allow script as well, but if there are any HACKING based on this, then they would have to physically accept the banner item from a user.
            'This approach provides a better layer of protection than simply disabling scripting.
            If Not webBanner.IsBusy Then
                ' The feature is enabled only around the DocumentText assignment, then disabled
                ' again.
                CoInternetSetFeatureEnabled(DisableBrowserSounds, SetFeatureOnProcess, True)
                UpdateHtmlContents(oBanner.Item.Title, oBanner.Item.Message)
                CoInternetSetFeatureEnabled(DisableBrowserSounds, SetFeatureOnProcess, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the title and social-media placeholders in the template held in a text box, then
    ''' renders the template followed by the banner message HTML. The social-media markup comes from
    ''' that text box's Tag, and only for applications the requester flags, while others get the
    ''' placeholder removed.
    ''' </summary>
    Private Sub UpdateHtmlContents(title As String, message As String)
        Try
            Dim sHtmlTemplate As String = txtHeaderStringContents.Text
            sHtmlTemplate = sHtmlTemplate.Replace(BannerTitleKeyword, title)

            'only populate the social media links within certain Zalbevio applications via the link control Tag property
            If sourceRequester.IsZalbevioApp Then
                sHtmlTemplate = sHtmlTemplate.Replace(BannerSocialMediaKeyword, CStr(txtHeaderStringContents.Tag))
            Else
                sHtmlTemplate = sHtmlTemplate.Replace(BannerSocialMediaKeyword, String.Empty)
            End If

            webBanner.DocumentText = sHtmlTemplate & message
        Catch
            'There are rare occasions where the DocumentText fails, so let's not crash the application
        End Try
    End Sub

    ''' <summary>
    ''' Each tick either waits or moves on to the next banner. It waits while the browser is
    ''' loading, or while the mouse is between the browser top and the footer. Otherwise it checks
    ''' the next button and wraps to the first after the last.
    ''' </summary>
    Private Sub tmrBanner_Tick(sender As Object, e As EventArgs) Handles tmrBanner.Tick
        Try
            If webBanner.IsBusy Then Return
            Dim oPoint As Point = Me.PointToClient(MousePosition)

            If (oPoint.Y >= webBanner.Top AndAlso oPoint.Y <= pnlFooter.Top) AndAlso (oPoint.X >= 0 AndAlso oPoint.X <= Me.Width) Then 'mouse inside banner region
                ' Wait til mouse is away from banner to auto advance next item.
                tmrBanner.Enabled = False
                ' Disabling and re-enabling restarts the interval, so the banner gets a full delay
                ' after the mouse leaves.
                tmrBanner.Enabled = True
            Else
                iCurrentBannerIndex += 1
                ' tag signals that banner control is being programmatically changed, not manually changed by the user
                tmrBanner.Tag = True

                ' For example, with three banners, index 2 becomes 3, which is not less than 3, so
                ' the first button is checked and the index returns to 0.
                If iCurrentBannerIndex < _BannerItems.Count Then
                    oBannerPageLinks(iCurrentBannerIndex).Checked = True
                Else
                    oBannerPageLinks(0).Checked = True
                    iCurrentBannerIndex = 0
                End If
            End If
        Finally
            tmrBanner.Tag = False
        End Try
    End Sub
#End Region

End Class
