Imports DevComponents.Editors
Imports Zalbevio.Remark.Transport

''' <summary>
''' The site editor: shows one FTP site's settings (filled by ConnectionPropertiesForm) and writes
''' them to the utility's settings file, as a new site or over the site it was opened for.
''' DirtyConfig tells the caller that the file changed.
''' </summary>
Friend Class frmConnectionProperties

    ''' <summary>
    ''' The file name alone; ConfigFile joins it to the shared data folder.
    ''' </summary>
    Private Const CONFIG_FILE As String = "FTPUtilityConfig.xml"

    ''' <summary>
    ''' The ID of the site being edited; SaveClick passes it to SaveSite as the site to replace
    ''' unless IsNewSite is set.
    ''' </summary>
    Friend SiteID As String
    Friend IsNewSite As Boolean
    ''' <summary>
    ''' Set to True only after SaveSite succeeds, so it stays False after a cancel or a failed save.
    ''' </summary>
    Friend DirtyConfig As Boolean

    ''' <summary>
    ''' The settings file: CommonApplicationData\Company\Product\MajorVersion\FTPUtilityConfig.xml.
    ''' </summary>
    Friend Shared ReadOnly Property ConfigFile As String
        Get
            ' Only the major version is part of the folder, so versions 3.2 and 3.5 both use the
            ' folder "3" and share one file.
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.Application.Info.CompanyName, My.Application.Info.ProductName, My.Application.Info.Version.Major.ToString(), CONFIG_FILE)
        End Get
    End Property

    ''' <summary>
    ''' These wrappers let code outside the form read or set the controls' visibility, enabled state
    ''' and values.
    ''' </summary>
    Friend Property CancelEditVisible As Boolean
        Get
            Return cmdCancelEdit.Visible
        End Get
        Set(ByVal value As Boolean)
            cmdCancelEdit.Visible = value
        End Set
    End Property

    Friend Property SavePropertiesVisible As Boolean
        Get
            Return cmdSaveProperties.Visible
        End Get
        Set(ByVal value As Boolean)
            cmdSaveProperties.Visible = value
        End Set
    End Property

    Friend Property SaveNewSiteVisible As Boolean
        Get
            Return cmdSaveNewSite.Visible
        End Get
        Set(ByVal value As Boolean)
            cmdSaveNewSite.Visible = value
        End Set
    End Property

    Friend Property MegabytesLabelEnabled As Boolean
        Get
            Return lblMegabytes.Enabled
        End Get
        Set(ByVal value As Boolean)
            lblMegabytes.Enabled = value
        End Set
    End Property

    Friend Property MaxFileSizeBoxEnabled As Boolean
        Get
            Return updMaxFileSize.Enabled
        End Get
        Set(ByVal value As Boolean)
            updMaxFileSize.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only: the box's bounds are only reported here, never changed.
    ''' </summary>
    Friend ReadOnly Property MaxFileSizeMaximum As Decimal
        Get
            Return updMaxFileSize.Maximum
        End Get
    End Property

    Friend ReadOnly Property MaxFileSizeMinimum As Decimal
        Get
            Return updMaxFileSize.Minimum
        End Get
    End Property

    Friend Property UseMaxFileSizeChecked As Boolean
        Get
            Return chkUseMaxFileSize.Checked
        End Get
        Set(ByVal value As Boolean)
            chkUseMaxFileSize.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Puts a space where a lower-case letter or digit meets an upper-case one: "DoNotUpload"
    ''' gives "Do Not Upload", while "ASCII" and text that has its spaces stay as they are.
    ''' </summary>
    Friend Shared Function SpaceCamelCase(ByVal sText As String) As String
        ' Nothing and empty text come back unchanged rather than reaching Regex.Replace, which
        ' rejects Nothing.
        If String.IsNullOrEmpty(sText) Then Return sText
        ' Both lookarounds are zero-width, so only a space is inserted and no letter is lost:
        ' "FTP2Server" gives "FTP2 Server", and "ASCII" has no lower-case letter or digit before a
        ' capital.
        Return System.Text.RegularExpressions.Regex.Replace(sText, "(?<=[a-z0-9])(?=[A-Z])", " ")
    End Function

    ''' <summary>
    ''' Lists an enum's members, each shown with the text its upper-case name has in resUIMessages
    ''' and carrying its value in Tag.
    ''' </summary>
    Friend Shared Sub PopulateEnumCombo(ByVal tEnum As Type, ByVal oCombo As ComboBox)
        oCombo.Items.Clear()
        For Each oValue As Object In [Enum].GetValues(tEnum)
            ' GetString gives Nothing when there is no resource by that key, such as "BINARY" for
            ' Binary; the If below then falls back to the member name.
            Dim sText As String = My.Resources.resUIMessages.ResourceManager.GetString(oValue.ToString().ToUpper())
            ' The value is stored as an Integer so that SelectedTag can read it back with CInt and
            ' cast it to the enum.
            oCombo.Items.Add(New ComboItem(SpaceCamelCase(If(sText, oValue.ToString()))) With {.Tag = CInt(oValue)})
        Next
    End Sub

    ''' <summary>
    ''' Each combo is cleared and refilled, which drops its selection, so any selection must be set
    ''' after this call.
    ''' </summary>
    Friend Sub BindComboBoxes()
        PopulateEnumCombo(GetType(FTPConfigManager.TransType), cboTransferType)
        PopulateEnumCombo(GetType(FTPConfigManager.FileExistsAct), cboFileExistsAction)
        PopulateEnumCombo(GetType(FTPConfigManager.RetryTimeSpans), cboRetryTimeUnit)
    End Sub

    ''' <summary>
    ''' Writes the settings in place of the site sOldSiteID (same ID and position), or as a new
    ''' site when it is empty. The file is created when it is missing.
    ''' </summary>
    Friend Shared Function SaveSite(ByVal sFile As String, ByVal sOldSiteID As String, ByVal oSite As FTPConfigManager) As Boolean
        ' The site is always written first as a new entry. If the file cannot be created or the
        ' site cannot be written, the result is False, and SaveClick shows oSite.ErrorMessage.
        If Not oSite.CreateBlankXMLFile(sFile, clsPublic.CONFIG_NODE_NAME, False) OrElse Not oSite.CreateNewSite(sFile) Then Return False
        If String.IsNullOrEmpty(sOldSiteID) Then Return True
        Dim xdDoc As New Xml.XmlDocument
        xdDoc.Load(sFile)
        ' This finds the entry that CreateNewSite just wrote, using the ID that oSite carries.
        Dim xnNew As Xml.XmlNode = xdDoc.SelectSingleNode("//FTPSite[SiteID='" & oSite.SiteID & "']")
        ' Apostrophes are removed so that the ID cannot end the XPath string literal early.
        Dim xnOld As Xml.XmlNode = xdDoc.SelectSingleNode("//FTPSite[SiteID='" & sOldSiteID.Replace("'", "") & "']")
        ' If the old site is not in the file, the new entry stays where it was added, with its new
        ' ID, and the file is still saved.
        If xnOld IsNot Nothing Then
            ' The node already belongs to this document, so ReplaceChild moves it out of its
            ' current place into the old entry's position, and no duplicate is left behind.
            xnOld.ParentNode.ReplaceChild(xnNew, xnOld)
            ' The indexer takes the first child element with that name, and this keeps the ID the
            ' site had before the edit.
            xnNew(clsPublic.SITE_ID_NODE_NAME).InnerText = sOldSiteID
        End If
        xdDoc.Save(sFile)
        Return True
    End Function

    Private Sub SaveClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSaveProperties.Click, cmdSaveNewSite.Click
        Dim sServer As String = txtServerAddress.Text.Trim()
        ' The prefix is removed only at the start and without regard to case. This happens before
        ' the empty check, so a box holding just the prefix counts as empty.
        If sServer.StartsWith(clsPublic.FTP_PREFIX, StringComparison.OrdinalIgnoreCase) Then sServer = sServer.Substring(clsPublic.FTP_PREFIX.Length)
        If sServer.Length = 0 Then
            ExceptionHandler.ShowMessageBox(My.Resources.resUIMessages.SERVER_ADDRESS_REQUIRED, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)
            Return
        End If
        ' A combo with nothing selected falls back to the default given here. An empty filter
        ' becomes DEFAULT_FILE_FILTER, and MaxFileSize is 0 when the limit box is unchecked.
        Dim oSite As New FTPConfigManager With {
            .Description = txtDescription.Text, .ServerAddress = sServer, .Username = txtUsername.Text, .Password = txtPassword.Text,
            .TransferType = CType(SelectedTag(cboTransferType, FTPConfigManager.TransType.Binary), FTPConfigManager.TransType),
            .TargetDirectory = txtTargetDirectory.Text, .FileFilter = If(txtFileFilter.Text.Length = 0, clsPublic.DEFAULT_FILE_FILTER, txtFileFilter.Text),
            .FileExistsAction = CType(SelectedTag(cboFileExistsAction, FTPConfigManager.FileExistsAct.Overwrite), FTPConfigManager.FileExistsAct),
            .SourceDirectory = txtSourceDirectory.Text, .MaxFileSize = If(chkUseMaxFileSize.Checked, updMaxFileSize.Value, 0), .Active = chkActive.Checked,
            .FileLockTimeOut = CShort(updFileLockTimeout.Value), .UploadDelay = CShort(updUploadDelay.Value), .UseRetries = chkRetryFailedUploads.Checked,
            .RetryIntervalValue = CShort(updRetryIntervalValue.Value), .MaxRetries = CShort(updMaxRetries.Value),
            .RetryPeriod = CType(SelectedTag(cboRetryTimeUnit, FTPConfigManager.RetryTimeSpans.Minutes), FTPConfigManager.RetryTimeSpans)}
        ' Nothing as the old ID makes SaveSite stop after adding the site as a new entry.
        If SaveSite(ConfigFile, If(IsNewSite, Nothing, SiteID), oSite) Then
            DirtyConfig = True
            ' The form closes only on success, so after a failure the user's entries stay on
            ' screen.
            Close()
        Else
            ExceptionHandler.ShowMessageBox(oSite.ErrorMessage, My.Resources.resUIMessages.SAVE_ERROR_HDR, MessageBoxButtons.OK, MessageBoxIcon.Error, Me)
        End If
    End Sub

    Private Shared Function SelectedTag(ByVal oCombo As ComboBox, ByVal iDefault As Integer) As Integer
        Dim oItem As ComboItem = TryCast(oCombo.SelectedItem, ComboItem)
        ' Gives the default when nothing is selected or the item is not a ComboItem.
        Return If(oItem Is Nothing, iDefault, CInt(oItem.Tag))
    End Function

    Private Sub CancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancelEdit.Click
        Close()
    End Sub

    Private Sub UseMaxFileSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseMaxFileSize.CheckedChanged
        ' The label and box follow the check box; SaveClick ignores the box's value while the
        ' check box is unchecked.
        MegabytesLabelEnabled = chkUseMaxFileSize.Checked
        MaxFileSizeBoxEnabled = chkUseMaxFileSize.Checked
    End Sub

    Private Sub RetryFailedUploadsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkRetryFailedUploads.CheckedChanged
        ' All five retry controls are turned on or off together with the check box.
        For Each oControl As Control In New Control() {lblRetryInterval, updRetryIntervalValue, cboRetryTimeUnit, lblStopRetrying, updMaxRetries}
            oControl.Enabled = chkRetryFailedUploads.Checked
        Next
    End Sub

End Class
