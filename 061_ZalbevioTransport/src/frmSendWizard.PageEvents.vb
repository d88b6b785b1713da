' Handles the wizard's page-level UI events. Entering an email or FTP tab or page swaps the banner
' title and detail labels for texts from the UI message resources, and entering the email tab also
' reloads attachments. Other handlers load a config file, open CHM help at a topic chosen by the
' active wizard tab, lay out labels and inputs once on first paint, and add folder-plus-pattern
' entries to the additional files list. Every handler catches its own exceptions. It shows them
' when m_bDebugMode is set and otherwise writes them to the event log, so the exception never
' leaves the handler.
Option Explicit On
Option Strict On

Imports GVCException
Imports System.IO
Imports Zalbevio.Transport.My.Resources
Imports Sender

Partial Friend NotInheritable Class frmSendWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' LoadAttachments runs before the banner is chosen, so the attachment list is refreshed each
    ''' time the email tab is entered. The banner follows tabEmail.SelectedTabIndex: 0 gives the
    ''' message texts and 1 the settings texts. Any other index leaves the banner as it was, and if
    ''' LoadAttachments throws, the banner is not updated at all.
    ''' </summary>
    Private Sub tbpEmail_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            LoadAttachments()
            Select Case tabEmail.SelectedTabIndex
                Case 0
                    lblSubtitle.Text = resUIMessages.EMAIL_MESSAGE_TITLE
                    lblDetails.Text = resUIMessages.EMAIL_MESSAGE_SUBTITLE
                Case 1
                    lblSubtitle.Text = resUIMessages.EMAIL_SETTINGS_TITLE
                    lblDetails.Text = resUIMessages.EMAIL_SETTINGS_SUBTITLE
            End Select
        Catch ex As Exception
            ' The application name from settings is applied only when it is non-empty, so a blank
            ' setting leaves the reporter's own default in place.
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            ' In debug mode the exception is displayed to the user; otherwise it is only logged as
            ' an error. Either way the handler returns normally and the wizard stays open.
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the email tab handler for the FTP tab, but without reloading attachments: index 0
    ''' shows the basic texts, 1 the advanced texts, and any other index changes nothing.
    ''' </summary>
    Private Sub tbpFTP_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Select Case tabFTP.SelectedTabIndex
                Case 0
                    lblSubtitle.Text = resUIMessages.FTP_BASIC_TITLE
                    lblDetails.Text = resUIMessages.FTP_BASIC_SUBTITLE
                Case 1
                    lblSubtitle.Text = resUIMessages.FTP_ADVANCED_TITLE
                    lblDetails.Text = resUIMessages.FTP_ADVANCED_SUBTITLE
            End Select
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    '
    '=================================== Step Enter Code =======================================
    '
    Private Sub tcpEmailMessage_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Description:  Changes the banner text
        Try
            ' The page-level handlers set the same title and detail pairs that the tab-level
            ' handlers pick by index, so the banner is the same whether the tab or the page inside
            ' it is entered.
            lblSubtitle.Text = resUIMessages.EMAIL_MESSAGE_TITLE
            lblDetails.Text = resUIMessages.EMAIL_MESSAGE_SUBTITLE
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub tcpSMTPSettings_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Description:  Changes the banner text
        Try
            ' Same pair as index 1 of the email tab handler.
            lblSubtitle.Text = resUIMessages.EMAIL_SETTINGS_TITLE
            lblDetails.Text = resUIMessages.EMAIL_SETTINGS_SUBTITLE
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub tcpFTPBasic_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Description:  Changes the banner text
        Try
            ' Same pair as index 0 of the FTP tab handler.
            lblSubtitle.Text = resUIMessages.FTP_BASIC_TITLE
            lblDetails.Text = resUIMessages.FTP_BASIC_SUBTITLE
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub tcpFTPAdvanced_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Description:  Changes the banner text
        Try
            ' Same pair as index 1 of the FTP tab handler.
            lblSubtitle.Text = resUIMessages.FTP_ADVANCED_TITLE
            lblDetails.Text = resUIMessages.FTP_ADVANCED_SUBTITLE
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    '
    '=============================== End Enter Code =========================================
    '

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Description:  Browses for a config file to load from and saves users selections
        Try
            ' Starts as Nothing and is handed to LoadConfig together with a Nothing second
            ' argument; the text box later shows whatever this variable holds once LoadConfig
            ' reports success.
            Dim strConfigFileName As String = Nothing
            ' When LoadConfig returns False, no message is shown and txtConfigFileName keeps its
            ' previous text.
            Dim bOK As Boolean = Me.LoadConfig(strConfigFileName, Nothing)
            ' Load config file
            If bOK = True Then
                txtConfigFileName.Text = strConfigFileName
                ' Inform the user of successful load
                Call MessageBox.Show(Me, resUIMessages.LOAD_CONFIG_SUCCESS, resUIMessages.LOAD_CONFIG_SUCCESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' If the help file named in settings does not exist, the request is ignored without any
    ''' message.
    ''' </summary>
    Private Sub frmSendWizard_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' Description:  Calls CHM help file to display specific help topic
        Try
            ' Make sure the file exists
            If File.Exists(My.Settings.HelpFile) Then
                ' Topic "0" is the fallback, used when the wizard tab index is outside 0 to 3 or
                ' when the HelpID setting has no entry for that tab; help still opens in those
                ' cases.
                Dim strTopicID As String = "0"
                ' Need to get the help topic to display
                Select Case tabWizardTabs.SelectedIndex
                    ' Each tab maps to a HelpTopics member whose name, via ToString, is the lookup
                    ' key in the HelpID setting: 0 is Files, 1 Types, 2 FTP and 3 Email.
                    Case 0
                        If My.Settings.HelpID.Contains(HelpTopics.Files.ToString) Then
                            strTopicID = CStr(My.Settings.HelpID.Item(HelpTopics.Files.ToString))
                        End If
                    Case 1
                        If My.Settings.HelpID.Contains(HelpTopics.Types.ToString) Then
                            strTopicID = CStr(My.Settings.HelpID.Item(HelpTopics.Types.ToString))
                        End If
                    Case 2
                        If My.Settings.HelpID.Contains(HelpTopics.FTP.ToString) Then
                            strTopicID = CStr(My.Settings.HelpID.Item(HelpTopics.FTP.ToString))
                        End If
                    Case 3
                        If My.Settings.HelpID.Contains(HelpTopics.Email.ToString) Then
                            strTopicID = CStr(My.Settings.HelpID.Item(HelpTopics.Email.ToString))
                        End If
                End Select
                ' Opens the CHM file at the chosen topic ID, owned by this form.
                Call Help.ShowHelp(Me, My.Settings.HelpFile, HelpNavigator.TopicId, strTopicID)
            End If ' File.Exists
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Called on every paint. The m_bRepositionedControls guard means the layout work is done only
    ''' once, at the first paint, when the PaintEventArgs needed for the size measurements is
    ''' available. The flag is set only after every step finishes, so if any call throws, the whole
    ''' layout is attempted again on the next paint.
    ''' </summary>
    Private Sub RepositionControls(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try
            ' ONLY EXECUTE IF NOT ALREADY REPOSITIONED
            If m_bRepositionedControls = False Then
                'Call the helper and let it do the work
                Dim REPOS As New GVCRepositionControls.GVCRepositionControls
                'First size the labels
                REPOS.ControlAutoSize(e, New Control() {Me.lblSubtitle, Me.lblSourceFiles, Me.lblAdditionalFiles, Me.lblDeliveryTypes, Me.lblConfigFile, Me.lblPatternFolder, _
                                                        Me.lblFTPServer, Me.lblFTPServerHint, Me.lblFTPRemoteFolder, Me.lblFTPRemoteFolderHint, _
                                                        Me.lblFTPUsername, Me.lblFTPPassword, Me.lblFTPProtocol, Me.lblFTPTransferMode, Me.lblFTPConnectionMode, Me.lblFTPPort, _
                                                        Me.chkFTPTimeout, Me.lblFTPRetryDelay, Me.lblProxyServer, Me.lblProxyUsername, Me.lblProxyPassword, Me.lblProxyType, _
                                                        Me.lblSMTPServer, Me.lblSMTPPort, Me.chkSMTPUseSSL, Me.lblSMTPUsername, Me.lblSMTPPassword, Me.lblSMTPTimeout}, 100)

                'Place each input to the right of its label
                REPOS.ControlPositionRight(e, Me.lblFTPServer, Me.txtFTPServer, Nothing, True, 3, False)
                ' Each input is placed to the right of its label with a gap argument of 3. The
                ' later calls that pass an extra control array carry the units or default label
                ' along with the number input.
                REPOS.ControlPositionRight(e, Me.lblFTPRemoteFolder, Me.txtFTPRemoteFolder, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblFTPUsername, Me.txtFTPUsername, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblFTPPassword, Me.txtFTPPassword, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblFTPProtocol, Me.cbxFTPProtocol, Nothing, False, 3, False)
                REPOS.ControlPositionRight(e, Me.lblFTPTransferMode, Me.cbxFTPTransferMode, Nothing, False, 3, False)
                REPOS.ControlPositionRight(e, Me.lblFTPConnectionMode, Me.cbxFTPConnectionMode, Nothing, False, 3, False)
                REPOS.ControlPositionRight(e, Me.lblFTPPort, Me.txtFTPPort, Nothing, False, 3, False)
                ' The timeout check box acts as the label for its number input here, with
                ' lblFTPTimeoutUnits moved along with it.
                REPOS.ControlPositionRight(e, Me.chkFTPTimeout, Me.dblFTPTimeout, New Control() {Me.lblFTPTimeoutUnits}, False, 3, False)
                REPOS.ControlPositionRight(e, Me.lblFTPRetryDelay, Me.dblFTPRetryDelay, New Control() {Me.lblFTPRetryDelayUnits}, False, 3, False)
                REPOS.ControlPositionRight(e, Me.lblProxyServer, Me.txtProxyServer, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblProxyUsername, Me.txtProxyUsername, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblProxyPassword, Me.txtProxyPassword, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblProxyType, Me.cbxProxyType, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblSMTPServer, Me.txtSMTPServer, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblSMTPPort, Me.intSMTPPort, New Control() {Me.lblSMTPPortDefault}, False, 3, False)
                REPOS.ControlPositionRight(e, Me.lblSMTPUsername, Me.txtSMTPUsername, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblSMTPPassword, Me.txtSMTPPassword, Nothing, True, 3, False)
                REPOS.ControlPositionRight(e, Me.lblSMTPTimeout, Me.intSMTPTimeout, New Control() {Me.lblSMTPTimeoutUnits}, False, 3, False)

                ' Line up the input controls
                REPOS.ControlAlignLeft(New Control() {Me.txtFTPServer, Me.txtFTPRemoteFolder}, True)
                ' The alignment calls run in order and each works on the positions left by the
                ' calls before it.
                REPOS.ControlAlignLeft(New Control() {Me.txtFTPUsername, Me.txtFTPPassword}, True)
                ' Username and password are aligned first as a pair, then again with the protocol,
                ' transfer mode, connection mode and port inputs using a False last argument, so
                ' this second grouping decides their final left edge.
                REPOS.ControlAlignLeft(New Control() {Me.txtFTPUsername, Me.txtFTPPassword, Me.cbxFTPProtocol, Me.cbxFTPTransferMode, Me.cbxFTPConnectionMode, Me.txtFTPPort}, False)
                REPOS.ControlAlignLeft(New Control() {Me.txtProxyServer, Me.txtProxyUsername, Me.txtProxyPassword, Me.cbxProxyType}, True)
                REPOS.ControlAlignLeft(New Control() {Me.txtSMTPServer, Me.txtSMTPUsername, Me.txtSMTPPassword}, True)
                ' The SMTP inputs follow the same two-pass pattern: server, username and password
                ' first, then all six inputs with a False last argument.
                REPOS.ControlAlignLeft(New Control() {Me.txtSMTPServer, Me.intSMTPPort, Me.chkSMTPUseSSL, Me.txtSMTPUsername, Me.txtSMTPPassword, Me.intSMTPTimeout}, False)

                ' Keep the labels beside the number inputs
                lblSMTPPortDefault.Left = intSMTPPort.Left + intSMTPPort.Width + 3
                ' The port default label and the timeout units label are re-placed 3 pixels right
                ' of their inputs, because the alignment above may have moved intSMTPPort and
                ' intSMTPTimeout after ControlPositionRight placed them. For example, an input at
                ' Left 120 with Width 60 gives the label a Left of 183.
                lblSMTPTimeoutUnits.Left = intSMTPTimeout.Left + intSMTPTimeout.Width + 3

                'set to true there is no need for this to fire anymore
                m_bRepositionedControls = True
            End If
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Every paint calls RepositionControls; after one full pass the guard makes it return at once.
    ''' </summary>
    Private Sub frmSendWizard_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Call RepositionControls(e)

    End Sub
    Private Sub cmdPatternFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The first time the dialog is shown, SelectedPath is empty and is set to the user's
            ' My Documents folder; later it opens at the last chosen folder.
            If String.IsNullOrEmpty(PatternFolderBrowser.SelectedPath) Then
                ' Set the default path: User's My Documents folder
                PatternFolderBrowser.SelectedPath = FileIO.SpecialDirectories.MyDocuments
            End If
            ' The dialog description is set from resources on every click.
            PatternFolderBrowser.Description = resUIMessages.PATTERN_FOLDER_BROWSE_TITLE
            ' Show folder browser dialog
            Dim dr As DialogResult = PatternFolderBrowser.ShowDialog

            ' Cancel or close leaves txtPatternFolder unchanged, although the browser's
            ' SelectedPath may still reflect the dialog state.
            If dr = Windows.Forms.DialogResult.OK Then
                txtPatternFolder.Text = PatternFolderBrowser.SelectedPath
            End If
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds one entry from the pattern folder and pattern text and adds it to lvwAdditionalFiles,
    ''' which identifies items by that full string.
    ''' </summary>
    Private Sub cmdAddPattern_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Description:  Adds pattern files to the supplementary files listview
        Try
            ' Check to see if the folder exists
            If Not FileIO.FileSystem.DirectoryExists(txtPatternFolder.Text) Then
                ' A missing or empty folder path only beeps and returns. EnableButtons is skipped
                ' on this path.
                Beep()
                ' Invalid selection
                Exit Sub
            End If

            Dim strPattern As String = Path.Combine(txtPatternFolder.Text, txtPattern.Text)
            ' Check to see if this item has already been added
            If lvwAdditionalFiles.Items.ContainsKey(strPattern) Then
                ' Item already exists, beep
                Beep()
            Else
                ' Add Pattern to listview
                Dim lvItem As ListViewItem = lvwAdditionalFiles.Items.Add(strPattern, strPattern, 0)
                ' The new item was just appended, so index Count - 1 is that item. Its tooltip
                ' shows the full combined path, which also serves as its key and text; the
                ' duplicate check above therefore compares whole combined paths.
                lvwAdditionalFiles.Items.Item(lvwAdditionalFiles.Items.Count - 1).ToolTipText = lvwAdditionalFiles.Items.Item(lvwAdditionalFiles.Items.Count - 1).Text
            End If

            ' Runs after both an addition and a duplicate beep, so button states are refreshed
            ' whenever the folder exists.
            EnableButtons()
        Catch ex As Exception
            Dim Ex2 As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                Ex2.ApplicationName = My.Settings.ApplicationName
            End If
            If m_bDebugMode = True Then
                Ex2.DisplayException(ex, True, CType(0, ExceptionTypes), False, Nothing, False, Nothing)
            Else
                Ex2.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

End Class
