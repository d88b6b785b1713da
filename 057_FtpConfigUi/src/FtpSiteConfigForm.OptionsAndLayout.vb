Imports DevComponents.DotNetBar
Imports MELTEDORException

Partial Friend NotInheritable Class FtpSiteConfigForm
	Inherits DevComponents.DotNetBar.Office2007Form

    Friend WithEvents OptionsGroup As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents NameLabel As Label
    Friend WithEvents DescriptionLabel As Label
    Friend WithEvents StartupLabel As Label

    '' ====================================================================================================
    '' NAME: PositionTooltip
    '' PURPOSE: Shows the tool tip beside the cursor only when a site is selected and the context menu is hidden
    ''
    Private Sub PositionTooltip(ByVal eventSender As System.Object, ByVal eventArgs As DevComponents.DotNetBar.SuperTooltipEventArgs)

        Try
            ' Cancels the tip when GetSelectedSiteId returns a negative value or while the context
            ' menu is open, so tip and menu never show together.
            eventArgs.Cancel = Not ((GetSelectedSiteId(SiteListBox) >= 0) AndAlso (Not ListContextMenu.Visible))
            If Not eventArgs.Cancel Then
                ' Places the tip 15 px right of and 10 px below the pointer, e.g. cursor (200,
                ' 300) gives (215, 310).
                eventArgs.Location = Cursor.Position + New System.Drawing.Size(15, 10)
            End If
        Catch ex As Exception
        End Try
    End Sub

    '' ====================================================================================================
    '' NAME:    LoadStartupOptions
    '' PURPOSE: Populates the startup options
    ''
    Private Sub LoadStartupOptions()
        Try
            ' The combo lists the StartupOption enum; ApplySelectedOption later converts each
            ' chosen item's Tag to Integer.
            frmConnectionProperties.PopulateEnumCombo(GetType(GVCFTPUtility13.FTPConfigManager.StartupOption), StartupComboBox)
        Catch ex As Exception
            ' Failures are shown in the shared exception dialog instead of being raised to the
            ' caller.
            Dim oException As New MELTEDORException.clsException
            oException.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try
    End Sub

    '' ====================================================================================================
    '' NAME: ToggleApplyButton
    '' PURPOSE: Enables the Apply button
    ''
    Private Sub ToggleApplyButton(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Any option change offers Apply, however many changes come in a row.
        ApplyButton.Enabled = True
    End Sub


    '' ====================================================================================================
    '' NAME: ApplySelectedOption
    '' PURPOSE: Applies the selected startup type
    ''
    Private Sub ApplySelectedOption(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Needs a selected ComboItem whose Tag converts to Integer; with no selection, reading Tag
        ' throws.
        ChangeStartupType(CInt(DirectCast(StartupComboBox.SelectedItem, DevComponents.Editors.ComboItem).Tag))
        ' Disabled after applying so the same choice is not sent again until the button is enabled
        ' once more.
        ApplyButton.Enabled = False
    End Sub

    ''' <summary>
    ''' Clear the description text box
    ''' </summary>
    ''' <param name="eventSender">Sender object</param>
    ''' <param name="eventArgs">Event args</param>
    Private Sub ClearDescription(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        DescriptionTextBox.Text = String.Empty
    End Sub

    Private Sub CloseForm(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    '' ====================================================================================================
    '' NAME: LayoutControls
    '' PURPOSE: Sizes and positions the controls once
    ''
    Private Sub LayoutControls(ByVal eventArgs As System.Windows.Forms.PaintEventArgs)
        ' Runs on the first paint only; later paints keep the sizes and positions set here.
        If Not _isInitialized Then
			Dim repos As MELTEDORRepositionControls.MELTEDORRepositionControls = New MELTEDORRepositionControls.MELTEDORRepositionControls()

			' Sizing runs before positioning, so each box is placed beside its label at the
			' label's new size.
			repos.ControlAutoSize(eventArgs, New System.Windows.Forms.Control() {OptionsGroup, NameLabel, DescriptionLabel, AutoRestartCheck, EnableStartupCheck, LogMessagesCheckBox, LocalSystemRadio, CustomAccountRadio, StartupLabel, StartupComboBox}, 100)

			repos.ControlPositionRight(eventArgs, NameLabel, AccountNameBox, Nothing, True, 3, False)
            repos.ControlPositionRight(eventArgs, DescriptionLabel, DescriptionTextBox, Nothing, True, 3, False)

			' Aligns both boxes to one left edge after each was placed beside its own label.
			repos.ControlAlignLeft(New System.Windows.Forms.Control() {AccountNameBox, DescriptionTextBox}, True)
			' Set only after every step above has completed.
			_isInitialized = True
		End If
	End Sub

    Private Delegate Function GetSelectedSiteIdDelegate(ByVal oListBox As ListBox) As Short

End Class
