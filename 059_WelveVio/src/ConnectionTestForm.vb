' Loads one FTP site's configuration from a shared XML file and shows a themed frmConnectionTest
' dialog for it. ShowDialog sets the fonts, status texts and icons, then opens the site through
' FTPConfigManager. It shows the dialog only when the configuration loads, and otherwise reports
' the config error in a message box. The form and the fonts created for it are disposed when
' ShowDialog returns.
Option Explicit On
Option Strict On

Imports Zalbevio.Remark.Transport

Friend Class ConnectionTestForm
	Private Const CONFIG_FILE As String = "FTPUtilityConfig.xml"

    Private oFont As Font
    Private oConnTestForm As frmConnectionTest
    Private sSiteID As String
    ''' <summary>
    ''' The config folder is CommonApplicationData\Company\Product\MajorVersion, taken from the
    ''' assembly info. For major version 2 the file is ...\Company\Product\2\FTPUtilityConfig.xml.
    ''' sXMLConfigFile reads this field in its initializer, so it must stay declared after it.
    ''' </summary>
    Private sAppDataProductDir As String = System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), My.Application.Info.CompanyName & "\" & My.Application.Info.ProductName & "\" & My.Application.Info.Version.Major.ToString)
	Private sXMLConfigFile As String = System.IO.Path.Combine(sAppDataProductDir, CONFIG_FILE)

    Private oThemeBackcolor As Color = Color.Transparent
    Private oThemeHeaderBackcolor As Color = Color.Transparent
    Private oButtonTheme As clsPublic.ButtonTheme = clsPublic.ButtonTheme.Default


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

    Public Property SiteID() As String
        Get
            Return sSiteID
        End Get
        Set(ByVal value As String)
            sSiteID = value
        End Set
    End Property

    Public Sub ShowDialog()
		' Declared outside Try so that Finally can dispose whatever was created before a failure.
		Dim oHdrLblFontFamily As FontFamily = Nothing
		Dim oHdrLblFont As Font = Nothing
		Try
			oConnTestForm = New frmConnectionTest

			Call InheritTheme(oConnTestForm, oThemeBackcolor, oThemeHeaderBackcolor, oButtonTheme)
			oConnTestForm.Font = oFont

			' The header font uses the dialog font's family, one point larger and bold. oFont must
			' be set first, because a Nothing font throws here and the exception goes to the
			' handler.
			oHdrLblFontFamily = New FontFamily(oFont.Name)
			oHdrLblFont = New Font(oHdrLblFontFamily, oFont.Size + 1.0!, FontStyle.Bold)
			oConnTestForm.HeaderLabelFont = oHdrLblFont

			oConnTestForm.SiteID = SiteID
			oConnTestForm.lblConnectivityStatus.Text = My.Resources.resUIMessages.TESTING_CONNECTION
			oConnTestForm.lblWritePermissionsStatus.Text = My.Resources.resUIMessages.TESTING_CONNECTION
			oConnTestForm.lblDeletePermissionsStatus.Text = My.Resources.resUIMessages.TESTING_CONNECTION
			' All three checks start with image index 1 of imlOKOrError next to the testing text,
			' before any result is known.
			oConnTestForm.lblConnectivityIcon.Image = oConnTestForm.imlOKOrError.Images.Item(1)
			oConnTestForm.lblWritePermissionsIcon.Image = oConnTestForm.imlOKOrError.Images.Item(1)
            oConnTestForm.lblDeletePermissionsIcon.Image = oConnTestForm.imlOKOrError.Images.Item(1)

            Dim oConfig As New Zalbevio.Remark.Transport.FTPConfigManager(sXMLConfigFile, sSiteID)
            If oConfig.ConfigOK Then

                ' The header shows the results caption and the server address. "/target" is added
                ' only when a target directory is set, so host "h" with target "in" gives "h/in".
                ' The username follows on a new line.
                oConnTestForm.lblConnectionTestHeader.Text = My.Resources.resUIMessages.TEST_RESULTS_HEADER & Space(1) & oConfig.ServerAddress & CStr(IIf(String.IsNullOrEmpty(oConfig.TargetDirectory), String.Empty, "/" & oConfig.TargetDirectory)) & vbCrLf & My.Resources.resUIMessages.USERNAME & Space(1) & oConfig.Username
                oConnTestForm.ShowDialog()
            Else
                MsgBox(My.Resources.resUIMessages.CONFIG_ERROR_PREFIX & oConfig.ErrorMessage, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, My.Resources.resUIMessages.CONFIG_ERROR_HDR)
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        Finally
            If Not oConnTestForm Is Nothing Then
                oConnTestForm.Dispose()
                oConnTestForm = Nothing
            End If
            If Not oHdrLblFont Is Nothing Then
                oHdrLblFont.Dispose()
            End If
            If Not oHdrLblFontFamily Is Nothing Then
                oHdrLblFontFamily.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only the form of a ShowDialog call that is still open is hidden. Otherwise this does nothing.
    ''' </summary>
    Public Sub Hide()
        If Not oConnTestForm Is Nothing Then
            oConnTestForm.Hide()
        End If
    End Sub

End Class
