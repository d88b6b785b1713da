''' <summary>
''' Holds FTP connection settings in plain properties, builds a settings form from them, and reports
''' whether the user accepted it. A caller sets the colors, theme, font and connection values, then
''' calls ShowSettingsDialog. That method disposes any earlier form, creates a new one, themes it,
''' fills its controls through LoadSettings and shows it modally. HideSettingsDialog copies the
''' form's own DialogAccepted flag into this object before hiding the form, so DialogAccepted here
''' stays False until that call has run. Errors in all three methods go to a shared exception
''' display helper and are not passed back to the caller.
''' </summary>
Friend NotInheritable Class FtpSettingsPresenter

#Region "Private Members Bound To Properties"
    ''' <summary>
    ''' Passed with ForeColor and Theme to ThemeApplier.ApplyTheme only when a form is built, so a
    ''' change takes effect on the next ShowSettingsDialog call, not on a form already shown.
    ''' </summary>
    Private m_BackColor As Color = Color.Transparent
    ''' <summary>
    ''' Specifies the BackColor of the configuration dialog.  Defaults to Color.Transparent
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BackColor() As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal value As Color)
            m_BackColor = value
        End Set
    End Property

    Private m_ForeColor As Color = Color.Transparent
    ''' <summary>
    ''' Specifies the ForeColor of the configuration dialog. Defaults to Color.Transparent.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ForeColor() As Color
        Get
            Return m_ForeColor
        End Get
        Set(ByVal value As Color)
            m_ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Button theme handed to ThemeApplier.ApplyTheme together with both colors, before any control
    ''' values are loaded.
    ''' </summary>
    Private m_Theme As AltaLia.clsPublic.ButtonTheme = AltaLia.clsPublic.ButtonTheme.Default
    Public Property Theme() As AltaLia.clsPublic.ButtonTheme
        Get
            Return m_Theme
        End Get
        Set(ByVal value As AltaLia.clsPublic.ButtonTheme)
            m_Theme = value
        End Set
    End Property

    ''' <summary>
    ''' Assigned to the form's Font after LoadSettings has filled the controls; it stays Nothing
    ''' unless the caller sets it.
    ''' </summary>
    Private m_DisplayFont As Font
    Public Property DisplayFont() As Font
        Get
            Return m_DisplayFont
        End Get
        Set(ByVal value As Font)
            m_DisplayFont = value
        End Set
    End Property

#End Region

#Region "Private Members Bound To Read Only Properties"

    ''' <summary>
    ''' The one form this presenter keeps: every ShowSettingsDialog disposes the previous instance
    ''' and replaces it, and HideSettingsDialog reads its acceptance flag.
    ''' </summary>
    Dim m_frmFTPOptions As FtpSettingsForm
    ''' <summary>
    ''' Written only by HideSettingsDialog from the form's flag, so it is False before the first
    ''' hide and keeps the last captured value afterwards.
    ''' </summary>
    Dim m_DialogAccepted As Boolean

#End Region


#Region "Private Members"

    Private m_Title As String
    Private m_ConfigName As String
    Private m_HostAddress As String
    Private m_DisplayName As String
    Private m_UserName As String
    Private m_Password As String
    Private m_TransferType As GVCFTPUtility13.FTPConfigManager.TransType
    Private m_RemotePath As String
    Private m_FileExistsAction As GVCFTPUtility13.FTPConfigManager.FileExistsAct
    Private m_FileMask As String
    Private m_Comment As String
    ''' <summary>
    ''' Zero or less means no size limit, and LoadSettings then unchecks and locks the size limit
    ''' controls; a positive value is clamped into the form's minimum to maximum range.
    ''' </summary>
    Private m_SizeLimit As Decimal
    ''' <summary>
    ''' Shown in chkOption only for a named configuration; the defaults branch of LoadSettings
    ''' always starts it unchecked.
    ''' </summary>
    Private m_IsOptionChecked As Boolean
    Private m_RetryCount As Int16
    Private m_TimeoutSeconds As Int16
    ''' <summary>
    ''' Besides the checkbox, this flag enables or disables the parallel count, retry interval and
    ''' delay controls at the end of LoadSettings, for both named and new configurations.
    ''' </summary>
    Private m_IsFeatureEnabled As Boolean
    Private m_ParallelCount As Int16
    ''' <summary>
    ''' Shown by looking up its upper-cased enum name in the resource table and matching the text in
    ''' the combo; a new configuration uses Minutes instead of this value.
    ''' </summary>
    Private m_RetryInterval As GVCFTPUtility13.FTPConfigManager.RetryTimeSpans
    Private m_DelaySeconds As Int16
    Private m_IsSecureConnection As Boolean
    Private m_IsPassiveMode As Boolean
    ''' <summary>
    ''' Written to the form twice: as IncludeSubfolders before InitializeOptions and as
    ''' IsSubfolderIncluded after the controls are loaded.
    ''' </summary>
    Private m_IsSubfolderIncluded As Boolean

#End Region

#Region " Public Properties"

    Public Property ConfigName() As String
        Get
            Return m_ConfigName
        End Get
        Set(ByVal Value As String)
            m_ConfigName = Value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
        Set(ByVal Value As String)
            m_DisplayName = Value
        End Set
    End Property

    Public Property HostAddress() As String
        Get
            Return m_HostAddress
        End Get
        Set(ByVal Value As String)
            m_HostAddress = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property

    Public Property TransferType() As GVCFTPUtility13.FTPConfigManager.TransType
        Get
            Return m_TransferType
        End Get
        Set(ByVal Value As GVCFTPUtility13.FTPConfigManager.TransType)
            m_TransferType = Value
        End Set
    End Property

    Public Property RemotePath() As String
        Get
            Return m_RemotePath
        End Get
        Set(ByVal Value As String)
            m_RemotePath = Value
        End Set
    End Property

    Public Property FileExistsAction() As GVCFTPUtility13.FTPConfigManager.FileExistsAct
        Get
            Return m_FileExistsAction
        End Get
        Set(ByVal Value As GVCFTPUtility13.FTPConfigManager.FileExistsAct)
            m_FileExistsAction = Value
        End Set
    End Property

    Public Property FileMask() As String
        Get
            Return m_FileMask
        End Get
        Set(ByVal Value As String)
            m_FileMask = Value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return m_Comment
        End Get
        Set(ByVal Value As String)
            m_Comment = Value
        End Set
    End Property

    Public Property SizeLimit() As Decimal
        Get
            Return m_SizeLimit
        End Get
        Set(ByVal Value As Decimal)
            m_SizeLimit = Value
        End Set
    End Property

    Public Property IsOptionChecked() As Boolean
        Get
            Return m_IsOptionChecked
        End Get
        Set(ByVal Value As Boolean)
            m_IsOptionChecked = Value
        End Set
    End Property

    Public Property RetryCount() As Int16
        Get
            Return m_RetryCount
        End Get
        Set(ByVal Value As Int16)
            m_RetryCount = Value
        End Set
    End Property

    Public Property TimeoutSeconds() As Int16
        Get
            Return m_TimeoutSeconds
        End Get
        Set(ByVal Value As Int16)
            m_TimeoutSeconds = Value
        End Set
    End Property

    Public Property IsFeatureEnabled() As Boolean
        Get
            Return m_IsFeatureEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_IsFeatureEnabled = Value
        End Set
    End Property

    Public Property ParallelCount() As Int16
        Get
            Return m_ParallelCount
        End Get
        Set(ByVal Value As Int16)
            m_ParallelCount = Value
        End Set
    End Property

    Public Property RetryInterval() As GVCFTPUtility13.FTPConfigManager.RetryTimeSpans
        Get
            Return m_RetryInterval
        End Get
        Set(ByVal Value As GVCFTPUtility13.FTPConfigManager.RetryTimeSpans)
            m_RetryInterval = Value
        End Set
    End Property

    Public Property DelaySeconds() As Int16
        Get
            Return m_DelaySeconds
        End Get
        Set(ByVal Value As Int16)
            m_DelaySeconds = Value
        End Set
    End Property

    Public ReadOnly Property DialogAccepted() As Boolean
        Get
            Return m_DialogAccepted

        End Get

    End Property

    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property

    Public Property IsSecureConnection() As Boolean
        Get
            Return m_IsSecureConnection
        End Get
        Set(ByVal Value As Boolean)
            m_IsSecureConnection = Value
        End Set
    End Property

    Public Property IsPassiveMode() As Boolean
        Get
            Return m_IsPassiveMode
        End Get
        Set(ByVal Value As Boolean)
            m_IsPassiveMode = Value
        End Set
    End Property

    Public Property IsSubfolderIncluded() As Boolean
        Get
            Return m_IsSubfolderIncluded
        End Get
        Set(ByVal Value As Boolean)
            m_IsSubfolderIncluded = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds a fresh form on every call, so no control state carries over from an earlier showing,
    ''' and blocks in ShowDialog until the form is closed or hidden.
    ''' </summary>
    Public Sub ShowSettingsDialog()

#Region " Displays the configuration dialog for the ftp options"

        Try

            'create the form
            If Not m_frmFTPOptions Is Nothing Then m_frmFTPOptions.Dispose()
            ' The previous form, if any, was disposed just above, so this new instance becomes the
            ' only one the presenter keeps.
            m_frmFTPOptions = New FtpSettingsForm
            'check for nothing
            If Not m_frmFTPOptions Is Nothing Then

                ThemeApplier.ApplyTheme(m_frmFTPOptions, m_BackColor, m_ForeColor, m_Theme)
                ' ConfigName and IncludeSubfolders are assigned before InitializeOptions runs, and
                ' control values are filled only afterwards by LoadSettings.
                m_frmFTPOptions.ConfigName = m_ConfigName
                m_frmFTPOptions.IncludeSubfolders = m_IsSubfolderIncluded
                m_frmFTPOptions.InitializeOptions()
                ' LoadSettings displays its own errors and returns False, and the remaining flags
                ' are still set and the dialog still shown in that case.
                Dim loaded As Boolean = LoadSettings(m_ConfigName)
                m_frmFTPOptions.IsSecureConnection = m_IsSecureConnection
                m_frmFTPOptions.IsPassiveMode = m_IsPassiveMode
                m_frmFTPOptions.IsSubfolderIncluded = m_IsSubfolderIncluded
                m_frmFTPOptions.Font = m_DisplayFont
                m_frmFTPOptions.ShowDialog()
            End If

        Catch ex As Exception
            Dim meltedorEx As New MELTEDORException.clsException
            ' The error is displayed through the helper and not rethrown, so the caller cannot
            ' tell that the dialog failed to open.
            meltedorEx.DisplayException(ex, True)
        End Try

#End Region
    End Sub

    ''' <summary>
    ''' Captures the form's acceptance flag before hiding it; when no dialog has been shown yet,
    ''' nothing happens and DialogAccepted keeps its previous value.
    ''' </summary>
    Public Sub HideSettingsDialog()


#Region " Hides the ftp options dialog"

        Try

            'check that the the form has been created and is not nothing
            If Not m_frmFTPOptions Is Nothing Then
                'set the accepted property to the status of the child form accepted property
                m_DialogAccepted = m_frmFTPOptions.DialogAccepted

                'hide the form
                m_frmFTPOptions.Hide()
            End If

        Catch ex As Exception
            Dim meltedorEx As New MELTEDORException.clsException
            meltedorEx.DisplayException(ex, True)
        End Try

#End Region
    End Sub

#Region "UI Load Function"
    ''' <summary>
    ''' Fills the form's controls from the stored fields: a non-empty configuration name loads the
    ''' stored values, while an empty or Nothing name loads defaults. Both paths then apply the size
    ''' limit rules and the feature-dependent enabling. It returns True when filling finished and
    ''' False after a displayed error, and it needs m_frmFTPOptions to exist already.
    ''' </summary>
    Private Function LoadSettings(ByVal configurationName As String) As Boolean
#Region " Loads the ftp options dialog settings "

        Try
            'set to false unless proven otherwise
            Dim bReturn As Boolean = False

            Dim manager1 As System.Resources.ResourceManager

            'load the resource manager to get the display texts of the settings
            Dim assemblyName As String = Reflection.Assembly.GetExecutingAssembly.FullName
            ' Keeps the simple assembly name up to the first comma and appends a dot, so a full
            ' name of "MyApp, Culture=..." gives the resource base name "MyApp.resUIMessages".
            assemblyName = assemblyName.Substring(0, assemblyName.IndexOf(","c)) + "."
            manager1 = New System.Resources.ResourceManager(assemblyName + "resUIMessages", _
                Reflection.Assembly.GetExecutingAssembly)

            ' Nothing and String.Empty both take the defaults branch.
            If Not String.IsNullOrEmpty(configurationName) Then

                With m_frmFTPOptions

                    .txtDisplayName.Text = m_DisplayName
                    .txtHost.Text = "ftp://" + m_HostAddress
                    ' Turns the encoded ampersand entity back into a plain ampersand for display;
                    ' a Nothing RemotePath throws here and ends loading in the Catch.
                    .txtPath.Text = m_RemotePath.Replace("&amp;", "&")
                    .txtUserName.Text = m_UserName
                    .txtPassword.Text = m_Password
                    ' Selects the entry by exact text: the enum name is upper-cased (Binary
                    ' becomes BINARY) and used as a resource key, the resource text is passed
                    ' through Enum2String, and the result is matched. FindStringExact returns -1
                    ' when nothing matches, which leaves the combo with no selection.
                    .cboTransferType.SelectedIndex = _
                        .cboTransferType.FindStringExact(FtpSettingsForm.Enum2String( _
                            manager1.GetString(m_TransferType.ToString.ToUpper)))

                    ' Uses the same resource lookup chain as the transfer type, keyed by the
                    ' file-exists action's upper-cased name.
                    .cboOverWrite.SelectedIndex = _
                        .cboOverWrite.FindStringExact(FtpSettingsForm.Enum2String( _
                            manager1.GetString(m_FileExistsAction.ToString.ToUpper)))

                    .txtFileName.Text = m_FileMask

                    .chkOption.Checked = m_IsOptionChecked

                    .txtComment.Text = m_Comment

                    .numRetryCount.Value = m_RetryCount
                    .numTimeout.Value = m_TimeoutSeconds

                    .chkFeatureEnabled.Checked = m_IsFeatureEnabled
                    .numParallelCount.Value = m_ParallelCount
                    .cboRetryInterval.SelectedIndex = _
                        .cboRetryInterval.FindStringExact(FtpSettingsForm.Enum2String( _
                            manager1.GetString(m_RetryInterval.ToString.ToUpper)))

                    .numDelay.Value = m_DelaySeconds

                End With

                bReturn = True

            Else

                ' Defaults for a new configuration: blank text fields, Binary transfer, Overwrite
                ' when the file exists, the mask *.*, the option unchecked and a Minutes retry
                ' interval. Retry count, timeout, feature flag, parallel count and delay still
                ' come from the fields.
                With m_frmFTPOptions

                    .txtDisplayName.Text = String.Empty
                    .txtHost.Text = "ftp://"
                    .txtUserName.Text = String.Empty
                    .txtPassword.Text = String.Empty
                    .cboTransferType.SelectedIndex = _
                        .cboTransferType.FindStringExact(FtpSettingsForm.Enum2String( _
                            manager1.GetString(GVCFTPUtility13.FTPConfigManager.TransType.Binary.ToString.ToUpper)))

                    .txtPath.Text = String.Empty
                    .cboOverWrite.SelectedIndex = _
                        .cboOverWrite.FindStringExact(FtpSettingsForm.Enum2String( _
                            manager1.GetString(GVCFTPUtility13.FTPConfigManager.FileExistsAct.Overwrite.ToString.ToUpper)))
                    .txtFileName.Text = "*.*"

                    .txtComment.Text = String.Empty
                    ' The size limit block below sets numSizeLimit again in every case, so this
                    ' value never remains.
                    .numSizeLimit.Value = CDbl(m_SizeLimit)
                    .chkOption.Checked = False
                    .numRetryCount.Value = m_RetryCount
                    .numTimeout.Value = m_TimeoutSeconds

                    .chkFeatureEnabled.Checked = m_IsFeatureEnabled
                    .numParallelCount.Value = m_ParallelCount
                    .cboRetryInterval.SelectedIndex = _
                        .cboRetryInterval.FindStringExact(FtpSettingsForm.Enum2String( _
                            manager1.GetString(GVCFTPUtility13.FTPConfigManager.RetryTimeSpans.Minutes.ToString.ToUpper)))

                    .numDelay.Value = m_DelaySeconds

                End With

                bReturn = True

            End If

            ' For example, with a form range of 1 to 100, a limit of 250 shows 100, 0.5 shows 1
            ' and 40 shows 40; a limit of 0 or below disables and unchecks the limit and shows the
            ' minimum.
            If m_SizeLimit > 0D Then
                m_frmFTPOptions.SizeLimitEnabled = True
                m_frmFTPOptions.SizeLimitChecked = True
                If m_SizeLimit >= m_frmFTPOptions.SizeLimitMaximum Then
                    m_frmFTPOptions.numSizeLimit.Value = CDbl(m_frmFTPOptions.SizeLimitMaximum)
                ElseIf m_SizeLimit < m_frmFTPOptions.SizeLimitMinimum Then
                    m_frmFTPOptions.numSizeLimit.Value = CDbl(m_frmFTPOptions.SizeLimitMinimum)
                Else
                    m_frmFTPOptions.numSizeLimit.Value = CDbl(m_SizeLimit)
                End If
                m_frmFTPOptions.SizeLimitEditable = True
            Else
                m_frmFTPOptions.SizeLimitEnabled = False
                m_frmFTPOptions.SizeLimitChecked = False
                m_frmFTPOptions.numSizeLimit.Value = CDbl(m_frmFTPOptions.SizeLimitMinimum)
                m_frmFTPOptions.SizeLimitEditable = False
            End If

            ' Runs after both branches, so these dependent controls follow m_IsFeatureEnabled even
            ' for a new configuration.
            With m_frmFTPOptions
                .lblParallelCount.Enabled = m_IsFeatureEnabled
                .numParallelCount.Enabled = m_IsFeatureEnabled
                .cboRetryInterval.Enabled = m_IsFeatureEnabled
                .lblRetryInterval.Enabled = m_IsFeatureEnabled
                .numDelay.Enabled = m_IsFeatureEnabled
            End With

            Return bReturn

        Catch ex As Exception
            Dim meltedorEx As New MELTEDORException.clsException
            meltedorEx.DisplayException(ex, True)
            ' Controls set before the error keep their values, and the False result reaches
            ' ShowSettingsDialog, which still shows the form.
            Return False
        End Try
#End Region
    End Function

#End Region

End Class
