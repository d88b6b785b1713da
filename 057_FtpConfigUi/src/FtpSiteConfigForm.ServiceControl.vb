' Starts, stops and reports on the installed Windows service named "Remark FTP Utility" from the
' site configuration form, and handles the keyboard shortcuts of the site list. StartService,
' StopService and RefreshServiceState each find the service by scanning
' ServiceController.GetServices with IsTargetService as the Array.Find predicate. The start and
' stop paths disable the form, wait up to 20 seconds for the target status, and re-enable the form
' in Finally blocks. StartService and StopService set _isServiceRunning only after a confirmed
' state change, and RefreshServiceState derives the same flag from the live status. Exceptions not
' handled locally are passed to clsException.DisplayException and do not propagate to the caller.
Imports System.ServiceProcess
Imports Zalbevio.Remark.Transport

Partial Friend NotInheritable Class FtpSiteConfigForm
    Inherits DevComponents.DotNetBar.Office2007Form

    Private _isInitialized As Boolean

    ''' <summary>
    ''' Both this tooltip and ButtonTooltip are hidden at the start of every key press in
    ''' SiteListKeyDown, and again just before the context menu opens.
    ''' </summary>
    Friend WithEvents ContextTooltip As DevComponents.DotNetBar.SuperTooltip
    ''' <summary>
    ''' RefreshServiceState sets this button's caption, enabled state and tooltip from the service
    ''' status; it is disabled only when the service is not installed.
    ''' </summary>
    Friend WithEvents ServiceToggleButton As DevComponents.DotNetBar.ButtonX

#Region "   Methods"

    ''' <summary>
    ''' Starts the service only when at least one site is listed and the service is neither Running
    ''' nor Paused; states such as StartPending fall through to a start attempt. Before starting,
    ''' the logon account is made to match the radio selection. When writeEventLog is True, a
    ''' successful start also writes an informational Application log entry with event id 1900.
    ''' </summary>
    Private Sub StartService(ByVal writeEventLog As Boolean)
        Try
            If (Me.SiteListBox.Items.Count > 0) Then
                Dim services As ServiceController() = ServiceController.GetServices()
                ' Array.Find returns Nothing when no installed service matches, which leads to the
                ' not-installed message below.
                Dim service As ServiceController = Array.Find(Of ServiceController)(services, New Predicate(Of ServiceController)(AddressOf Me.IsTargetService))
                If (Not service Is Nothing) Then
                    If Not service.Status = ServiceControllerStatus.Running _
                            AndAlso Not service.Status = ServiceControllerStatus.Paused Then
                        Me.ServiceStatusLabel.ForeColor = Color.Black
                        Me.ServiceStatusLabel.Text = UiStrings.STARTING_MSG
                        ' The form stays disabled while the start and wait run; both the inner and
                        ' outer Finally blocks turn it back on, whatever the outcome.
                        Me.Enabled = False
                        If Me.LocalSystemRadio.Checked Then
                            ' LocalSystem is applied with an empty second argument, and both text
                            ' boxes are cleared so the old custom values are not reused later.
                            Me.ChangeServiceAccount("LocalSystem", String.Empty)
                            Me.AccountNameBox.Text = String.Empty
                            Me.DescriptionTextBox.Text = String.Empty
                        Else
                            Dim accountName As String = Me.GetServiceAccount()
                            ' Any text in DescriptionTextBox forces an account change. Otherwise
                            ' the account is changed only when the typed name matches neither the
                            ' full current account nor the part after its first backslash,
                            ' compared without case.
                            Dim changeAccount As Boolean = Not String.IsNullOrEmpty(Me.DescriptionTextBox.Text)
                            If Not changeAccount Then
                                ' CBool(0) is False and CBool(1) is True, so a match keeps the
                                ' account. Example: current "CORP\ftpsvc" with the box holding
                                ' "FTPSVC" matches the suffix, so there is no change, while
                                ' "other" causes one. IIf evaluates both branches, so Substring
                                ' runs even with no backslash; IndexOf then returns -1 and
                                ' Substring(0) yields the whole string.
                                changeAccount = CBool(If(String.Compare(Me.AccountNameBox.Text, accountName, True) = 0 _
                                                            OrElse Not CBool(IIf(accountName.Contains("\"), _
                                                                                String.Compare(Me.AccountNameBox.Text, accountName.Substring(accountName.IndexOf("\"c) + 1), True) <> 0, _
                                                                                True)), 0, 1))
                            End If

                            If changeAccount Then
                                Me.ChangeServiceAccount(Me.AccountNameBox.Text, Me.DescriptionTextBox.Text)
                            End If
                            ' The account is read back after any change. The radio is switched to
                            ' LocalSystem only if the service now reports exactly "LocalSystem";
                            ' this comparison is case-sensitive.
                            accountName = Me.GetServiceAccount()
                            If String.Compare(accountName, "LocalSystem") = 0 Then
                                Me.LocalSystemRadio.Checked = True
                            End If
                        End If

                        Try
                            service.Start()
                            ' WaitForStatus throws System.ServiceProcess.TimeoutException when
                            ' Running is not reached within 20 seconds; that exception is caught
                            ' by the outer handler, not the inner one.
                            service.WaitForStatus(ServiceControllerStatus.Running, New TimeSpan(0, 0, 20))
                            If service.Status = ServiceControllerStatus.Running Then
                                If writeEventLog Then
                                    ' The entry is written under the source "Remark FTP Utility"
                                    ' on the local machine. The log object is disposed straight
                                    ' after the single write.
                                    Dim eventLog As New EventLog("Application", My.Computer.Name, "Remark FTP Utility")
                                    eventLog.WriteEntry(UiStrings.START_SUCCESS_SUFFIX, EventLogEntryType.Information, 1900)
                                    eventLog.Dispose()
                                End If

                                Dim result As MsgBoxResult = MsgBox("Remark FTP Utility" & Space(1) & UiStrings.START_SUCCESS_SUFFIX,
                                                                    MsgBoxStyle.Information,
                                                                    UiStrings.START_SUCCESS_HEADER)

                                Me.DescriptionTextBox.Text = String.Empty
                                Me.MessageLabel.Text = String.Empty
                                ' Only the flag is updated here; the status label and buttons keep
                                ' the "starting" state until RefreshServiceState runs.
                                Me._isServiceRunning = True

                            Else
                                ' The Short literal 20S is the same 20-second value used for the
                                ' wait, supplied as the format argument.
                                Dim result As MsgBoxResult = MsgBox("Remark FTP Utility" & String.Format(UiStrings.START_FAIL_SUFFIX, 20S) _
                                                                    , MsgBoxStyle.Critical, UiStrings.START_FAIL_HEADER)
                                Me.Enabled = True
                            End If
                        Catch ex As System.InvalidOperationException
                            ' InvalidOperationException from Start is reported with the outer and
                            ' inner messages. A full stop is appended to the inner message when it
                            ' lacks one, followed by the administrator-rights note; this branch
                            ' also replaces COMPUTER_DOT with THIS_COMPUTER.
                            If ex.Message.Contains(UiStrings.COMPUTER_DOT) Then
                                MsgBox(ex.Message.Replace(UiStrings.COMPUTER_DOT, UiStrings.THIS_COMPUTER) & vbNewLine & vbNewLine _
                                        & ex.InnerException.Message _
                                        & CStr(IIf(ex.InnerException.Message.EndsWith("."), _
                                                String.Empty _
                                                , "."c)) _
                                        & vbNewLine & vbNewLine & UiStrings.ADMIN_RIGHTS_REQUIRED, MsgBoxStyle.Critical, UiStrings.START_FAIL_HEADER)
                            Else
                                Dim result As MsgBoxResult = MsgBox(ex.Message _
                                                                    & vbNewLine & vbNewLine _
                                                                    & ex.InnerException.Message _
                                                                    & CStr(IIf(ex.InnerException.Message.EndsWith("."), _
                                                                            String.Empty _
                                                                            , "."c)) _
                                                                    & vbNewLine & vbNewLine & UiStrings.ADMIN_RIGHTS_REQUIRED, MsgBoxStyle.Critical, UiStrings.START_FAIL_HEADER)
                            End If
                        Finally
                            Me.Enabled = True
                        End Try
                    Else
                        ' Reached for both Running and Paused, since either counts as already
                        ' started.
                        MsgBox("Remark FTP Utility" & UiStrings.ALREADY_RUNNING, MsgBoxStyle.Critical, UiStrings.START_FAIL_HEADER)
                    End If

                Else
                    MsgBox("Remark FTP Utility" & UiStrings.NOT_INSTALLED, MsgBoxStyle.Critical, UiStrings.START_FAIL_HEADER)
                End If
            Else
                ' With no sites configured the service is never touched; only a warning is shown.
                Dim result As MsgBoxResult = MsgBox(UiStrings.NO_SITES_SETUP_MSG, MsgBoxStyle.Exclamation, UiStrings.NO_SITES_SETUP_HDR)
            End If
        Catch ex As System.ServiceProcess.TimeoutException
            ' A timeout also shows the administrator-rights note, unlike the in-time failure
            ' message above.
            Dim result As MsgBoxResult = MsgBox("Remark FTP Utility" & String.Format(UiStrings.START_FAIL_SUFFIX, 20S) & vbNewLine & vbNewLine & UiStrings.ADMIN_RIGHTS_REQUIRED _
                                                , MsgBoxStyle.Critical _
                                                , UiStrings.START_FAIL_HEADER)
            Me.Enabled = True
        Catch ex As Exception
            ' Any other failure, including ones from GetServices or the account change, is shown
            ' through the shared exception dialog instead of being rethrown.
            Dim exceptionHandler As New MELTEDORException.clsException
            With exceptionHandler
                .DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            End With
        Finally
            ' Runs on every path, including the early message-only exits, so the form always ends
            ' up enabled and repainted.
            Me.Enabled = True
            Me.Refresh()
        End Try

    End Sub

    ''' <summary>
    ''' Stops the service whenever it is not already Stopped and reports CanStop, so pending states
    ''' also get a stop attempt. Unlike StartService, no site-count check is made. When CanStop is
    ''' False the method shows nothing and only re-enables and repaints the form.
    ''' </summary>
    Private Sub StopService(ByVal writeEventLog As Boolean)
        Try
            Dim services As ServiceController() = ServiceController.GetServices()
            Dim service As ServiceController = Array.Find(Of ServiceController)(services, New Predicate(Of ServiceController)(AddressOf Me.IsTargetService))
            If Not service Is Nothing Then
                If Not service.Status = ServiceControllerStatus.Stopped Then
                    If service.CanStop Then
                        Me.ServiceStatusLabel.ForeColor = Color.Black
                        Me.ServiceStatusLabel.Text = UiStrings.STOPPING_MSG
                        Me.Enabled = False
                        Try
                            service.Stop()
                            service.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 20))
                            If service.Status = ServiceControllerStatus.Stopped Then
                                ' The success box is modal, so the optional event-log entry is
                                ' written only after the user dismisses it, the reverse of the
                                ' order in StartService.
                                MsgBox("Remark FTP Utility" & Space(1) & _
                                            String.Format(UiStrings.STOP_SUCCESS_SUFFIX, _
                                                            20S) _
                                        , MsgBoxStyle.Information, UiStrings.STOP_SUCCESS_HEADER)
                                If writeEventLog Then
                                    Dim eventLog As New EventLog("Application", My.Computer.Name, "Remark FTP Utility")
                                    eventLog.WriteEntry(UiStrings.STOP_SUCCESS_SUFFIX, EventLogEntryType.Information, 1900)
                                    eventLog.Dispose()
                                End If

                                Me.MessageLabel.Text = String.Empty
                                ' Both flags are reset only after a confirmed stop; a failed or
                                ' timed-out stop leaves them unchanged.
                                Me._dirtyConfigShown = False
                                Me._isServiceRunning = False
                            Else
                                Dim result As MsgBoxResult = MsgBox("Remark FTP Utility" & String.Format(UiStrings.STOP_FAIL_SUFFIX, 20S), _
                                                                    MsgBoxStyle.Critical, UiStrings.STOP_FAIL_HEADER)
                                Me.Enabled = True

                            End If
                        Catch ex As System.InvalidOperationException
                            ' This message appends the inner exception text as it is, without the
                            ' full-stop handling or the COMPUTER_DOT replacement done when
                            ' starting.
                            Dim result As MsgBoxResult = MsgBox(ex.Message _
                                                                & vbNewLine & vbNewLine _
                                                                & ex.InnerException.Message & vbNewLine _
                                                                & vbNewLine & UiStrings.ADMIN_RIGHTS_REQUIRED, MsgBoxStyle.Critical, UiStrings.STOP_FAIL_HEADER)
                        End Try
                    End If
                Else
                    ' Reached only when the status is exactly Stopped.
                    Dim result As MsgBoxResult = MsgBox("Remark FTP Utility" & UiStrings.ALREADY_STOPPED, MsgBoxStyle.Critical, UiStrings.STOP_FAIL_HEADER)
                End If
            Else
                Dim result As MsgBoxResult = MsgBox("Remark FTP Utility" & UiStrings.NOT_INSTALLED, MsgBoxStyle.Critical, UiStrings.STOP_FAIL_HEADER)
            End If
        Catch ex As Exception
            Dim exceptionHandler As New MELTEDORException.clsException
            With exceptionHandler
                .DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            End With
        Finally
            Me.Enabled = True
            Me.Refresh()
        End Try

    End Sub

    ''' <summary>
    ''' Matches on ServiceName, not the display name, and ignores case. A Nothing entry yields
    ''' False, so Array.Find returns the first matching service, if any.
    ''' </summary>
    Private Function IsTargetService(ByVal service As ServiceController) As Boolean
        If Not service Is Nothing _
            AndAlso String.Compare(service.ServiceName, "Remark FTP Utility", True) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps the live service status onto the status label colour and text, the account controls,
    ''' the toggle button caption and tooltip, and _isServiceRunning. Only Running, Paused and
    ''' Stopped are matched; for pending states no Case applies, so the controls keep their previous
    ''' settings.
    ''' </summary>
    Private Sub RefreshServiceState()
        Try
            Dim services As ServiceController() = ServiceController.GetServices()
            Dim service As ServiceController = Array.Find(Of ServiceController)(services, New Predicate(Of ServiceController)(AddressOf Me.IsTargetService))

            If Not service Is Nothing Then
                Dim tooltipInfo As New DevComponents.DotNetBar.SuperTooltipInfo
                ' For pending states the empty SuperTooltipInfo created above still replaces the
                ' button tooltip at the end of this block.
                Select Case service.Status
                    Case ServiceControllerStatus.Running
                        Me.ServiceStatusLabel.ForeColor = Color.DarkGreen
                        Me.ServiceStatusLabel.Text = UiStrings.SERVICE_RUNNING
                        Me.LocalSystemRadio.Enabled = False
                        Me.CustomAccountRadio.Enabled = False
                        Me.AccountNameBox.Enabled = False
                        Me.DescriptionTextBox.Enabled = False
                        Me.ServiceToggleButton.Text = UiStrings.STOP_SERVICE
                        Me.ServiceToggleButton.Enabled = True
                        tooltipInfo.HeaderText = UiStrings.STOP_SERVICE
                        tooltipInfo.BodyText = UiStrings.STOP_SERVICE_DESC
                        Me._isServiceRunning = True
                    ' While paused, the button offers Stop and the account controls stay locked,
                    ' yet _isServiceRunning is False.
                    Case ServiceControllerStatus.Paused
                        Me.ServiceStatusLabel.ForeColor = Color.OrangeRed
                        Me.ServiceStatusLabel.Text = UiStrings.SERVICE_PAUSED
                        Me.LocalSystemRadio.Enabled = False
                        Me.CustomAccountRadio.Enabled = False
                        Me.AccountNameBox.Enabled = False
                        Me.DescriptionTextBox.Enabled = False
                        Me.ServiceToggleButton.Text = UiStrings.STOP_SERVICE
                        Me.ServiceToggleButton.Enabled = True
                        tooltipInfo.HeaderText = UiStrings.STOP_SERVICE
                        tooltipInfo.BodyText = UiStrings.STOP_SERVICE_DESC
                        Me._isServiceRunning = False
                    Case ServiceControllerStatus.Stopped
                        Me.ServiceStatusLabel.ForeColor = Color.Red
                        Me.ServiceStatusLabel.Text = UiStrings.SERVICE_STOPPED
                        Me.LocalSystemRadio.Enabled = True
                        Me.CustomAccountRadio.Enabled = True
                        ' When stopped, the account name and description boxes are editable only
                        ' while the custom-account radio is selected; the radios themselves are
                        ' always enabled.
                        Me.AccountNameBox.Enabled = Me.CustomAccountRadio.Checked
                        Me.DescriptionTextBox.Enabled = Me.CustomAccountRadio.Checked
                        Me.ServiceToggleButton.Text = UiStrings.START_SERVICE
                        Me.ServiceToggleButton.Enabled = True
                        tooltipInfo.HeaderText = UiStrings.START_SERVICE
                        tooltipInfo.BodyText = UiStrings.START_SERVICE_DESC
                        Me._isServiceRunning = False
                End Select
                Me.ButtonTooltip.SetSuperTooltip(Me.ServiceToggleButton, tooltipInfo)

            Else
                ' When the service is not installed, every account control and the toggle button
                ' are disabled. The button tooltip is left as it was.
                Me.ServiceStatusLabel.ForeColor = Color.Red
                Me.ServiceStatusLabel.Text = UiStrings.SERVICE_NOT_INSTALLED
                Me.LocalSystemRadio.Enabled = False
                Me.CustomAccountRadio.Enabled = False
                Me.AccountNameBox.Enabled = False
                Me.DescriptionTextBox.Enabled = False
                Me.ServiceToggleButton.Text = UiStrings.START_SERVICE
                Me.ServiceToggleButton.Enabled = False
                Me._isServiceRunning = False
            End If

        Catch ex As Exception
            Dim exceptionHandler As New MELTEDORException.clsException
            With exceptionHandler
                .DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            End With
        End Try

    End Sub

    ''' <summary>
    ''' Handles four keys on the site list after hiding any visible tooltip. Enter opens a newly
    ''' themed ConnectionPropertiesForm for the selected site. F5 reloads the list, selects the
    ''' first site and sets the activate button from that site's Active flag. Delete removes the
    ''' selected site, and the Apps key opens the context menu at the selected item. Other keys do
    ''' nothing.
    ''' </summary>
    Private Sub SiteListKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim configManager As FTPConfigManager
        Dim tooltipInfo As DevComponents.DotNetBar.SuperTooltipInfo
        Dim menuConfigManager As FTPConfigManager
        Dim itemBounds As Rectangle
        Try
            If Me.ButtonTooltip.IsTooltipVisible Then
                Me.ButtonTooltip.HideTooltip()
            End If
            If Me.ContextTooltip.IsTooltipVisible Then
                Me.ContextTooltip.HideTooltip()
            End If

            Select Case e.KeyCode
                Case Keys.Enter
                    ' An empty list makes Enter do nothing; a non-empty list without a selection
                    ' shows a warning instead.
                    If (Me.SiteListBox.Items.Count > 0) Then
                        If Me.SiteListBox.SelectedIndex >= 0 Then
                            Me._siteEditor = New ConnectionPropertiesForm
                            Me._siteEditor.ThemeBackcolor = Me._siteBackColor
                            Me._siteEditor.ThemeHeaderBackcolor = Me._siteForeColor
                            Me._siteEditor.ButtonThemeColor = Me._buttonTheme
                            ' The editor's theme colours and button theme are set before
                            ' LoadSiteSettings runs, so they are already in place when it loads.
                            Me.LoadSiteSettings(True, False)
                        Else
                            Dim result As MsgBoxResult = MsgBox(UiStrings.NO_SITE_SELECTED_MSG, _
                                                                MsgBoxStyle.Exclamation, UiStrings.NO_SITE_SELECTED_HDR)
                        End If
                    End If
                Case Keys.F5
                    Me.LoadSiteList()
                    If (Me.SiteListBox.Items.Count > 0) Then
                        ' After a reload the first site is always selected, so the activate button
                        ' below reflects that site and not the one selected before.
                        Me.SiteListBox.SelectedIndex = 0
                        configManager = New FTPConfigManager(Me._configFilePath, CStr(Me.SiteListBox.SelectedValue))

                        configManager = New FTPConfigManager(Me._configFilePath, CStr(Me.SiteListBox.SelectedValue))
                        tooltipInfo = New DevComponents.DotNetBar.SuperTooltipInfo
                        ' An active site gets Disable as its caption and tooltip, and an inactive
                        ' one gets Activate.
                        If configManager.Active Then
                            Me.ActivateButton.Text = UiStrings.DISABLE_CONNECTION
                            tooltipInfo.HeaderText = UiStrings.DISABLE_CONNECTION
                            tooltipInfo.BodyText = UiStrings.DISABLE_CONNECTION_DESC
                        Else

                            Me.ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION
                            tooltipInfo.HeaderText = UiStrings.ACTIVATE_CONNECTION
                            tooltipInfo.BodyText = UiStrings.ACTIVATE_CONNECTION_DESC
                        End If
                        Me.ButtonTooltip.SetSuperTooltip(Me.ActivateButton, tooltipInfo)
                    End If
                Case Keys.Delete
                    If (Me.SiteListBox.Items.Count > 0) Then
                        If Me.SiteListBox.SelectedIndex >= 0 Then
                            Me.DeleteSite(CStr(Me.SiteListBox.SelectedValue))
                        End If
                    End If
                Case Keys.Apps
                    If (Me.SiteListBox.Items.Count > 0) Then
                        ' The menu opens from the keyboard only while the list has focus and has a
                        ' selection.
                        If Me.SiteListBox.Focused Then
                            If Me.SiteListBox.SelectedIndex >= 0 Then
                                itemBounds = Me.SiteListBox.GetItemRectangle(Me.SiteListBox.SelectedIndex)
                                menuConfigManager = New FTPConfigManager(Me._configFilePath, CStr(Me.SiteListBox.SelectedValue))

                                ' Images are taken by fixed index from ContextImages: 0 edit, 1
                                ' delete, 4 test, and 3 or 2 for the activate item depending on
                                ' whether the site is active.
                                Me.ListContextMenu.Items("mniEdit").Image = Me.ContextImages.Images(0)
                                Me.ListContextMenu.Items("mniDelete").Image = Me.ContextImages.Images(1)
                                Me.ListContextMenu.Items("mniTestConnectivity").Image = Me.ContextImages.Images(4)
                                If menuConfigManager.Active Then
                                    Me.ListContextMenu.Items("mniActivate").Text = UiStrings.DISABLE
                                    Me.ListContextMenu.Items("mniActivate").Image = Me.ContextImages.Images(3)
                                Else
                                    Me.ListContextMenu.Items("mniActivate").Text = UiStrings.ACTIVATE
                                    Me.ListContextMenu.Items("mniActivate").Image = Me.ContextImages.Images(2)

                                End If
                                Me.ListContextMenu.Font = Me.Font
                                If Me.ContextTooltip.IsTooltipVisible Then
                                    Me.ContextTooltip.HideTooltip()
                                End If
                                If Me.ButtonTooltip.IsTooltipVisible Then
                                    Me.ButtonTooltip.HideTooltip()
                                End If
                                ' The point is relative to the list box. Example: an item at Top
                                ' 34, Width 200, Height 17 gives X = 200 / 8 = 25 and Y = 34 +
                                ' CInt(8.5) = 34 + 8 = 42, because CInt rounds halves to even.
                                Me.ListContextMenu.Show(Me.SiteListBox, New Point(CInt(itemBounds.Width / 8), itemBounds.Top + CInt(itemBounds.Height / 2)))

                            End If
                        End If
                    End If

            End Select


        Catch ex As Exception
            ' Errors from loading, deleting or building the menu are shown through the shared
            ' exception dialog, so the key press does not crash the form.
            Dim exceptionHandler As New MELTEDORException.clsException
            With exceptionHandler
                .DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            End With
        End Try
    End Sub

#End Region

End Class
