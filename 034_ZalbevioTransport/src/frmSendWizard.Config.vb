#Region " Imports "


Imports Zalbevio.Remark.Exceptions.Handler

Imports System.IO

Imports Zalbevio.Remark.Security
Imports DevComponents.DotNetBar
Imports System.Xml
Imports System.Xml.XPath


#End Region 'Imports

Partial Friend Class frmSendWizard
    Inherits System.Windows.Forms.Form

#Region "Declares"

#End Region 'Declares

    ''' <summary>
    ''' Fills the wizard from a saved SendConfig file. sConfigFile is ByRef: when it is empty or
    ''' names no existing file, the user picks a file and the pick is passed back. Returns True only
    ''' when the root is SendConfig and every read succeeds. bUserCancelled is set only after Cancel
    ''' in the dialog.
    ''' </summary>
    Public Function LoadConfig(Optional ByRef sConfigFile As String = Nothing, Optional ByRef bUserCancelled As Boolean = False) As Boolean
        Try
            If String.IsNullOrEmpty(sConfigFile) OrElse Not IO.File.Exists(sConfigFile) Then
                ofdWizardConfig.FileName = String.Empty
                ofdWizardConfig.Filter = My.Resources.resUIMessages.CONFIG_FILE_FILTER
                ofdWizardConfig.Title = My.Resources.resUIMessages.OPEN_CONFIG_TITLE

                If String.IsNullOrEmpty(ofdWizardConfig.InitialDirectory) Then
                    ofdWizardConfig.InitialDirectory = FileIO.SpecialDirectories.MyDocuments
                End If

                ' Any dialog result other than OK or Cancel returns False without setting
                ' bUserCancelled.
                Select Case ofdWizardConfig.ShowDialog()
                    Case Windows.Forms.DialogResult.OK
                        sConfigFile = ofdWizardConfig.FileName
                        ' The next open dialog starts in the folder of this file.
                        ofdWizardConfig.InitialDirectory = Path.GetDirectoryName(ofdWizardConfig.FileName)
                    Case Windows.Forms.DialogResult.Cancel
                        bUserCancelled = True
                        Return False
                    Case Else
                        Return False
                End Select
            End If

            Dim myTDes As TDes = GetTDes()
            Dim configDoc As New Xml.XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities that the file refers
            ' to.
            configDoc.XmlResolver = Nothing

            configDoc.Load(sConfigFile)

            If configDoc.ChildNodes.Count > 0 Then
                ' The root must be named SendConfig. Any other file falls through to return False
                ' before Reset, so the form stays as it was.
                Dim parent As XmlElement = configDoc.SelectSingleNode("SendConfig")

                If parent IsNot Nothing Then
                    ' The form is cleared and defaults applied before reading. Any attribute or
                    ' element missing from the file therefore leaves the default in place.
                    Reset()
                    RaiseEvent LoadDefaults()

                    Dim node As XmlElement = parent.SelectSingleNode("SendFiles")

                    If node IsNot Nothing Then
                        If node.HasAttribute("PatternFolder") Then
                            ' A folder that no longer exists is skipped, and the text box keeps
                            ' its default.
                            If Directory.Exists(node.Attributes("PatternFolder").Value) Then
                                txtPatternFolder.Text = node.Attributes("PatternFolder").Value
                            End If
                        End If

                        If node.HasAttribute("PatternFilter") Then
                            txtPatternFilter.Text = node.Attributes("PatternFilter").Value
                        End If

                        If node.HasAttribute("DeleteLocalFiles") Then
                            ' StrComp with CompareMethod.Text ignores case, so "true" and "TRUE"
                            ' check the box. Anything else, such as "1", leaves it unchecked.
                            chkDeleteLocal.Checked = StrComp(node.Attributes("DeleteLocalFiles").Value, Boolean.TrueString, CompareMethod.Text) = 0
                        End If

                        If node.HasAttribute("ZipCompress") Then
                            chkZipCompress.Checked = StrComp(node.Attributes("ZipCompress").Value, Boolean.TrueString, CompareMethod.Text) = 0
                        End If

                        If node.HasAttribute("SingleZipFile") Then
                            optSingle.Checked = StrComp(node.Attributes("SingleZipFile").Value, Boolean.TrueString, CompareMethod.Text) = 0
                        End If

                        If node.HasAttribute("SingleZipFileName") Then
                            txtZipName.Text = node.Attributes("SingleZipFileName").Value
                        End If

                        If node.HasAttribute("ZipEncrypt") Then
                            chkZipEncrypt.Checked = StrComp(node.Attributes("ZipEncrypt").Value, Boolean.TrueString, CompareMethod.Text) = 0
                        End If

                        If node.HasAttribute("ZipPassword") Then
                            txtZipPassword.Text = node.Attributes("ZipPassword").Value
                            ' The password is decrypted only when EncryptedPassword is True;
                            ' otherwise the stored text is used as it is.
                            If node.HasAttribute("EncryptedPassword") Then
                                If StrComp(node.Attributes("EncryptedPassword").Value, Boolean.TrueString, CompareMethod.Text) = 0 Then
                                    txtZipPassword.Text = myTDes.Decrypt(txtZipPassword.Text, "KEYPART1", "KEYPART2", "KEYPART3", False).Trim

                                    ' Everything from the first NUL character on is dropped, so
                                    ' decrypted text "abc" followed by NULs becomes "abc".
                                    If InStr(txtZipPassword.Text, Chr(0)) > 0 Then
                                        txtZipPassword.Text = txtZipPassword.Text.Substring(0, txtZipPassword.Text.IndexOf(Chr(0)))
                                    End If
                                End If
                            End If
                        End If

                        ' Each SendFile child's text becomes one list entry, with the same text as
                        ' its tooltip. Other element names are ignored, and entries are added
                        ' after whatever Reset left in the list.
                        For Each file As XmlElement In node.ChildNodes
                            If StrComp(file.Name, "SendFile", CompareMethod.Text) = 0 Then
                                lstSendFiles.Items.Add(file.InnerText, file.InnerText, 0)
                                lstSendFiles.Items(lstSendFiles.Items.Count - 1).ToolTipText = lstSendFiles.Items(lstSendFiles.Items.Count - 1).Text
                            End If
                        Next
                    End If

                    ' The node variable is reused for each section. Every section is optional and
                    ' is skipped when absent.
                    node = parent.SelectSingleNode("EmailSettings")

                    If node IsNot Nothing Then
                        If node.HasAttribute("Active") Then
                            chkEmail.Checked = StrComp(node.Attributes("Active").Value, Boolean.TrueString, CompareMethod.Text) = 0
                        End If

                        ' Email details are read only when Active is True. This matches
                        ' SaveConfig, which writes them only when the box is checked.
                        If chkEmail.Checked Then
                            Dim subNode As XmlElement = node.SelectSingleNode("EmailToList")

                            If subNode IsNot Nothing Then
                                txtTo.Text = subNode.InnerText
                            End If

                            subNode = node.SelectSingleNode("EmailFrom")

                            If subNode IsNot Nothing Then
                                txtFrom.Text = subNode.InnerText
                            End If

                            subNode = node.SelectSingleNode("EmailSubject")

                            If subNode IsNot Nothing Then
                                txtSubject.Text = subNode.InnerText
                            End If

                            subNode = node.SelectSingleNode("EmailBody")

                            If subNode IsNot Nothing Then
                                ' The body is stored as RTF markup text and assigned back as RTF.
                                rteBody.RichTextBox.Rtf = subNode.InnerText
                            End If

                            subNode = node.SelectSingleNode("SMTPSettings")

                            If subNode IsNot Nothing Then
                                If subNode.HasAttribute("Server") Then
                                    txtSMTPServer.Text = subNode.Attributes("Server").Value
                                End If

                                If subNode.HasAttribute("Port") Then
                                    ' Val reads the leading number and gives 0 for text without
                                    ' one, so "587" and "587x" both give 587.
                                    updSMTPPort.Value = CInt(Val(subNode.Attributes("Port").Value))
                                End If

                                If subNode.HasAttribute("UseDefaultCredentials") Then
                                    chkDefaultCredentials.Checked = StrComp(subNode.Attributes("UseDefaultCredentials").Value, Boolean.TrueString, CompareMethod.Text) = 0
                                End If

                                If subNode.HasAttribute("SSL") Then
                                    chkEnableSSL.Checked = StrComp(subNode.Attributes("SSL").Value, Boolean.TrueString, CompareMethod.Text) = 0
                                End If

                                If subNode.HasAttribute("Username") Then
                                    txtSMTPUsername.Text = subNode.Attributes("Username").Value
                                End If

                                If subNode.HasAttribute("Password") Then
                                    txtSMTPPassword.Text = subNode.Attributes("Password").Value
                                    If subNode.HasAttribute("EncryptedPassword") Then
                                        If StrComp(subNode.Attributes("EncryptedPassword").Value, Boolean.TrueString, CompareMethod.Text) = 0 Then
                                            txtSMTPPassword.Text = myTDes.Decrypt(txtSMTPPassword.Text, "KEYPART1", "KEYPART2", "KEYPART3", False).Trim

                                            If InStr(txtSMTPPassword.Text, Chr(0)) > 0 Then
                                                txtSMTPPassword.Text = txtSMTPPassword.Text.Substring(0, txtSMTPPassword.Text.IndexOf(Chr(0)))
                                            End If
                                        End If
                                    End If
                                End If

                                If subNode.HasAttribute("ThrottleRate") Then
                                    updThrottle.Value = CInt(Val(subNode.Attributes("ThrottleRate").Value))
                                End If
                            End If
                        End If
                    End If

                    node = parent.SelectSingleNode("FTPSettings")

                    If node IsNot Nothing Then
                        If node.HasAttribute("Active") Then
                            chkFTP.Checked = StrComp(node.Attributes("Active").Value, Boolean.TrueString, CompareMethod.Text) = 0
                        End If

                        If chkFTP.Checked Then
                            If node.HasAttribute("ServerAddress") Then
                                txtServerAddress.Text = "ftp://" & node.Attributes("ServerAddress").Value
                            End If

                            If node.HasAttribute("TargetDirectory") Then
                                txtTargetDirectory.Text = node.Attributes("TargetDirectory").Value
                            End If

                            ' Attribute names are case-sensitive. FTPSettings uses UserName while
                            ' SMTPSettings uses Username, and each must match what SaveConfig
                            ' writes.
                            If node.HasAttribute("UserName") Then
                                txtUsername.Text = node.Attributes("UserName").Value
                            End If

                            If node.HasAttribute("Password") Then
                                txtPassword.Text = node.Attributes("Password").Value
                                If node.HasAttribute("EncryptedPassword") Then
                                    If StrComp(node.Attributes("EncryptedPassword").Value, Boolean.TrueString, CompareMethod.Text) = 0 Then
                                        txtPassword.Text = myTDes.Decrypt(txtPassword.Text, "KEYPART1", "KEYPART2", "KEYPART3", False).Trim

                                        If InStr(txtPassword.Text, Chr(0)) > 0 Then
                                            txtPassword.Text = txtPassword.Text.Substring(0, txtPassword.Text.IndexOf(Chr(0)))
                                        End If
                                    End If
                                End If
                            End If

                            If node.HasAttribute("TransferType") Then
                                ' The stored value is a list index and is applied only when it
                                ' lies from 0 to Items.Count - 1. So -1 (nothing selected at save)
                                ' or an out-of-range number keeps the current selection.
                                If CInt(Val(node.Attributes("TransferType").Value)) > -1 AndAlso CInt(Val(node.Attributes("TransferType").Value)) < cboTransferType.Items.Count Then
                                    cboTransferType.SelectedIndex = CInt(Val(node.Attributes("TransferType").Value))
                                End If
                            End If

                            If node.HasAttribute("FileExists") Then
                                If CInt(Val(node.Attributes("FileExists").Value)) > -1 AndAlso CInt(Val(node.Attributes("FileExists").Value)) < cboFileExistsAction.Items.Count Then
                                    cboFileExistsAction.SelectedIndex = CInt(Val(node.Attributes("FileExists").Value))
                                End If
                            End If

                            If node.HasAttribute("UseMaxFileSize") Then
                                chkUseMaxFileSize.Checked = StrComp(node.Attributes("UseMaxFileSize").Value, Boolean.TrueString, CompareMethod.Text) = 0
                            End If

                            If node.HasAttribute("MaxFileSize") Then
                                ' CInt rounds Val's result, so "10.6" gives 11.
                                updMaxFileSize.Value = CInt(Val(node.Attributes("MaxFileSize").Value))
                            End If

                            If node.HasAttribute("FileLockTimeout") Then
                                updFileLockTimeout.Value = CInt(Val(node.Attributes("FileLockTimeout").Value))
                            End If
                        End If
                    End If

                    Return True
                End If
            End If
        Catch ex As Exception
            ' Every exception ends here, whether from loading, parsing, decrypting or setting a
            ' control. The form may be left partly filled, and the method returns False.
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                Call ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

        ' Reached after an error, and when the root is not SendConfig.
        Return False
    End Function

    ''' <summary>
    ''' Writes the wizard's settings to a file the user confirms in a save dialog. sConfigFile is
    ''' ByRef and receives the chosen path. Returns True only after the file is in place; Cancel
    ''' sets bUserCancelled and returns False.
    ''' </summary>
    Public Function SaveConfig(Optional ByRef sConfigFile As String = Nothing, Optional ByRef bUserCancelled As Boolean = False) As Boolean
        Dim sTempFile As String = Nothing

        Try
            ' The name in txtLoad takes precedence, and sConfigFile is used only when txtLoad is
            ' empty. When both are empty, the dialog starts with no name.
            If String.IsNullOrEmpty(txtLoad.Text) AndAlso Not String.IsNullOrEmpty(sConfigFile) Then
                sfdWizard.FileName = sConfigFile
            Else
                sfdWizard.FileName = txtLoad.Text
            End If

            sfdWizard.Filter = My.Resources.resUIMessages.CONFIG_FILE_FILTER
            sfdWizard.Title = My.Resources.resUIMessages.SAVE_CONFIG_TITLE

            ' The dialog starts in the folder of the proposed name. Failing that, it uses the
            ' folder kept from the last save, and failing that, My Documents.
            If Not String.IsNullOrEmpty(sfdWizard.FileName) Then
                sfdWizard.InitialDirectory = Path.GetDirectoryName(sfdWizard.FileName)
            End If
            If String.IsNullOrEmpty(sfdWizard.InitialDirectory) Then
                sfdWizard.InitialDirectory = FileIO.SpecialDirectories.MyDocuments
            End If

            Select Case sfdWizard.ShowDialog()
                Case Windows.Forms.DialogResult.OK
                    sConfigFile = sfdWizard.FileName
                    sfdWizard.InitialDirectory = Path.GetDirectoryName(sfdWizard.FileName)
                Case Windows.Forms.DialogResult.Cancel
                    bUserCancelled = True
                    Return False
                Case Else
                    Return False
            End Select

            Dim myTDes As TDes = GetTDes()

            Dim xmlDoc As New XmlDocument
            Dim sWriter As New StringWriter
            ' The document is built as text through an XmlTextWriter and then parsed into xmlDoc.
            ' Every element and attribute name here must match what LoadConfig reads.
            Dim xmlWriter As New XmlTextWriter(sWriter)

            xmlDoc.CreateDocumentFragment()

            xmlWriter.WriteStartDocument()

            xmlWriter.WriteStartElement("SendConfig")

            xmlWriter.WriteStartElement("SendFiles")
            xmlWriter.WriteAttributeString("PatternFolder", txtPatternFolder.Text)
            xmlWriter.WriteAttributeString("PatternFilter", txtPatternFilter.Text)
            xmlWriter.WriteAttributeString("ZipCompress", chkZipCompress.Checked.ToString)
            xmlWriter.WriteAttributeString("SingleZipFile", optSingle.Checked.ToString)
            xmlWriter.WriteAttributeString("SingleZipFileName", txtZipName.Text)
            xmlWriter.WriteAttributeString("ZipEncrypt", chkZipEncrypt.Checked.ToString)
            ' An empty password writes neither EncryptedPassword nor the password, so a later load
            ' keeps the default. A non-empty one is trimmed, passed through EightBytes and
            ' encrypted. LoadConfig decrypts it only because EncryptedPassword is True.
            If Not String.IsNullOrEmpty(txtZipPassword.Text) Then
                xmlWriter.WriteAttributeString("EncryptedPassword", Boolean.TrueString)
                xmlWriter.WriteAttributeString("ZipPassword", myTDes.Encrypt(EightBytes(txtZipPassword.Text.Trim, True), "KEYPART1", "KEYPART2", "KEYPART3"))
            End If
            xmlWriter.WriteAttributeString("DeleteLocalFiles", chkDeleteLocal.Checked.ToString)
            ' Each list entry's text becomes one SendFile child, in list order.
            For Each item As ListViewItem In lstSendFiles.Items
                xmlWriter.WriteStartElement("SendFile")
                xmlWriter.WriteValue(item.Text)
                ' WriteFullEndElement writes an explicit closing tag even when the content is
                ' empty.
                xmlWriter.WriteFullEndElement()
            Next
            xmlWriter.WriteFullEndElement()

            xmlWriter.WriteStartElement("EmailSettings")
            xmlWriter.WriteAttributeString("Active", chkEmail.Checked.ToString)
            ' Email details are written only when the box is checked; an unchecked box saves just
            ' Active="False".
            If chkEmail.Checked Then
                xmlWriter.WriteStartElement("EmailToList")
                xmlWriter.WriteValue(txtTo.Text)
                xmlWriter.WriteFullEndElement()

                xmlWriter.WriteStartElement("EmailFrom")
                xmlWriter.WriteValue(txtFrom.Text)
                xmlWriter.WriteFullEndElement()

                xmlWriter.WriteStartElement("EmailSubject")
                xmlWriter.WriteValue(txtSubject.Text)
                xmlWriter.WriteFullEndElement()

                xmlWriter.WriteStartElement("EmailBody")
                ' The RTF markup goes in as element text, with markup characters escaped by the
                ' writer.
                xmlWriter.WriteValue(rteBody.RichTextBox.Rtf)
                xmlWriter.WriteFullEndElement()

                xmlWriter.WriteStartElement("SMTPSettings")
                xmlWriter.WriteAttributeString("Server", txtSMTPServer.Text)
                xmlWriter.WriteAttributeString("Port", updSMTPPort.Value.ToString)
                xmlWriter.WriteAttributeString("SSL", chkEnableSSL.Checked.ToString)
                xmlWriter.WriteAttributeString("UseDefaultCredentials", chkDefaultCredentials.Checked.ToString)
                xmlWriter.WriteAttributeString("Username", txtSMTPUsername.Text)
                If Not String.IsNullOrEmpty(txtSMTPPassword.Text) Then
                    xmlWriter.WriteAttributeString("EncryptedPassword", Boolean.TrueString)
                    xmlWriter.WriteAttributeString("Password", myTDes.Encrypt(EightBytes(txtSMTPPassword.Text.Trim, True), "KEYPART1", "KEYPART2", "KEYPART3"))
                End If
                xmlWriter.WriteAttributeString("ThrottleRate", updThrottle.Value.ToString)
                xmlWriter.WriteFullEndElement()
            End If
            xmlWriter.WriteFullEndElement()

            xmlWriter.WriteStartElement("FTPSettings")
            xmlWriter.WriteAttributeString("Active", chkFTP.Checked.ToString)
            If chkFTP.Checked Then
                xmlWriter.WriteAttributeString("ServerAddress", txtServerAddress.Text.ToLower.Replace("ftp://", String.Empty))
                xmlWriter.WriteAttributeString("TargetDirectory", txtTargetDirectory.Text)
                xmlWriter.WriteAttributeString("UserName", txtUsername.Text)
                If Not String.IsNullOrEmpty(txtPassword.Text) Then
                    xmlWriter.WriteAttributeString("EncryptedPassword", Boolean.TrueString)
                    xmlWriter.WriteAttributeString("Password", myTDes.Encrypt(EightBytes(txtPassword.Text.Trim, True), "KEYPART1", "KEYPART2", "KEYPART3"))
                End If
                ' The combo boxes are saved as selection indexes. -1 means nothing was selected,
                ' and LoadConfig skips it.
                xmlWriter.WriteAttributeString("TransferType", cboTransferType.SelectedIndex.ToString)
                xmlWriter.WriteAttributeString("FileExists", cboFileExistsAction.SelectedIndex.ToString)
                xmlWriter.WriteAttributeString("UseMaxFileSize", chkUseMaxFileSize.Checked.ToString)
                xmlWriter.WriteAttributeString("MaxFileSize", updMaxFileSize.Value.ToString)
                xmlWriter.WriteAttributeString("FileLockTimeout", updFileLockTimeout.Value.ToString)
            End If
            xmlWriter.WriteFullEndElement()

            ' Closes SendConfig. The three sections always appear, in this order.
            xmlWriter.WriteFullEndElement()

            xmlWriter.WriteEndDocument()

            ' The writer's text is parsed into xmlDoc, which is what gets saved.
            xmlDoc.InnerXml = sWriter.ToString

            xmlWriter.Close()
            sWriter.Close()

            ' The settings are saved to a temp file first. The target is deleted and replaced only
            ' once that temp file exists.
            sTempFile = FileIO.FileSystem.GetTempFileName

            xmlDoc.Save(sTempFile)

            If File.Exists(sTempFile) Then
                If File.Exists(sConfigFile) Then
                    File.Delete(sConfigFile)
                End If

                File.Copy(sTempFile, sConfigFile, True)

                Return True
            End If
        Catch ex As Exception
            ' Errors are shown to the user when DisplayErrors is set, and otherwise written to the
            ' event log. Either way, False is returned.
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                Call ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            ' The temp file is removed on every path. File.Exists returns False for Nothing, which
            ' covers an error raised before the temp file was created.
            If File.Exists(sTempFile) Then
                File.Delete(sTempFile)
            End If
        End Try

        Return False
    End Function

End Class
