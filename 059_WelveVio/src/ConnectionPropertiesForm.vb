' Holds one FTP site's settings as plain properties and loads them into a frmConnectionProperties
' dialog. The caller first sets the theme, the font, the button-visibility flags and the site
' values, then calls ShowDialog. ShowDialog creates the form, themes it and binds its combo boxes,
' then has SetSelectedProperties fill every control from the stored values, or from new-site
' defaults when SiteID is empty. After editing, Hide copies the form's dirty flag into DirtyConfig
' and hides the form. Values edited on the form are not copied back into these properties by the
' code here.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Zalbevio.Remark.Transport

Friend Class ConnectionPropertiesForm

    Private oFont As Font
    ''' <summary>
    ''' The dialog created by the latest ShowDialog call; Hide acts on it and does nothing while it
    ''' is Nothing.
    ''' </summary>
    Private oPropertiesForm As frmConnectionProperties
    Private bDirtyConfig As Boolean
    Private sText As String
    Private sSiteID As String
    Private sServerAddress As String
    Private sDescription As String
    Private sUsername As String
    Private sPassword As String
    Private eTransferType As FTPConfigManager.TransType
    Private sTargetDirectory As String
    Private eFileExistsAction As FTPConfigManager.FileExistsAct
    Private sFileFilter As String
    Private sSourceDirectory As String
    ''' <summary>
    ''' Zero or below means no size limit: SetSelectedProperties then disables and unchecks the size
    ''' box instead of showing this value.
    ''' </summary>
    Private dMaxFileSize As Decimal
    Private bActive As Boolean
    Private shFileLockTimeOut As Short
    Private shUploadDelay As Short
    Private bUseRetries As Boolean
    Private shRetryIntervalValue As Short
    Private eRetryPeriod As FTPConfigManager.RetryTimeSpans
    Private shMaxRetries As Short
    ''' <summary>
    ''' These three flags go to the form's matching properties in ShowDialog, and
    ''' bSaveNewSiteVisible also sets the form's IsNewSite.
    ''' </summary>
    Private bCancelEditVisible As Boolean
    Private bSavePropertiesVisible As Boolean
    Private bSaveNewSiteVisible As Boolean

    Private oThemeBackcolor As Color = Color.Transparent
    Private oThemeHeaderBackcolor As Color = Color.Transparent
    Private oButtonTheme As clsPublic.ButtonTheme = clsPublic.ButtonTheme.Default


    ''' <summary>
    ''' Theme values are read only when ShowDialog builds the form and passes them to InheritTheme,
    ''' so they must be set before that call.
    ''' </summary>
    Public Property ThemeBackcolor() As Color
        Get
            Return oThemeBackcolor
        End Get
        Set(ByVal value As Color)
            oThemeBackcolor = value
        End Set
    End Property

    Public Property ThemeHeaderBackcolor() As Color
        Get
            Return oThemeHeaderBackcolor
        End Get
        Set(ByVal value As Color)
            oThemeHeaderBackcolor = value
        End Set
    End Property

    Public Property ButtonThemeColor() As clsPublic.ButtonTheme
        Get
            Return oButtonTheme
        End Get
        Set(ByVal value As clsPublic.ButtonTheme)
            oButtonTheme = value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return oFont
        End Get
        Set(ByVal value As Font)
            oFont = value
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing SiteID makes SetSelectedProperties show new-site defaults instead of the
    ''' stored site values.
    ''' </summary>
    Public Property SiteID() As String
        Get
            Return sSiteID
        End Get
        Set(ByVal Value As String)
            sSiteID = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return sDescription
        End Get
        Set(ByVal Value As String)
            sDescription = Value
        End Set
    End Property

    Public Property ServerAddress() As String
        Get
            Return sServerAddress
        End Get
        Set(ByVal Value As String)
            sServerAddress = Value
        End Set
    End Property

    Public Property Username() As String
        Get
            Return sUsername
        End Get
        Set(ByVal Value As String)
            sUsername = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return sPassword
        End Get
        Set(ByVal Value As String)
            sPassword = Value
        End Set
    End Property

    Public Property TransferType() As FTPConfigManager.TransType
        Get
            Return eTransferType
        End Get
        Set(ByVal Value As FTPConfigManager.TransType)
            eTransferType = Value
        End Set
    End Property

    Public Property TargetDirectory() As String
        Get
            Return sTargetDirectory
        End Get
        Set(ByVal Value As String)
            sTargetDirectory = Value
        End Set
    End Property

    Public Property FileExistsAction() As FTPConfigManager.FileExistsAct
        Get
            Return eFileExistsAction
        End Get
        Set(ByVal Value As FTPConfigManager.FileExistsAct)
            eFileExistsAction = Value
        End Set
    End Property

    Public Property FileFilter() As String
        Get
            Return sFileFilter
        End Get
        Set(ByVal Value As String)
            sFileFilter = Value
        End Set
    End Property

    Public Property SourceDirectory() As String
        Get
            Return sSourceDirectory
        End Get
        Set(ByVal Value As String)
            sSourceDirectory = Value
        End Set
    End Property

    Public Property MaxFileSize() As Decimal
        Get
            Return dMaxFileSize
        End Get
        Set(ByVal Value As Decimal)
            dMaxFileSize = Value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return bActive
        End Get
        Set(ByVal Value As Boolean)
            bActive = Value
        End Set
    End Property

    Public Property FileLockTimeout() As Short
        Get
            Return shFileLockTimeOut
        End Get
        Set(ByVal Value As Short)
            shFileLockTimeOut = Value
        End Set
    End Property

    Public Property UploadDelay() As Short
        Get
            Return shUploadDelay
        End Get
        Set(ByVal Value As Short)
            shUploadDelay = Value
        End Set
    End Property

    Public Property UseRetries() As Boolean
        Get
            Return bUseRetries
        End Get
        Set(ByVal Value As Boolean)
            bUseRetries = Value
        End Set
    End Property

    Public Property RetryIntervalValue() As Short
        Get
            Return shRetryIntervalValue
        End Get
        Set(ByVal Value As Short)
            shRetryIntervalValue = Value
        End Set
    End Property

    Public Property RetryPeriod() As FTPConfigManager.RetryTimeSpans
        Get
            Return eRetryPeriod
        End Get
        Set(ByVal Value As FTPConfigManager.RetryTimeSpans)
            eRetryPeriod = Value
        End Set
    End Property

    Public Property MaxRetries() As Short
        Get
            Return shMaxRetries
        End Get
        Set(ByVal Value As Short)
            shMaxRetries = Value
        End Set
    End Property

    ''' <summary>
    ''' Changes only when Hide runs, which copies the form's flag, so it reads False until Hide has
    ''' been called at least once.
    ''' </summary>
    Public ReadOnly Property DirtyConfig() As Boolean
        Get
            Return bDirtyConfig
        End Get
    End Property

    Public Property Text() As String
        Get
            Return sText
        End Get
        Set(ByVal Value As String)
            sText = Value
        End Set
    End Property

    Public Property CancelEditVisible() As Boolean
        Get
            Return bCancelEditVisible
        End Get
        Set(ByVal Value As Boolean)
            bCancelEditVisible = Value
        End Set
    End Property

    Public Property SavePropertiesVisible() As Boolean
        Get
            Return bSavePropertiesVisible
        End Get
        Set(ByVal Value As Boolean)
            bSavePropertiesVisible = Value
        End Set
    End Property

    Public Property SaveNewSiteVisible() As Boolean
        Get
            Return bSaveNewSiteVisible
        End Get
        Set(ByVal Value As Boolean)
            bSaveNewSiteVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh form on every call and shows it modally. SiteID and IsNewSite are set and
    ''' BindComboBoxes runs before SetSelectedProperties, because its FindStringExact lookups can
    ''' only match items already in the lists. Any exception goes to
    ''' ExceptionHandler.HandleException instead of reaching the caller.
    ''' </summary>
    Public Sub ShowDialog()
        Try
            oPropertiesForm = New frmConnectionProperties

            If Not oPropertiesForm Is Nothing Then
                Call InheritTheme(oPropertiesForm, oThemeBackcolor, oThemeHeaderBackcolor, oButtonTheme)
                oPropertiesForm.SiteID = sSiteID
                oPropertiesForm.IsNewSite = bSaveNewSiteVisible
                oPropertiesForm.BindComboBoxes()
                SetSelectedProperties(sSiteID)
                oPropertiesForm.CancelEditVisible = bCancelEditVisible
                oPropertiesForm.SavePropertiesVisible = bSavePropertiesVisible
                oPropertiesForm.SaveNewSiteVisible = bSaveNewSiteVisible
                oPropertiesForm.Font = oFont
                oPropertiesForm.ShowDialog()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the form's DirtyConfig before hiding it, so the flag survives into this object's
    ''' DirtyConfig.
    ''' </summary>
    Public Sub Hide()
        Try
            If Not oPropertiesForm Is Nothing Then
                bDirtyConfig = oPropertiesForm.DirtyConfig
                oPropertiesForm.Hide()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the form's controls from the stored fields, or from defaults for a new site, then sets
    ''' the max-size and retry controls the same way in both cases. Returns True once a branch has
    ''' run, and False after an exception has been handled.
    ''' </summary>
    Private Function SetSelectedProperties(ByVal sSiteID As String) As Boolean
        Try
            Dim bProperiesSet As Boolean = False

            ' The resource base name is the assembly's simple name plus "resUIMessages". A full
            ' name such as "App, Version=..., Culture=neutral" is cut at the first comma to
            ' "App.", giving "App.resUIMessages".
            Dim sAssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly.FullName
            sAssemblyName = sAssemblyName.Substring(0, sAssemblyName.IndexOf(",")) & "."

            Dim rm As System.Resources.ResourceManager = New System.Resources.ResourceManager(sAssemblyName & "resUIMessages", System.Reflection.Assembly.GetExecutingAssembly())

            If Not String.IsNullOrEmpty(sSiteID) Then
                oPropertiesForm.txtDescription.Text = sDescription
                oPropertiesForm.txtServerAddress.Text = "ftp://" & sServerAddress
                ' Turns the XML entity "&amp;" back into a plain "&" for display.
                oPropertiesForm.txtTargetDirectory.Text = sTargetDirectory.Replace("&amp;", "&")
                oPropertiesForm.txtUsername.Text = sUsername
                oPropertiesForm.txtPassword.Text = sPassword

                ' Combo entries are matched by display text. The enum name is uppercased to form
                ' the resource key (Binary gives "BINARY") and the localized string is spaced by
                ' SpaceCamelCase. FindStringExact returns its index, or -1 when nothing matches,
                ' which leaves no item selected.
                oPropertiesForm.cboTransferType.SelectedIndex = oPropertiesForm.cboTransferType.FindStringExact(frmConnectionProperties.SpaceCamelCase(rm.GetString(eTransferType.ToString.ToUpper)))
                oPropertiesForm.cboFileExistsAction.SelectedIndex = oPropertiesForm.cboFileExistsAction.FindStringExact(frmConnectionProperties.SpaceCamelCase(rm.GetString(eFileExistsAction.ToString.ToUpper)))
                oPropertiesForm.txtFileFilter.Text = sFileFilter
                oPropertiesForm.chkActive.Checked = bActive
                oPropertiesForm.txtSourceDirectory.Text = sSourceDirectory
                ' CDbl widens the Short values to the Double that the up-down controls' Value
                ' takes under Option Strict.
                oPropertiesForm.updFileLockTimeout.Value = CDbl(shFileLockTimeOut)
                oPropertiesForm.updUploadDelay.Value = CDbl(shUploadDelay)
                oPropertiesForm.chkRetryFailedUploads.Checked = bUseRetries
                oPropertiesForm.updRetryIntervalValue.Value = CDbl(shRetryIntervalValue)
                oPropertiesForm.cboRetryTimeUnit.SelectedIndex = oPropertiesForm.cboRetryTimeUnit.FindStringExact(frmConnectionProperties.SpaceCamelCase(rm.GetString(eRetryPeriod.ToString.ToUpper)))
                oPropertiesForm.updMaxRetries.Value = CDbl(shMaxRetries)

                bProperiesSet = True

            Else
                ' New-site defaults are binary transfer, overwrite on existing file, "*.*" filter,
                ' inactive and minutes. Lock timeout, upload delay and retry values still come
                ' from the properties, so the caller supplies those defaults.
                oPropertiesForm.txtDescription.Text = String.Empty
                oPropertiesForm.txtServerAddress.Text = "ftp://"
                oPropertiesForm.txtUsername.Text = String.Empty
                oPropertiesForm.txtPassword.Text = String.Empty

                oPropertiesForm.cboTransferType.SelectedIndex = oPropertiesForm.cboTransferType.FindStringExact(frmConnectionProperties.SpaceCamelCase(rm.GetString(FTPConfigManager.TransType.Binary.ToString.ToUpper)))
                oPropertiesForm.txtTargetDirectory.Text = String.Empty
                oPropertiesForm.cboFileExistsAction.SelectedIndex = oPropertiesForm.cboFileExistsAction.FindStringExact(frmConnectionProperties.SpaceCamelCase(rm.GetString(FTPConfigManager.FileExistsAct.Overwrite.ToString.ToUpper)))
                oPropertiesForm.txtFileFilter.Text = "*.*"
                oPropertiesForm.txtSourceDirectory.Text = String.Empty
                oPropertiesForm.updMaxFileSize.Value = Convert.ToDouble(dMaxFileSize)

                oPropertiesForm.chkActive.Checked = False
                oPropertiesForm.updFileLockTimeout.Value = CDbl(shFileLockTimeOut)
                oPropertiesForm.updUploadDelay.Value = CDbl(shUploadDelay)
                oPropertiesForm.chkRetryFailedUploads.Checked = bUseRetries
                oPropertiesForm.updRetryIntervalValue.Value = CDbl(shRetryIntervalValue)
                oPropertiesForm.cboRetryTimeUnit.SelectedIndex = oPropertiesForm.cboRetryTimeUnit.FindStringExact(frmConnectionProperties.SpaceCamelCase(rm.GetString(FTPConfigManager.RetryTimeSpans.Minutes.ToString.ToUpper)))
                oPropertiesForm.updMaxRetries.Value = CDbl(shMaxRetries)

                bProperiesSet = True
            End If

            ' A positive limit is clamped into the form's allowed range. With a minimum of 1 and a
            ' maximum of 100, a stored 250 shows as 100, 0.5 shows as 1 and 40 is unchanged. This
            ' block runs for new and existing sites alike and replaces any size set above.
            If dMaxFileSize > 0 Then
                oPropertiesForm.MegabytesLabelEnabled = True
                oPropertiesForm.MaxFileSizeBoxEnabled = True

                If dMaxFileSize >= oPropertiesForm.MaxFileSizeMaximum Then
                    oPropertiesForm.updMaxFileSize.Value = Convert.ToDouble(oPropertiesForm.MaxFileSizeMaximum)
                ElseIf dMaxFileSize < oPropertiesForm.MaxFileSizeMinimum Then
                    oPropertiesForm.updMaxFileSize.Value = Convert.ToDouble(oPropertiesForm.MaxFileSizeMinimum)
                Else
                    oPropertiesForm.updMaxFileSize.Value = Convert.ToDouble(dMaxFileSize)
                End If

                oPropertiesForm.UseMaxFileSizeChecked = True
            Else
                ' With no limit, the box is disabled and reset to the minimum so it still holds an
                ' in-range value if the user turns the limit on.
                oPropertiesForm.MegabytesLabelEnabled = False
                oPropertiesForm.MaxFileSizeBoxEnabled = False
                oPropertiesForm.updMaxFileSize.Value = Convert.ToDouble(oPropertiesForm.MaxFileSizeMinimum)

                oPropertiesForm.UseMaxFileSizeChecked = False
            End If

            ' The retry sub-controls start enabled only when retries are on, matching the checkbox
            ' state set above.
            oPropertiesForm.lblRetryInterval.Enabled = bUseRetries
            oPropertiesForm.updRetryIntervalValue.Enabled = bUseRetries
            oPropertiesForm.cboRetryTimeUnit.Enabled = bUseRetries
            oPropertiesForm.lblStopRetrying.Enabled = bUseRetries
            oPropertiesForm.updMaxRetries.Enabled = bUseRetries

            Return bProperiesSet
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
            Return False
        End Try
    End Function

End Class
