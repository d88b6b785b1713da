' Builds the two outbound transfer objects of the wizard, an SMTP email message and an FTP
' session, from the values entered in its controls. Both methods walk the same file list in the
' same way. Each entry is either an existing file or a wildcard pattern, which is expanded over
' the top level of its folder. When zipping is on, the files are packed into myTempDir, either one
' zip per file or one combined archive named by the user. GetFreeZipPath keeps per-file zip names
' distinct through a set created once per call. On any exception, either method reports it as a
' message box or an event log entry and returns Nothing.
Imports System.Net.Mime

Imports Microsoft.VisualBasic.FileIO
Imports MELTEDORException

Partial Friend NotInheritable Class frmSendWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Folder for generated zips. When empty, it is set from GetUniqueFileName by the first call
    ''' that zips, and it is created if missing. Both methods then reuse it on later calls.
    ''' </summary>
    Friend myTempDir As String

    ''' <summary>
    ''' Each item's Text is a full path, or a path whose last segment holds * or ? wildcards.
    ''' Entries that are neither an existing file nor a wildcard pattern are skipped without any
    ''' message.
    ''' </summary>
    Friend WithEvents lvFiles As DevComponents.DotNetBar.Controls.ListViewEx
    Friend WithEvents chkZipAttachments As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Passed as the third argument of clsZip.Zip only while chkBreakAttachments is checked.
    ''' Otherwise an empty string is passed instead.
    ''' </summary>
    Friend WithEvents txtBreakAttachmentDirectory As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents chkBreakAttachments As System.Windows.Forms.CheckBox
    Friend WithEvents nuFileLockTimeout As DevComponents.Editors.DoubleInput
    Friend WithEvents chkLimitFileSize As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Read only while chkLimitFileSize is checked. Otherwise the FTP session gets a MaxFileSize of
    ''' 0.
    ''' </summary>
    Friend WithEvents nuMaxFileSize As DevComponents.Editors.DoubleInput
    Friend WithEvents txtBody As Zalbevio.Remark.Editors.RichText.RichTextEditor
    ''' <summary>
    ''' File name of the single combined archive inside myTempDir. It is used exactly as typed, with
    ''' no ".zip" appended.
    ''' </summary>
    Friend WithEvents txtZipFilename As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents chkUseDefaultCredentials As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseSSL As System.Windows.Forms.CheckBox
    Friend WithEvents nuSMTPPort As DevComponents.Editors.IntegerInput
    Friend WithEvents nuThrottleRate As DevComponents.Editors.IntegerInput
    Friend WithEvents rdoZipIndividualFiles As System.Windows.Forms.RadioButton
    Friend WithEvents txtFTPUsername As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents cmbTransferType As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents txtFTPPassword As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtFTPServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents cmbExistsAction As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents txtTargetFolder As DevComponents.DotNetBar.Controls.TextBoxX

#Region " Properties and Methods "

    Public Function GetEmailMessage() As EmailMessage
        Dim Msg As EmailMessage = Nothing
        Try
            '''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' fetches the email message.  controls zipping
            ' and getting things in the right place.
            '''''''''''''''''''''''''''''''''''''''''''''''''''''
            Msg = New EmailMessage

            With Msg
                .EnableSSL = chkUseSSL.Checked ' omg, a ssl check box isn't needed.  It is now :( 
                ' The body is HTML because the next line converts the editor's RTF content to
                ' HTML.
                .Message.IsBodyHtml = True
                .Message.Body = RTFToHTML(txtBody.RichTextBox.Rtf)
                ' MailAddress throws on an empty or malformed sender. The Catch below then
                ' disposes the partly built message and the method returns Nothing.
                .Message.From = New Net.Mail.MailAddress(txtFrom.Text.Trim)
                .Message.Subject = txtSubject.Text.Trim
                .Message.Priority = Net.Mail.MailPriority.Normal
                ' Text is converted implicitly to the numeric property. Text that does not convert
                ' throws and ends in the Catch, just like a bad sender.
                .Port = Me.nuSMTPPort.Text
                .SMTPPassword = txtSMTPPassword.Text
                .SMTPServer = txtSMTPServer.Text
                .SMTPUserName = txtSMTPUsername.Text
                .ThrottleRate = Me.nuThrottleRate.Text

                .UseDefaultCredentials = chkUseDefaultCredentials.Checked

                ' ok, now we got to deal with that attachment chaos.
                ' each file or folder has the potential of turning into a zip file
                ' AND each file has the potential of being broken into a piece.

                If chkZipAttachments.Checked Then
                    '' ok, we need to zip up all files.			  
                    '' lets figure out our temp folder ...... 
                    ''then zip up the files.

                    If String.IsNullOrEmpty(myTempDir) Then myTempDir = GetUniqueFileName(Nothing, Nothing, Nothing)
                    ' CreateDirectory also creates any missing parent folders of myTempDir.
                    If Not IO.Directory.Exists(myTempDir) Then
                        Dim tDir As IO.DirectoryInfo = IO.Directory.CreateDirectory(myTempDir)
                    End If


                    ' One zipper and one name set serve the whole call. The set compares paths
                    ' ignoring case, so "Data.csv" and "data.csv" from different folders cannot
                    ' map to the same zip on a case-insensitive file system.
                    Dim Z As New clsZip
                    Dim zipPaths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

                    If Me.rdoZipIndividualFiles.Checked Then

                        For Each it As ListViewItem In Me.lvFiles.Items

                            ' An entry that exists as a file is taken literally. Only entries that
                            ' do not exist are tested for wildcards.
                            If System.IO.File.Exists(it.Text) Then
                                ' Each zip is named after its source file, so "report.pdf" becomes
                                ' "report.pdf.zip" in myTempDir, or "report.pdf (2).zip" when another
                                ' file of this message already took that name.
                                Dim zipFileName As String = GetFreeZipPath(IO.Path.GetFileName(it.Text), zipPaths)
                                Dim files As New List(Of String)
                                files.Add(it.Text)
                                ' The zip is attached only when Zip returns True. A source file
                                ' whose zip fails is dropped without any message, and the loop
                                ' moves on.
                                If Z.Zip(zipFileName, files, IIf(Me.chkBreakAttachments.Checked = False, String.Empty, Me.txtBreakAttachmentDirectory.Text)) = True Then
                                    Dim Attachment As New Net.Mail.Attachment(zipFileName)
                                    Msg.Message.Attachments.Add(Attachment)
                                End If
                            ElseIf FileIO.FileSystem.GetName(it.Text).Contains("*") OrElse FileIO.FileSystem.GetName(it.Text).Contains("?") Then
                                Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                                ' The pattern is applied to the entry's own folder only, without
                                ' subfolders. For example, "C:\out\*.csv" yields every .csv
                                ' directly in C:\out. A pattern with no matches adds nothing.
                                files = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(it.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(it.Text))
                                For Each it2 As String In files
                                    ' One folder cannot yield the same name twice, but other list
                                    ' entries can. That is why the set spans the whole call and
                                    ' not just this pattern.
                                    Dim zipFileName As String = GetFreeZipPath(IO.Path.GetFileName(it2), zipPaths)
                                    Dim zipFiles As New List(Of String)
                                    zipFiles.Add(it2)
                                    If Z.Zip(zipFileName, zipFiles, IIf(Me.chkBreakAttachments.Checked = False, String.Empty, Me.txtBreakAttachmentDirectory.Text)) = True Then
                                        Dim Attachment As New Net.Mail.Attachment(zipFileName)
                                        Msg.Message.Attachments.Add(Attachment)
                                    End If
                                Next
                            End If
                        Next
                    Else
                        ' Every file collected below, from plain entries and expanded patterns
                        ' alike, goes into this one archive.
                        Dim ZipFileName As String = IO.Path.Combine(myTempDir, txtZipFilename.Text)

                        Dim files As New List(Of String)
                        For Each it As ListViewItem In Me.lvFiles.Items
                            If System.IO.File.Exists(it.Text) Then
                                files.Add(it.Text)
                            ElseIf FileIO.FileSystem.GetName(it.Text).Contains("*") OrElse FileIO.FileSystem.GetName(it.Text).Contains("?") Then
                                Dim lstFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                                lstFiles = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(it.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(it.Text))
                                For Each it2 As String In lstFiles
                                    files.Add(it2)
                                Next
                            End If
                        Next
                        ' Zip is called even if the list collected no files. Whether an attachment
                        ' results then depends only on its return value.
                        If Z.Zip(ZipFileName, files, IIf(Me.chkBreakAttachments.Checked = False, String.Empty, Me.txtBreakAttachmentDirectory.Text)) = True Then
                            Dim Attachment As New Net.Mail.Attachment(ZipFileName)
                            Msg.Message.Attachments.Add(Attachment)
                        End If
                    End If

                Else
                    ' Without zipping, the source files are attached directly, and nothing is
                    ' written to myTempDir.
                    For Each it As ListViewItem In Me.lvFiles.Items
                        If System.IO.File.Exists(it.Text) Then
                            Dim Attachment As New Net.Mail.Attachment(it.Text)
                            Msg.Message.Attachments.Add(Attachment)
                        ElseIf FileIO.FileSystem.GetName(it.Text).Contains("*") OrElse FileIO.FileSystem.GetName(it.Text).Contains("?") Then
                            Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                            files = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(it.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(it.Text))
                            For Each it2 As String In files
                                Dim Attachment As New Net.Mail.Attachment(it2)
                                Msg.Message.Attachments.Add(Attachment)
                            Next
                        End If
                    Next
                End If
            End With
            Dim recipients As String = txtTo.Text.Trim
            recipients = recipients.Replace(",", ";")
            Dim ToArray() As String = recipients.Split(";")
            Dim CCLIST As New ArrayList
            ' Skips the loop when the field holds only separators. Whitespace-only segments are
            ' still filtered inside the loop by the Trim check.
            If Not String.IsNullOrEmpty(recipients.Replace(";", String.Empty)) Then

                For Each Address As String In ToArray
                    If Not String.IsNullOrEmpty(Address.Trim) Then
                        Msg.ToList.Add(Address.Trim)
                    End If
                Next
            End If

            Return Msg
        Catch ex As Exception
            ' Disposing the MailMessage also disposes the attachments already added, so their
            ' files are released before Nothing is returned.
            If Msg IsNot Nothing Then Msg.Message.Dispose()
            Dim ce As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                ce.ApplicationName = My.Settings.ApplicationName
            End If
            ' The shared ExceptionsInMessageBoxes flag decides between an interactive dialog and a
            ' silent event log entry. Either way, the caller only sees Nothing.
            If ExceptionsInMessageBoxes Then
                ce.DisplayException(ex, True, ExceptionTypes.Standard, False, Nothing, False, Nothing)
            Else
                ce.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Produces a configured FTPSession, or Nothing when CheckOKFTP rejects the input or any step
    ''' throws. If either combo box has no selection, reading the Tag of its SelectedItem throws,
    ''' and the Catch returns Nothing.
    ''' </summary>
    Public Function GetFTPSession() As FTPSession
        Try
            If Not CheckOKFTP(True, False) Then
                Return Nothing
            End If
            Dim i As New FTPSession
            ' The enum value is stored in the Tag of each ComboItem, so the displayed text can
            ' differ from the value used.
            i.FileExistsAction = CType(CType(cmbExistsAction.SelectedItem, DevComponents.Editors.ComboItem).Tag, FTPSession.FileExistsAct)
            i.FileLockTimeOut = nuFileLockTimeout.Value
            ' A MaxFileSize of 0 is what the session receives when no limit is chosen.
            i.MaxFileSize = IIf(chkLimitFileSize.Checked, nuMaxFileSize.Value, 0)
            i.Password = txtFTPPassword.Text
            i.ServerAddress = txtFTPServer.Text.ToLower.Replace("ftp://", String.Empty) ''Leave off the ftp:// if user entered ...
            i.TargetDirectory = txtTargetFolder.Text
            i.TransferType = CType(CType(cmbTransferType.SelectedItem, DevComponents.Editors.ComboItem).Tag, FTPSession.TransType)
            i.Username = txtFTPUsername.Text


            ' Same zipping rules as GetEmailMessage, except that resulting paths go into SendFiles
            ' instead of becoming mail attachments.
            If chkZipAttachments.Checked Then
                '' ok, we need to zip up all files.			  
                '' lets figure out our temp folder ...... 
                ''then zip up the files.

                If String.IsNullOrEmpty(myTempDir) Then myTempDir = GetUniqueFileName(Nothing, Nothing, Nothing)
                If Not IO.Directory.Exists(myTempDir) Then
                    IO.Directory.CreateDirectory(myTempDir)
                End If


                ' A fresh name set per call, so a zip name freed in an earlier call can be taken
                ' again. That earlier file in myTempDir is then handed to Zip again.
                Dim Z As New clsZip
                Dim zipPaths As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

                If Me.rdoZipIndividualFiles.Checked Then
                    For Each it As ListViewItem In Me.lvFiles.Items

                        If System.IO.File.Exists(it.Text) Then
                            Dim zipFileName As String = GetFreeZipPath(IO.Path.GetFileName(it.Text), zipPaths)
                            Dim files As New List(Of String)
                            files.Add(it.Text)
                            If Z.Zip(zipFileName, files, IIf(Me.chkBreakAttachments.Checked = False, String.Empty, Me.txtBreakAttachmentDirectory.Text)) = True Then
                                ' SendFiles.Add returns the new index, which is not used.
                                Dim tmp As Integer = i.SendFiles.Add(zipFileName)
                            End If
                        ElseIf FileIO.FileSystem.GetName(it.Text).Contains("*") OrElse FileIO.FileSystem.GetName(it.Text).Contains("?") Then
                            Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                            files = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(it.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(it.Text))
                            For Each it2 As String In files
                                Dim zipFileName As String = GetFreeZipPath(IO.Path.GetFileName(it2), zipPaths)
                                Dim zipFiles As New List(Of String)
                                zipFiles.Add(it2)
                                If Z.Zip(zipFileName, zipFiles, IIf(Me.chkBreakAttachments.Checked = False, String.Empty, Me.txtBreakAttachmentDirectory.Text)) = True Then
                                    Dim tmp As Integer = i.SendFiles.Add(zipFileName)
                                End If
                            Next
                        End If
                    Next
                Else
                    ' Combined archive path, built the same way as the email variant's.
                    Dim ZipFileName As String = IO.Path.Combine(myTempDir, Me.txtZipFilename.Text)
                    Dim files As New List(Of String)
                    For Each it As ListViewItem In Me.lvFiles.Items
                        If System.IO.File.Exists(it.Text) Then
                            files.Add(it.Text)
                        ElseIf FileIO.FileSystem.GetName(it.Text).Contains("*") OrElse FileIO.FileSystem.GetName(it.Text).Contains("?") Then
                            Dim lstFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                            lstFiles = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(it.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(it.Text))
                            For Each it2 As String In lstFiles
                                files.Add(it2)
                            Next
                        End If
                    Next
                    If Z.Zip(ZipFileName, files, IIf(Me.chkBreakAttachments.Checked = False, String.Empty, Me.txtBreakAttachmentDirectory.Text)) = True Then
                        Dim tmp As Integer = i.SendFiles.Add(ZipFileName)
                    End If
                End If

            Else
                ' Without zipping, the original paths go straight into SendFiles, and nothing is
                ' written to myTempDir.
                For Each it As ListViewItem In Me.lvFiles.Items
                    If System.IO.File.Exists(it.Text) Then
                        Dim tmp As Integer = i.SendFiles.Add(it.Text)
                    ElseIf FileIO.FileSystem.GetName(it.Text).Contains("*") OrElse FileIO.FileSystem.GetName(it.Text).Contains("?") Then
                        Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                        files = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(it.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(it.Text))
                        For Each it2 As String In files
                            Dim tmp As Integer = i.SendFiles.Add(it2)
                        Next
                    End If
                Next
            End If
            Return i
        Catch ex As Exception
            Dim ce As New clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                ce.ApplicationName = My.Settings.ApplicationName
            End If
            If ExceptionsInMessageBoxes Then
                ce.DisplayException(ex, True, ExceptionTypes.Standard, False, Nothing, False, Nothing)
            Else
                ce.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns a zip path in myTempDir for the given name that no earlier zip of the same call
    ''' took, and records it in takenPaths.
    ''' </summary>
    Private Function GetFreeZipPath(ByVal baseName As String, ByVal takenPaths As HashSet(Of String)) As String
        ' The first try is the plain "name.zip". The counter starts at 1, so the first suffixed
        ' name uses 2.
        Dim zipPath As String = IO.Path.Combine(myTempDir, baseName & ".zip")
        Dim n As Integer = 1
        ' HashSet.Add returns False when the path is already present, so the loop ends on the
        ' first free name and records it in the same step. For three files all named "a.txt", this
        ' gives "a.txt.zip", "a.txt (2).zip" and "a.txt (3).zip". Only names taken in the current
        ' call are checked, not files already on disk.
        While Not takenPaths.Add(zipPath)
            n += 1
            zipPath = IO.Path.Combine(myTempDir, baseName & " (" & n & ").zip")
        End While
        ' The returned path is already recorded, so later calls with the same set never return it
        ' again.
        Return zipPath
    End Function

#End Region


End Class
