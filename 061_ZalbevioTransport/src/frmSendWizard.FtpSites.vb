Option Strict On
Imports DevComponents.Editors

Partial Friend NotInheritable Class frmSendWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its SelectedIndex is saved as the fifth field of a site tag and restored from it, so the
    ''' item order in this combo must stay the same for saved sites to reload correctly.
    ''' </summary>
    Friend WithEvents cboTransType As DevComponents.DotNetBar.Controls.ComboBoxEx
    ''' <summary>
    ''' Its SelectedIndex is saved as the sixth and last field of a site tag, in the same way as the
    ''' transfer type combo.
    ''' </summary>
    Friend WithEvents cboExistsAction As DevComponents.DotNetBar.Controls.ComboBoxEx

    ''' <summary>
    ''' Each edit reassigns the Text property with the cleaned value, so any illegal filename
    ''' characters disappear from the box as soon as they are typed.
    ''' </summary>
    Private Sub txtPatternFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            'Remove any illegal filename chars from the pattern filter text box
            txtPatternFilter.Text = RemoveIllegalFileNameChars(txtPatternFilter.Text, Nothing, True, True)

        Catch ex As Exception
            ' Every handler in this form ends the same way: errors never leave the method. With
            ' ThrowErrors True the exception is shown to the user; otherwise it is written to the
            ' event log.
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
        End Try
    End Sub

    Private Sub cmdSaveSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim siteItem As ComboItem, iIndex As Integer
            ' Nothing is saved unless CheckOKFTP passes, so the list only ever gets sites whose
            ' settings have been validated.
            If CheckOKFTP(True, False) = True Then
                'Check to see if this FTP site is already saved
                'We just check the server add/target dir, not the user/passwords, since we will
                'override any of those with what the user enters in here
                siteItem = New ComboItem
                ' The display text becomes the duplicate key. Two entries with the same server and
                ' directory but different credentials or options count as the same site.
                siteItem.Text = GetSiteName()
                siteItem.Tag = GetSiteTag()
                ' FindStringExact returns -1 when no item has that text. Any other value is the
                ' index of the entry to overwrite.
                iIndex = cboFTPSites.FindStringExact(siteItem.Text)
                If iIndex > -1 Then
                    'This site already exists, overwrite it?
                    'If so, get the existing index and overwrite it
                    Dim dlgResult As DialogResult = MessageBox.Show(Me, My.Resources.resUIMessages.SITE_ALREADY_EXISTS, My.Resources.resUIMessages.SITE_ALREADY_EXISTS_TITLE, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                    ' On Cancel the existing entry and the current selection stay as they were,
                    ' and the new settings are dropped.
                    If dlgResult = System.Windows.Forms.DialogResult.OK Then
                        ' Replacing the item at the same index keeps the site's position in the
                        ' list and swaps in the new tag with the current credentials and options.
                        cboFTPSites.Items.Item(iIndex) = siteItem
                        cboFTPSites.SelectedIndex = iIndex
                    End If
                Else
                    'Just save it to the list
                    iIndex = cboFTPSites.Items.Add(siteItem)
                    ' Selecting the new item leaves the combo showing the site that was just
                    ' saved.
                    cboFTPSites.SelectedItem = siteItem
                End If
            End If
        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
        End Try
    End Sub

    Private Function GetSiteName() As String
        Try
            ' When the directory is empty or already starts with "/", it is appended unchanged;
            ' otherwise a "/" is inserted. For example, server "srv" with directory "in" gives
            ' "srv/in", with "/in" also gives "srv/in", and with an empty directory gives "srv".
            Return txtServerAddress.Text & CStr(IIf(txtTargetDirectory.Text.StartsWith("/") OrElse txtTargetDirectory.Text.Length = 0, txtTargetDirectory.Text, "/" & txtTargetDirectory.Text))
        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
            ' On failure the caller gets Nothing as the site name.
            Return Nothing
        End Try
    End Function

    Private Function GetSiteTag() As String
        Try
            Dim sConcat As String = txtServerAddress.Text.ToLower.Replace("ftp://", String.Empty) & "<-@->" & txtTargetDirectory.Text & _
                "<-@->" & txtUsername.Text & "<-@->" & txtPassword.Text & "<-@->" & cboTransType.SelectedIndex.ToString & "<-@->" & cboExistsAction.SelectedIndex.ToString

            Return sConcat
        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
            ' On failure the caller gets Nothing as the tag.
            Return Nothing
        End Try
    End Function

    Private Sub cmdDeleteSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' SelectedIndex is -1 when no site is selected, so RemoveAt is only called with a
            ' valid index.
            If cboFTPSites.SelectedIndex > -1 Then
                Dim dlgResult As DialogResult = MessageBox.Show(Me, My.Resources.resUIMessages.DELETE_FTP_SITE, My.Resources.resUIMessages.DELETE_FTP_SITE_TITLE, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                If dlgResult = System.Windows.Forms.DialogResult.OK Then
                    cboFTPSites.Items.RemoveAt(cboFTPSites.SelectedIndex)
                End If
            Else
                'No FTP site selected
                Beep()
            End If
        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Loads the chosen site's saved settings back into the FTP fields by reversing the format that
    ''' GetSiteTag writes.
    ''' </summary>
    Private Sub cboFTPSites_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If cboFTPSites.SelectedIndex > -1 Then
                Dim siteItem As ComboItem = CType(cboFTPSites.Items(cboFTPSites.SelectedIndex), ComboItem), sValues() As String

                ' The six-field check rejects a tag whose password or another field contains
                ' "<-@->", because it would split into more pieces. Such a tag leaves the fields
                ' untouched.
                sValues = Split(siteItem.Tag.ToString, "<-@->")
                If sValues.GetLength(0) = 6 Then
                    txtServerAddress.Text = "ftp://" & sValues(0)
                    txtTargetDirectory.Text = sValues(1)
                    txtUsername.Text = sValues(2)
                    txtPassword.Text = sValues(3)
                    ' Val reads the leading number of the text, so "2" gives 2 and non-numeric
                    ' text gives 0. An index outside the combo's range throws and is handled by
                    ' the Catch below.
                    cboTransType.SelectedIndex = CInt(Val(sValues(4)))
                    cboExistsAction.SelectedIndex = CInt(Val(sValues(5)))
                End If
            End If
        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Serializes the whole site list into one encrypted string. SetFTPSites reverses this when the
    ''' list is loaded again.
    ''' </summary>
    Public Function GetFTPSites() As String
        Try
            'Concat the FTP sites together
            Dim sConcat As String = Nothing
            ' Each item's tag already holds the six-field site record, so the record is copied
            ' unchanged. Records are separated by "<-#->".
            For Each siteItem As ComboItem In cboFTPSites.Items
                sConcat &= siteItem.Tag.ToString & "<-#->"
            Next

            ' With an empty list, sConcat is still Nothing, so Nothing is returned without
            ' encrypting anything.
            If String.IsNullOrEmpty(sConcat) = False Then
                'Remove last delimiter
                If sConcat.EndsWith("<-#->") Then sConcat = sConcat.Substring(0, sConcat.Length - "<-#->".Length)

                'Encrypt this string so they cannot see it in plain text in reg
                Dim byte3DES As New Zalbevio.Encryption.TripleDES
                ' The encryption object is authenticated before Encrypt is called. SetFTPSites
                ' does the same before Decrypt.
                byte3DES.Authenticate("<LIBRARY_AUTH_CODE>")
                ' The trimmed string is passed through EightBytes before encryption. SetFTPSites
                ' must use the same three keys, or the saved list cannot be read back.
                Return byte3DES.Encrypt(EightBytes(sConcat.Trim, True), "<ENCRYPTION_KEY_1>", "<ENCRYPTION_KEY_2>", "<ENCRYPTION_KEY_3>")
            Else
                ' This branch only runs when sConcat is Nothing or empty.
                Return sConcat
            End If

        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
            ' On failure the caller gets Nothing, the same value an empty list returns.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces the combo's contents with the sites decrypted from the string written by
    ''' GetFTPSites.
    ''' </summary>
    Public Sub SetFTPSites(ByVal sFTPSites As String)
        Try
            'Decrypt this string so they cannot see it in plain text in reg
            Dim byte3DES As New Zalbevio.Encryption.TripleDES
            byte3DES.Authenticate("<LIBRARY_AUTH_CODE>")
            ' Decrypt returns hex text, which HexToAscii turns back into the joined records. Trim
            ' strips surrounding whitespace before the split.
            sFTPSites = byte3DES.HexToAscii(byte3DES.Decrypt(sFTPSites, "<ENCRYPTION_KEY_1>", "<ENCRYPTION_KEY_2>", "<ENCRYPTION_KEY_3>")).Trim

            'Split the sites into an array
            Dim vSitesArray() As String = Split(sFTPSites, "<-#->"), vConfigArray() As String, vItem As String
            Dim siteItem As ComboItem

            'Parse the sites
            cboFTPSites.Items.Clear()
            For Each vItem In vSitesArray
                vConfigArray = Split(vItem, "<-@->")
                ' A record that does not split into exactly six fields is skipped without notice.
                ' This applies to an empty record, such as one from an empty decrypted string.
                If vConfigArray.GetLength(0) = 6 Then
                    siteItem = New ComboItem
                    siteItem.Text = "ftp://" & vConfigArray(0) & CStr(IIf(vConfigArray(1).StartsWith("/") OrElse vConfigArray(1).Length = 0, vConfigArray(1), "/" & vConfigArray(1)))
                    ' The raw record is kept as the tag, so GetFTPSites writes it back byte for
                    ' byte.
                    siteItem.Tag = vItem
                    cboFTPSites.Items.Add(siteItem)
                End If
            Next

        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Fills the dictionary with one entry per enum value, keyed by the spaced name, and binds the
    ''' combo to it. Selecting an item then yields the enum value through SelectedValue.
    ''' </summary>
    Private Sub ComboBind(ByVal tItemType As Type, ByVal dItemDictionary As Dictionary(Of String, System.Enum), ByVal cboTarget As ComboBox)
        Try
            ' If any argument is Nothing, an error message box is shown instead and nothing is
            ' bound.
            If tItemType IsNot Nothing AndAlso dItemDictionary IsNot Nothing AndAlso cboTarget IsNot Nothing Then
                ' The caller's dictionary is emptied first, so it ends up holding only this enum's
                ' values.
                dItemDictionary.Clear()
                For Each enItem As System.Enum In System.Enum.GetValues(tItemType)
                    'Binds enum.to_string value as Property
                    Dim vCombo As New ComboItem
                    vCombo.Text = SpaceCamelCase(enItem.ToString)
                    ' If two enum names give the same spaced text, only the first value is kept.
                    ' This includes alias members that share a value and name.
                    If Not dItemDictionary.ContainsKey(SpaceCamelCase(enItem.ToString)) Then dItemDictionary.Add(SpaceCamelCase(enItem.ToString), enItem)
                Next

                'Set the BindingSource.DataSource to be TEnum
                cboTarget.DataSource = New BindingSource(dItemDictionary, Nothing)

                'Set the DisplayMember property to display of enum 
                cboTarget.DisplayMember = "Key"

                'Set the ValueMember property to properly bind to dictionary
                cboTarget.ValueMember = "Value"
            Else
                MsgBox(My.Resources.resUIMessages.COMBO_BIND_ERRMSG_PREFIX & ControlChars.NewLine & ControlChars.NewLine & _
                       My.Resources.resUIMessages.INVALID_PARAM_RCVD, MsgBoxStyle.Critical, My.Resources.resUIMessages.COMBO_BIND_ERRMSG_HEADER)
            End If
        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Adds one ComboItem per enum value. The visible text comes from the resources and the enum
    ''' value is kept in Tag.
    ''' </summary>
    Private Sub ComboBind(ByVal tItemType As Type, ByRef cboTarget As DevComponents.DotNetBar.Controls.ComboBoxEx)
        Try
            ' Only the combo is checked. A tItemType of Nothing makes GetValues throw, which ends
            ' in the Catch below.
            If cboTarget IsNot Nothing Then
                For Each enItem As System.Enum In System.Enum.GetValues(tItemType)
                    'Binds enum.to_string value as Property
                    If cboTarget.FindStringExact(enItem.ToString) = -1 Then
                        Dim cboItem As New ComboItem
                        ' The resource key is the enum name in uppercase. For example, a value
                        ' named Binary is looked up as "BINARY", and the resource text is then
                        ' spaced by SpaceCamelCase.
                        cboItem.Text = SpaceCamelCase(My.Resources.resUIMessages.ResourceManager.GetString(enItem.ToString.ToUpper))
                        cboItem.Tag = enItem 'So we get the actual enum (not the #) as a property value
                        cboTarget.Items.Add(cboItem)
                    End If
                Next

                'Set the DisplayMember property to display of enum 
                cboTarget.DisplayMember = "Text"
            Else
                MsgBox(My.Resources.resUIMessages.COMBO_BIND_ERRMSG_PREFIX & ControlChars.NewLine & ControlChars.NewLine & _
                       My.Resources.resUIMessages.INVALID_PARAM_RCVD, MsgBoxStyle.Critical, My.Resources.resUIMessages.COMBO_BIND_ERRMSG_HEADER)
            End If
        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a space before each capital letter A-Z after the first character, unless a space is
    ''' already there. For example, "OverwriteIfNewer" becomes "Overwrite If Newer".
    ''' </summary>
    Private Function SpaceCamelCase(ByVal sCamelCaseString As String) As String
        ' Nothing or an empty string gives String.Empty without reaching the loop.
        If String.IsNullOrEmpty(sCamelCaseString) Then Return String.Empty

        Dim sNewString As String, i As Integer, sChar As String
        Try
            sNewString = String.Empty

            'Return as is if it is all uppercase
            If String.Compare(sCamelCaseString.ToUpper, sCamelCaseString) = 0 Then
                sNewString = sCamelCaseString
            Else
                For i = 0 To sCamelCaseString.Length - 1
                    sChar = sCamelCaseString.Substring(i, 1)
                    ' Only ASCII codes 65-90 count as capitals here. Digits, lowercase letters and
                    ' accented capitals never get a space in front.
                    If Asc(sChar) >= 65 AndAlso Asc(sChar) <= 90 AndAlso i > 0 Then
                        'If we aren't at int=0 and we have a captial char
                        'check and see if the previous char is a space, if not, insert one.
                        If String.Compare(sCamelCaseString.Substring(i - 1, 1), " ") <> 0 Then sNewString &= Space(1)
                    End If
                    'append this char
                    sNewString &= sCamelCaseString.Substring(i, 1)
                Next
            End If

            Return sNewString
        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
            ' On failure the caller gets an empty string, not Nothing.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Each of the four connection fields calls EnableButtons on every edit, so the button state
    ''' follows the text as it is typed.
    ''' </summary>
    Private Sub txtServerAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtServerAddress.TextChanged
        EnableButtons()
    End Sub

    Private Sub txtTargetDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTargetDirectory.TextChanged
        EnableButtons()
    End Sub

    Private Sub txtUsername_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUsername.TextChanged
        EnableButtons()
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        EnableButtons()
    End Sub

    Private Sub cmdFTPTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFTPTest.Click
        ' The file name is obtained before the Try so the Finally block can still delete the file
        ' if anything inside fails.
        Dim sTempFileName As String = GetUniqueFileName(Nothing, Nothing, Nothing)
        Try
            ' If GetFTPSession returns Nothing, the test quietly does nothing.
            Dim oFTPSession As FTPSession = GetFTPSession()
            If oFTPSession IsNot Nothing Then

                ' The test does not talk to the server directly. It writes a temporary XML config
                ' for the session and runs the controller against that file, the same path a saved
                ' site takes.
                Dim oFTPConfig As New GVCFTPUtility13.FTPConfigManager()
                ' XMLConfigFile is pointed at the temp file before the blank file is created and
                ' the properties are set.
                oFTPConfig.XMLConfigFile = sTempFileName

                'Now, configure an FTP XML Document to test this FTP Site
                If oFTPConfig.CreateBlankXMLFile(sTempFileName, "Config") = True Then
                    With oFTPConfig
                        .FileExistsAction = oFTPSession.FileExistsAction
                        ' The file filter is fixed to "*.*" for the test instead of using the
                        ' pattern filter from the form.
                        .FileFilter = "*.*"
                        .FileLockTimeOut = oFTPSession.FileLockTimeOut
                        .MaxFileSize = oFTPSession.MaxFileSize
                        .Password = oFTPSession.Password
                        .ServerAddress = oFTPSession.ServerAddress
                        .TargetDirectory = oFTPSession.TargetDirectory
                        .TransferType = oFTPSession.TransferType
                        .Username = oFTPSession.Username
                        ' Errors from the FTP library are logged instead of thrown, so a failed
                        ' test comes back through the status properties below and not as an
                        ' exception.
                        .ThrowErrors = False
                        .LogErrors = True
                    End With

                    'Set logging to true
                    Dim bLogErrors As Boolean = oFTPConfig.UpdateConfigFlag(sTempFileName, "LogErrors", True)

                    'Set throw to false
                    Dim bThrowErrors As Boolean = oFTPConfig.UpdateConfigFlag(sTempFileName, "ThrowErrors", False)

                    'Create a new site
                    If oFTPConfig.CreateNewSite(sTempFileName) = True Then

                        'Now get the config settings for this site
                        Dim sSiteID As String = oFTPConfig.SiteID
                        ' CreateNewSite is expected to set SiteID. Without one, the controller
                        ' would have no site to read, so the test stops here silently.
                        If Not String.IsNullOrEmpty(sSiteID) Then

                            Dim oFTPController As New GVCFTPUtility13.FTPController
                            ' ConfigOK reports whether the file and site ID could be read. If not,
                            ' no connection is attempted and no message is shown.
                            oFTPController.ReadConfigFile(sTempFileName, sSiteID)
                            If oFTPController.ConfigOK = True Then

                                'Ok, assume the config file info read is ok, attempt to test this site
                                Me.Cursor = Cursors.WaitCursor
                                ' The first call only checks connectivity. The write test with
                                ' True runs only if the server was reached, so write and delete
                                ' results come only from a connected session.
                                oFTPController.TestConnection()
                                If oFTPController.ConnectivityOK = True Then
                                    'Ok, connection test ok, test write access
                                    oFTPController.TestConnection(True)
                                End If
                                Me.Cursor = Cursors.Default

                                'Let the user know the status
                                If oFTPController.ConnectivityOK = True AndAlso oFTPController.WritePermissionsOK = True AndAlso oFTPController.DeletePermissionsOK = True Then
                                    MsgBox(My.Resources.resUIMessages.FTP_TEST_CONNECTION_SUCCESSFUL, MsgBoxStyle.Information, My.Resources.resUIMessages.FTP_TEST_CONNECTION)
                                Else
                                    If oFTPController.ConnectivityOK = False Then
                                        MsgBox(My.Resources.resUIMessages.FTP_TEST_CONNECTION_FAILED & ControlChars.NewLine & ControlChars.NewLine & oFTPController.ConnectivityStatus, MsgBoxStyle.Critical, My.Resources.resUIMessages.FTP_TEST_CONNECTION)
                                    ElseIf oFTPController.WritePermissionsOK = False Then
                                        MsgBox(My.Resources.resUIMessages.FTP_TEST_CONNECTION_NO_WRITE & ControlChars.NewLine & ControlChars.NewLine & oFTPController.WritePermissionsStatus, MsgBoxStyle.Critical, My.Resources.resUIMessages.FTP_TEST_CONNECTION)
                                    Else
                                        MsgBox(My.Resources.resUIMessages.FTP_TEST_CONNECTION_NO_DELETE & ControlChars.NewLine & ControlChars.NewLine & oFTPController.DeletePermissionsStatus, MsgBoxStyle.Exclamation, My.Resources.resUIMessages.FTP_TEST_CONNECTION)
                                    End If
                                End If
                            End If

                            oFTPController = Nothing

                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            Dim myError As New MELTEDORException.clsException
            With myError
                If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then .ApplicationName = My.Settings.ApplicationName
                If ThrowErrors = True Then
                    .DisplayException(ex)
                Else
                    .WriteToEventLog(ex)
                End If
            End With
        Finally
            ' The temp file is removed whether the test passed, failed or threw. Any error while
            ' deleting it is ignored, so cleanup cannot replace the original outcome.
            Try
                'Remove the orginal temp file created by GetUniqueFileName()
                If System.IO.File.Exists(sTempFileName) Then System.IO.File.Delete(sTempFileName)
            Catch ex As Exception
                'Do nothing
            End Try
        End Try
    End Sub

End Class
