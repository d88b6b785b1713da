' Validates and drives a multi-step send wizard whose tabs cover files, send types (FTP and/or
' email), FTP settings and email settings. CheckOK walks the pages in wizard order and stops at
' the first failing rule, optionally logging an event and, when verbose, showing a message and
' jumping to the offending tab and control. EnableButtons recomputes Back, Next, Finish and
' FTP-test availability from the current tab and checkbox state, and each navigation or
' list-changing handler calls it afterwards. The Next and Back handlers skip the FTP and Email
' tabs when their send type is unchecked. The checkbox handlers keep dependent inputs enabled only
' while their parent options are on.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Net.Mail
Imports EasyByte.FTPManager.Objects
Imports EasyByte.FTPManager

Partial Friend Class frmSendWizard
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when every rule on every page passes, finishing with CheckOKFTP. With
    ''' bVerbose False and bLogErrors False it is a silent test. It can also change the form: a
    ''' single-archive name with no extension gets ".zip" appended. If an exception is caught, the
    ''' function ends without a Return, so the result is the Boolean default False.
    ''' </summary>
    Public Function CheckOK(Optional ByVal bVerbose As Boolean = True, Optional ByVal bLogErrors As Boolean = False) As Boolean
        Dim obj As Object
        Try

            ' SMTP display mode skips the file, send-type and zip checks entirely. In that mode
            ' only the email page and the FTP check apply.
            If eDisplayType <> DisplayType.SMTP Then

                ' When the file list is dynamic, the list is not checked here, so an empty
                ' lstSendFiles is accepted.
                If Not bDynamicFileList Then
                    'Make sure they have at least one file
                    If lstSendFiles.Items.Count = 0 Then
                        If bLogErrors Then WriteEvent(My.Resources.resUIMessages.NO_SEND_FILES, EventLogEntryType.Error, 9112)
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.NO_SEND_FILES, My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.Files)
                            cmdAddFile.Focus()
                        End If
                        Return False
                    Else
                        'Make sure the files that are currently there are valid (exist)
                        For Each obj In lstSendFiles.Items
                            ' Each item's text is a full path; its folder must exist even when the
                            ' file name is a wildcard pattern.
                            If Not Directory.Exists(Path.GetDirectoryName(CType(obj, ListViewItem).Text)) Then
                                'The directory doesn't even exist
                                If bLogErrors Then WriteEvent(String.Format(My.Resources.resUIMessages.INVALID_SEND_FILE, CType(obj, ListViewItem).Text), EventLogEntryType.Error, 9113)
                                If bVerbose Then
                                    MessageBox.Show(Me, String.Format(My.Resources.resUIMessages.INVALID_SEND_FILE, CType(obj, ListViewItem).Text), My.Resources.resUIMessages.INVALID_SEND_FILE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    tabWizard.SelectTab(WizardStep.Files)
                                    lstSendFiles.Focus()
                                End If
                                Return False
                            ElseIf Not File.Exists(CType(obj, ListViewItem).Text) _
                            AndAlso Not FileIO.FileSystem.GetName(CType(obj, ListViewItem).Text).Contains("*") _
                            AndAlso Not FileIO.FileSystem.GetName(CType(obj, ListViewItem).Text).Contains("?") Then

                                'The directory exists, but the file doesn't exist and the filename doesn't contain an asterisk (*) or question mark (?)
                                If bLogErrors Then WriteEvent(String.Format(My.Resources.resUIMessages.INVALID_SEND_FILE, CType(obj, ListViewItem).Text), EventLogEntryType.Error, 9114)
                                If bVerbose Then
                                    MessageBox.Show(Me, String.Format(My.Resources.resUIMessages.INVALID_SEND_FILE, CType(obj, ListViewItem).Text), My.Resources.resUIMessages.INVALID_SEND_FILE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    tabWizard.SelectTab(WizardStep.Files)
                                    lstSendFiles.Focus()
                                End If
                                Return False
                            End If
                        Next
                    End If
                End If

                'PAGE 2 (TYPES)
                If Not chkEmail.Checked AndAlso Not chkFTP.Checked Then
                    If bLogErrors Then WriteEvent(My.Resources.resUIMessages.NO_SEND_TYPES, EventLogEntryType.Error, 9115)
                    If bVerbose Then
                        MessageBox.Show(Me, My.Resources.resUIMessages.NO_SEND_TYPES, My.Resources.resUIMessages.NO_SEND_TYPES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        tabWizard.SelectTab(WizardStep.Types)
                        chkFTP.Focus()
                    End If
                    Return False
                ElseIf chkZipCompress.Checked Then
                    If optSingle.Checked Then
                        'If they've selected to use a single archive, make sure they have supplied an acceptable file name
                        If String.IsNullOrEmpty(txtZipName.Text) Then
                            If bLogErrors Then WriteEvent(My.Resources.resUIMessages.INVALID_ZIP_FILE, EventLogEntryType.Error, 9116)
                            If bVerbose Then
                                MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_ZIP_FILE, My.Resources.resUIMessages.INVALID_ZIP_FILE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                tabWizard.SelectTab(WizardStep.Types)
                                txtZipName.Focus()
                            End If
                            Return False
                        ElseIf String.IsNullOrEmpty(Path.GetExtension(txtZipName.Text)) Then
                            txtZipName.Text &= ".zip"
                        End If
                    End If

                    'If they've selected to use encryption, make sure they have entered something for a password
                    If chkZipEncrypt.Checked AndAlso String.IsNullOrEmpty(txtZipPassword.Text) Then
                        If bLogErrors Then WriteEvent(My.Resources.resUIMessages.INVALID_ZIP_PASSWORD, EventLogEntryType.Error, 9117)
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_ZIP_PASSWORD, My.Resources.resUIMessages.INVALID_ZIP_PASSWORD_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.Types)
                            txtZipPassword.Focus()
                        End If
                        Return False
                    End If
                End If
            End If

            'PAGE 4 (EMAIL)
            If chkEmail.Checked Then
                ' Select Case False runs the first Case whose expression evaluates to False. Each
                ' Case is therefore written as the condition that must hold, and later Cases are
                ' not evaluated once one matches.
                Select Case False
                    ' Matches when the SMTP server box is empty.
                    Case Not String.IsNullOrEmpty(txtSMTPServer.Text)
                        If bLogErrors Then WriteEvent(My.Resources.resUIMessages.INVALID_SMTP_SERVER, EventLogEntryType.Error, 9118)
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_SMTP_SERVER, My.Resources.resUIMessages.INVALID_SMTP_SERVER_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.Email)
                            tabEmail.SelectedTabIndex = EmailStep.Settings
                            txtSMTPServer.Focus()
                        End If
                        Return False
                    ' The port must be numeric and non-zero. "abc" and "0" both fail here, while
                    ' "25" passes.
                    Case Not (Not IsNumeric(updSMTPPort.Text) OrElse Val(updSMTPPort.Text) = 0)
                        If bLogErrors Then WriteEvent(My.Resources.resUIMessages.INVALID_SMTP_PORT, EventLogEntryType.Error, 9119)
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_SMTP_PORT, My.Resources.resUIMessages.INVALID_SMTP_PORT_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.Email)
                            tabEmail.SelectedTabIndex = EmailStep.Settings
                            updSMTPPort.Focus()
                        End If
                        Return False
                    ' Matches only when the To box is enabled, blank after trimming, and the form
                    ' is not in SMTP mode. A disabled To box is never required.
                    Case Not (txtTo.Enabled AndAlso String.IsNullOrEmpty(txtTo.Text.Trim()) AndAlso Not (eDisplayType = DisplayType.SMTP))
                        'eDisplayType Type SMTP means we are using as an SMTP preview only, don't check recipient address
                        If bLogErrors Then WriteEvent(My.Resources.resUIMessages.INVALID_RECIPIENT_EMAIL, EventLogEntryType.Error, 9120)
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_RECIPIENT_EMAIL, My.Resources.resUIMessages.INVALID_EMAIL_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.Email)
                            tabEmail.SelectedTabIndex = EmailStep.Message
                            txtTo.Focus()
                        End If
                        Return False
                    ' Matches when the trimmed sender fails EmailAddress.IsValid and the form is
                    ' not in SMTP mode.
                    Case EmailAddress.IsValid(txtFrom.Text.Trim()) OrElse (eDisplayType = DisplayType.SMTP)
                        'eDisplayType Type SMTP means we are using as an SMTP preview only, don't check sender address
                        If bLogErrors Then WriteEvent(My.Resources.resUIMessages.INVALID_FROM_EMAIL, EventLogEntryType.Error, 9121)
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_FROM_EMAIL, My.Resources.resUIMessages.INVALID_EMAIL_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.Email)
                            tabEmail.SelectedTabIndex = EmailStep.Message
                            txtFrom.Focus()
                        End If
                        Return False
                    ' A subject made only of spaces counts as empty.
                    Case Not String.IsNullOrEmpty(txtSubject.Text.Trim()) OrElse (eDisplayType = DisplayType.SMTP)
                        'eDisplayType Type SMTP means we are using as an SMTP preview only, don't check subject
                        If bLogErrors Then WriteEvent(My.Resources.resUIMessages.INVALID_EMAIL_SUBJECT, EventLogEntryType.Error, 9122)
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_EMAIL_SUBJECT, My.Resources.resUIMessages.INVALID_EMAIL_SUBJECT_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.Email)
                            tabEmail.SelectedTabIndex = EmailStep.Message
                            txtSubject.Focus()
                        End If
                        Return False

                        'If they have specifed addresses other than their own, check that they are all valid (includes several common separators)

                    Case Not (String.IsNullOrEmpty(txtTo.Text.Trim()) OrElse eDisplayType = DisplayType.SMTP)
                        'eDisplayType Type SMTP means we are using as an SMTP preview only, don't check recipient address

                        Dim strEmails As String = Replace(txtTo.Text.Trim(), ",", ";")
                        Dim arrEmails As String() = strEmails.Split(New [Char]() {";"c})

                        'Added check to see if ; is the only thing that is left in the string.
                        If Not String.IsNullOrEmpty(strEmails.Replace(";", String.Empty)) Then
                            For Each strEmail As String In arrEmails
                                strEmail = strEmail.Trim()
                                If Not String.IsNullOrEmpty(strEmail) AndAlso Not EmailAddress.IsValid(strEmail) Then
                                    If bLogErrors Then WriteEvent(String.Format(My.Resources.resUIMessages.INVALID_TO_EMAIL, strEmail), EventLogEntryType.Error, 9123)
                                    If bVerbose Then
                                        MessageBox.Show(Me, String.Format(My.Resources.resUIMessages.INVALID_TO_EMAIL, strEmail), My.Resources.resUIMessages.INVALID_EMAIL_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        tabWizard.SelectTab(WizardStep.Email)
                                        tabEmail.SelectedTabIndex = EmailStep.Message
                                        txtTo.Focus()
                                    End If
                                    Return False
                                End If
                            Next
                        End If

                End Select
            End If

            ' The FTP page is validated last, so any email error is reported before any FTP error.
            Return CheckOKFTP(bVerbose, bLogErrors)

        Catch ex As System.Exception
            ' DisplayErrors chooses between showing the exception to the user and only writing it
            ' to the event log. The same pattern is repeated in each handler below.
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Call this after any change to the current tab, the send-type checkboxes or the file list, so
    ''' the buttons match the state.
    ''' </summary>
    Public Sub EnableButtons()
        Try
            ' Back is disabled on the first visible step, which is Files when the file list is
            ' shown and Types otherwise.
            cmdBack.Enabled = CBool(IIf(bShowFileList, tabWizard.SelectedIndex > WizardStep.Files, tabWizard.SelectedIndex > WizardStep.Types))
            ' Finish can be pressed from any tab as soon as one send type is checked; CheckOK is
            ' what blocks an incomplete submission.
            cmdFinish.Enabled = (chkFTP.Checked Or chkEmail.Checked)
            Select Case True
                ' Next is enabled on Files only with at least one file, and on Types once a send
                ' type is checked. On FTP it is enabled only when email is also checked, because
                ' Email is the only tab after FTP. The Email tab never gets Next.
                Case tabWizard.SelectedIndex = WizardStep.Files AndAlso lstSendFiles.Items.Count > 0, _
                tabWizard.SelectedIndex = WizardStep.Types AndAlso (chkFTP.Checked OrElse chkEmail.Checked), _
                tabWizard.SelectedIndex = WizardStep.FTP AndAlso chkFTP.Checked AndAlso chkEmail.Checked
                    cmdNext.Enabled = True
                Case Else
                    cmdNext.Enabled = False
            End Select

            ' The FTP test button needs the Basic FTP sub-tab to be showing and a silent
            ' CheckOKFTP pass. This means FTP validation runs on every EnableButtons call while
            ' that sub-tab is active.
            cmdFTPTest.Enabled = (tabWizard.SelectedIndex = WizardStep.FTP AndAlso _
                                  tabFTP.SelectedTabIndex = FTPStep.Basic AndAlso CheckOKFTP(False, False))
        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        Try


            ' Forward order is Files, Types, FTP, Email. FTP is skipped when unchecked. If neither
            ' type is checked on Types, the tab stays put, which matches Next being disabled
            ' there.
            Select Case tabWizard.SelectedIndex
                Case WizardStep.Files
                    tabWizard.SelectTab(WizardStep.Types)
                Case WizardStep.Types
                    If chkFTP.Checked Then 'Go to FTP upload tab
                        tabWizard.SelectTab(WizardStep.FTP)
                    ElseIf chkEmail.Checked Then 'Go to Email tab
                        tabWizard.SelectTab(WizardStep.Email)
                    End If
                Case WizardStep.FTP
                    If chkEmail.Checked Then
                        tabWizard.SelectTab(WizardStep.Email)
                    End If
            End Select

            EnableButtons()

        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Backward order mirrors cmdNext_Click. Files is reached from Types here, but EnableButtons
    ''' disables Back on Types when the file list is hidden.
    ''' </summary>
    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        Try


            Select Case tabWizard.SelectedIndex
                Case WizardStep.Types
                    tabWizard.SelectTab(WizardStep.Files)
                Case WizardStep.FTP
                    tabWizard.SelectTab(WizardStep.Types)
                Case WizardStep.Email
                    ' Email goes back to FTP only if FTP was part of the path forward; otherwise
                    ' it returns to Types.
                    If chkFTP.Checked Then
                        tabWizard.SelectTab(WizardStep.FTP)
                    Else
                        tabWizard.SelectTab(WizardStep.Types)
                    End If
            End Select

            EnableButtons()

        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub cmdFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFinish.Click
        Try
            ' The action type is set before validation, so it stays set even when CheckOK fails
            ' and the form remains open.
            eActionType = ActionType.PromptAndExecute
            If CheckOK() Then
                ' Setting DialogResult on a modal form closes it and hands OK back to the caller.
                DialogResult = DialogResult.OK
            End If
        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try


            ' Wizard, Email and SMTP modes ask for confirmation before cancelling, while Preview
            ' closes at once. Setting DialogResult to None keeps the form open after a No answer.
            Select Case eDisplayType
                Case DisplayType.Wizard
                    Select Case MessageBox.Show(My.Resources.resUIMessages.CLOSE_PROMPT, My.Resources.resUIMessages.CLOSE_WIZARD, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        Case DialogResult.Yes
                            DialogResult = DialogResult.Cancel
                        Case Else
                            DialogResult = DialogResult.None
                    End Select
                Case DisplayType.Email
                    Select Case MessageBox.Show(My.Resources.resUIMessages.CANCEL_EMAIL_PROMPT, My.Resources.resUIMessages.CANCEL_EMAIL, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        Case DialogResult.Yes
                            DialogResult = DialogResult.Cancel
                        Case Else
                            DialogResult = DialogResult.None
                    End Select
                Case DisplayType.Preview
                    DialogResult = DialogResult.Cancel
                Case DisplayType.SMTP
                    Select Case MessageBox.Show(My.Resources.resUIMessages.CANCEL_SMTP_PROMPT, My.Resources.resUIMessages.CANCEL_SMTP, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        Case DialogResult.Yes
                            DialogResult = DialogResult.Cancel
                        Case Else
                            DialogResult = DialogResult.None
                    End Select
            End Select

        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub cmdRemoveFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveFile.Click
        Try
            Dim obj As Object
            ' Only selected items are removed; EnableButtons then refreshes Next, which depends on
            ' the list being non-empty on the Files tab.
            For Each obj In lstSendFiles.Items
                If CType(obj, ListViewItem).Selected Then
                    CType(obj, ListViewItem).Remove()
                End If
            Next
            EnableButtons()

        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub cmdAddFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddFile.Click
        Try

            ' The dialog is reset each time so earlier selections do not carry over. Its starting
            ' folder is kept between uses and falls back to My Documents only when none has been
            ' set yet.
            ofdWizardFiles.FileName = String.Empty
            ofdWizardFiles.Filter = "All files (*.*)|*.*"
            ofdWizardFiles.Multiselect = True
            If String.IsNullOrEmpty(ofdWizardFiles.InitialDirectory) Then
                ofdWizardFiles.InitialDirectory = FileIO.SpecialDirectories.MyDocuments
            End If

            If ofdWizardFiles.ShowDialog() = DialogResult.OK Then
                Dim strFile As String
                For Each strFile In ofdWizardFiles.FileNames
                    ' The full path serves as both the item key and the item text. Choosing a file
                    ' already in the list only beeps, so each path appears once.
                    If Not lstSendFiles.Items.ContainsKey(strFile) Then
                        lstSendFiles.Items.Add(strFile, strFile, 0)
                        ' The new item is always the last one, and its tooltip repeats the full
                        ' path.
                        lstSendFiles.Items(lstSendFiles.Items.Count - 1).ToolTipText = _
                        lstSendFiles.Items(lstSendFiles.Items.Count - 1).Text
                    Else
                        Beep()
                    End If
                    ' The dialog next opens in the folder of the last file chosen in this batch.
                    ofdWizardFiles.InitialDirectory = Path.GetDirectoryName(strFile)
                Next
                EnableButtons()
            End If

        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Toggling either send type can change whether Next and Finish are allowed.
    ''' </summary>
    Private Sub chkFTP_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFTP.CheckedChanged
        Me.EnableButtons()
    End Sub

    Private Sub chkEmail_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEmail.CheckedChanged
        Me.EnableButtons()
    End Sub

    ''' <summary>
    ''' The archive-name and password inputs depend on two checkboxes each, so they are recomputed
    ''' from both here. The option and encrypt handlers below repeat the same expressions, which
    ''' keeps the inputs correct whatever order the boxes are toggled in.
    ''' </summary>
    Private Sub chkZipCompress_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkZipCompress.CheckedChanged
        Try
            optSeparate.Enabled = chkZipCompress.Checked
            optSingle.Enabled = chkZipCompress.Checked
            chkZipEncrypt.Enabled = chkZipCompress.Checked
            lblZipName.Enabled = (chkZipCompress.Checked AndAlso optSingle.Checked)
            txtZipName.Enabled = (chkZipCompress.Checked AndAlso optSingle.Checked)
            lblZipPassword.Enabled = (chkZipCompress.Checked AndAlso chkZipEncrypt.Checked)
            txtZipPassword.Enabled = (chkZipCompress.Checked AndAlso chkZipEncrypt.Checked)

        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' optSeparate and optSingle both recompute the same state, so the name box follows whichever
    ''' radio button fires.
    ''' </summary>
    Private Sub optSeparate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSeparate.CheckedChanged
        lblZipName.Enabled = (chkZipCompress.Checked AndAlso optSingle.Checked)
        txtZipName.Enabled = (chkZipCompress.Checked AndAlso optSingle.Checked)
    End Sub

    Private Sub optSingle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSingle.CheckedChanged
        lblZipName.Enabled = (chkZipCompress.Checked AndAlso optSingle.Checked)
        txtZipName.Enabled = (chkZipCompress.Checked AndAlso optSingle.Checked)
    End Sub

    Private Sub chkZipEncrypt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkZipEncrypt.CheckedChanged
        lblZipPassword.Enabled = (chkZipCompress.Checked AndAlso chkZipEncrypt.Checked)
        txtZipPassword.Enabled = (chkZipCompress.Checked AndAlso chkZipEncrypt.Checked)
    End Sub

    ''' <summary>
    ''' The size box is usable only while the size limit is switched on.
    ''' </summary>
    Private Sub chkUseMaxFileSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseMaxFileSize.CheckedChanged
        updMaxFileSize.Enabled = chkUseMaxFileSize.Checked
        lblMegabytes.Enabled = chkUseMaxFileSize.Checked
    End Sub

    ''' <summary>
    ''' Username and password are disabled while default credentials are in use, and are re-enabled
    ''' when that box is cleared.
    ''' </summary>
    Private Sub chkDefaultCredentials_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDefaultCredentials.CheckedChanged
        lblSMTPPassword.Enabled = Not chkDefaultCredentials.Checked
        txtSMTPPassword.Enabled = Not chkDefaultCredentials.Checked
        lblSMTPUsername.Enabled = Not chkDefaultCredentials.Checked
        txtSMTPUsername.Enabled = Not chkDefaultCredentials.Checked
    End Sub

    ''' <summary>
    ''' The shared header labels are rewritten each time a page is entered. The Files subtitle
    ''' depends on EnableFileList.
    ''' </summary>
    Private Sub tbpFiles_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbpFiles.Enter
        Try
            lblTitle.Text = My.Resources.resUIMessages.FILES_TITLE
            lblSubtitle.Text = CStr(IIf(Me.EnableFileList, My.Resources.resUIMessages.FILES_SUBTITLE_ENABLED, My.Resources.resUIMessages.FILES_SUBTITLE_DISABLED))

        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub tbpTypes_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbpTypes.Enter
        lblTitle.Text = My.Resources.resUIMessages.TYPES_TITLE
        lblSubtitle.Text = My.Resources.resUIMessages.TYPES_SUBTITLE
    End Sub

    Private Sub tbpEmail_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbpEmail.Enter
        Try

            ' Attachments are reloaded on every entry to the Email page, so changes made on the
            ' Files page are reflected. The header then follows whichever email sub-tab is
            ' currently selected.
            LoadAttachments()
            Select Case tabEmail.SelectedTabIndex
                Case EmailStep.Message
                    lblTitle.Text = My.Resources.resUIMessages.EMAIL_MESSAGE_TITLE
                    lblSubtitle.Text = My.Resources.resUIMessages.EMAIL_MESSAGE_SUBTITLE
                Case EmailStep.Settings
                    lblTitle.Text = My.Resources.resUIMessages.EMAIL_SETTINGS_TITLE
                    lblSubtitle.Text = My.Resources.resUIMessages.EMAIL_SETTINGS_SUBTITLE
            End Select
        Catch ex As System.Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

End Class
