Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Transport

Partial Friend NotInheritable Class FtpSiteConfigForm
    Inherits DevComponents.DotNetBar.Office2007Form

    ''' <summary>
    ''' Container for designer components; Dispose releases it only when disposing is True and it
    ''' was created.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents pbxIcon1 As System.Windows.Forms.PictureBox
    Friend WithEvents pbxIcon2 As System.Windows.Forms.PictureBox
    Friend WithEvents pbxIcon3 As System.Windows.Forms.PictureBox
    Friend WithEvents lblSubHeader As System.Windows.Forms.Label
    Friend WithEvents gpnConnections As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents gpnServiceControl As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents gpnStartupOptions As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents gpnLoggingOptions As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
    Friend WithEvents cmdAddFTPSite As DevComponents.DotNetBar.ButtonX
    Friend WithEvents mniEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniActivate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mniTestConnectivity As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblServiceStatusHeader As System.Windows.Forms.ToolStripStatusLabel

    ''' <summary>
    ''' Lays the form out and joins the handlers to their controls: the site buttons (the designer
    ''' names cmdDeleteFTPSite NewSiteButton and cmdTestConnection DeleteSiteButton), the list, the
    ''' service, startup and logging controls and the list's context menu.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The settings file path is read once here, and every handler below reads and writes that
        ' same path.
        _configFilePath = frmConnectionProperties.ConfigFile
        AddHandler Load, AddressOf HandleFormLoad
        AddHandler HelpRequested, AddressOf HandleHelpRequested
        ' Each time the form is activated, the site list is reloaded from the settings file.
        AddHandler Activated, AddressOf HandleReloadSites
        AddHandler Paint, AddressOf HandlePaint
        AddHandler ServiceStatusLabel.Click, AddressOf HandleRefreshRequested
        AddHandler CustomAccountRadio.CheckedChanged, AddressOf HandleRefreshRequested
        AddHandler SiteListBox.DrawItem, AddressOf HandleDrawSiteItem
        AddHandler SiteListBox.MouseDoubleClick, AddressOf HandleSiteListDoubleClick
        AddHandler SiteListBox.MouseDown, AddressOf HandleSiteListMouseDown
        AddHandler SiteListBox.SelectedIndexChanged, AddressOf HandleSiteSelectionChanged
        AddHandler SiteListBox.KeyDown, AddressOf SiteListKeyDown
        AddHandler ContextTooltip.BeforeTooltipDisplay, AddressOf PositionTooltip
        AddHandler cmdAddFTPSite.Click, AddressOf OnNewSiteClicked
        AddHandler EditSiteButton.Click, AddressOf OnEditSiteClicked
        ' Buttons and context-menu items share these handlers, so changing DeleteSelectedSite,
        ' TestSelectedSite or ToggleSelectedSite changes both the button and the menu behaviour.
        AddHandler NewSiteButton.Click, AddressOf DeleteSelectedSite
        AddHandler DeleteSiteButton.Click, AddressOf TestSelectedSite
        AddHandler ActivateButton.Click, AddressOf ToggleSelectedSite
        AddHandler ListContextMenu.ItemClicked, AddressOf HandleMenuItemClick
        AddHandler mniEdit.Click, AddressOf OnEditSiteClicked
        AddHandler mniDelete.Click, AddressOf DeleteSelectedSite
        AddHandler mniActivate.Click, AddressOf ToggleSelectedSite
        AddHandler mniTestConnectivity.Click, AddressOf TestSelectedSite
        AddHandler ServiceToggleButton.Click, AddressOf OnServiceToggleClicked
        AddHandler StartupComboBox.SelectionChangeCommitted, AddressOf HandleStartupSelectionCommitted
        AddHandler ApplyButton.Click, AddressOf ApplySelectedOption
        AddHandler AccountNameBox.TextChanged, AddressOf ClearDescription
        ' All three check boxes share one handler, which picks the flag to write from whichever
        ' box raised the event.
        AddHandler AutoRestartCheck.CheckedChanged, AddressOf LogFlagChanged
        AddHandler EnableStartupCheck.CheckedChanged, AddressOf LogFlagChanged
        AddHandler LogMessagesCheckBox.CheckedChanged, AddressOf LogFlagChanged
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Base disposal runs in the Finally block, so the form is still torn down if disposing
            ' the components throws.
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub EditSelectedSite()
        ' SelectedIndex is -1 when nothing is selected, which shows the warning instead of loading
        ' settings.
        If SiteListBox.SelectedIndex >= 0 Then
            LoadSiteSettings(True, False)
        Else
            MsgBox(UiStrings.NO_SITE_SELECTED_MSG, MsgBoxStyle.Exclamation, UiStrings.NO_SITE_SELECTED_HDR)
        End If
    End Sub

    Private Sub DeleteSelectedSite(ByVal sender As Object, ByVal e As EventArgs)
        ' The selected value, converted to String, is the site id. With no selection nothing
        ' happens and no message is shown.
        If SiteListBox.SelectedIndex >= 0 Then DeleteSite(CStr(SiteListBox.SelectedValue))
    End Sub

    Private Sub TestSelectedSite(ByVal sender As Object, ByVal e As EventArgs)
        If SiteListBox.SelectedIndex < 0 Then Return
        ' The test dialog gets this form's colours, button theme and font plus the selected site
        ' id, and runs modally.
        Dim oTest As New ConnectionTestForm With {.ThemeBackcolor = _siteBackColor, .ThemeHeaderBackcolor = _siteForeColor, .ButtonThemeColor = _buttonTheme, .Font = Me.Font, .SiteID = CStr(SiteListBox.SelectedValue)}
        oTest.ShowDialog()
    End Sub

    ''' <summary>Activates or disables the selected site in the settings file.</summary>
    Private Sub ToggleSelectedSite(ByVal sender As Object, ByVal e As EventArgs)
        If SiteListBox.SelectedIndex < 0 Then Return
        Dim siteId As String = CStr(SiteListBox.SelectedValue)
        ' The manager is built for one site id, and ConfigOK must be True before its Active value
        ' is used.
        Dim cfgMgr As New FTPConfigManager(_configFilePath, siteId)
        If cfgMgr.ConfigOK Then
            ' Flips the flag in memory only; nothing reaches the file until SaveSite below
            ' succeeds.
            cfgMgr.Active = Not cfgMgr.Active
            If frmConnectionProperties.SaveSite(_configFilePath, siteId, cfgMgr) Then
                _dirtyConfigShown = True
                ' The list is rebuilt from the file, then the same site is reselected by value so
                ' the selection survives the reload.
                LoadSiteList()
                SiteListBox.SelectedValue = siteId
                Return
            End If
        End If
        ' Reached when the site could not be read or the save returned False; the text comes from
        ' the manager's ErrorMessage.
        MsgBox(String.Format(UiStrings.ERR_MSG_PREFIX, vbNewLine & vbNewLine & cfgMgr.ErrorMessage), MsgBoxStyle.Critical, UiStrings.ERR_MSG_HEADER)
    End Sub

    ''' <summary>Writes a logging check box to its flag in the settings file.</summary>
    Private Sub LogFlagChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Check-box changes made while settings are being loaded are not written back to the file.
        If _isLoadingSettings Then Return
        Dim oCheck As CheckBox = CType(sender, CheckBox)
        ' AutoRestartCheck writes LogErrors, EnableStartupCheck writes LogServiceStatus, and any
        ' other sender writes LogMessages.
        Dim sFlag As String = If(oCheck Is AutoRestartCheck, "LogErrors", If(oCheck Is EnableStartupCheck, "LogServiceStatus", "LogMessages"))
        Dim cfgMgr As New FTPConfigManager
        ' OrElse short-circuits: the flag is updated only after CreateBlankXMLFile succeeds, and
        ' either failure shows one message with the manager's error text.
        If Not cfgMgr.CreateBlankXMLFile(_configFilePath, AltaLia.clsPublic.CONFIG_NODE_NAME, False) OrElse Not cfgMgr.UpdateConfigFlag(_configFilePath, sFlag, oCheck.Checked) Then
            MsgBox(UiStrings.FILE_DELETE_ERRMSG_PREFIX & _configFilePath & vbNewLine & vbNewLine & cfgMgr.ErrorMessage, MsgBoxStyle.Critical, UiStrings.ERR_MSG_HEADER)
        End If
    End Sub

    ''' <summary>The context menu closes once one of its items is clicked.</summary>
    Private Sub CloseContextMenu()
        ListContextMenu.Close()
    End Sub

    ''' <summary>Apply is offered when the chosen start type differs from the service's.</summary>
    Private Sub ChangeStartupOption()
        Dim oItem As DevComponents.Editors.ComboItem = TryCast(StartupComboBox.SelectedItem, DevComponents.Editors.ComboItem)
        ' Compares the item's Tag with the service's current start type, queried afresh on each
        ' call; for example, Tag 3 while the service reports 2 enables Apply.
        ApplyButton.Enabled = oItem IsNot Nothing AndAlso CInt(oItem.Tag) <> GetCurrentStartupType()
    End Sub

    ''' <summary>
    ''' After an accepted edit or a delete, a running service is told that its settings changed.
    ''' </summary>
    Private Sub RefreshSiteDetails()
        ' The DirtyConfig flag is written only while the service is running; otherwise this method
        ' changes nothing.
        If _isServiceRunning Then
            Dim cfgMgr As New FTPConfigManager
            cfgMgr.UpdateConfigFlag(_configFilePath, "DirtyConfig", True)
            MessageLabel.Text = UiStrings.DIRTY_CONFIG_MSG
        End If
    End Sub

    Private Function GetServiceStartupOption() As Integer
        ' Returns the live value from the service control manager each time; nothing is cached.
        Return GetCurrentStartupType()
    End Function

    ''' <summary>The service's start type (2 automatic, 3 manual, 4 disabled); 0 when unknown.</summary>
    Private Function GetCurrentStartupType() As Integer
        ' Connects to the service control manager, then opens the service by its fixed name with
        ' only query-configuration access.
        Dim scmHandle As Integer = OpenSCManager(Nothing, Nothing, ServiceControlManagerType.Connect)
        Dim serviceHandle As Integer = OpenService(scmHandle, "Remark FTP Utility", AccessType.QueryConfig)
        Dim bytesNeeded As Integer
        Dim configBuffer As IntPtr = IntPtr.Zero
        Try
            ' The first call passes an empty buffer only to learn the needed size in bytesNeeded;
            ' a size of 0 means the query failed, and 0 is returned.
            QueryServiceConfig(New IntPtr(serviceHandle), IntPtr.Zero, 0, bytesNeeded)
            If bytesNeeded = 0 Then Return 0
            configBuffer = Marshal.AllocHGlobal(bytesNeeded)
            ' The second call fills a buffer of exactly bytesNeeded bytes; if it fails, 0 is
            ' returned.
            If Not QueryServiceConfig(New IntPtr(serviceHandle), configBuffer, bytesNeeded, bytesNeeded) Then Return 0
            ' Maps the buffer's start onto uQueryServiceConfig and returns only its start type.
            Return CType(Marshal.PtrToStructure(configBuffer, GetType(uQueryServiceConfig)), uQueryServiceConfig).dwStartType
        Finally
            ' Runs on every return path, including the early ones: it frees the buffer, then
            ' closes the service handle before the manager handle, skipping any that are zero.
            If configBuffer <> IntPtr.Zero Then Marshal.FreeHGlobal(configBuffer)
            If serviceHandle <> 0 Then CloseServiceHandle(serviceHandle)
            If scmHandle <> 0 Then CloseServiceHandle(scmHandle)
        End Try
    End Function

End Class
