Option Explicit On
Option Strict On

Imports gma = Zalbevio.Transport.My.Resources.resUIMessages
Imports Zalbevio.Remark.Utilities
Imports Zalbevio.Remark.Security
Imports Zalbevio.Remark.Exceptions
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO

' RESX Keys:
'
'COMBO_BIND_ERRMSG_PREFIX
'COMBO_BIND_ERRMSG_HEADER
'INVALID_PARAM_RCVD

Partial Friend Class frmSendWizard
    Inherits System.Windows.Forms.Form

#Region " Wizard Page Events "

#Region " Send Files "

#Region " Obsolete Code "


    Private Sub tbpFTP_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbpFTP.Enter
        Try
            Select Case tabFTP.SelectedTabIndex
                Case FTPStep.Basic
                    lblTitle.Text = gma.FTP_BASIC_TITLE
                    lblSubtitle.Text = gma.FTP_BASIC_SUBTITLE
                Case FTPStep.Advanced
                    lblTitle.Text = gma.FTP_ADVANCED_TITLE
                    lblSubtitle.Text = gma.FTP_ADVANCED_SUBTITLE
            End Select
        Catch ex As Exception
            ' DisplayErrors picks the error path. When set, the exception goes to
            ' ExceptionHandler.HandleException with this form as owner. Otherwise it is only
            ' written to the event log as an Error entry. Every Catch block in this file uses the
            ' same pattern, so a failing handler never lets the exception escape the event.
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

#End Region 'Obsolete Code

#Region " Email "

    ''' <summary>
    ''' The two e-mail sub-tab handlers keep the header in step with tbpEmail_Enter, which sets the
    ''' same resource pairs by looking at tabEmail.SelectedTabIndex.
    ''' </summary>
    Private Sub tcpEmailMessage_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcpEmailMessage.Enter
        lblTitle.Text = gma.EMAIL_MESSAGE_TITLE
        lblSubtitle.Text = gma.EMAIL_MESSAGE_SUBTITLE
    End Sub
    Private Sub tcpSMTPSettings_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcpSMTPSettings.Enter
        lblTitle.Text = gma.EMAIL_SETTINGS_TITLE
        lblSubtitle.Text = gma.EMAIL_SETTINGS_SUBTITLE
    End Sub

#End Region 'Email

#Region " FTP "

    ''' <summary>
    ''' Entering either FTP sub-tab rewrites the shared lblTitle and lblSubtitle. The pair shown
    ''' always belongs to the last sub-tab that received focus.
    ''' </summary>
    Private Sub tcpFTPBasic_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcpFTPBasic.Enter
        lblTitle.Text = gma.FTP_BASIC_TITLE
        lblSubtitle.Text = gma.FTP_BASIC_SUBTITLE
    End Sub
    Private Sub tcpFTPAdvanced_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcpFTPAdvanced.Enter
        lblTitle.Text = gma.FTP_ADVANCED_TITLE
        lblSubtitle.Text = gma.FTP_ADVANCED_SUBTITLE
    End Sub

#End Region 'FTP

#End Region 'Wizard Page Events

#Region " Wizard Custom Events "

    ''' <summary>
    ''' The handler is wired to cmdLoad.Click. txtLoad and the success message are only updated when
    ''' LoadConfig returns True. A False result, whether from a cancel or not, leaves the text box
    ''' unchanged and shows nothing.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLoad.Click
        Try
            Dim strConfigPath As String = Nothing
            Dim bUserCancelled As Boolean = False

            ' strConfigPath starts as Nothing and is shown in txtLoad as it stands after
            ' LoadConfig returns.
            If LoadConfig(strConfigPath, bUserCancelled) Then
                txtLoad.Text = strConfigPath
                MessageBox.Show(Me, gma.LOAD_CONFIG_SUCCESS, gma.LOAD_CONFIG_SUCCESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' F1 help opens a topic chosen from the current wizard page. When My.Settings.HelpFile does
    ''' not exist, the request is ignored silently.
    ''' </summary>
    Private Sub frmSendWizard_HelpRequested(ByVal objSender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            If File.Exists(My.Settings.HelpFile) Then
                ' "0" is the fallback topic id. It is kept when the page has no entry in
                ' My.Settings.HelpID, or when the selected index matches none of the four steps.
                Dim HelpID_Topic As String = "0"

                ' Each case looks up the enum member's name, e.g. the text of
                ' Sender.HelpTopics.FTP, as the key into the HelpID settings collection, and
                ' converts the stored value to a string.
                Select Case tabWizard.SelectedIndex
                    Case WizardStep.Files
                        If My.Settings.HelpID.Contains(Sender.HelpTopics.Files.ToString) Then HelpID_Topic = CStr(My.Settings.HelpID(Sender.HelpTopics.Files.ToString))
                    Case WizardStep.Types
                        If My.Settings.HelpID.Contains(Sender.HelpTopics.Types.ToString) Then HelpID_Topic = CStr(My.Settings.HelpID(Sender.HelpTopics.Types.ToString))
                    Case WizardStep.FTP
                        If My.Settings.HelpID.Contains(Sender.HelpTopics.FTP.ToString) Then HelpID_Topic = CStr(My.Settings.HelpID(Sender.HelpTopics.FTP.ToString))
                    Case WizardStep.Email
                        If My.Settings.HelpID.Contains(Sender.HelpTopics.Email.ToString) Then HelpID_Topic = CStr(My.Settings.HelpID(Sender.HelpTopics.Email.ToString))
                End Select

                ' HelpNavigator.TopicId passes HelpID_Topic to the help viewer as the topic
                ' identifier.
                Help.ShowHelp(Me, My.Settings.HelpFile, HelpNavigator.TopicId, HelpID_Topic)
            End If 'My.Settings.HelpFile
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' One-shot flag for RepositionControls. It is only set after every layout step has succeeded,
    ''' so an exception leaves it False and the layout is tried again on the next call.
    ''' </summary>
    Private m_bRepositioned As Boolean

    ''' <summary>
    ''' Sizes the labels to their text for the current graphics, then places each input to the right
    ''' of its label and lines up the inputs on each page. Later steps read positions produced by
    ''' earlier ones, which is why the order matters.
    ''' </summary>
    Private Sub RepositionControls(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try
            If m_bRepositioned Then Return
            Dim meltedorPosControl As New MELTEDORRepositionControls

            ' The PaintEventArgs is passed to the autosize and position calls, so the layout runs
            ' from a paint call, where a graphics context is available.
            With meltedorPosControl
                'Order of operation is important
                .ControlAutoSize(e, New Control() {lblTitle, chkFTP, chkEmail, chkZipCompress, optSeparate, optSingle, lblZipName, chkZipEncrypt, lblZipPassword, chkDeleteLocal,
                                                lblServerAddress, lblTargetDirectory, lblUsername, lblPassword, lblTransferType, lblFileExistsAction, chkUseMaxFileSize,
                                                lblFileLockTimeOut, lblTo, lblFrom, lblSubject, lblSMTPServer, lblSMTPServerPort, chkDefaultCredentials, lblSMTPUsername,
                                                lblSMTPPassword, lblThrottleRate})

                ' Each call puts the second control to the right of the first. The optional array
                ' lists companion controls, such as unit labels, that are given to the call
                ' alongside that pair.
                .ControlPositionRight(e, lblZipName, txtZipName)
                .ControlPositionRight(e, lblZipPassword, txtZipPassword)

                .ControlPositionRight(e, lblServerAddress, txtServerAddress)
                .ControlPositionRight(e, lblTargetDirectory, txtTargetDirectory)
                .ControlPositionRight(e, lblUsername, txtUsername, Nothing, False)
                .ControlPositionRight(e, lblPassword, txtPassword, Nothing, False)
                .ControlPositionRight(e, lblTransferType, cboTransferType, Nothing, False)
                .ControlPositionRight(e, lblFileExistsAction, cboFileExistsAction, Nothing, False)
                .ControlPositionRight(e, chkUseMaxFileSize, updMaxFileSize, New Control() {lblMegabytes}, False)
                .ControlPositionRight(e, lblFileLockTimeOut, updFileLockTimeout, New Control() {lblSeconds}, False)

                .ControlPositionRight(e, lblTo, txtTo)
                .ControlPositionRight(e, lblFrom, txtFrom)
                .ControlPositionRight(e, lblSubject, txtSubject)
                .ControlPositionRight(e, lblAttachments, txtAttachments)

                .ControlPositionRight(e, lblSMTPServer, txtSMTPServer)
                .ControlPositionRight(e, lblSMTPServerPort, updSMTPPort, New Control() {chkEnableSSL}, False)
                .ControlPositionRight(e, lblSMTPUsername, txtSMTPUsername)
                .ControlPositionRight(e, lblSMTPPassword, txtSMTPPassword)
                .ControlPositionRight(e, lblThrottleRate, updThrottle, New Control() {lblMilliseconds}, False)

                ' Alignment runs after the positioning, so it works on the Left values that
                ' ControlPositionRight has just set.
                .ControlAlignLeft(New Control() {txtZipName, txtZipPassword})
                .ControlAlignLeft(New Control() {txtServerAddress, txtTargetDirectory})
                .ControlAlignLeft(New Control() {txtServerAddress, txtTargetDirectory, txtUsername, txtPassword, cboTransferType, cboFileExistsAction}, False)
                .ControlAlignLeft(New Control() {txtTo, txtFrom, txtSubject, txtAttachments})
                .ControlAlignLeft(New Control() {txtSMTPServer, txtSMTPUsername, txtSMTPPassword})
                .ControlAlignLeft(New Control() {txtSMTPServer, updSMTPPort, chkDefaultCredentials, txtSMTPUsername, txtSMTPPassword, updThrottle}, False)

                ' These two trailing controls are re-placed 3 pixels after their up-down controls,
                ' because ControlAlignLeft may have moved updSMTPPort and updThrottle after they
                ' were first positioned.
                chkEnableSSL.Left = updSMTPPort.Left + updSMTPPort.Width + 3
                lblMilliseconds.Left = updThrottle.Left + updThrottle.Width + 3
            End With

            m_bRepositioned = True
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub frmSendWizard_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

    End Sub

#End Region 'Send Files

#Region " Ftp Sites "

    ''' <summary>
    ''' The folder browser is shared with the rest of the form, so its description is reset here and
    ''' the last chosen folder is kept between uses.
    ''' </summary>
    Private Sub cmdPatternFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPatternFolder.Click
        Try
            'change the .Description to something more relevant to what the 
            ' user is selecting.
            If String.IsNullOrEmpty(fbdWizard.SelectedPath) Then
                ' A first use with no folder chosen yet starts the browser in My Documents.
                fbdWizard.SelectedPath = FileIO.SpecialDirectories.MyDocuments
            End If 'String.IsNullOrEmpty(fbdWizard.SelectedPath)

            fbdWizard.Description = gma.PATTERN_FOLDER_BROWSE_TITLE
            ' Only an OK result copies the folder into txtPatternFolder. Cancel leaves the text
            ' box as it was.
            Dim dlgResults As DialogResult = fbdWizard.ShowDialog
            If dlgResults = DialogResult.OK Then
                txtPatternFolder.Text = fbdWizard.SelectedPath
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub cmdAddPattern_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddPattern.Click
        Try
            ' A folder that does not exist only beeps. Nothing is added and EnableButtons is not
            ' called.
            If Not FileIO.FileSystem.DirectoryExists(txtPatternFolder.Text) Then
                Beep()
            Else
                ' The filter is appended to the folder as a path, so "C:\Out" with "*.log" gives
                ' "C:\Out\*.log". CheckOK later accepts names containing * or ? without looking
                ' for matching files.
                Dim strItem As String = Path.Combine(txtPatternFolder.Text, txtPatternFilter.Text)
                ' The item's key and text are both the full pattern path, so adding the same
                ' pattern again only beeps.
                If Not lstSendFiles.Items.ContainsKey(strItem) Then
                    lstSendFiles.Items.Add(strItem, strItem, 0)
                    ' The new item is the last in the list, and its tooltip shows the full path in
                    ' case the column cuts it off.
                    lstSendFiles.Items(lstSendFiles.Items.Count - 1).ToolTipText = lstSendFiles.Items(lstSendFiles.Items.Count - 1).Text
                Else
                    Beep()
                End If

                ' Called after both the add and the duplicate branches, so Next on the files page
                ' reflects the current item count.
                EnableButtons()
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Every edit is run through RemoveIllegalFileNameChars and written back, so the box only ever
    ''' holds that function's output.
    ''' </summary>
    Private Sub txtPatternFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatternFilter.TextChanged
        txtPatternFilter.Text = RemoveIllegalFileNameChars(txtPatternFilter.Text, Nothing, True, True)
    End Sub

    ''' <summary>
    ''' Stores the current FTP fields as a combo entry. The display text comes from GetSiteName and
    ''' the field values, packed into a string, from GetSiteTag.
    ''' </summary>
    Private Sub cmdSaveSite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveSite.Click
        Try
            ' The check is verbose but writes nothing to the log, so the user sees the failing FTP
            ' field and nothing is saved.
            If Not CheckOKFTP(True, False) Then
                Return
            End If

            Dim ftpnew As New ComboItem
            ftpnew.Text = GetSiteName()
            ftpnew.Tag = GetSiteTag()
            ' A duplicate is a site whose display text, i.e. server plus directory, already
            ' exists. Two sites that differ only by user or password therefore overwrite each
            ' other once the user confirms.
            Dim iCurIndex As Integer = cboFTPSites.FindStringExact(ftpnew.Text)
            If iCurIndex > -1 Then
                'Item already exists
                Dim res As DialogResult = MessageBox.Show(Me, gma.SITE_ALREADY_EXISTS, gma.SITE_ALREADY_EXISTS_TITLE, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                If res = DialogResult.OK Then
                    ' The entry is replaced in place at its old index. Cancel keeps the stored
                    ' entry unchanged.
                    cboFTPSites.Items(iCurIndex) = ftpnew
                    cboFTPSites.SelectedIndex = iCurIndex
                End If 'res
            Else 'iCurIndex > -1
                cboFTPSites.Items.Add(ftpnew)
                cboFTPSites.SelectedItem = ftpnew
            End If 'iCurIndex > -1

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the display text as the server followed by the directory, with exactly one joining
    ''' slash when a directory is present.
    ''' </summary>
    Private Function GetSiteName() As String
        Try
            Return txtServerAddress.Text & CStr(IIf(txtTargetDirectory.Text.StartsWith("/") OrElse
                                                                txtTargetDirectory.Text.Length = 0, txtTargetDirectory.Text, "/" & txtTargetDirectory.Text))
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            ' On an exception the name is Nothing. The caller then sets a ComboItem text from it.
            Return Nothing
        End Try
    End Function 'GetSiteName
    Private Function GetSiteTag() As String
        Try
            'Sequence must be maintained in Setftpinfo
            Return txtServerAddress.Text.ToLower.Replace("ftp://", String.Empty) & "<-@->" & txtTargetDirectory.Text & "<-@->" & txtUsername.Text & "<-@->" &
                   txtPassword.Text & "<-@->" & cboTransferType.SelectedIndex.ToString & "<-@->" & cboFileExistsAction.SelectedIndex.ToString
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            Return Nothing
        End Try
    End Function 'GetSiteTag
    ''' <summary>
    ''' Removes the selected site after an OK confirmation. With nothing selected it only beeps.
    ''' </summary>
    Private Sub cmdDeleteSite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteSite.Click
        Try
            If cboFTPSites.SelectedIndex > -1 Then
                Dim res As DialogResult = MessageBox.Show(Me, gma.DELETE_FTP_SITE, gma.DELETE_FTP_SITE_TITLE, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                If res = DialogResult.OK Then
                    cboFTPSites.Items.RemoveAt(cboFTPSites.SelectedIndex)
                End If
            Else
                Beep()
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Unpacks the selected site's tag back into the FTP fields, in the same field order that
    ''' GetSiteTag writes.
    ''' </summary>
    Private Sub cboFTPSites_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFTPSites.SelectedIndexChanged
        Try
            If cboFTPSites.SelectedIndex > -1 Then
                ' The entry is cast to ComboItem, so the combo must only hold ComboItem entries
                ' with a string tag.
                Dim ftpinfo() As String = Split(DirectCast(cboFTPSites.Items(cboFTPSites.SelectedIndex), ComboItem).Tag.ToString, "<-@->")
                If ftpinfo.GetLength(0) = 6 Then
                    'Sequence must be maintained in Getftpinfo
                    txtServerAddress.Text = "ftp://" & ftpinfo(0)
                    txtTargetDirectory.Text = ftpinfo(1)
                    txtUsername.Text = ftpinfo(2)
                    txtPassword.Text = ftpinfo(3)
                    ' Val reads the leading number, so "1" gives 1 and an empty part gives 0. That
                    ' number is then used directly as the combo's SelectedIndex.
                    cboTransferType.SelectedIndex = CInt(Val(ftpinfo(4)))
                    cboFileExistsAction.SelectedIndex = CInt(Val(ftpinfo(5)))
                End If '0K
            End If '-1
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub 'ftp site
    ''' <summary>
    ''' Serializes every saved site for storage. The tags are joined with "&lt;-#-&gt;", and the
    ''' result is encrypted with TDes. SetFTPSites reverses these steps.
    ''' </summary>
    Public Function GetFTPSites() As String
        Try

            'Server
            'TargetDirectory
            'UserName
            'Password
            'TransferType
            'FileExistsAction

            'MELTEDOR.SFDF.FTPSites.Sites
            'MELTEDOR.SFDF.FTPSites.RecentDirectories


            Dim strResult As String = Nothing
            ' Every item must be a ComboItem with a non-null Tag. The loop casts each one and
            ' calls Tag.ToString.
            For Each Site As ComboItem In cboFTPSites.Items
                strResult &= Site.Tag.ToString & "<-#->"
            Next 'Site
            ' With no sites, strResult is still Nothing. The function returns Nothing and the
            ' encryption step is skipped.
            If Not String.IsNullOrEmpty(strResult) Then
                If strResult.EndsWith("<-#->") Then
                    ' Only the trailing separator is removed, so two sites give "tagA<-#->tagB".
                    strResult = strResult.Substring(0, strResult.Length - "<-#->".Length)
                End If 'strResult.EndsWith

                'Encrypt strResult

                Dim tsec As TDes = GetTDes()
                ' The joined string is trimmed and passed through EightBytes before being
                ' encrypted with the three key arguments. SetFTPSites must use the same three
                ' values to read it back.
                Return tsec.Encrypt(EightBytes(strResult.Trim, True), "<key-1>", "<key-2>", "<key-3>")
            Else 'Not String.IsNullOrEmpty(strResult)
                Return strResult
            End If 'Not String.IsNullOrEmpty(strResult)
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            ' Any failure, including one in encryption, returns Nothing after the error has been
            ' reported.
            Return Nothing
        End Try
    End Function 'GetFTPSites
    ''' <summary>
    ''' Rebuilds the site list from a string produced by GetFTPSites.
    ''' </summary>
    Public Sub SetFTPSites(ByVal sFTPSites As String)
        Try
            '(Getftpinfo) same but in opposite direction
            'Sequence must be maintained in Setftpinfo

            'Decrypt strFTPSites
            Dim tsec As TDes = GetTDes()
            ' Decryption runs before the combo is cleared. If it throws, the Catch is reached with
            ' the existing site list untouched.
            sFTPSites = tsec.Decrypt(sFTPSites, "<key-1>", "<key-2>", "<key-3>", False).Trim

            ' Each part between "<-#->" separators is one site tag.
            Dim Sites() As String = Split(sFTPSites, "<-#->")
            Dim ftpinfo() As String
            Dim ftpnew As ComboItem

            ' Clearing removes every site, and only entries that parse are added back.
            cboFTPSites.Items.Clear()
            For Each Site As String In Sites
                ftpinfo = Split(Site, "<-@->")
                ' A site needs exactly six fields to be loaded. Any other count drops that site
                ' without a message.
                If ftpinfo.GetLength(0) = 6 Then
                    ftpnew = New ComboItem
                    'Sequence must be maintained in Setftpinfo
                    ftpnew.Text = "ftp://" & ftpinfo(0) & CStr(IIf(ftpinfo(1).StartsWith("/") OrElse ftpinfo(1).Length = 0, ftpinfo(1), "/" & ftpinfo(1)))
                    ftpnew.Tag = Site
                    cboFTPSites.Items.Add(ftpnew)
                End If
            Next 'Site
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills the given dictionary with every member of an enum type and binds the combo to it. Each
    ''' display key maps back to its enum value.
    ''' </summary>
    Private Sub ComboBind(ByVal tItemType As Type, ByVal dItemDictionary As Dictionary(Of String, [Enum]), ByVal cboTarget As System.Windows.Forms.ComboBox)
        'Generic Version

        Try
            ' When any argument is Nothing, a critical message box is shown instead of an
            ' exception, and the combo is left as it was.
            If Not tItemType Is Nothing AndAlso Not dItemDictionary Is Nothing AndAlso Not cboTarget Is Nothing Then
                Dim items As Array
                ' The dictionary is emptied first, so after the call it only holds this enum's
                ' members.
                dItemDictionary.Clear()
                ' [Enum].GetValues throws when tItemType is not an enum type. The Catch then
                ' reports the error and the binding is skipped.
                items = [Enum].GetValues(tItemType)

                For Each _enum As [Enum] In items
                    Dim ftpnew As New ComboItem
                    ftpnew.Text = SpaceCamelCase(_enum.ToString)
                    'Type could also be populated in the dictionary's Tag portion. but it is metadata much like the key
                    If Not dItemDictionary.ContainsKey(_enum.ToString) Then dItemDictionary.Add(SpaceCamelCase(_enum.ToString), _enum)
                Next

                ' BindingSource enumerates the dictionary as key/value pairs, so "Key" supplies
                ' the shown text and "Value" the enum value that SelectedValue returns.
                cboTarget.DataSource = New BindingSource(dItemDictionary, Nothing)

                cboTarget.DisplayMember = "Key"
                cboTarget.ValueMember = "Value"
            Else 'Not tItemType Is Nothing AndAlso Not dItemDictionary Is Nothing AndAlso Not cboTarget Is Nothing
                MsgBox(gma.COMBO_BIND_ERRMSG_PREFIX & vbCrLf & vbCrLf & gma.INVALID_PARAM_RCVD, MsgBoxStyle.Critical, gma.COMBO_BIND_ERRMSG_HEADER)
            End If 'Not tItemType Is Nothing AndAlso Not dItemDictionary Is Nothing AndAlso Not cboTarget Is Nothing
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds one ComboItem per enum member to a DotNetBar combo without clearing it first. The item
    ''' text is localized and the enum value is kept in Tag.
    ''' </summary>
    Private Sub ComboBind(ByVal tItemType As Type, ByRef cboTarget As DevComponents.DotNetBar.Controls.ComboBoxEx)
        'Non-Generic Version (Utilized By Transfer Type, File Exists Action)
        Try
            ' Only the combo is checked. A Nothing type makes GetValues throw, and the Catch
            ' handles it.
            If Not cboTarget Is Nothing Then
                Dim items As Array
                items = [Enum].GetValues(tItemType)

                For Each _enum As [Enum] In items
                    If cboTarget.FindStringExact(_enum.ToString) = -1 Then
                        Dim ftpnew As New ComboItem
                        ' The display text is the resource string whose key is the upper-cased
                        ' member name. A member Binary, for example, is looked up as "BINARY" and
                        ' then spaced by SpaceCamelCase.
                        ftpnew.Text = SpaceCamelCase(My.Resources.resUIMessages.ResourceManager.GetString(_enum.ToString.ToUpper))
                        ' The stored value is the enum member itself, so code can read Tag instead
                        ' of parsing the text.
                        ftpnew.Tag = _enum

                        cboTarget.Items.Add(ftpnew)
                    End If
                Next

                ' The combo shows each ComboItem's Text property.
                cboTarget.DisplayMember = "Text"
            Else 'Not cboTarget Is Nothing
                MsgBox(gma.COMBO_BIND_ERRMSG_PREFIX & vbCrLf & vbCrLf & gma.INVALID_PARAM_RCVD, MsgBoxStyle.Critical, gma.COMBO_BIND_ERRMSG_HEADER)
            End If 'Not cboTarget Is Nothing
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

#End Region 'Ftp Sites

#End Region 'Wizard Custom Events

End Class
