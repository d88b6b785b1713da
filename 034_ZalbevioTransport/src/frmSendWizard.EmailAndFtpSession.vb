' Builds an email message or an FTP session from the values filled in on the send wizard. Both
' builders walk the file list the same way: an existing path is taken as it is, a name holding *
' or ? is expanded to the matching files in the top level of its folder, and any other entry is
' skipped without notice. With zip compression on, files are packed either one per zip, named by
' GetZipFileName against a set of names taken during that call, or all into one zip named by the
' user, inside sTempFolder, which is created on first need and reused while it stays set.
' GetFTPSession first runs CheckOKFTP and stops if it fails, and any exception in either builder
' is shown or logged before Nothing is returned.
Imports System.Text
Imports Zalbevio.Remark.Exceptions.Handler
Imports EasyByte

Partial Friend Class frmSendWizard
    Inherits System.Windows.Forms.Form

#Region " Declarations "

#End Region

#Region " Methods "

    ''' <summary>Gets an Email Message object, populated with the information that was filled out on the wizard.</summary>
    Public Function GetEmailMessage() As EmailMessage

        ' Any exception from the steps below, such as GetFiles on a folder that does not exist,
        ' ends in the Catch, so callers get Nothing rather than a partly built message.
        Try
            Dim NewEmail As New EmailMessage
            NewEmail.IsBodyHTML = True
            ' The body is sent as HTML converted from the editor's RTF, which is why IsBodyHTML is
            ' set above.
            NewEmail.Body = RTFToHTML(rteBody.RichTextBox.Rtf)
            NewEmail.From = New EmailAddress(txtFrom.Text.Trim)
            NewEmail.Subject = txtSubject.Text.Trim


            ' With compression on, the original files are never attached; only zips that clsZip
            ' reports as created are.
            If chkZipCompress.Checked Then


                'Put all files into a zip
                If String.IsNullOrEmpty(sTempFolder) Then
                    ' The unique name is used as a folder path. Once the field holds it, later
                    ' sends skip this step and write their zips into the same folder.
                    sTempFolder = GetUniqueFileName(Nothing, Nothing, Nothing)
                End If
                If Not IO.Directory.Exists(sTempFolder) Then
                    Call IO.Directory.CreateDirectory(sTempFolder)
                End If
                'Zip all the files together
                'Add the password from the textbox
                Dim vZip As New clsZip
                ' Case-insensitive, so "Data.csv.zip" and "data.csv.zip" count as one name. The
                ' set is local to this call, so names are unique within one send only.
                Dim oZipFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                ' Separate mode: each file gets its own zip, one attachment per file.
                If optSeparate.Checked Then
                    'Targetted zip files
                    'For each file, create a zip and attach it.
                    For Each lvi As ListViewItem In lstSendFiles.Items
                        ' File.Exists is False for folders, so a folder path drops through to the
                        ' wildcard test and, with no * or ?, is skipped.
                        If IO.File.Exists(lvi.Text) Then
                            'single file
                            Dim sZipFileName As String = GetZipFileName(lvi.Text, oZipFiles)
                            Dim Files As New List(Of String)
                            Files.Add(lvi.Text)
                            ' The password is empty unless encryption is ticked. A zip that fails
                            ' (False) is simply left out, with no error raised.
                            If vZip.Zip(sZipFileName, Files, IIf(Not chkZipEncrypt.Checked, String.Empty, txtZipPassword.Text)) Then
                                'Attach it
                                NewEmail.Attachments.Add(sZipFileName)
                            End If
                        ElseIf FileIO.FileSystem.GetName(lvi.Text).Contains("*") OrElse FileIO.FileSystem.GetName(lvi.Text).Contains("?") Then
                            'wildcards
                            Dim matchingFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(lvi.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(lvi.Text))
                            ' Files matched by one wildcard cannot share a name, but they can
                            ' clash with files from other list entries, which is why each goes
                            ' through GetZipFileName too.
                            For Each sFilename As String In matchingFiles
                                Dim sZipFileName As String = GetZipFileName(sFilename, oZipFiles)
                                Dim Files As New List(Of String)
                                Files.Add(sFilename)
                                If vZip.Zip(sZipFileName, Files, IIf(Not chkZipEncrypt.Checked, String.Empty, txtZipPassword.Text)) Then
                                    'Attach it
                                    NewEmail.Attachments.Add(sZipFileName)
                                End If
                            Next
                        End If
                    Next
                Else
                    'Aggregate zip file
                    'Zip all files together and attach that zip file
                    Dim sZipFileName As String = IO.Path.Combine(sTempFolder, txtZipName.Text)
                    ' Aggregate mode: every resolved path is gathered first, then packed once. The
                    ' zip name is taken as typed, with no ".zip" added and no entry in oZipFiles.
                    Dim vFiles As New List(Of String)()
                    For Each lvi As ListViewItem In lstSendFiles.Items
                        If IO.File.Exists(lvi.Text) Then
                            'single file
                            vFiles.Add(lvi.Text)
                        ElseIf FileIO.FileSystem.GetName(lvi.Text).Contains("*") OrElse FileIO.FileSystem.GetName(lvi.Text).Contains("?") Then
                            'wildcards
                            Dim matchingFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(lvi.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(lvi.Text))
                            For Each sFilename As String In matchingFiles
                                vFiles.Add(sFilename)
                            Next
                        End If
                    Next
                    ' One call packs the whole list, so a failure here leaves the message with no
                    ' attachments at all.
                    If vZip.Zip(sZipFileName, vFiles, IIf(Not chkZipEncrypt.Checked, String.Empty, txtZipPassword.Text)) Then
                        'Attach it
                        NewEmail.Attachments.Add(sZipFileName)
                    End If
                End If

            Else
                'Add all of the files into the file list
                For Each lvi As ListViewItem In lstSendFiles.Items
                    ' Without compression the original paths are attached directly, in list order,
                    ' with wildcard matches in the order GetFiles returns them.
                    If IO.File.Exists(lvi.Text) Then
                        'single file
                        NewEmail.Attachments.Add(lvi.Text)
                    ElseIf FileIO.FileSystem.GetName(lvi.Text).Contains("*") OrElse FileIO.FileSystem.GetName(lvi.Text).Contains("?") Then
                        'wildcards
                        Dim matchingFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(lvi.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(lvi.Text))
                        For Each sFilename As String In matchingFiles
                            NewEmail.Attachments.Add(sFilename)
                        Next
                    End If
                Next
            End If

            Dim slist As String = txtTo.Text.Trim
            slist = slist.Replace(",", ";")
            Dim parts() As String = slist.Split(";"c)
            ' Text made only of separators adds no recipients. The blank check inside the loop
            ' would skip those parts anyway.
            If Not String.IsNullOrEmpty(slist.Replace(";", String.Empty)) Then
                For Each s As String In parts
                    If Not String.IsNullOrEmpty(s.Trim) Then
                        NewEmail.ToList.Add(New EmailAddress(s.Trim))
                    End If
                Next
            End If

            Return NewEmail

        Catch ex As Exception
            ' DisplayErrors picks between showing the error with this form as owner and writing it
            ' quietly to the event log.
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            ' Callers must treat Nothing as "could not build the message".
            Return Nothing
        End Try

    End Function

    ''' <summary> Gets an FTP Session object, populated with data entered on the Send Wizard. 
    ''' </summary>
    Public Function GetFTPSession() As FTPSession

        Try


            ' Verbose and unlogged: on a bad field the user sees a message box and is moved to the
            ' FTP tab. When chkFTP is unticked, CheckOKFTP passes without checking anything.
            If Not CheckOKFTP(True, False) Then Return Nothing


            Dim NewFTP As New FTPSession
            ' The enum value comes from the Tag of the selected combo item. With nothing selected,
            ' reading .Tag throws, and the Catch returns Nothing.
            NewFTP.FileExistsAction = CType(DirectCast(cboFileExistsAction.SelectedItem, DevComponents.Editors.ComboItem).Tag, FTPSession.FileExistsAct)
            ' CType to Int16 throws OverflowException for values above 32767, which also lands in
            ' the Catch.
            NewFTP.FileLockTimeOut = CType(updFileLockTimeout.Value, Int16)
            NewFTP.MaxFileSize = CDbl(IIf(chkUseMaxFileSize.Checked, updMaxFileSize.Value, 0))
            NewFTP.Password = txtPassword.Text
            NewFTP.ServerAddress = txtServerAddress.Text.ToLower.Replace("ftp://", String.Empty)
            NewFTP.TargetDirectory = txtTargetDirectory.Text
            NewFTP.TransferType = CType(DirectCast(cboTransferType.SelectedItem, DevComponents.Editors.ComboItem).Tag, FTPSession.TransType)
            NewFTP.Username = txtUsername.Text

            ' Same packing rules as GetEmailMessage, but the resulting paths go into SendFiles
            ' instead of email attachments. It shares sTempFolder with that method.
            If chkZipCompress.Checked Then
                'Put all files into a zip
                If String.IsNullOrEmpty(sTempFolder) Then
                    sTempFolder = GetUniqueFileName(Nothing, Nothing, Nothing)
                End If
                If Not IO.Directory.Exists(sTempFolder) Then
                    Call IO.Directory.CreateDirectory(sTempFolder)
                End If
                'Zip all the files together
                'Add the password from the textbox
                Dim vZip As New clsZip
                ' A fresh name set per call, so names only need to be unique within this one
                ' session.
                Dim oZipFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                If optSeparate.Checked Then
                    'Targetted zip files
                    'For each file, create a zip and attach it.
                    For Each lvi As ListViewItem In lstSendFiles.Items
                        If IO.File.Exists(lvi.Text) Then
                            'single file
                            Dim sZipFileName As String = GetZipFileName(lvi.Text, oZipFiles)
                            Dim vFiles As New List(Of String)
                            vFiles.Add(lvi.Text)
                            ' A zip that clsZip fails to create is left out of SendFiles silently.
                            If vZip.Zip(sZipFileName, vFiles, IIf(Not chkZipEncrypt.Checked, String.Empty, txtZipPassword.Text)) Then
                                'Attach it
                                NewFTP.SendFiles.Add(sZipFileName)
                            End If
                        ElseIf FileIO.FileSystem.GetName(lvi.Text).Contains("*") OrElse FileIO.FileSystem.GetName(lvi.Text).Contains("?") Then
                            'wildcards
                            Dim matchingFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(lvi.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(lvi.Text))
                            For Each sFilename As String In matchingFiles
                                Dim sZipFileName As String = GetZipFileName(sFilename, oZipFiles)
                                Dim vFiles As New List(Of String)
                                vFiles.Add(sFilename)
                                If vZip.Zip(sZipFileName, vFiles, IIf(Not chkZipEncrypt.Checked, String.Empty, txtZipPassword.Text)) Then
                                    'Attach it
                                    NewFTP.SendFiles.Add(sZipFileName)
                                End If
                            Next
                        End If
                    Next
                Else
                    'Aggregate zip file
                    'Zip all files together and attach that zip file
                    Dim sZipFileName As String = IO.Path.Combine(sTempFolder, txtZipName.Text)
                    Dim vFiles As New List(Of String)()
                    For Each lvi As ListViewItem In lstSendFiles.Items
                        If IO.File.Exists(lvi.Text) Then
                            'single file
                            vFiles.Add(lvi.Text)
                        ElseIf FileIO.FileSystem.GetName(lvi.Text).Contains("*") OrElse FileIO.FileSystem.GetName(lvi.Text).Contains("?") Then
                            'wildcards
                            Dim matchingFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(lvi.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(lvi.Text))
                            For Each sFilename As String In matchingFiles
                                vFiles.Add(sFilename)
                            Next
                        End If
                    Next
                    ' One zip for everything, named exactly as typed in txtZipName.
                    If vZip.Zip(sZipFileName, vFiles, IIf(Not chkZipEncrypt.Checked, String.Empty, txtZipPassword.Text)) Then
                        'Attach it
                        NewFTP.SendFiles.Add(sZipFileName)
                    End If
                End If
            Else
                ' Without compression, existing files and wildcard matches are queued at their
                ' original paths.
                For Each lvi As ListViewItem In lstSendFiles.Items
                    If IO.File.Exists(lvi.Text) Then
                        NewFTP.SendFiles.Add(lvi.Text)
                    ElseIf FileIO.FileSystem.GetName(lvi.Text).Contains("*") OrElse FileIO.FileSystem.GetName(lvi.Text).Contains("?") Then
                        'wildcards
                        Dim matchingFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(lvi.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(lvi.Text))
                        For Each sFilename As String In matchingFiles
                            NewFTP.SendFiles.Add(sFilename)
                        Next
                    End If
                Next
            End If
            Return NewFTP

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The zip for a file sent in a zip of its own: "report.pdf.zip" in sTempFolder, or "report.pdf (2).zip"
    ''' when another file of this send already took that name.
    ''' </summary>
    Private Function GetZipFileName(ByVal sFile As String, ByVal oTaken As HashSet(Of String)) As String
        ' The name is always rebuilt from the file name alone, never from the previous try.
        Dim sZipFileName As String = IO.Path.Combine(sTempFolder, IO.Path.GetFileName(sFile) & ".zip")
        Dim i As Integer = 1
        ' HashSet.Add returns False when the name is already taken, so the loop counts up until it
        ' finds a free one. For example, three files called data.csv from different folders give
        ' data.csv.zip, data.csv (2).zip and data.csv (3).zip.
        While Not oTaken.Add(sZipFileName)
            i += 1
            sZipFileName = IO.Path.Combine(sTempFolder, IO.Path.GetFileName(sFile) & " (" & i & ").zip")
        End While
        Return sZipFileName
    End Function


    ''' <summary>This method checks the form for the required items, warning the user if necessary.</summary>
    Private Function CheckOKFTP(Optional ByVal bVerbose As Boolean = True, Optional ByVal bLogErrors As Boolean = False) As Boolean
        ' The checks run in a fixed order and stop at the first failure, so the user is shown only
        ' one problem at a time.
        Try

            ' When FTP is not chosen, nothing is checked and the result is True.
            If chkFTP.Checked Then

                'Target directory cannot have invalid characters
                If txtTargetDirectory.TextLength > 0 Then
                    ' GetInvalidPathChars returns characters; each one is turned into a
                    ' one-character string for Contains.
                    For Each c As String In IO.Path.GetInvalidPathChars()
                        If txtTargetDirectory.Text.Contains(c) Then
                            ' Every failure branch follows the same pattern: log with its own
                            ' event id when bLogErrors is set, show the message, switch to the FTP
                            ' tab and focus the field when bVerbose is set, then return False.
                            If bLogErrors Then
                                WriteEvent(My.Resources.resUIMessages.INVALID_TARGET_DIR, EventLogEntryType.Error, 9105)
                            End If
                            If bVerbose Then
                                MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_TARGET_DIR, My.Resources.resUIMessages.INVALID_TARGET_DIR_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                tabWizard.SelectTab(WizardStep.FTP)
                                txtTargetDirectory.Focus()
                            End If
                            Return False
                        End If
                    Next
                End If


                'IP Address (or hostname) must be present
                If txtServerAddress.Text.ToLower.StartsWith("ftp://") Then
                    'This is probably a user-enterd value.  If so then just get rid of it because the FTP client should handle it.

                    If String.Compare(txtServerAddress.Text, "ftp://", True) = 0 Then
                        'then the user did not enter any more than ftp://, so flag it as an error
                        If bLogErrors Then
                            WriteEvent(My.Resources.resUIMessages.INVALID_IPADDRESS, EventLogEntryType.Error, 9106)
                        End If
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_IPADDRESS, My.Resources.resUIMessages.INVALID_IPADDRESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.FTP)
                            txtServerAddress.Focus()
                        End If
                        Return False
                    End If

                    Dim uriSvr As Uri

                    Try
                        ' Text that is not a valid URI throws here, and the inner Catch reports it
                        ' under event id 9108.
                        uriSvr = New Uri(txtServerAddress.Text)
                        If String.Compare(uriSvr.Scheme, "ftp://".Substring(0, 3)) <> 0 Then
                            If bLogErrors Then
                                WriteEvent(My.Resources.resUIMessages.INVALID_IPADDRESS, EventLogEntryType.Error, 9107)
                            End If
                            If bVerbose Then
                                MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_IPADDRESS, My.Resources.resUIMessages.INVALID_IPADDRESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                tabWizard.SelectTab(WizardStep.FTP)
                                txtServerAddress.Focus()
                            End If
                            Return False
                        End If
                        If Not String.IsNullOrEmpty(txtTargetDirectory.Text) Then
                            If txtServerAddress.Text.EndsWith("/") Then
                                uriSvr = New Uri(txtServerAddress.Text & txtTargetDirectory.Text)
                            Else
                                uriSvr = New Uri(txtServerAddress.Text & "/" & txtTargetDirectory.Text)
                            End If
                        End If
                    Catch
                        If bLogErrors Then
                            WriteEvent(My.Resources.resUIMessages.INVALID_IPADDRESS, EventLogEntryType.Error, 9108)
                        End If
                        If bVerbose Then
                            MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_IPADDRESS, My.Resources.resUIMessages.INVALID_IPADDRESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            tabWizard.SelectTab(WizardStep.FTP)
                            txtServerAddress.Focus()
                        End If
                        Return False
                    End Try

                ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(txtServerAddress.Text, "^(\d{1,2}|1\d\d|2[0-4]\d|25[0-5])\.(\d{1,2}|1\d\d|2[0-4]\d|25[0-5])\.(\d{1,2}|1\d\d|2[0-4]\d|25[0-5])\.(\d{1,2}|1\d\d|2[0-4]\d|25[0-5])$") Then
                    If bLogErrors Then
                        WriteEvent(My.Resources.resUIMessages.INVALID_IPADDRESS, EventLogEntryType.Error, 9109)
                    End If
                    If bVerbose Then
                        MessageBox.Show(Me, My.Resources.resUIMessages.INVALID_IPADDRESS, My.Resources.resUIMessages.INVALID_IPADDRESS_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        tabWizard.SelectTab(WizardStep.FTP)
                        txtServerAddress.Focus()
                    End If
                    Return False
                End If

                'If there is a password, then there must be a username
                If Not String.IsNullOrEmpty(txtPassword.Text) AndAlso String.IsNullOrEmpty(txtUsername.Text) Then
                    ' This must come before the username check below, which would also fail here
                    ' but would show the less specific message.
                    If bLogErrors Then
                        WriteEvent(My.Resources.resUIMessages.PASSWORD_WITHOUT_USERNAME, EventLogEntryType.Error, 9110)
                    End If
                    If bVerbose Then
                        MessageBox.Show(Me, My.Resources.resUIMessages.PASSWORD_WITHOUT_USERNAME, My.Resources.resUIMessages.USERNAME_IS_REQUIRED_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        tabWizard.SelectTab(WizardStep.FTP)
                        txtUsername.Focus()
                    End If
                    Return False
                End If

                ' A username is needed even when no password is given.
                If String.IsNullOrEmpty(txtUsername.Text) Then
                    If bLogErrors Then
                        WriteEvent(My.Resources.resUIMessages.USERNAME_IS_REQUIRED, EventLogEntryType.Error, 9111)
                    End If
                    If bVerbose Then
                        MessageBox.Show(Me, My.Resources.resUIMessages.USERNAME_IS_REQUIRED, My.Resources.resUIMessages.USERNAME_IS_REQUIRED_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        tabWizard.SelectTab(WizardStep.FTP)
                        txtUsername.Focus()
                    End If
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception
            ' The Catch has no Return, so the function ends with the Boolean default, False, and
            ' the send is treated as not valid.
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Function


#End Region

End Class
