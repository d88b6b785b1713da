' A settings window that lists FTP sites from a configuration file in an owner-drawn list box and
' lets the user open a site's properties editor or a per-site context menu. HandleFormLoad fills
' the site and startup lists, refreshes the service state, selects the first site and sets the
' activate button text and tooltip from that site's Active flag, then selects the startup option
' and log-on account. Each site is looked up on demand by building a
' GVCFTPUtility13.FTPConfigManager from _configFilePath and the site ID, both for drawing and for
' every selection or menu action. The _pendingSiteId field links HandleReloadSites to
' HandleSiteSelectionChanged so that a chosen site is reselected after a reload. Each handler
' catches its own exceptions and shows them through
' MELTEDORException.clsException.DisplayException instead of letting them propagate.
Partial Friend NotInheritable Class FtpSiteConfigForm
    Inherits DevComponents.DotNetBar.Office2007Form

#Region "Controls"
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents ListContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ActivateButton As DevComponents.DotNetBar.ButtonX
    Friend WithEvents SiteListBox As System.Windows.Forms.ListBox
    Friend WithEvents LocalSystemRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CustomAccountRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AccountNameBox As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents DescriptionTextBox As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents ContextImages As System.Windows.Forms.ImageList
    Friend WithEvents ButtonTooltip As DevComponents.DotNetBar.SuperTooltip
    Friend WithEvents StartupComboBox As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents ApplyButton As DevComponents.DotNetBar.ButtonX
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents ServiceStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseButton As DevComponents.DotNetBar.ButtonX
    Friend WithEvents DropDownTooltip As DevComponents.DotNetBar.SuperTooltip
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
#End Region

#Region "Properties"
    ''' <summary>
    ''' Site ID to reselect after the list is reloaded. While it is non-empty, the selection handler
    ''' updates the activate button only when the selected site matches it (ignoring case), and then
    ''' clears it.
    ''' </summary>
    Private _pendingSiteId As String
    ''' <summary>
    ''' A new ConnectionPropertiesForm is created on each double-click and themed from the three
    ''' fields below before any item check is made.
    ''' </summary>
    Private _siteEditor As ConnectionPropertiesForm
    ''' <summary>
    ''' Set to True at load only when the dirty-config warning is put into MessageLabel.
    ''' </summary>
    Private _dirtyConfigShown As Boolean
    ''' <summary>
    ''' Passed together with a site ID to every FTPConfigManager this form builds.
    ''' </summary>
    Private _configFilePath As String
    ''' <summary>
    ''' Backing field for BaseColor. It is copied to the editor's ThemeBackcolor on double-click.
    ''' </summary>
    Private _siteBackColor As Color
    ''' <summary>
    ''' Backing field for AccentColor. It is copied to the editor's ThemeHeaderBackcolor on
    ''' double-click.
    ''' </summary>
    Private _siteForeColor As Color
    ''' <summary>
    ''' Copied to the editor's ButtonThemeColor on double-click.
    ''' </summary>
    Private _buttonTheme As AltaLia.clsPublic.ButtonTheme

    ''' <summary>
    ''' BaseColor is only stored here. It is applied to the presenter's BackColor in
    ''' HandleSiteListDoubleClick.
    ''' </summary>
    Public Property BaseColor() As Color
        Get
            Return _siteBackColor
        End Get
        Set(ByVal Value As Color)
            _siteBackColor = Value
        End Set
    End Property
    ''' <summary>
    ''' AccentColor is only stored here. It becomes the presenter's ForeColor in
    ''' HandleSiteListDoubleClick.
    ''' </summary>
    Public Property AccentColor() As Color
        Get
            Return _siteForeColor
        End Get
        Set(ByVal Value As Color)
            _siteForeColor = Value
        End Set
    End Property
    Public Property ButtonTheme() As AltaLia.clsPublic.ButtonTheme
        Get
            Return _buttonTheme
        End Get
        Set(ByVal Value As AltaLia.clsPublic.ButtonTheme)
            _buttonTheme = Value
        End Set
    End Property
    ''' <summary>
    ''' Passes straight through to TitleLabel.Font, so the form keeps no separate copy, and setting
    ''' it changes the label at once.
    ''' </summary>
    Public Property TitleFont() As Font
        Get
            Return TitleLabel.Font
        End Get
        Set(ByVal Value As Font)
            TitleLabel.Font = Value
        End Set
    End Property
    Public Property MessageFont() As Font
        Get
            Return MessageLabel.Font
        End Get
        Set(ByVal Value As Font)
            MessageLabel.Font = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets the strip's font. ServiceStatusLabel is given its own Font object at load, so it keeps
    ''' the form's font and does not inherit this value afterward.
    ''' </summary>
    Public Property StatusFont() As Font
        Get
            Return StatusBar.Font
        End Get
        Set(ByVal Value As Font)
            StatusBar.Font = Value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' The help file is opened only if it exists on disk. The topic ID is looked up in
    ''' Settings.HelpID under the name of the ControlPanel enum value.
    ''' </summary>
    Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        Try

            If (System.IO.File.Exists(AppHost.Settings.HelpFile)) Then

                ' Used as the topic when HelpID has no "ControlPanel" key. For example, an empty
                ' HelpID table opens the help file at topic "0".
                Dim hlpTopic As String = "0"
                If (AppHost.Settings.HelpID.Contains(AltaLia.clsPublic.HelpTopics.ControlPanel.ToString())) Then hlpTopic = CStr(AppHost.Settings.HelpID(AltaLia.clsPublic.HelpTopics.ControlPanel.ToString()))
                Help.ShowHelp(Me, AppHost.Settings.HelpFile, HelpNavigator.TopicId, hlpTopic)

            End If
        Catch ex As Exception

            Dim excep As New MELTEDORException.clsException
            excep.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)


        End Try

    End Sub

    ''' <summary>
    ''' Only re-reads the service state. The site list and its selection are left untouched.
    ''' </summary>
    Private Sub HandleRefreshRequested(ByVal sender As Object, ByVal e As System.EventArgs)

        RefreshServiceState()

    End Sub

    ''' <summary>
    ''' The list is rebound first and the pending site is reselected afterward, because a selection
    ''' made before LoadSiteList would be lost when the list is rebuilt.
    ''' </summary>
    Private Sub HandleReloadSites(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            LoadSiteList()
            If (Not String.IsNullOrEmpty(_pendingSiteId)) Then
                ' This selection change is what lets HandleSiteSelectionChanged match
                ' _pendingSiteId and clear it.
                Me.SiteListBox.SelectedValue = _pendingSiteId
            End If
            RefreshServiceState()
        Catch ex As Exception
            Dim excep As New MELTEDORException.clsException
            excep.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the startup sequence once. Any exception stops the remaining steps and is displayed
    ''' instead.
    ''' </summary>
    Private Sub HandleFormLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Set up the listbox so that it handles owner draw and also set the item size to the font size of the app.
            Me.SiteListBox.ItemHeight = Me.Font.Height
            Me.SiteListBox.DrawMode = Windows.Forms.DrawMode.OwnerDrawVariable

            'Fill site dropdown listbox
            LoadSiteList()

            'Fill startup options
            LoadStartupOptions()

            ' The label gets a new Font built from the form's family, size and style, so it
            ' matches the form's font even if the status strip uses another one.
            Me.ServiceStatusLabel.Font = New System.Drawing.Font(Me.Font.FontFamily, Me.Font.Size, Me.Font.Style)

            'Reset to not show warning
            Me.MessageLabel.Text = String.Empty

            ' Runs before the first-site block, which reads ServiceStatusLabel.ForeColor to decide
            ' whether to warn about a dirty configuration.
            RefreshServiceState()

            'check if this is first pass, if so verify the active option
            If (Me.SiteListBox.Items.Count > 0) Then
                ' Selecting the first site gives SelectedValue a value, which the FTPConfigManager
                ' below needs. With an empty list the whole block is skipped and the activate
                ' button keeps its designer text.
                Me.SiteListBox.SelectedIndex = 0
                Dim cfgMng As New GVCFTPUtility13.FTPConfigManager(Me._configFilePath, CStr(Me.SiteListBox.SelectedValue))
                Dim activeTips As New DevComponents.DotNetBar.SuperTooltipInfo

                'depending on active status, set activate option button
                If (cfgMng.Active = True) Then
                    Me.ActivateButton.Text = UiStrings.DISABLE_CONNECTION

                    activeTips.HeaderText = UiStrings.DISABLE_CONNECTION
                    activeTips.BodyText = UiStrings.DISABLE_CONNECTION_DESC
                Else
                    Me.ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION

                    activeTips.HeaderText = UiStrings.ACTIVATE_CONNECTION
                    activeTips.BodyText = UiStrings.ACTIVATE_CONNECTION_DESC
                End If

                Me.ButtonTooltip.SetSuperTooltip(Me.ActivateButton, activeTips)

                ' The dirty-config warning is shown only when the status label is DarkGreen. Any
                ' other colour leaves MessageLabel empty even if the configuration is dirty.
                If (Me.ServiceStatusLabel.ForeColor = Color.DarkGreen) Then

                    If (cfgMng.DirtyConfig) Then
                        Me.MessageLabel.Text = UiStrings.DIRTY_CONFIG_MSG
                        Me._dirtyConfigShown = True
                    End If

                End If
            End If

            'set up service startup option dropdown
            Dim startOption As Integer = GetServiceStartupOption()
            ' FullName has the form "Name, Version=..., Culture=..., PublicKeyToken=...". The text
            ' before the first comma plus a dot becomes the resource base-name prefix, so an
            ' assembly named X loads "X.resUIMessages".
            Dim resAssemblyStr As String = System.Reflection.Assembly.GetExecutingAssembly().FullName
            resAssemblyStr = resAssemblyStr.Substring(0, resAssemblyStr.IndexOf(","c)) & "."
            Dim resourceMessages As New System.Resources.ResourceManager(resAssemblyStr & "resUIMessages", System.Reflection.Assembly.GetExecutingAssembly())
            ' The enum value's name, upper-cased and passed through frmConnectionProperties.SpaceCamelCase, is the
            ' key into resUIMessages, and the looked-up text goes through DEC again before it is
            ' matched. FindStringExact returns -1 when no combo entry matches exactly, which
            ' leaves the startup dropdown with no selection.
            Dim startOptionValue As String = frmConnectionProperties.SpaceCamelCase(resourceMessages.GetString(frmConnectionProperties.SpaceCamelCase(CType(startOption, GVCFTPUtility13.FTPConfigManager.StartupOption).ToString().ToUpper)))
            Me.StartupComboBox.SelectedIndex = Me.StartupComboBox.FindStringExact(startOptionValue)

            'disable change service option button - has no current option
            Me.ApplyButton.Enabled = False

            'Select account information
            Dim logOnAsValue As String
            ' An empty result selects LocalSystem. Any other value picks a radio button by exact
            ' comparison below.
            logOnAsValue = GetServiceAccount()

            If (String.Compare(logOnAsValue, String.Empty) <> 0) Then

                ' String.Compare without an ignore-case flag is case-sensitive, so only the exact
                ' text "LocalSystem" checks this radio button. Every other account name, including
                ' "localsystem", is treated as a custom account.
                Me.LocalSystemRadio.Checked = String.Compare(logOnAsValue, "LocalSystem") = 0
                Me.CustomAccountRadio.Checked = (Me.LocalSystemRadio.Checked <> True)

                If (Me.CustomAccountRadio.Checked = True) Then
                    If (logOnAsValue.Contains("\")) Then
                        ' Keeps only the text after the first backslash. For example,
                        ' "CORP\ftpsvc" is shown as "ftpsvc".
                        logOnAsValue = logOnAsValue.Substring(logOnAsValue.IndexOf("\"c) + 1)
                    End If
                    Me.AccountNameBox.Text = logOnAsValue
                    Me.DescriptionTextBox.Text = String.Empty
                End If
            Else
                Me.LocalSystemRadio.Checked = True
                Me.CustomAccountRadio.Checked = False
                Me.DescriptionTextBox.Text = String.Empty
            End If

            Me.SiteListBox.Focus()

        Catch ex As Exception
            Dim excep As New MELTEDORException.clsException
            excep.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Draws one site row. Each call builds an FTPConfigManager from the row's SiteID column, so
    ''' the text is the site's Description from the config file, drawn in black when the site is
    ''' active and gray when it is not.
    ''' </summary>
    Private Sub HandleDrawSiteItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

        Try
            ' The fill colour used only for the selected row.
            Dim itemColor As Color = Color.Gold

            'make sure we got an item
            If (e.Index >= 0) Then

                'Retrieve item
                Dim ftpCfgMng As New GVCFTPUtility13.FTPConfigManager(Me._configFilePath, CStr(DirectCast(Me.SiteListBox.Items(e.Index), System.Data.DataRowView)("SiteID")))


                'Retrieve item text
                Dim itemStr As String = ftpCfgMng.Description
                ' Both branches below replace this value, so the text colour depends only on the
                ' site's Active flag and not on the selection state.
                Dim txtColor As Color = e.ForeColor

                If (ftpCfgMng.Active = True) Then
                    txtColor = Color.Black
                Else
                    txtColor = Color.Gray
                End If

                ' The default background is drawn first. For the selected row it is then covered
                ' by the gold fill.
                e.DrawBackground()

                'Paint Background
                If (e.Index = Me.SiteListBox.SelectedIndex) Then
                    Using fillBrush As New SolidBrush(itemColor), fillRegion As New Region(e.Bounds)
                        e.Graphics.FillRegion(fillBrush, fillRegion)
                    End Using
                Else
                    e.DrawBackground()
                End If

                'Paint Text
                Dim rf As RectangleF = e.Bounds
                ' NoClip lets long descriptions draw past the item rectangle instead of being cut
                ' at its edge.
                Using textBrush As New SolidBrush(txtColor), textFormat As New StringFormat(StringFormatFlags.NoClip)
                    e.Graphics.DrawString(itemStr, e.Font, textBrush, rf, textFormat)
                End Using

            End If
        Catch ex As Exception
            Dim excep As New MELTEDORException.clsException
            excep.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub HandlePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Layout is recomputed on every paint, so it tracks size and font changes without a
        ' separate resize handler.
        LayoutControls(e)
    End Sub

    ''' <summary>
    ''' Opens the properties editor through LoadSiteSettings(True, False), but only when the
    ''' double-click lands on a real item. On an empty list it warns instead.
    ''' </summary>
    Private Sub HandleSiteListDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Me._siteEditor = New ConnectionPropertiesForm
            Me._siteEditor.ThemeBackcolor = Me._siteBackColor
            Me._siteEditor.ThemeHeaderBackcolor = Me._siteForeColor
            Me._siteEditor.ButtonThemeColor = Me._buttonTheme

            ' If we have any items, we can check if one was clicked.
            ' Just double clicking on point outside of the range of items won't activate editing.
            If (SiteListBox.Items.Count > 0) Then

                'Lets get the index of the clicked item
                Dim index As Int32 = Me.SiteListBox.IndexFromPoint(New Point(e.X, e.Y))
                ' Used to ignore clicks below the last row. GetItemRectangle gives client
                ' coordinates, the same space as e.Y.
                Dim lastItemRect As Rectangle = Me.SiteListBox.GetItemRectangle(Me.SiteListBox.Items.Count - 1)

                'check if the clicked item lies outside the last item.
                If (index >= 0) Then
                    ' Example: with three rows 15 pixels high and no scrolling, the last row's
                    ' Bottom is 45. A double-click at Y = 50 is ignored, while one at Y = 40 opens
                    ' the editor.
                    If (e.Y <= lastItemRect.Bottom) Then
                        ' LoadSiteSettings needs a current selection. Without one the click is
                        ' consumed and nothing opens.
                        If (Me.SiteListBox.SelectedIndex >= 0) Then
                            LoadSiteSettings(True, False)
                        End If
                        Return
                    End If
                End If
            Else
                ' The result of the message box is not used. The box only tells the user that
                ' there are no sites.
                Dim msgReturn As MsgBoxResult = MsgBox(UiStrings.NO_SITES_EXIST_MSG, MsgBoxStyle.Exclamation, UiStrings.NO_SITES_EXIST_HDR)
            End If

        Catch ex As Exception
            Dim excep As New MELTEDORException.clsException
            excep.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            ' After the error is shown, LoadSiteSettings is called with both flags False.
            LoadSiteSettings(False, False)
        End Try

    End Sub

    ''' <summary>
    ''' A right click on a real item selects it and opens the context menu, with the activate entry
    ''' labelled from that site's Active flag. A left click only repaints the rows so the gold
    ''' highlight follows the new selection.
    ''' </summary>
    Private Sub HandleSiteListMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Try
            ' react to right clicks
            If (e.Button = Windows.Forms.MouseButtons.Right) Then

                If (SiteListBox.Items.Count > 0) Then

                    'Lets get the index of the clicked item
                    Dim index As Int32 = Me.SiteListBox.IndexFromPoint(New Point(e.X, e.Y))
                    Dim lastItemRect As Rectangle = Me.SiteListBox.GetItemRectangle(Me.SiteListBox.Items.Count - 1)

                    'check if the clicked item lies outside the last item.
                    If (index >= 0) Then

                        ' The same bounds check as the double-click handler applies here, so the
                        ' menu opens only over an actual item.
                        If (e.Y <= lastItemRect.Bottom) Then

                            'convert screen coordinates to control coordinates so context menu is spawned under the point clicked
                            Dim screenPnt As Point = Me.SiteListBox.PointToClient(System.Windows.Forms.Cursor.Position)

                            ' The selection is set before the FTPConfigManager is built, so
                            ' SelectedValue refers to the clicked row and not the previously
                            ' selected one.
                            Me.SiteListBox.SelectedIndex = index

                            Dim cfgMng As New GVCFTPUtility13.FTPConfigManager(Me._configFilePath, CStr(Me.SiteListBox.SelectedValue))

                            ' Menu items are found by name. If a name is missing, Items(key)
                            ' returns Nothing, and the image assignment throws into the catch
                            ' block, which displays the error and calls LoadSiteSettings(False,
                            ' False).
                            Me.ListContextMenu.Items("mniEdit").Image = Me.ContextImages.Images(0)
                            Me.ListContextMenu.Items("mniDelete").Image = Me.ContextImages.Images(1)
                            Me.ListContextMenu.Items("mniTestConnectivity").Image = Me.ContextImages.Images(4)

                            'depending on active status, set activate menu
                            If (cfgMng.Active = True) Then
                                ' Image 3 goes with the disable entry for an active site. Image 2
                                ' goes with the activate entry for an inactive site.
                                Me.ListContextMenu.Items("mniActivate").Text = UiStrings.DISABLE
                                Me.ListContextMenu.Items("mniActivate").Image = Me.ContextImages.Images(3)
                            Else
                                Me.ListContextMenu.Items("mniActivate").Text = UiStrings.ACTIVATE
                                Me.ListContextMenu.Items("mniActivate").Image = Me.ContextImages.Images(2)
                            End If

                            'correct the text due to the zoom
                            Me.ListContextMenu.Font = Me.Font
                            ' Opens the menu 10 pixels to the right of the cursor, in the list's
                            ' client coordinates.
                            Me.ListContextMenu.Show(Me.SiteListBox, screenPnt + New Size(10, 0))
                        End If
                        ' Reached for any valid index, even when the click was below the last row
                        ' and no menu was shown.
                        Return

                    End If
                End If

            ElseIf (e.Button = Windows.Forms.MouseButtons.Left) Then

                ' Repaints so that HandleDrawSiteItem moves the gold fill to the newly selected
                ' row.
                Me.SiteListBox.Refresh()

            End If

        Catch ex As Exception
            Dim excep As New MELTEDORException.clsException
            excep.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            LoadSiteSettings(False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the activate button and its tooltip in step with the selected site's Active flag. The
    ''' list is repainted on every call, including calls made while SelectedValue is not yet a
    ''' String.
    ''' </summary>
    Private Sub HandleSiteSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            'prevent changed value draw from being run before refresh list is finished
            'this can occur when refreshing the list also sends messages to the listbox
            If (TypeOf Me.SiteListBox.SelectedValue Is String) Then
                'see if draw should be forced

                If (String.IsNullOrEmpty(_pendingSiteId) = False) Then
                    ' The comparison ignores case. For example, pending "SiteA" matches a selected
                    ' "sitea", which then updates the button and clears the pending ID. A
                    ' different selection leaves both the button and the pending ID unchanged.
                    If (String.Compare(_pendingSiteId, CStr(Me.SiteListBox.SelectedValue), True) = 0) Then

                        Dim cfgMng As New GVCFTPUtility13.FTPConfigManager(Me._configFilePath, CStr(Me.SiteListBox.SelectedValue))
                        Dim activeTips As New DevComponents.DotNetBar.SuperTooltipInfo

                        'depending on active status, set activate option button
                        If (cfgMng.Active = True) Then
                            Me.ActivateButton.Text = UiStrings.DISABLE_CONNECTION

                            activeTips.HeaderText = UiStrings.DISABLE_CONNECTION
                            activeTips.BodyText = UiStrings.DISABLE_CONNECTION_DESC
                        Else
                            Me.ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION

                            activeTips.HeaderText = UiStrings.ACTIVATE_CONNECTION
                            activeTips.BodyText = UiStrings.ACTIVATE_CONNECTION_DESC
                        End If

                        Me.ButtonTooltip.SetSuperTooltip(Me.ActivateButton, activeTips)

                        'remove force item
                        _pendingSiteId = String.Empty
                    End If
                Else

                    ' When no site is pending, every selection change rebuilds the manager and
                    ' resets the button text and tooltip.
                    Dim cfgMng As New GVCFTPUtility13.FTPConfigManager(Me._configFilePath, CStr(Me.SiteListBox.SelectedValue))
                    Dim activeTips As New DevComponents.DotNetBar.SuperTooltipInfo

                    'depending on active status, set activate option button
                    If (cfgMng.Active = True) Then
                        Me.ActivateButton.Text = UiStrings.DISABLE_CONNECTION

                        activeTips.HeaderText = UiStrings.DISABLE_CONNECTION
                        activeTips.BodyText = UiStrings.DISABLE_CONNECTION_DESC
                    Else
                        Me.ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION

                        activeTips.HeaderText = UiStrings.ACTIVATE_CONNECTION
                        activeTips.BodyText = UiStrings.ACTIVATE_CONNECTION_DESC
                    End If

                    Me.ButtonTooltip.SetSuperTooltip(Me.ActivateButton, activeTips)
                End If

            End If

            'refresh list to update information
            Me.SiteListBox.Refresh()

        Catch ex As Exception
            Dim excep As New MELTEDORException.clsException
            excep.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try

    End Sub

    Private Sub HandleStartupSelectionCommitted(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The startup option is changed only when the user commits a choice in the dropdown, and
        ' not on every change of its selected index.
        ChangeStartupOption()
    End Sub

    Private Sub HandleMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This handler only closes the context menu, whichever menu item was clicked.
        CloseContextMenu()
    End Sub

#End Region

End Class
