' Manages the form's list of FTP site connections, which is kept in an XML config file.
' LoadSiteList reads the file into a DataSet and binds its FTPSite table to SiteListBox, with
' Description as the display text and SiteID as the value. If the file is malformed, or any site
' row has no SiteID, the file is copied to a timestamped .bak file, deleted, and replaced by a
' blank "Config" file before the list is bound again. LoadSiteSettings opens
' ConnectionPropertiesForm either with defaults for a new site or with values loaded from
' FTPConfigManager for the selected site, then reloads the list when the editor reports changes.
' DeleteSite removes a site and selects a neighbouring one; the fields _dirtyConfigShown and
' _pendingSiteId carry state between these calls.
Imports System.Windows.Forms
Imports System.IO
Imports System.Xml

Partial Friend NotInheritable Class FtpSiteConfigForm
    Inherits DevComponents.DotNetBar.Office2007Form


#Region " Member variable declarations "

    ''' <summary>
    ''' True only while LoadSiteList copies the config file's flags into the three check boxes, and
    ''' cleared straight after, so it marks values that were set by code rather than by the user.
    ''' </summary>
    Private _isLoadingSettings As Boolean
    ''' <summary>
    ''' OnServiceToggleClicked reads this to choose between StartService and StopService; nothing in
    ''' this file sets it.
    ''' </summary>
    Private _isServiceRunning As Boolean
    ''' <summary>
    ''' LoadSiteList deletes this file, if it exists, whenever the site list ends up empty.
    ''' </summary>
    Private _tempFilePath As String

    Friend WithEvents DeleteSiteButton As DevComponents.DotNetBar.ButtonX
    Friend WithEvents NewSiteButton As DevComponents.DotNetBar.ButtonX
    Friend WithEvents EditSiteButton As DevComponents.DotNetBar.ButtonX
    ''' <summary>
    ''' LoadSiteList sets these check boxes from config flags: EnableStartupCheck from
    ''' LogServiceStatus, AutoRestartCheck from LogErrors and LogMessagesCheckBox from LogMessages.
    ''' EnableStartupCheck's state is also passed to StartService and StopService.
    ''' </summary>
    Friend WithEvents EnableStartupCheck As System.Windows.Forms.CheckBox
    Friend WithEvents AutoRestartCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LogMessagesCheckBox As System.Windows.Forms.CheckBox
#End Region

#Region " FTP Configuration Event Methods and Functions "

#Region " FTP Config Button Event Code "

    ''' <summary>
    ''' With showEditor False, the method only builds a themed editor and sets its visibility flags,
    ''' and shows nothing. With showEditor True, isNewSite chooses between blank defaults and the
    ''' stored settings of the site selected in SiteListBox.
    ''' </summary>
    Friend Sub LoadSiteSettings(ByVal showEditor As Boolean, ByVal isNewSite As Boolean)
        Try
            'Turn on the form
            _siteEditor = New ConnectionPropertiesForm

            If _siteEditor IsNot Nothing Then

                'Apply the look and feel that the main form was set up with
                _siteEditor.ThemeBackcolor = _siteBackColor
                _siteEditor.ThemeHeaderBackcolor = _siteForeColor
                _siteEditor.ButtonThemeColor = _buttonTheme
                _siteEditor.Font = Me.Font

                'Copy the current properties into the editing form
                _siteEditor.SiteID = CStr(SiteListBox.SelectedValue)
                ' Cancel is offered whenever the dialog will be shown; exactly one of the two save
                ' buttons is shown, depending on isNewSite.
                _siteEditor.CancelEditVisible = showEditor
                ' Both operands are plain Booleans, so And works as a logical test here; for
                ' example, showEditor True with isNewSite False shows Save Properties and hides
                ' Save New Site.
                _siteEditor.SavePropertiesVisible = (showEditor = True And isNewSite = False)
                _siteEditor.SaveNewSiteVisible = (showEditor = True And isNewSite = True)

                If showEditor Then
                    If isNewSite Then
                        'Add new connection
                        _siteEditor.Description = String.Empty
                        _siteEditor.ServerAddress = String.Empty
                        _siteEditor.Username = String.Empty
                        _siteEditor.Password = String.Empty
                        ' New sites start as ASCII transfers that overwrite existing files, with
                        ' the "*.*" filter, set active, a file-lock timeout of 10, retries off (1
                        ' retry, every 1 minute), no upload delay and a MaxFileSize of 0.
                        _siteEditor.TransferType = GVCFTPUtility13.FTPConfigManager.TransType.ASCII
                        _siteEditor.TargetDirectory = String.Empty
                        _siteEditor.FileExistsAction = GVCFTPUtility13.FTPConfigManager.FileExistsAct.Overwrite
                        _siteEditor.FileFilter = "*.*"
                        _siteEditor.SourceDirectory = String.Empty
                        _siteEditor.MaxFileSize = 0D
                        _siteEditor.Active = True
                        _siteEditor.FileLockTimeout = 10
                        _siteEditor.UseRetries = False
                        _siteEditor.MaxRetries = 1
                        _siteEditor.RetryPeriod = GVCFTPUtility13.FTPConfigManager.RetryTimeSpans.Minutes
                        _siteEditor.RetryIntervalValue = 1
                        _siteEditor.UploadDelay = 0
                        ' The caption is the new-site header and the properties header joined by
                        ' one space.
                        _siteEditor.Text = UiStrings.NEW_HEADER & Space(1) & UiStrings.PROPERTIES_HEADER
                    Else
                        'Edit connection
                        'Load the existing settings from the XML file for the site..
                        Dim pFTPConfigManager As New GVCFTPUtility13.FTPConfigManager(_configFilePath, CStr(SiteListBox.SelectedValue))

                        ' The manager is built for the selected SiteID; ConfigOK reports whether
                        ' that site's settings could be read.
                        If pFTPConfigManager.ConfigOK = True Then
                            'Take the existing site settings and load them into the Config Manager settings object
                            _siteEditor.Description = pFTPConfigManager.Description
                            _siteEditor.ServerAddress = pFTPConfigManager.ServerAddress
                            _siteEditor.Username = pFTPConfigManager.Username
                            _siteEditor.Password = pFTPConfigManager.Password
                            _siteEditor.TransferType = pFTPConfigManager.TransferType
                            _siteEditor.TargetDirectory = pFTPConfigManager.TargetDirectory
                            _siteEditor.FileExistsAction = pFTPConfigManager.FileExistsAction
                            _siteEditor.FileFilter = pFTPConfigManager.FileFilter
                            _siteEditor.SourceDirectory = pFTPConfigManager.SourceDirectory
                            ' Converted with CDec because the editor's MaxFileSize takes a
                            ' Decimal.
                            _siteEditor.MaxFileSize = CDec(pFTPConfigManager.MaxFileSize)
                            _siteEditor.Active = pFTPConfigManager.Active
                            _siteEditor.FileLockTimeout = pFTPConfigManager.FileLockTimeOut
                            _siteEditor.UseRetries = pFTPConfigManager.UseRetries
                            _siteEditor.MaxRetries = pFTPConfigManager.MaxRetries
                            _siteEditor.RetryPeriod = pFTPConfigManager.RetryPeriod
                            _siteEditor.RetryIntervalValue = pFTPConfigManager.RetryIntervalValue
                            _siteEditor.UploadDelay = pFTPConfigManager.UploadDelay
                            _siteEditor.Text = UiStrings.PROPERTIES_HEADER
                        Else
                            'If the existing FTP site config can't be loaded then don't process edit
                            Dim answer As MsgBoxResult = MsgBox( _
                                String.Format(UiStrings.ERR_MSG_PREFIX, vbNewLine & vbNewLine & pFTPConfigManager.ErrorMessage & vbNewLine & vbNewLine), _
                                MsgBoxStyle.Critical, UiStrings.ERR_MSG_HEADER)
                            ' Clearing the parameter sends control to the Else branch below, so
                            ' the dialog is skipped and the editor is only hidden.
                            showEditor = False
                        End If
                    End If

                    'Display the form and get the user's input
                    If showEditor Then
                        ' ShowDialog blocks until the user closes the editor, so DirtyConfig below
                        ' already reflects any save.
                        _siteEditor.ShowDialog()
                        _siteEditor.Hide()

                        ' Kept in a field because LoadSiteList and DeleteSite also read it to
                        ' decide whether to call RefreshSiteDetails.
                        _dirtyConfigShown = _siteEditor.DirtyConfig

                        If _dirtyConfigShown Then
                            'Reload the list
                            LoadSiteList()

                            ' After a save, a new site selects the last entry in the reloaded
                            ' list, and an edited site is selected again by the ID that
                            ' LoadSiteList saved.
                            If isNewSite Then
                                'Add - select last
                                SiteListBox.SelectedIndex = SiteListBox.Items.Count - 1
                            Else
                                'Edit - select current
                                If _pendingSiteId <> String.Empty Then
                                    ' LoadSiteList captures _pendingSiteId from the old selection
                                    ' before it rebinds, so this restores the site that was being
                                    ' edited.
                                    SiteListBox.SelectedValue = _pendingSiteId
                                End If
                            End If

                        End If
                    Else
                        _siteEditor.Hide()
                    End If
                End If
            End If

        Catch ex As Exception
            Dim myMELTEDORException As New MELTEDORException.clsException
            myMELTEDORException.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' All site buttons are disabled first and enabled again only at the end, when the bound list
    ''' has at least one entry. If the config file is missing, the list is simply unbound; any
    ''' failure shows the error and closes the form.
    ''' </summary>
    Friend Sub LoadSiteList()
        Try
            ActivateButton.Enabled = False
            ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION
            ActivateButton.Enabled = False
            EditSiteButton.Enabled = False
            NewSiteButton.Enabled = False
            DeleteSiteButton.Enabled = False
            If File.Exists(_configFilePath) Then
                Dim dsXML As New DataSet
                Try 'Populate the dropdown
                    ' A malformed file makes ReadXml throw an XmlException, which starts the
                    ' backup-and-recreate path below.
                    dsXML.ReadXml(_configFilePath)
                Catch ex As XmlException
                    'Look for invalid XML content
                    Dim sBackupFile As String = _
                        Path.Combine(Path.GetDirectoryName(_configFilePath), Path.GetFileName(_configFilePath).ToLower.Replace(".xml", GVCFTPUtility13.FTPConfigManager.DateToString(Date.Now) & ".xml.bak"))

                    'Backup the existing file
                    File.Copy(_configFilePath, _
                        sBackupFile, _
                        True)

                    'Delete the existing file and recreate it
                    File.Delete(_configFilePath)

                    'Create a new blank XML file
                    Dim objFI As New GVCFTPUtility13.FTPConfigManager(_configFilePath)
                    ' Runs after the old file has been copied and deleted. The backup name is the
                    ' lowercased file name with ".xml" replaced by the DateToString stamp plus
                    ' ".xml.bak" (for example "Sites.xml" becomes "sites" + stamp + ".xml.bak"),
                    ' and File.Copy overwrites any backup with the same name.
                    If objFI.CreateBlankXMLFile(_configFilePath, "Config", True) Then
                        'Reload the XML file
                        Dim strMsgArgs(4) As String
                        ' The array has five slots and only four are filled (path, XML line,
                        ' position plus two blank lines, backup path); slot 4 stays Nothing.
                        strMsgArgs(0) = _configFilePath
                        strMsgArgs(1) = ex.LineNumber.ToString
                        strMsgArgs(2) = ex.LinePosition.ToString & vbNewLine & vbNewLine
                        strMsgArgs(3) = sBackupFile
                        Dim strBackupRestoreMsg As String = _
                            String.Format(UiStrings.CONFIG_FILE_BACKED_UP_INVALID_XML, strMsgArgs)
                        MsgBox(strBackupRestoreMsg, MsgBoxStyle.Exclamation, _
                            UiStrings.NEW_XML_FILE_CREATED_HDR)

                        ' The blank file is read into the same DataSet, which was left empty by
                        ' the failed read.
                        dsXML.ReadXml(_configFilePath)
                    Else
                        ' If the blank file can't be created, the exception built here goes to the
                        ' outer Catch, which reports it and closes the form.
                        Dim strErrArgs(3) As String
                        strErrArgs(0) = _configFilePath
                        strErrArgs(1) = ex.LineNumber.ToString
                        strErrArgs(2) = ex.LinePosition.ToString & vbNewLine & vbNewLine
                        Throw New Exception( _
                            ex.Message & vbNewLine & vbNewLine & String.Format(UiStrings.CONFIG_FILE_COULD_NOT_BE_CREATED_INVALID_XML, strErrArgs))
                    End If
                End Try

                ' A file that holds only its root element can load with no tables, and that leads
                ' to an empty, unbound list.
                If dsXML.Tables.Count > 0 Then
                    'Check if the FTP site table has no SiteID column values
                    Dim siteTable As DataTable = dsXML.Tables("FTPSite")

                    If siteTable IsNot Nothing Then
                        Dim n As Integer
                        ' A single row with a null SiteID triggers a reset of the whole file, not
                        ' just removal of that row; the loop runs backwards over the rows.
                        For n = siteTable.Rows.Count - 1 To 0 Step -1
                            If TypeOf siteTable.Rows(n)("SiteID") Is System.DBNull Then
                                'Look for invalid XML content
                                Dim sBackupFile As String = _
                                    Path.Combine(Path.GetDirectoryName(_configFilePath), Path.GetFileName(_configFilePath).ToLower.Replace(".xml", GVCFTPUtility13.FTPConfigManager.DateToString(Date.Now) & ".xml.bak"))

                                'Backup the existing file
                                File.Copy(_configFilePath, _
                                        sBackupFile, _
                                        True)

                                'Delete the existing file and recreate it
                                File.Delete(_configFilePath)

                                'Create a new blank XML file
                                Dim objFI As New GVCFTPUtility13.FTPConfigManager(_configFilePath)
                                ' The backup name and the copy-then-delete steps are the same as
                                ' in the malformed-XML path above.
                                If objFI.CreateBlankXMLFile(_configFilePath, "Config", True) Then
                                    'Reload the XML file
                                    Dim strMsgArgs(2) As String
                                    strMsgArgs(0) = _configFilePath
                                    strMsgArgs(1) = sBackupFile
                                    MsgBox(String.Format(UiStrings.CONFIG_FILE_BACKED_UP_BAD_SITEID, strMsgArgs), _
                                        MsgBoxStyle.Exclamation, _
                                        UiStrings.NEW_XML_FILE_CREATED_HDR)

                                    ' A fresh DataSet is used so the rows from the bad file are
                                    ' discarded; Exit For follows because siteTable still points
                                    ' at the old table and the reset must happen only once.
                                    dsXML = New DataSet
                                    dsXML.ReadXml(_configFilePath)

                                    Exit For
                                Else
                                    ' This exception also goes to the outer Catch, which closes
                                    ' the form.
                                    Throw New Exception(String.Format(UiStrings.CONFIG_FILE_COULD_NOT_BE_CREATED_BAD_SITEID, _configFilePath))
                                End If
                            End If
                        Next

                        ' Checked again because the freshly created blank file may load with no
                        ' tables.
                        If dsXML.Tables.Count > 0 Then
                            ' The selection is saved before DataSource is replaced, since
                            ' rebinding changes it; LoadSiteSettings uses the saved ID to select
                            ' the edited site again.
                            If SiteListBox.Items.Count > 0 Then
                                'Save the previous list selection
                                _pendingSiteId = CStr(SiteListBox.SelectedValue)
                            End If

                            'Create a combo list of items
                            SiteListBox.DataSource = dsXML.Tables("FTPSite")
                            ' SiteID becomes SelectedValue, which LoadSiteSettings, DeleteSite and
                            ' GetSelectedSiteId read.
                            SiteListBox.DisplayMember = "Description"
                            SiteListBox.ValueMember = "SiteID"

                            'Set the check boxes according to the configuration file settings
                            Dim cfgMgr As New GVCFTPUtility13.FTPConfigManager(_configFilePath)
                            ' The flag brackets only these three assignments.
                            _isLoadingSettings = True
                            AutoRestartCheck.Checked = cfgMgr.LogErrors
                            EnableStartupCheck.Checked = cfgMgr.LogServiceStatus
                            LogMessagesCheckBox.Checked = cfgMgr.LogMessages
                            _isLoadingSettings = False
                        Else
                            SiteListBox.DataSource = Nothing

                            'Disable all the FTP site-specific buttons
                            ActivateButton.Enabled = False
                            ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION
                        End If
                    Else
                        ' Reached when the DataSet has tables but none named FTPSite.
                        SiteListBox.DataSource = Nothing

                        'Disable all the FTP site-specific buttons
                        ActivateButton.Enabled = False
                        ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION
                    End If
                Else
                    SiteListBox.DataSource = Nothing

                    'Disable all the FTP site-specific buttons
                    ActivateButton.Enabled = False
                    ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION
                End If

                ' The set flag means an edit or delete has just changed the config, so the details
                ' shown for the selection are refreshed.
                If _dirtyConfigShown Then
                    RefreshSiteDetails()
                End If

                ' All four site buttons depend on at least one site being listed.
                If SiteListBox.Items.Count > 0 Then
                    ActivateButton.Enabled = True
                    EditSiteButton.Enabled = True
                    NewSiteButton.Enabled = True
                    DeleteSiteButton.Enabled = True
                Else
                    ' When no sites remain, the temp file is removed if it is present.
                    If File.Exists(_tempFilePath) Then
                        File.Delete(_tempFilePath)
                    End If
                End If

            Else
                'Kill the drop down list
                SiteListBox.DataSource = Nothing
            End If

        Catch ex As Exception
            Dim myMELTEDORException As New MELTEDORException.clsException
            myMELTEDORException.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            ' Any failure while loading closes the whole form after the error is shown.
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Called off the UI thread, the method re-invokes itself on the form's thread through the
    ''' delegate. Any exception, such as a SiteID that can't convert to Short, makes it return -1.
    ''' </summary>
    Private Function GetSelectedSiteId(ByVal targetList As ListBox) As Short
        Try

            ' The thread check is made on SiteListBox, while the value is read from the list that
            ' was passed in.
            If SiteListBox.InvokeRequired Then
                Dim gtx As New GetSelectedSiteIdDelegate(AddressOf GetSelectedSiteId)
                Return CShort(Invoke(gtx, New ListBox() {targetList}))
            Else
                Return CShort(targetList.SelectedValue)
            End If

        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Opens the editor in new-site mode; LoadSiteSettings builds and themes the editor that is
    ''' actually shown.
    ''' </summary>
    Private Sub OnNewSiteClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Create a new connection
            _siteEditor = New ConnectionPropertiesForm
            _siteEditor.ThemeBackcolor = _siteBackColor
            _siteEditor.ThemeHeaderBackcolor = _siteForeColor
            _siteEditor.ButtonThemeColor = _buttonTheme
            LoadSiteSettings(True, True)
        Catch ex As Exception
            Dim myMELTEDORException As New MELTEDORException.clsException
            myMELTEDORException.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Editing is handed to EditSelectedSite.
    ''' </summary>
    Private Sub OnEditSiteClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        EditSelectedSite()
    End Sub

    ''' <summary>
    ''' The confirmation text uses the Description of the selected row, which is read as a
    ''' DataRowView from the bound FTPSite table.
    ''' </summary>
    Private Sub DeleteSite(ByVal siteId As String)
        Try
            Dim strSiteDescription As String = CStr(CType(SiteListBox.SelectedItem, DataRowView).Item("Description"))
            Dim answer As MsgBoxResult = MsgBox( _
                String.Format(UiStrings.DELETE_SITE_MESSAGE, _
                "'" & strSiteDescription & "'." & vbNewLine & vbNewLine), _
                MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, _
                UiStrings.CONFIRMATION_HEADER)

            If answer = MsgBoxResult.Yes Then
                Dim cfgMgr As New GVCFTPUtility13.FTPConfigManager(_configFilePath, siteId)
                Dim index As Integer
                ' Picks the row before the deleted one, or 0 if the first row was deleted; for
                ' example, deleting index 3 of 5 selects index 2 of the remaining 4, which is
                ' always within range.
                index = CInt(IIf(SiteListBox.SelectedIndex = 0, 0, SiteListBox.SelectedIndex - 1))

                'Attempt to delete the site
                If cfgMgr.DeleteSite(_configFilePath, siteId) = True Then
                    'Refresh the config list
                    _dirtyConfigShown = True
                    ' Setting _dirtyConfigShown first makes LoadSiteList refresh the details for
                    ' the new selection.
                    LoadSiteList()

                    If SiteListBox.Items.Count > 0 Then
                        SiteListBox.SelectedIndex = index

                        'Change the activate/deactive checkbox and set check box
                        cfgMgr = New GVCFTPUtility13.FTPConfigManager(_configFilePath, CStr(SiteListBox.SelectedValue))

                        Dim toolTipInfo As New DevComponents.DotNetBar.SuperTooltipInfo

                        ' The button text and its tooltip show the action that is the opposite of
                        ' the newly selected site's Active state.
                        If cfgMgr.Active Then
                            ActivateButton.Text = UiStrings.DISABLE_CONNECTION
                            toolTipInfo.HeaderText = UiStrings.DISABLE_CONNECTION
                            toolTipInfo.BodyText = UiStrings.DISABLE_CONNECTION_DESC
                        Else
                            ActivateButton.Text = UiStrings.ACTIVATE_CONNECTION
                            toolTipInfo.HeaderText = UiStrings.ACTIVATE_CONNECTION
                            toolTipInfo.BodyText = UiStrings.ACTIVATE_CONNECTION_DESC
                        End If

                        ButtonTooltip.SetSuperTooltip(ActivateButton, toolTipInfo)
                    End If

                    'Set the focus on the configuration selection drop down list
                    _pendingSiteId = String.Empty
                    ' _pendingSiteId was cleared just before this, so a later LoadSiteSettings
                    ' won't try to select the deleted site.
                    SiteListBox.Focus()
                Else
                    ' On failure the list is left as it was, and the message shows the config path
                    ' and the manager's ErrorMessage.
                    MsgBox( _
                        UiStrings.FILE_DELETE_ERRMSG_PREFIX & _configFilePath & vbNewLine & vbNewLine & cfgMgr.ErrorMessage, _
                        MsgBoxStyle.Critical, _
                        UiStrings.FILE_DELETE_ERRMSG_HEADER)
                End If
            End If

        Catch ex As Exception
            Dim myMELTEDORException As New MELTEDORException.clsException
            myMELTEDORException.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Starts or stops the service depending on _isServiceRunning, passing the state of
    ''' EnableStartupCheck either way.
    ''' </summary>
    Private Sub OnServiceToggleClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not _isServiceRunning Then
                StartService(EnableStartupCheck.Checked)
            Else
                StopService(EnableStartupCheck.Checked)
            End If
        Catch ex As Exception
            Dim myMELTEDORException As New MELTEDORException.clsException
            myMELTEDORException.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
        End Try
    End Sub

#End Region

#End Region


End Class
