' Validates the send wizard's settings before a send and reports the first problem it finds.
' CheckOK runs its checks in a fixed order: the file list, the send method, the zip options and
' then the email settings. It finishes by handing off to CheckOKFTP for the FTP settings. Any
' failed check returns False at once, after optionally writing an event-log entry with its own
' event id and optionally showing a message box that switches to the tab holding the bad control
' and focuses it. An unexpected exception is caught, shown or logged, and the function then falls
' through to End Function, so it returns False. CheckOK can change the form: it appends ".zip" to
' a zip file name that has no extension.
Imports System.IO
Imports System.Text.RegularExpressions
Imports MELTEDORException
Partial Friend NotInheritable Class frmSendWizard
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' When this is DisplayType.ReadOnly, CheckOK skips the file, send-type and zip checks, the
   ''' recipient and sender checks, the subject check and the recipient address check; it still
   ''' checks the SMTP server, the port and all FTP settings.
   ''' </summary>
   Friend RunType As DisplayType
   ''' <summary>
   ''' While True, CheckOK skips only the file-list checks; the send-type and zip checks still run.
   ''' </summary>
   Private m_bWizardExiting As Boolean

   ''' <summary>
   ''' The validators use the page indexes as follows: 0 holds the file list, 1 the send method and
   ''' zip options, 2 the FTP settings and 3 the email settings.
   ''' </summary>
   Friend WithEvents tabControl As System.Windows.Forms.TabControl
   Friend WithEvents bttnNext As DevComponents.DotNetBar.ButtonX
   Friend WithEvents lvwFiles As DevComponents.DotNetBar.Controls.ListViewEx
   Friend WithEvents ckZipFiles As System.Windows.Forms.CheckBox
   Friend WithEvents ckSecureZip As System.Windows.Forms.CheckBox
   ''' <summary>
   ''' This is the inner tab control on email page 3; index 0 holds the recipient, sender and
   ''' subject fields, and index 1 holds the SMTP server and port.
   ''' </summary>
   Friend WithEvents superTab As DevComponents.DotNetBar.TabControl
   Friend WithEvents txtRecipientEMail As DevComponents.DotNetBar.Controls.TextBoxX
   Friend WithEvents ckEmail As System.Windows.Forms.CheckBox
   Friend WithEvents ckFTP As System.Windows.Forms.CheckBox
   Friend WithEvents txtZIPFile As DevComponents.DotNetBar.Controls.TextBoxX
   ''' <summary>
   ''' The port is read through its Text, so the SMTP check goes by what is displayed rather than by
   ''' a typed integer value.
   ''' </summary>
   Friend WithEvents txtPort As DevComponents.Editors.IntegerInput
   Friend WithEvents txtSMTP As DevComponents.DotNetBar.Controls.TextBoxX
   Friend WithEvents radFilename As System.Windows.Forms.RadioButton
   Friend WithEvents txtPasswordFTP As DevComponents.DotNetBar.Controls.TextBoxX
   Friend WithEvents txtTargetIP As DevComponents.DotNetBar.Controls.TextBoxX
   Friend WithEvents txtFolder As DevComponents.DotNetBar.Controls.TextBoxX

   ''--------------------------------------------------------------------------------
   ''	This checks to make sure the FTP settings are filled in.
   ''--------------------------------------------------------------------------------
   Private Function CheckOKFTP(Optional ByVal bVerbose As Boolean = True, Optional ByVal bLogErrors As Boolean = False) As Boolean

      ' Does nothing unless FTP is ticked, so with FTP off it always returns True. Otherwise it
      ' checks, in order, the folder characters, the server form, a password given without a user
      ' name, and then a missing user name; the first failure returns False.
      Try
         Dim invalidChar As String

         ''---------------------------------------------------------------------
         ''  If ftp is used we must check the ftp information.
         ''---------------------------------------------------------------------
         If (Me.ckFTP.Checked = True) Then
            ''------------------------------------------------------------------
            ''  Check the validity of the target folder
            ''------------------------------------------------------------------
            If (txtFolder.TextLength > 0) Then
               ' Path.GetInvalidPathChars yields Chars, and each one is widened to a String here
               ' so that Contains does a substring test against the folder text.
               For Each invalidChar In Path.GetInvalidPathChars
                  If (Me.txtFolder.Text.Contains(invalidChar) = True) Then
                     ' Logging and display are independent, so a caller may log only, show only,
                     ' do both or do neither and just read the result; the later checks follow the
                     ' same pattern.
                     If (bLogErrors) Then
                        modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_TARGET_DIR, EventLogEntryType.Error, 9105)
                     End If
                     If (bVerbose) Then
                        Dim dgr As System.Windows.Forms.DialogResult
                        dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_TARGET_DIR, _
                                                  My.Resources.resUIMessages.INVALID_TARGET_DIR_TITLE, _
                                                  MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.tabControl.SelectTab(2)
                        Me.txtFolder.Focus()
                     End If
                     Return False
                  End If
               Next
            End If
            ''------------------------------------------------------------------
            ''  We must validate the server to see that it is either a valid
            ''  ip-address or that it starts with ftp://
            ''------------------------------------------------------------------
            Dim targetDir As String
            If Me.txtTargetIP.Text.ToLower.StartsWith("ftp://") Then
               If String.Compare(Me.txtTargetIP.Text, "ftp://", True) = 0 Then
                  If (bLogErrors) Then
                     modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_IPADDRESS, EventLogEntryType.Error, 9106)
                  End If
                  If (bVerbose) Then
                     Dim dgr As System.Windows.Forms.DialogResult
                     dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_IPADDRESS, My.Resources.resUIMessages.INVALID_IPADDRESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                     Me.tabControl.SelectTab(2)
                     Me.txtTargetIP.Focus()
                  End If
                  Return False
               Else
                  Try
                     ''  Might be a valid ftp address... not necessarily, but could be
                     Dim ftpuri As New Uri(Me.txtTargetIP.Text)
                     If String.Compare(ftpuri.Scheme, "ftp://".Substring(0, 3)) <> 0 Then
                        If (bLogErrors) Then
                           modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_IPADDRESS, EventLogEntryType.Error, 9107)
                        End If
                        If (bVerbose) Then
                           Dim dgr As System.Windows.Forms.DialogResult
                           dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_IPADDRESS, My.Resources.resUIMessages.INVALID_IPADDRESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                           Me.tabControl.SelectTab(2)
                           Me.txtTargetIP.Focus()
                        End If
                        Return False
                     End If

                     targetDir = Path.DirectorySeparatorChar
                     If (String.IsNullOrEmpty(Me.txtFolder.Text) = False) Then
                        If (Me.txtTargetIP.Text.EndsWith("/")) Then
                           ftpuri = New Uri(Me.txtTargetIP.Text & Me.txtFolder.Text)
                        Else
                           ftpuri = New Uri(Me.txtTargetIP.Text & "/" & Me.txtFolder.Text)
                        End If
                     End If
                  Catch
                     ' Reached when either Uri constructor throws, whether from the server alone
                     ' or from the server joined with the folder, so a bad folder is also reported
                     ' with the server message and event 9108.
                     If (bLogErrors) Then
                        modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_IPADDRESS, EventLogEntryType.Error, 9108)
                     End If
                     If (bVerbose) Then
                        Dim dgr As System.Windows.Forms.DialogResult
                        dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_IPADDRESS, My.Resources.resUIMessages.INVALID_IPADDRESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.tabControl.SelectTab(2)
                        Me.txtTargetIP.Focus()
                     End If
                     Return False
                  End Try
               End If
            Else
               If (Regex.IsMatch(Me.txtTargetIP.Text, "^(\d{1,2}|1\d\d|2[0-4]\d|25[0-5])\.(\d{1,2}|1\d\d|2[0-4]\d|25[0-5])\.(\d{1,2}|1\d\d|2[0-4]\d|25[0-5])\.(\d{1,2}|1\d\d|2[0-4]\d|25[0-5])$") = False) Then
                  If (bLogErrors) Then
                     modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_IPADDRESS, EventLogEntryType.Error, 9109)
                  End If
                  If (bVerbose) Then
                     Dim dgr As System.Windows.Forms.DialogResult
                     dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_IPADDRESS, My.Resources.resUIMessages.INVALID_IPADDRESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                     Me.tabControl.SelectTab(2)
                     Me.txtTargetIP.Focus()
                  End If
                  Return False
               End If
            End If
            ''------------------------------------------------------------------
            ''  Check to see if this is a valid login.  Assume not enough
            ''  time to do an actual test.
            ''------------------------------------------------------------------
            If (String.IsNullOrEmpty(Me.txtPasswordFTP.Text) = False) Then
               ' This runs before the general user-name check, so a password entered with no user
               ' name gets the more specific message and event 9110 instead of 9111.
               If (String.IsNullOrEmpty(Me.txtUsername.Text)) Then
                  If (bLogErrors) Then
                     modUtils.WriteEvent(My.Resources.resUIMessages.PASSWORD_WITHOUT_USERNAME, EventLogEntryType.Error, 9110)
                  End If
                  If (bVerbose) Then
                     Dim dgr As System.Windows.Forms.DialogResult
                     dgr = MessageBox.Show(Me, My.Resources.resUIMessages.PASSWORD_WITHOUT_USERNAME, My.Resources.resUIMessages.USERNAME_IS_REQUIRED_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                     Me.tabControl.SelectTab(2)
                     Me.txtUsername.Focus()
                  End If
                  Return False
               End If
            End If
            ''------------------------------------------------------------------
            ''  Check to see if the username is blank and return an error
            ''  if it is.
            ''------------------------------------------------------------------
            If (String.IsNullOrEmpty(Me.txtUsername.Text) = True) Then
               ' A user name is required for every FTP send, even when no password is given.
               If (bLogErrors) Then
                  modUtils.WriteEvent(My.Resources.resUIMessages.USERNAME_IS_REQUIRED, EventLogEntryType.Error, 9111)
               End If
               If (bVerbose) Then
                  Dim dgr As System.Windows.Forms.DialogResult
                  dgr = MessageBox.Show(Me, My.Resources.resUIMessages.USERNAME_IS_REQUIRED, My.Resources.resUIMessages.USERNAME_IS_REQUIRED_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                  Me.tabControl.SelectTab(2)
                  Me.txtUsername.Focus()
               End If
               Return False
            End If
         End If
         ''---------------------------------------------------------------------
         ''  Must be OK
         ''---------------------------------------------------------------------
         Return True
      Catch fail As Exception
         ' After the exception is handled, execution leaves the Try and reaches End Function
         ' without a Return, so the function yields False.
         Dim ex As New clsException

         If (String.IsNullOrEmpty(My.Settings.ApplicationName) = False) Then
            ex.ApplicationName = My.Settings.ApplicationName
         End If

         ' When this flag is False the exception is displayed; when True it is only written to the
         ' event log.
         If (m_bSupressErrorMessages = False) Then
            ex.DisplayException(fail, True)
         Else
            ex.WriteToEventLog(fail, EventLogEntryType.Error)
         End If
      End Try
      ''------------------------------------------------------------------------
   End Function


   ''--------------------------------------------------------------------------------
   ''	This checks to make sure everything is OK on the form.
   ''--------------------------------------------------------------------------------
   Public Function CheckOK(Optional ByVal bVerbose As Boolean = True, Optional ByVal bLogErrors As Boolean = False) As Boolean
      ' The file, send-type and zip checks run only when the form is not read-only. The email
      ' checks run whenever email is ticked, and the final result always comes from CheckOKFTP
      ' when every earlier check passes.
      Try
         ''---------------------------------------------------------------------
         ''  Make sure there is at least 1 file to send.
         ''---------------------------------------------------------------------
         If (RunType <> DisplayType.[ReadOnly]) Then
            ' When the wizard is exiting, the file checks are skipped, but the send-type and zip
            ' checks below still run.
            If (m_bWizardExiting = False) Then
               ' An empty list always fails, because there is nothing to send.
               If (Me.lvwFiles.Items.Count = 0) Then
                  If (bLogErrors) Then
                     modUtils.WriteEvent(My.Resources.resUIMessages.NO_SEND_FILES, EventLogEntryType.Error, 9112)
                  End If
                  If (bVerbose) Then
                     Dim dgr As System.Windows.Forms.DialogResult
                     dgr = MessageBox.Show(Me, My.Resources.resUIMessages.NO_SEND_FILES, My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                     Me.tabControl.SelectTab(0)
                     Me.bttnNext.Focus()
                  End If
                  Return False
               End If

               ''------------------------------------------------------------------
               ''  Check each file that the user has selected.
               ''------------------------------------------------------------------
               For Each item As ListViewItem In lvwFiles.Items
                  ''------------------------------------------------------------------
                  ''  Check to see if the directory exists.
                  ''------------------------------------------------------------------
                  If (Directory.Exists(Path.GetDirectoryName(item.Text)) = False) Then
                     ' Reached when the folder part of an entry does not exist. A bare name such
                     ' as "report.txt" gives an empty folder, for which Directory.Exists returns
                     ' False, so it fails here with event 9113.
                     If (bLogErrors) Then
                        modUtils.WriteEvent(String.Format(My.Resources.resUIMessages.INVALID_SEND_FILE, item.Text), EventLogEntryType.Error, 9113)
                     End If
                     If (bVerbose) Then
                        Dim dgr As System.Windows.Forms.DialogResult
                        dgr = MessageBox.Show(Me, String.Format(My.Resources.resUIMessages.INVALID_SEND_FILE, item.Text), My.Resources.resUIMessages.INVALID_SEND_FILE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.tabControl.SelectTab(0)
                        Me.lvwFiles.Focus()
                     End If
                     Return False
                  Else
                     ''------------------------------------------------------------------
                     ''  Directory exists now check to see if the file exists (possibly
                     ''  however with wildcards)
                     ''------------------------------------------------------------------
                     If (File.Exists(item.Text) = False) AndAlso Not _
                     (Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text).Contains("*")) Then
                        ' Only names with no wildcard reach this point and fail when the file is
                        ' missing. A pattern such as "C:\logs\*.txt" or "data?.csv" passes as long
                        ' as its folder exists, and it is not checked for matches.
                        If (Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text).Contains("?") = False) Then
                           If (bLogErrors) Then
                              modUtils.WriteEvent(String.Format(My.Resources.resUIMessages.INVALID_SEND_FILE, item.Text), EventLogEntryType.Error, 9114)
                           End If
                           If (bVerbose) Then
                              Dim dgr As System.Windows.Forms.DialogResult
                              dgr = MessageBox.Show(Me, String.Format(My.Resources.resUIMessages.INVALID_SEND_FILE, item.Text), My.Resources.resUIMessages.INVALID_SEND_FILE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                              Me.tabControl.SelectTab(0)
                              Me.lvwFiles.Focus()
                           End If
                           Return False
                        End If
                     End If
                  End If
               Next
            End If
            ''------------------------------------------------------------------
            ''  Either email or FTP must be selected because these are the
            ''  only 2 ways we can send at this time.
            ''------------------------------------------------------------------
            If (ckEmail.Checked = False) Then
               ' Both boxes must be unticked to fail, so ticking either email or FTP satisfies
               ' this check.
               If (ckFTP.Checked = False) Then
                  If (bLogErrors) Then
                     modUtils.WriteEvent(My.Resources.resUIMessages.NO_SEND_TYPES, EventLogEntryType.Error, 9115)
                  End If
                  If (bVerbose) Then
                     Dim dgr As System.Windows.Forms.DialogResult
                     dgr = MessageBox.Show(Me, My.Resources.resUIMessages.NO_SEND_TYPES, My.Resources.resUIMessages.NO_SEND_TYPES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                     Me.tabControl.SelectTab(1)
                     Me.ckFTP.Focus()
                  End If
                  Return False
               End If
            End If
            ''------------------------------------------------------------------
            ''	The zip file must have a name and, if secured, a password
            ''------------------------------------------------------------------
            If (ckZipFiles.Checked) Then
               ' A name is needed only when the filename option is chosen; with another option the
               ' name box is not checked, although the password check below still applies.
               If (Me.radFilename.Checked) Then
                  If (String.IsNullOrEmpty(Me.txtZIPFile.Text)) Then
                     If (bLogErrors) Then
                        modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_ZIP_FILE, EventLogEntryType.Error, 9116)
                     End If
                     If (bVerbose) Then
                        Dim dgr As System.Windows.Forms.DialogResult
                        dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_ZIP_FILE, My.Resources.resUIMessages.INVALID_ZIP_FILE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.tabControl.SelectTab(1)
                        Me.txtZIPFile.Focus()
                     End If
                     Return False
                  ElseIf (String.IsNullOrEmpty(Path.GetExtension(Me.txtZIPFile.Text))) Then
                     ' The fix is written back into the text box, so "backup" becomes "backup.zip"
                     ' while "backup.tar" is left as it is. Running the check again does not add a
                     ' second extension.
                     Me.txtZIPFile.Text &= ".zip"
                  End If
               End If
               ' A secured zip needs a non-empty password; spaces alone count as a password here
               ' because the text is not trimmed.
               If (ckSecureZip.Checked) Then
                  If (String.IsNullOrEmpty(Me.txtPassword.Text)) Then
                     If (bLogErrors) Then
                        modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_ZIP_PASSWORD, EventLogEntryType.Error, 9117)
                     End If
                     If (bVerbose) Then
                        Dim dgr As System.Windows.Forms.DialogResult
                        dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_ZIP_PASSWORD, My.Resources.resUIMessages.INVALID_ZIP_PASSWORD_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.tabControl.SelectTab(1)
                        Me.txtPassword.Focus()
                     End If
                     Return False
                  End If
               End If
            End If
         End If
         ''---------------------------------------------------------------------
         ''  If email is used we must check the SMTP settings.
         ''---------------------------------------------------------------------
         If (Me.ckEmail.Checked) Then
            ' isOK is never changed; it serves only as a constant True in the comparisons below,
            ' so "isOK = X" means X and "isOK <> X" means Not X.
            Dim isOK As Boolean = True
            ''------------------------------------------------------------------
            ''  Check to see if the smtp server is filled in.
            ''------------------------------------------------------------------
            If (isOK = (String.IsNullOrEmpty(Me.txtSMTP.Text))) Then
               ' The server name is only tested for being empty, so any non-empty text, including
               ' spaces, passes.
               If (bLogErrors) Then
                  modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_SMTP_SERVER, EventLogEntryType.Error, 9118)
               End If
               If (bVerbose) Then
                  Dim dgr As System.Windows.Forms.DialogResult
                  dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_SMTP_SERVER, My.Resources.resUIMessages.INVALID_SMTP_SERVER_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                  Me.tabControl.SelectTab(3)
                  Me.superTab.SelectedTabIndex = 1
                  Me.txtSMTP.Focus()
               End If
               Return False
            End If
            ''------------------------------------------------------------------
            ''  Check the port number to verify that it is actually a number.
            ''------------------------------------------------------------------
            If (isOK <> (IsNumeric(Me.txtPort.Text) AndAlso (Val(Me.txtPort.Text) <> 0))) Then
               ' This fails when the text is not numeric or when Val gives 0. For example, "0" and
               ' "abc" fail, while "25" and "587" pass; no upper bound is checked.
               If (bLogErrors) Then
                  modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_SMTP_PORT, EventLogEntryType.Error, 9119)
               End If
               If (bVerbose) Then
                  Dim dgr As System.Windows.Forms.DialogResult
                  dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_SMTP_PORT, My.Resources.resUIMessages.INVALID_SMTP_PORT_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                  Me.tabControl.SelectTab(3)
                  Me.superTab.SelectedTabIndex = 1
                  Me.txtPort.Focus()
               End If
               Return False
            End If
            ''------------------------------------------------------------------
            ''  Check to see if the email address is filled in.
            ''------------------------------------------------------------------
            If (txtRecipientEMail.Enabled = True) Then
               ' A disabled recipient box is skipped entirely, and a blank recipient is tolerated
               ' on a read-only form. The text is trimmed, so spaces alone count as blank.
               If (String.IsNullOrEmpty(Me.txtRecipientEMail.Text.Trim())) Then
                  If (RunType <> DisplayType.[ReadOnly]) Then
                     If (bLogErrors) Then
                        modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_RECIPIENT_EMAIL, EventLogEntryType.Error, 9120)
                     End If
                     If (bVerbose) Then
                        Dim dgr As System.Windows.Forms.DialogResult
                        dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_RECIPIENT_EMAIL, My.Resources.resUIMessages.INVALID_EMAIL_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.tabControl.SelectTab(3)
                        Me.superTab.SelectedTabIndex = 0
                        Me.txtRecipientEMail.Focus()
                     End If
                     Return False
                  End If
               End If
            End If
            ''------------------------------------------------------------------
            ''  Check from Email address
            ''------------------------------------------------------------------
            If (Not modUtils.IsValidEmailAddress(Me.txtFrom.Text.Trim, False) AndAlso (RunType <> DisplayType.[ReadOnly])) Then
               ' The sender address is trimmed and must satisfy modUtils.IsValidEmailAddress
               ' unless the form is read-only; a failure reports event 9121.
               If (bLogErrors) Then
                  modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_FROM_EMAIL, EventLogEntryType.Error, 9121)
               End If
               If (bVerbose) Then
                  Dim dgr As System.Windows.Forms.DialogResult
                  dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_FROM_EMAIL, My.Resources.resUIMessages.INVALID_EMAIL_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                  Me.tabControl.SelectTab(3)
                  Me.superTab.SelectedTabIndex = 0
                  Me.txtFrom.Focus()
               End If
               Return False
            End If
            ''------------------------------------------------------------------
            '' If the subject line is filled in.
            ''------------------------------------------------------------------
            If (isOK = (String.IsNullOrEmpty(Me.txtSubject.Text.Trim()) AndAlso (RunType <> DisplayType.[ReadOnly]))) Then
               ' This fails only when the trimmed subject is empty and the form is not read-only.
               If (bLogErrors) Then
                  modUtils.WriteEvent(My.Resources.resUIMessages.INVALID_EMAIL_SUBJECT, EventLogEntryType.Error, 9122)
               End If
               If (bVerbose) Then
                  Dim dgr As System.Windows.Forms.DialogResult
                  dgr = MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_EMAIL_SUBJECT, My.Resources.resUIMessages.INVALID_EMAIL_SUBJECT_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                  Me.tabControl.SelectTab(3)
                  Me.superTab.SelectedTabIndex = 0
                  Me.txtSubject.Focus()
               End If
               Return False
            End If
            ''------------------------------------------------------------------
            ''  Check to see if the user entered multipile email addresses
            ''  for the email send tab.   If the user did, we must split them
            ''------------------------------------------------------------------
            If ((String.IsNullOrEmpty(Me.txtRecipientEMail.Text.Trim) = False) AndAlso (RunType <> DisplayType.[ReadOnly])) Then
               Dim original As String = Me.txtRecipientEMail.Text.Trim
               Dim emailAddresses() As String = Me.txtRecipientEMail.Text.Trim.Split(CType(";", Char))
               Dim E_mail As ArrayList = New ArrayList
               ''------------------------------------------------------------------
               ''  Skip the check if there are no email addresses at all.
               ''------------------------------------------------------------------
               If (String.IsNullOrEmpty(original.Replace(";", String.Empty))) Then
                  ''  Do Nothing....
               Else
                  ' A text that is only semicolons, such as ";;", skips the loop above; otherwise
                  ' every non-blank piece must pass, and the first invalid one is named in the
                  ' message.
                  For Each email As String In emailAddresses
                     email = email.Trim

                     If (String.IsNullOrEmpty(email) = False) Then
                        ''------------------------------------------------------------------
                        ''  Use the already written function to check the email address.
                        ''------------------------------------------------------------------
                        If (Not modUtils.IsValidEmailAddress(email, False)) Then
                           If (bLogErrors) Then
                              modUtils.WriteEvent(String.Format(My.Resources.resUIMessages.INVALID_TO_EMAIL, email), EventLogEntryType.Error, 9123)
                           End If
                           If (bVerbose) Then
                              Dim dgr As System.Windows.Forms.DialogResult
                              dgr = MessageBox.Show(Me, String.Format(My.Resources.resUIMessages.INVALID_TO_EMAIL, email), My.Resources.resUIMessages.INVALID_EMAIL_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                              Me.tabControl.SelectTab(3)
                              Me.superTab.SelectedTabIndex = 0
                              Me.txtRecipientEMail.Focus()
                           End If
                           Return False
                        End If
                     End If
                  Next
               End If
            End If
         End If
         ''---------------------------------------------------------------------
         ''  Now check and make sure everything for the FTP settings is OK
         ''---------------------------------------------------------------------
         Return CheckOKFTP(bVerbose, bLogErrors)
      Catch ex As Exception

         ' This handles exceptions the same way CheckOKFTP does; after handling, the function
         ' reaches End Function and so returns False.
         Dim zalbevioException As New clsException

         If (String.IsNullOrEmpty(My.Settings.ApplicationName) = False) Then
            zalbevioException.ApplicationName = My.Settings.ApplicationName
         End If

         ' Exceptions raised inside CheckOKFTP are already handled there and come back as False,
         ' so this handler sees only exceptions from CheckOK's own checks.
         If (m_bSupressErrorMessages = False) Then
            zalbevioException.DisplayException(ex, True)
         Else
            zalbevioException.WriteToEventLog(ex, EventLogEntryType.Error)
         End If
      End Try
      ''------------------------------------------------------------------------
   End Function
End Class
