Imports System.IO
Imports Zalbevio.Encryption
Imports System.Xml
Imports Zalbevio.Transport.modUtils
Imports MELTEDORException

Partial Friend NotInheritable Class frmSendWizard
    Inherits System.Windows.Forms.Form

#Region " Public Methods "

    ''' <summary>
    ''' Fills the wizard's controls from a saved XML send configuration. A missing or nonexistent
    ''' path makes it prompt for one, and the chosen path is written back through the ByRef
    ''' parameter. It returns True only after a SendConfig root was found and every section was
    ''' applied. Cancelling the dialog, a file without that root, or any exception gives False.
    ''' </summary>
    Public Function LoadConfig(Optional ByRef sConfigFile As String = Nothing, Optional ByRef bUserCancelled As Boolean = Nothing) As Boolean

        ' Declared outside the Try because one instance is shared by all three password sections;
        ' it is created only once a file path has been settled.
        Dim des As TripleDES

        Try
            ' A null or empty path goes straight to the file dialog. A path that is given but does
            ' not exist jumps into the same prompting code through the label.
            If (Not String.IsNullOrEmpty(sConfigFile)) Then
                If Not File.Exists(sConfigFile) Then
                    GoTo getFromUser
                End If
            Else
getFromUser:
                ofdOpen.FileName = String.Empty
                ofdOpen.Filter = My.Resources.resUIMessages.CONFIG_FILE_FILTER
                ofdOpen.Title = My.Resources.resUIMessages.OPEN_CONFIG_TITLE
                ' The folder of the last file picked is kept on the dialog between calls, so My
                ' Documents is used only while no folder has been remembered yet.
                If String.IsNullOrEmpty(ofdOpen.InitialDirectory) Then
                    ofdOpen.InitialDirectory = FileIO.SpecialDirectories.MyDocuments
                End If


                ' OK updates the caller's path. Cancel sets bUserCancelled before returning False.
                ' Any other dialog result returns False and leaves the flag alone.
                Select Case ofdOpen.ShowDialog

                    Case Windows.Forms.DialogResult.OK
                        sConfigFile = ofdOpen.FileName
                        ofdOpen.InitialDirectory = IO.Path.GetDirectoryName(ofdOpen.FileName)

                    Case Windows.Forms.DialogResult.Cancel
                        bUserCancelled = True
                        Return False

                    Case Else
                        Return False

                End Select
            End If


            ' Authenticate is called on this instance before any Decrypt call below uses it.
            des = New TripleDES
            Dim success As Boolean = des.Authenticate("UNLOCK-CODE-PLACEHOLDER")


            'Create xmlDoc object
            Dim xmlDoc As XmlDocument = New XmlDocument
            ' A missing, locked or malformed file throws here; the Catch reports it and the
            ' function returns False with the form untouched.
            xmlDoc.Load(sConfigFile)

            If xmlDoc.ChildNodes.Count > 0 Then
                ' If the document's top element is not named SendConfig, nothing is reset or
                ' loaded and the function ends returning False.
                Dim root As XmlElement = xmlDoc.SelectSingleNode("SendConfig")
                If Not root Is Nothing Then
                    ' Reset and the LoadDefaults event run before any attribute is applied. Values
                    ' they set stay in place for every attribute or element the file leaves out.
                    Me.Reset()
                    RaiseEvent LoadDefaults()

                    ' Send Files
                    Dim sendFiles As XmlElement = root.SelectSingleNode("SendFiles")
                    If Not sendFiles Is Nothing Then

                        ' The folder is applied only if it exists on this machine; otherwise the
                        ' location box keeps whatever value it had.
                        If sendFiles.HasAttribute("PatternFolder") Then
                            If (Directory.Exists(sendFiles.Attributes("PatternFolder").Value)) Then
                                txtFileLocation.Text = sendFiles.Attributes("PatternFolder").Value
                            End If
                        End If

                        If sendFiles.HasAttribute("PatternFilter") Then
                            txtFileFilter.Text = sendFiles.Attributes("PatternFilter").Value
                        End If

                        If sendFiles.HasAttribute("DeleteLocalFiles") Then
                            ' StrComp with CompareMethod.Text makes the test case-insensitive, so
                            ' "true" and "TRUE" both check the box. Any other text, such as "1" or
                            ' "yes", unchecks it. SaveConfig writes Boolean.ToString values, so
                            ' its output always matches.
                            chkDeleteLocalFiles.Checked = (StrComp(sendFiles.Attributes("DeleteLocalFiles").Value, True.ToString, CompareMethod.Text) = 0)
                        End If

                        If sendFiles.HasAttribute("ZipCompress") Then
                            chkZipCompress.Checked = (StrComp(sendFiles.Attributes("ZipCompress").Value, True.ToString, CompareMethod.Text) = 0)
                        End If


                        ' Only this radio button is set from the file. When the value is not
                        ' "True", this line just unchecks it and does not check any other button.
                        If sendFiles.HasAttribute("SingleZipFile") Then
                            rbZipCompressCreateSingle.Checked = (StrComp(sendFiles.Attributes("SingleZipFile").Value, True.ToString, CompareMethod.Text) = 0)
                        End If

                        If sendFiles.HasAttribute("SingleZipFileName") Then
                            txtZipCreateSingleName.Text = sendFiles.Attributes("SingleZipFileName").Value
                        End If

                        If sendFiles.HasAttribute("ZipEncrypt") Then
                            chkZipEncrypt.Checked = (StrComp(sendFiles.Attributes("ZipEncrypt").Value, True.ToString, CompareMethod.Text) = 0)
                        End If

                        If sendFiles.HasAttribute("ZipPassword") Then
                            txtZipPassword.Text = sendFiles.Attributes("ZipPassword").Value

                            ' EncryptedPassword is only looked at when ZipPassword is present.
                            ' Without it, or when it is not "True", the attribute text is used as
                            ' the plain password.
                            If sendFiles.HasAttribute("EncryptedPassword") Then
                                If StrComp(sendFiles.Attributes("EncryptedPassword").Value, True.ToString, CompareMethod.Text) = 0 Then
                                    ' The stored hex ciphertext is decrypted, turned back into
                                    ' text by HexToAscii, and trimmed. This reverses the
                                    ' EightBytes-then-Encrypt step in SaveConfig.
                                    txtZipPassword.Text = des.HexToAscii(des.Decrypt(txtZipPassword.Text, "KEYPART1", "KEYPART2", "KEYPART3")).Trim
                                    ' Everything from the first null character on is dropped. For
                                    ' example, "abc" followed by a null and "xyz" becomes "abc".
                                    If InStr(txtZipPassword.Text, vbNullChar) > 0 Then
                                        txtZipPassword.Text = txtZipPassword.Text.Substring(0, txtZipPassword.Text.IndexOf(ControlChars.NullChar))
                                    End If

                                End If
                            End If
                        End If

                        'Send Files
                        Dim sendFile As XmlElement
                        ' Child names are compared case-insensitively, so "sendfile" elements are
                        ' also taken. The element's inner text becomes the list item's key and its
                        ' text, with image index 0.
                        For Each sendFile In sendFiles.ChildNodes
                            If StrComp(sendFile.Name, "SendFile", CompareMethod.Text) = 0 Then
                                Me.ListView1.Items.Add(sendFile.InnerText, sendFile.InnerText, 0)
                                ' The new item is always the last one in the list, so its tooltip
                                ' is set to its own full path text.
                                Me.ListView1.Items(Me.ListView1.Items.Count - 1).ToolTipText = Me.ListView1.Items(Me.ListView1.Items.Count - 1).Text
                            End If
                        Next

                    End If

                    'E-mail Settings
                    Dim emailSettings As XmlElement = root.SelectSingleNode("EmailSettings")
                    If Not emailSettings Is Nothing Then
                        If emailSettings.HasAttribute("Active") Then
                            chkUseEmail.Checked = (StrComp(emailSettings.Attributes("Active").Value, True.ToString, CompareMethod.Text) = 0)
                        End If

                        ' The email child elements are read only when the box ends up checked.
                        ' That state comes from the Active attribute, or from the defaults if the
                        ' attribute is absent.
                        If chkUseEmail.Checked = True Then
                            Dim setting As XmlElement = emailSettings.SelectSingleNode("EmailToList")
                            If Not setting Is Nothing Then
                                txtEmailTo.Text = setting.InnerText
                            End If

                            setting = emailSettings.SelectSingleNode("EmailFrom")
                            If Not setting Is Nothing Then
                                txtFrom.Text = setting.InnerText
                            End If

                            setting = emailSettings.SelectSingleNode("EmailSubject")
                            If Not setting Is Nothing Then
                                txtSubject.Text = setting.InnerText
                            End If

                            setting = emailSettings.SelectSingleNode("EmailBody")
                            If Not setting Is Nothing Then
                                ' The element text is given to the RichTextBox as RTF. Text that
                                ' is not valid RTF throws, and the load stops in the Catch with
                                ' the fields before this one already filled.
                                txtBody.RichTextBox.Rtf = setting.InnerText
                            End If

                            'SMTP Settings
                            setting = emailSettings.SelectSingleNode("SMTPSettings")
                            If Not setting Is Nothing Then
                                If setting.HasAttribute("Server") Then
                                    txtSMTPServer.Text = setting.Attributes("Server").Value
                                End If

                                If setting.HasAttribute("Port") Then
                                    ' Val reads the leading number and ignores the rest, so
                                    ' "25abc" gives 25 and an empty value gives 0. A result
                                    ' outside the control's Minimum and Maximum throws, and the
                                    ' load stops partway.
                                    numSMTPPort.Value = CInt(Val(setting.Attributes("Port").Value))
                                End If

                                If setting.HasAttribute("UseDefaultCredentials") Then
                                    chkSMTPUseDefaultCred.Checked = (StrComp(setting.Attributes("UseDefaultCredentials").Value, True.ToString, CompareMethod.Text) = 0)
                                End If

                                If setting.HasAttribute("SSL") Then
                                    chkSMTPUseSSL.Checked = (StrComp(setting.Attributes("SSL").Value, True.ToString, CompareMethod.Text) = 0)
                                End If

                                If setting.HasAttribute("Username") Then
                                    txtSMTPUsername.Text = setting.Attributes("Username").Value
                                End If

                                If setting.HasAttribute("Password") Then
                                    txtSMTPPassword.Text = setting.Attributes("Password").Value
                                    ' Same decrypt, trim and null-cut sequence as the zip
                                    ' password, using the same instance and key arguments.
                                    If setting.HasAttribute("EncryptedPassword") Then
                                        If StrComp(setting.Attributes("EncryptedPassword").Value, True.ToString, CompareMethod.Text) = 0 Then
                                            txtSMTPPassword.Text = des.HexToAscii(des.Decrypt(txtSMTPPassword.Text, "KEYPART1", "KEYPART2", "KEYPART3")).Trim
                                            If InStr(txtSMTPPassword.Text, vbNullChar) > 0 Then
                                                txtSMTPPassword.Text = txtSMTPPassword.Text.Substring(0, txtSMTPPassword.Text.IndexOf(ControlChars.NullChar))
                                            End If

                                        End If

                                    End If
                                End If

                                If setting.HasAttribute("ThrottleRate") Then
                                    numSMTPThrottle.Value = CInt(Val(setting.Attributes("ThrottleRate").Value))
                                End If

                            End If

                        End If

                    End If

                    'FTP Settings
                    Dim ftpSettings As XmlElement = root.SelectSingleNode("FTPSettings")
                    If Not ftpSettings Is Nothing Then
                        If ftpSettings.HasAttribute("Active") Then
                            chkUseFTP.Checked = (StrComp(ftpSettings.Attributes("Active").Value, True.ToString, CompareMethod.Text) = 0)
                        End If

                        If chkUseFTP.Checked = True Then
                            If ftpSettings.HasAttribute("ServerAddress") Then
                                txtFTPServer.Text = "ftp://" & ftpSettings.Attributes("ServerAddress").Value
                            End If

                            If ftpSettings.HasAttribute("TargetDirectory") Then
                                txtFTPLocation.Text = ftpSettings.Attributes("TargetDirectory").Value
                            End If

                            If ftpSettings.HasAttribute("UserName") Then
                                txtFTPUsername.Text = ftpSettings.Attributes("UserName").Value
                            End If

                            If ftpSettings.HasAttribute("Password") Then
                                txtFTPPassword.Text = ftpSettings.Attributes("Password").Value
                                If ftpSettings.HasAttribute("EncryptedPassword") Then
                                    If StrComp(ftpSettings.Attributes("EncryptedPassword").Value, True.ToString, CompareMethod.Text) = 0 Then
                                        txtFTPPassword.Text = des.HexToAscii(des.Decrypt(txtFTPPassword.Text, "KEYPART1", "KEYPART2", "KEYPART3")).Trim
                                        If InStr(txtFTPPassword.Text, vbNullChar) > 0 Then
                                            txtFTPPassword.Text = txtFTPPassword.Text.Substring(0, txtFTPPassword.Text.IndexOf(ControlChars.NullChar))
                                        End If
                                    End If

                                End If
                            End If

                            If ftpSettings.HasAttribute("TransferType") Then
                                ' The index is applied only when 0 <= n < Items.Count. With three
                                ' items, "2" selects the third, while "3" or "-1" leave the
                                ' current selection. Text with no leading digits reads as 0 and
                                ' selects the first item.
                                If CInt(Val(ftpSettings.Attributes("TransferType").Value)) > -1 Then
                                    If CInt(Val(ftpSettings.Attributes("TransferType").Value)) < cboFTPTransType.Items.Count Then
                                        cboFTPTransType.SelectedIndex = CInt(Val(ftpSettings.Attributes("TransferType").Value))
                                    End If
                                End If
                            End If

                            If ftpSettings.HasAttribute("FileExists") Then
                                If CInt(Val(ftpSettings.Attributes("FileExists").Value)) > -1 Then
                                    If CInt(Val(ftpSettings.Attributes("FileExists").Value)) < cboFTPFileExists.Items.Count Then
                                        cboFTPFileExists.SelectedIndex = CInt(Val(ftpSettings.Attributes("FileExists").Value))
                                    End If
                                End If
                            End If

                            If ftpSettings.HasAttribute("UseMaxFileSize") Then
                                chkFTPUseMaxFileSize.Checked = (StrComp(ftpSettings.Attributes("UseMaxFileSize").Value, True.ToString, CompareMethod.Text) = 0)
                            End If

                            If ftpSettings.HasAttribute("MaxFileSize") Then
                                ' As with the port, values beyond the control's range throw and
                                ' end the load in the Catch.
                                nFTPMaxFileSize.Value = CInt(Val(ftpSettings.Attributes("MaxFileSize").Value))
                            End If

                            If ftpSettings.HasAttribute("FileLockTimeout") Then
                                nFTPFileLockTimeout.Value = CInt(Val(ftpSettings.Attributes("FileLockTimeout").Value))
                            End If


                        End If


                    End If

                    ' This is the only path that returns True.
                    Return True

                End If

            End If

        Catch ex As Exception

            ' Errors go to a message window when DisplayErrors is set, and to the event log
            ' otherwise. The Catch has no Return, so the function gives Boolean's default, False.
            Dim display As clsException = New clsException

            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                display.ApplicationName = My.Settings.ApplicationName
            End If

            If Me.DisplayErrors = True Then
                display.DisplayException(ex, True, ExceptionTypes.Generic, False, Nothing, False, Nothing)
            Else
                display.WriteToEventLog(ex, EventLogEntryType.Error)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Always shows the save dialog, then builds the XML with an XmlTextWriter, saves it to a
    ''' temporary file and copies it over the chosen path. The element and attribute names match
    ''' what LoadConfig reads, so a saved file loads back into the same controls.
    ''' </summary>
    Public Function SaveConfig(Optional ByRef sConfigFile As String = Nothing, Optional ByRef bUserCancelled As Boolean = Nothing) As Boolean


        Dim sTempFile As String = Nothing

        Try

            ' The path shown in txtConfigFile takes precedence. The caller's sConfigFile is used
            ' only when that box is empty, and the dialog starts blank if both are empty.
            If String.IsNullOrEmpty(txtConfigFile.Text) AndAlso Not String.IsNullOrEmpty(sConfigFile) Then
                sfdSave.FileName = sConfigFile
            Else
                sfdSave.FileName = txtConfigFile.Text
            End If

            sfdSave.Filter = My.Resources.resUIMessages.CONFIG_FILE_FILTER
            sfdSave.Title = My.Resources.resUIMessages.SAVE_CONFIG_TITLE
            ' For a bare file name such as "send.xml", GetDirectoryName gives an empty string, and
            ' the check below then falls back to My Documents.
            If Not String.IsNullOrEmpty(sfdSave.FileName) Then
                sfdSave.InitialDirectory = IO.Path.GetDirectoryName(sfdSave.FileName)
            End If
            If String.IsNullOrEmpty(sfdSave.InitialDirectory) Then
                sfdSave.InitialDirectory = FileIO.SpecialDirectories.MyDocuments
            End If

            ' The dialog results are handled as in LoadConfig: OK writes the path back to the
            ' caller, Cancel sets bUserCancelled, and both non-OK cases return False before
            ' anything is written.
            Select Case sfdSave.ShowDialog

                Case Windows.Forms.DialogResult.OK
                    sConfigFile = sfdSave.FileName
                    sfdSave.InitialDirectory = IO.Path.GetDirectoryName(sfdSave.FileName)

                Case Windows.Forms.DialogResult.Cancel
                    bUserCancelled = True
                    Return False

                Case Else
                    Return False

            End Select

            ' A fresh instance is authenticated for each save, before the three Encrypt calls
            ' below use it.
            Dim des As TripleDES = New TripleDES
            Dim success As Boolean = des.Authenticate("UNLOCK-CODE-PLACEHOLDER")

            Dim xmlDoc As XmlDocument = New XmlDocument
            Dim xmlStr As StringWriter = New StringWriter
            Dim xmlText As XmlTextWriter = New XmlTextWriter(xmlStr)
            Dim docfrag As XmlDocumentFragment = xmlDoc.CreateDocumentFragment()

            xmlText.WriteStartDocument()
            'Root Element
            xmlText.WriteStartElement("SendConfig")


            'Send Config
            xmlText.WriteStartElement("SendFiles")
            ' Folder, filter and flags are always written, even when empty. Booleans are written
            ' as "True"/"False" by ToString, which is the form LoadConfig compares against.
            xmlText.WriteAttributeString("PatternFolder", txtFileLocation.Text)
            xmlText.WriteAttributeString("PatternFilter", txtFileFilter.Text)
            xmlText.WriteAttributeString("ZipCompress", chkZipCompress.Checked.ToString)
            xmlText.WriteAttributeString("SingleZipFile", rbZipCompressCreateSingle.Checked.ToString)
            xmlText.WriteAttributeString("SingleZipFileName", txtZipCreateSingleName.Text)
            xmlText.WriteAttributeString("ZipEncrypt", chkZipEncrypt.Checked.ToString)
            ' With an empty password neither attribute is written, so a later load leaves the zip
            ' password at its reset or default value. Otherwise the trimmed text goes through
            ' EightBytes before it is encrypted.
            If Not String.IsNullOrEmpty(txtZipPassword.Text) Then
                xmlText.WriteAttributeString("EncryptedPassword", True.ToString)
                xmlText.WriteAttributeString("ZipPassword", des.Encrypt(EightBytes(txtZipPassword.Text.Trim, True), "KEYPART1", "KEYPART2", "KEYPART3"))
            End If
            xmlText.WriteAttributeString("DeleteLocalFiles", chkDeleteLocalFiles.Checked.ToString)

            'Send Files
            Dim listItem As ListViewItem
            ' Each list entry becomes one SendFile element, in list order. WriteValue escapes the
            ' text, and WriteFullEndElement writes an explicit end tag even for empty text.
            For Each listItem In Me.ListView1.Items

                xmlText.WriteStartElement("SendFile")
                xmlText.WriteValue(listItem.Text)
                xmlText.WriteFullEndElement()

            Next

            xmlText.WriteFullEndElement() ' Send Files

            'E-mail Settings
            xmlText.WriteStartElement("EmailSettings")
            xmlText.WriteAttributeString("Active", Me.chkUseEmail.Checked.ToString)

            ' When email is off, only Active="False" is written, and LoadConfig then skips the
            ' whole email block.
            If chkUseEmail.Checked = True Then
                xmlText.WriteStartElement("EmailToList")
                xmlText.WriteValue(txtEmailTo.Text)
                xmlText.WriteFullEndElement()

                xmlText.WriteStartElement("EmailFrom")
                xmlText.WriteValue(txtFrom.Text)
                xmlText.WriteFullEndElement()

                xmlText.WriteStartElement("EmailSubject")
                xmlText.WriteValue(txtSubject.Text)
                xmlText.WriteFullEndElement()

                xmlText.WriteStartElement("EmailBody")
                ' The body is stored as RTF markup in escaped element text; LoadConfig reads it
                ' back through InnerText into the same RichTextBox property.
                xmlText.WriteValue(Me.txtBody.RichTextBox.Rtf)
                xmlText.WriteFullEndElement()

                xmlText.WriteStartElement("SMTPSettings")
                xmlText.WriteAttributeString("Server", txtSMTPServer.Text)
                ' Numeric values are written through Decimal.ToString, and LoadConfig reads them
                ' back with Val.
                xmlText.WriteAttributeString("Port", numSMTPPort.Value.ToString)
                xmlText.WriteAttributeString("SSL", chkSMTPUseSSL.Checked.ToString)
                xmlText.WriteAttributeString("UseDefaultCredentials", chkSMTPUseDefaultCred.Checked.ToString)
                xmlText.WriteAttributeString("Username", txtSMTPUsername.Text)

                ' Same rule as the zip password: the encrypted form is written only for a
                ' non-empty, trimmed password.
                If Not String.IsNullOrEmpty(txtSMTPPassword.Text) Then
                    xmlText.WriteAttributeString("EncryptedPassword", True.ToString)
                    xmlText.WriteAttributeString("Password", des.Encrypt(EightBytes(txtSMTPPassword.Text.Trim, True), "KEYPART1", "KEYPART2", "KEYPART3"))
                End If

                xmlText.WriteAttributeString("ThrottleRate", numSMTPThrottle.Value.ToString)
                xmlText.WriteFullEndElement() ' SMTP settings
            End If
            xmlText.WriteFullEndElement() ' E-mail Settings

            'FTP Settings
            xmlText.WriteStartElement("FTPSettings")
            xmlText.WriteAttributeString("Active", chkUseFTP.Checked.ToString)
            If chkUseFTP.Checked = True Then
                xmlText.WriteAttributeString("ServerAddress", txtFTPServer.Text.ToLower.Replace("ftp://", String.Empty))
                xmlText.WriteAttributeString("TargetDirectory", txtFTPLocation.Text)
                xmlText.WriteAttributeString("UserName", txtFTPUsername.Text)
                If Not String.IsNullOrEmpty(txtFTPPassword.Text) Then
                    xmlText.WriteAttributeString("EncryptedPassword", True.ToString)
                    xmlText.WriteAttributeString("Password", des.Encrypt(EightBytes(txtFTPPassword.Text.Trim, True), "KEYPART1", "KEYPART2", "KEYPART3"))
                End If

                ' With nothing selected, SelectedIndex is -1. That value is written as is, and
                ' LoadConfig's lower-bound check then leaves its combo box unchanged.
                xmlText.WriteAttributeString("TransferType", cboFTPTransType.SelectedIndex.ToString)
                xmlText.WriteAttributeString("FileExists", cboFTPFileExists.SelectedIndex.ToString)
                xmlText.WriteAttributeString("UseMaxFileSize", chkFTPUseMaxFileSize.Checked.ToString)
                xmlText.WriteAttributeString("MaxFileSize", nFTPMaxFileSize.Value.ToString)
                xmlText.WriteAttributeString("FileLockTimeout", nFTPFileLockTimeout.Value.ToString)
            End If
            xmlText.WriteFullEndElement()

            ' Closes the SendConfig root after the FTPSettings element closed just above.
            xmlText.WriteFullEndElement()


            xmlText.WriteEndDocument()
            ' The written text is parsed back into a DOM, so malformed output throws here before
            ' any file is touched.
            xmlDoc.InnerXml = xmlStr.ToString

            xmlText.Close()
            xmlStr.Close()


            ' Saving to a temporary file first means a failure during Save leaves the existing
            ' config file as it was.
            sTempFile = FileIO.FileSystem.GetTempFileName

            xmlDoc.Save(sTempFile)

            'done
            If File.Exists(sTempFile) Then
                ' The old file is deleted before the copy, even though Copy is also told to
                ' overwrite.
                If File.Exists(sConfigFile) Then
                    File.Delete(sConfigFile)
                End If

                File.Copy(sTempFile, sConfigFile, True)

                Return True
            Else
                ' Reached only if the temporary file is gone after Save; nothing has been copied
                ' in that case.
                Return False
            End If


        Catch ex As Exception
            Dim display As clsException = New clsException

            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                display.ApplicationName = My.Settings.ApplicationName
            End If

            If Me.DisplayErrors = True Then
                display.DisplayException(ex, True, ExceptionTypes.Generic, False, Nothing, False, Nothing)
            Else
                display.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
            ' Unlike LoadConfig, this Catch returns False explicitly, after the same
            ' display-or-log choice.
            Return False

        Finally
            ' Also runs after the early dialog returns. There sTempFile is still Nothing, and
            ' File.Exists simply returns False for it.
            If File.Exists(sTempFile) Then
                File.Delete(sTempFile)
            End If
        End Try

    End Function

#End Region

End Class
