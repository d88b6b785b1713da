' Drives a four-tab send wizard (0 Files, 1 Types, 2 FTP, 3 Email). It moves between tabs and
' keeps the Back, Next, Finish and FTP Test buttons and the option-dependent fields enabled to
' match the current state. Next and Back skip the FTP or Email tab when that transport is
' unchecked. After each tab move, file-list change or transport toggle, the handler calls
' EnableButtons. Nearly every handler wraps its work in Try and passes failures to clsException:
' the error is shown when mShowErrors is True and written to the event log otherwise.
Option Explicit On

Imports System.IO

Partial Friend NotInheritable Class frmSendWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Recomputes every wizard button's enabled state from the selected tab, the transport
    ''' checkboxes and the file list, so call it after anything that changes one of them.
    ''' </summary>
    Public Sub EnableButtons()
        Try
            ' When mShowFilesPage is False, the Types tab is treated as the first page. For
            ' example, SelectedIndex 1 gives 1 > 1, which is False, so Back is disabled. IIf
            ' returns Object, which is implicitly converted to Boolean here.
            cmdBack.Enabled = IIf(mShowFilesPage, (tabProperties.SelectedIndex > 0), (tabProperties.SelectedIndex > 1))
            ' Next depends only on at least one transport being chosen, not on the tab. On the
            ' last reachable tab, cmdNext_Click simply leaves the selection where it is.
            cmdNext.Enabled = (chkFTP.Checked Or chkEmail.Checked)

            ' Select Case on a True value runs the first Case whose expression is also True, so
            ' each listed condition acts as an independent "OR" test for enabling Finish.
            Dim bOK As Boolean = True
            Select Case bOK
                ' Finish is allowed on Files only with at least one file, on Types with either
                ' transport, and on FTP or Email only while that transport is checked. For
                ' example, tab 2 with FTP unchecked matches nothing, so Finish is disabled.
                Case (tabProperties.SelectedIndex = 0 AndAlso lvwFiles.Items.Count > 0), (tabProperties.SelectedIndex = 1 AndAlso (chkFTP.Checked OrElse chkEmail.Checked)), (tabProperties.SelectedIndex = 2 AndAlso chkFTP.Checked), (tabProperties.SelectedIndex = 3 AndAlso chkEmail.Checked)
                    cmdFinish.Enabled = True
                Case Else
                    cmdFinish.Enabled = False
            End Select

            ' Because of AndAlso, CheckOKFTP is only called when the FTP tab and its first sub-tab
            ' are both showing.
            cmdFTPTest.Enabled = (tabProperties.SelectedIndex = 2 AndAlso tabFTPSettings.SelectedTabIndex = 0 AndAlso CheckOKFTP(False, False))
        Catch exErr As Exception
            ' The error is reported under the configured application name when one is set.
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Forward navigation skips pages for unchecked transports. From Types it goes to FTP
            ' if checked, otherwise to Email. From FTP it moves only if Email is checked,
            ' otherwise the tab stays. Tab 3 has no case and is the end.
            Select Case tabProperties.SelectedIndex
                Case 0 'Files
                    tabProperties.SelectTab(1)
                Case 1 'Types
                    If (chkFTP.Checked = True) Then
                        tabProperties.SelectTab(2)
                    ElseIf (chkEmail.Checked = True) Then
                        tabProperties.SelectTab(3)
                    End If
                Case 2 'FTP
                    If (chkEmail.Checked = True) Then
                        tabProperties.SelectTab(3)
                    End If
            End Select
            ' Refreshes the buttons for the newly selected tab, e.g. so Finish reflects the new
            ' page's condition.
            EnableButtons()
        Catch ex As System.Exception
            Dim objEx As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                objEx.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                objEx.DisplayException(ex)
            Else
                objEx.WriteToEventLog(ex)
            End If
        End Try
    End Sub
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Mirrors cmdNext_Click. Tab 0 has no case, and EnableButtons keeps Back disabled
            ' where it cannot go further.
            Select Case tabProperties.SelectedIndex
                Case 1 'Types
                    tabProperties.SelectTab(0)
                Case 2 'FTP
                    tabProperties.SelectTab(1)
                Case 3 'Email
                    ' From Email, Back returns to FTP only when FTP is a chosen transport;
                    ' otherwise it jumps straight to Types.
                    If (chkFTP.Checked) Then
                        tabProperties.SelectTab(2)
                    Else
                        tabProperties.SelectTab(1)
                    End If
            End Select
            EnableButtons()
        Catch ex As System.Exception
            Dim objEx As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                objEx.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                objEx.DisplayException(ex)
            Else
                objEx.WriteToEventLog(ex)
            End If
        End Try
    End Sub
    Private Sub cmdFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' mAct is set before validation, so it keeps this value even when CheckOK fails and
            ' the form stays open.
            mAct = ActionType.SendEncryptedZip
            ' DialogResult is set only when CheckOK passes. Setting it on a modal form closes the
            ' form and returns OK to the caller.
            If CheckOK(True, False) Then
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As System.Exception
            Dim objEx As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                objEx.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                objEx.DisplayException(ex)
            Else
                objEx.WriteToEventLog(ex)
            End If
        End Try
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Each display mode asks its own confirmation question. A display value not listed
            ' here does nothing.
            Select Case mDisplay
                Case DisplayType.Wizard
                    Dim dlgResult As DialogResult = MessageBox.Show(My.Resources.resUIMessages.CLOSE_PROMPT, My.Resources.resUIMessages.CLOSE_WIZARD, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dlgResult = Windows.Forms.DialogResult.Yes Then
                        ' Cancel closes the modal form and reports cancellation to the caller.
                        DialogResult = Windows.Forms.DialogResult.Cancel
                    Else
                        ' None keeps the form open, overriding any result the button itself would
                        ' have produced.
                        DialogResult = Windows.Forms.DialogResult.None
                    End If
                Case DisplayType.Email
                    Dim dlgResult As DialogResult = MessageBox.Show(My.Resources.resUIMessages.CANCEL_EMAIL_PROMPT, My.Resources.resUIMessages.CANCEL_EMAIL, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dlgResult = Windows.Forms.DialogResult.Yes Then
                        DialogResult = Windows.Forms.DialogResult.Cancel
                    Else
                        DialogResult = Windows.Forms.DialogResult.None
                    End If
                Case DisplayType.SMTP
                    Dim dlgResult As DialogResult = MessageBox.Show(My.Resources.resUIMessages.CANCEL_SMTP_PROMPT, My.Resources.resUIMessages.CANCEL_SMTP, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dlgResult = Windows.Forms.DialogResult.Yes Then
                        DialogResult = Windows.Forms.DialogResult.Cancel
                    Else
                        DialogResult = Windows.Forms.DialogResult.None
                    End If
            End Select
        Catch ex As System.Exception
            Dim objEx As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                objEx.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                objEx.DisplayException(ex)
            Else
                objEx.WriteToEventLog(ex)
            End If
        End Try
    End Sub
    Private Sub cmdRemoveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Removes every selected file entry from the list.
            For Each liweItem As ListViewItem In lvwFiles.Items
                If liweItem.Selected Then
                    liweItem.Remove()
                End If
            Next
            ' Removing files can bring the count to zero, which disables Finish on the Files tab.
            EnableButtons()
        Catch ex As Exception
            Dim objException As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                objException.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                objException.DisplayException(ex)
            Else
                objException.WriteToEventLog(ex)
            End If
        End Try
    End Sub
    Private Sub cmdAddFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strFileName As String
        Try
            ' The dialog is reset on each use so earlier selections are not pre-filled, and
            ' several files can be picked at once.
            OpenFileDialog1.FileName = String.Empty
            OpenFileDialog1.Filter = "All files (*.*)|*.*"
            OpenFileDialog1.Multiselect = True

            ' My Documents is used only while no start folder is known. After a pick, the start
            ' folder follows the last chosen file.
            If (System.String.IsNullOrEmpty(OpenFileDialog1.InitialDirectory) = True) Then
                OpenFileDialog1.InitialDirectory = FileIO.SpecialDirectories.MyDocuments
            End If

            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                For Each strFileName In OpenFileDialog1.FileNames
                    ' The item key is the full path, so picking a file already listed beeps
                    ' instead of adding a duplicate.
                    If (lvwFiles.Items.ContainsKey(strFileName) = False) Then
                        ' Adds the item with the path as both key and text, using image index 0.
                        lvwFiles.Items.Add(strFileName, strFileName, 0)
                        ' The new item is the last in the list. Its tooltip repeats the full path
                        ' so long paths remain readable.
                        lvwFiles.Items(lvwFiles.Items.Count - 1).ToolTipText = lvwFiles.Items(lvwFiles.Items.Count - 1).Text
                    Else
                        'File already exists
                        Beep()
                    End If
                    ' Updated for duplicates too, so after the loop it holds the folder of the
                    ' last selected file.
                    OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(strFileName)
                Next
                ' Runs only when the dialog returned OK, so a cancelled dialog leaves the buttons
                ' unchanged.
                EnableButtons()
            End If
        Catch ex As Exception
            Dim objException As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                objException.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                objException.DisplayException(ex)
            Else
                objException.WriteToEventLog(ex)
            End If
        End Try
    End Sub
    Private Sub chkFTP_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Toggling a transport can change whether Next, Finish and FTP Test are allowed.
        EnableButtons()
    End Sub
    Private Sub chkEmail_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        EnableButtons()
    End Sub
    Private Sub chkZipCompress_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' Compression is the master switch. The archive mode and encryption options are usable
            ' only while it is on.
            optSingle.Enabled = chkZipCompress.Checked
            optSeparate.Enabled = chkZipCompress.Checked
            chkZipEncrypt.Enabled = chkZipCompress.Checked
            ' The prefix needs compression plus separate archives. For example, compression on
            ' with Single selected leaves the prefix disabled.
            lblZipFilePrefix.Enabled = (chkZipCompress.Checked AndAlso optSeparate.Checked)
            txtZipFilePrefix.Enabled = (chkZipCompress.Checked AndAlso optSeparate.Checked)
            ' The password needs compression plus encryption, so unticking compression disables it
            ' even if encryption stays ticked.
            lblZipFilePassword.Enabled = (chkZipCompress.Checked AndAlso chkZipEncrypt.Checked)
            txtZipFilePassword.Enabled = (chkZipCompress.Checked AndAlso chkZipEncrypt.Checked)
        Catch exErr As Exception
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub
    Private Sub optSeparate_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' Checking one radio button unchecks the other, so both handlers recompute the same
            ' condition from optSeparate.
            lblZipFilePrefix.Enabled = (chkZipCompress.Checked AndAlso optSeparate.Checked)
            txtZipFilePrefix.Enabled = (chkZipCompress.Checked AndAlso optSeparate.Checked)
        Catch exErr As Exception
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub

    Private Sub optSingle_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' Same rule as optSeparate_CheckedChanged, since this event fires when optSeparate
            ' changes state as well.
            lblZipFilePrefix.Enabled = (chkZipCompress.Checked AndAlso optSeparate.Checked)
            txtZipFilePrefix.Enabled = (chkZipCompress.Checked AndAlso optSeparate.Checked)
        Catch exErr As Exception
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub

    Private Sub chkZipEncrypt_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' Recomputed with the compression flag as well, so the password stays disabled while
            ' compression is off.
            lblZipFilePassword.Enabled = (chkZipCompress.Checked AndAlso chkZipEncrypt.Checked)
            txtZipFilePassword.Enabled = (chkZipCompress.Checked AndAlso chkZipEncrypt.Checked)
        Catch exErr As Exception
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub

    Private Sub chkUseMaxFileSize_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' The size list and its label are usable only while a maximum file size is in effect.
            cboMaxFileSize.Enabled = chkUseMaxFileSize.Checked
            lblSplitWhenReaching.Enabled = chkUseMaxFileSize.Checked
        Catch exErr As Exception
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub

    Private Sub chkDefaultCredentials_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            ' The user and password fields are editable only when default credentials are not
            ' used, since they matter only for explicit credentials.
            lblSMTPUser.Enabled = Not chkDefaultCredentials.Checked
            txtSMTPUser.Enabled = Not chkDefaultCredentials.Checked
            lblSMTPPassword.Enabled = Not chkDefaultCredentials.Checked
            txtSMTPPassword.Enabled = Not chkDefaultCredentials.Checked
        Catch exErr As Exception
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub

    Private Sub tbpFiles_Enter(sender As Object, e As EventArgs)
        Try
            ' Entering a tab swaps the shared header and subheading labels to describe that page.
            lblHeader.Text = My.Resources.resUIMessages.FILES_TITLE
            ' The subheading depends on mFilesEnabled; IIf yields Object, which is converted to
            ' the label's String Text.
            lblSubHeading.Text = IIf(mFilesEnabled, My.Resources.resUIMessages.FILES_SUBTITLE_ENABLED, My.Resources.resUIMessages.FILES_SUBTITLE_DISABLED)
        Catch exErr As Exception
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub


    Private Sub tbpTypes_Enter(sender As Object, e As EventArgs)
        Try
            ' Types has a single fixed subtitle, unlike Files, whose subtitle depends on
            ' mFilesEnabled.
            lblHeader.Text = My.Resources.resUIMessages.TYPES_TITLE
            lblSubHeading.Text = My.Resources.resUIMessages.TYPES_SUBTITLE
        Catch exErr As Exception
            Dim ex As New MELTEDORException.clsException()
            If (Not String.IsNullOrEmpty(My.Settings.ApplicationName)) Then
                ex.ApplicationName = My.Settings.ApplicationName
            End If
            If (mShowErrors = True) Then
                ex.DisplayException(exErr)
            Else
                ex.WriteToEventLog(exErr)
            End If
        End Try
    End Sub
End Class
