' Shows an FTP site configuration dialog to COM and .NET callers, but only after an authentication
' check. Callers set theme colours, an optional font and header text on this object. They then
' call Authenticate with a serial number and code, and then ShowDialog. ShowDialog builds a fresh
' FtpSiteConfigForm, copies the stored settings onto it and shows it modally. Help topic IDs and
' the help file name are kept in My.Settings rather than in instance fields, so all instances
' share them.
Imports Zalbevio.Remark.Security
Imports System.Runtime.InteropServices

''' <summary>
''' These three GUIDs repeat ClassId, InterfaceId and EventsId below, so changing one side without
''' the other gives the COM class and its constants different identities.
''' </summary>
<Microsoft.VisualBasic.ComClass("d61508ea-7856-45f1-bf15-376f1a41b663", "15c4d200-e547-4860-a46b-a1c044c7b909", "ecf03f63-70bb-41e6-b0ab-c8c65fd88c9b")> Public Class FTPUtilityConfigForm
#Region "COM Related Constants"
    Public Const ClassId As String = "d61508ea-7856-45f1-bf15-376f1a41b663"
    Public Const InterfaceId As String = "15c4d200-e547-4860-a46b-a1c044c7b909"
    Public Const EventsId As String = "ecf03f63-70bb-41e6-b0ab-c8c65fd88c9b"

#End Region

#Region "Private Variables"
    Private oFont As Drawing.Font
    Private oStdFont As stdole.StdFont
    Private oFTPConfigForm As FtpSiteConfigForm
    Private bAuthenticated As Boolean
    Private sAuthenticationStatus As String
    Private sHeaderText As String
    ''' <summary>
    ''' Transparent is passed to the dialog unchanged when a caller never sets a theme colour.
    ''' </summary>
    Private oThemeBackcolor As Drawing.Color = Drawing.Color.Transparent
    Private oThemeHeaderBackcolor As Drawing.Color = Drawing.Color.Transparent
    Private oButtonTheme As clsPublic.ButtonTheme = clsPublic.ButtonTheme.Default


#End Region

#Region "Public Properties"
    Public Property ThemeBackcolor() As System.Drawing.Color
        Get
            Return oThemeBackcolor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            oThemeBackcolor = Value
        End Set
    End Property

    Public Property ThemeHeaderBackcolor() As System.Drawing.Color
        Get
            Return oThemeHeaderBackcolor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            oThemeHeaderBackcolor = Value
        End Set
    End Property

    Public Property ButtonThemeColor() As clsPublic.ButtonTheme
        Get
            Return oButtonTheme
        End Get
        Set(ByVal Value As clsPublic.ButtonTheme)
            oButtonTheme = Value
        End Set
    End Property

    ''' <summary>
    ''' Entries are keyed by the enum member's name, so each topic holds at most one ID.
    ''' </summary>
    Public Property HelpID(ByVal eTopicID As clsPublic.HelpTopics) As Integer
        Get
            Try

                Dim iHelpID As Integer
                If My.Settings.HelpID.Contains(eTopicID.ToString) Then
                    iHelpID = Val(My.Settings.HelpID.Item(eTopicID.ToString))
                End If

                ' A missing topic returns 0 because iHelpID keeps its default, and a stored value
                ' that Val cannot parse also gives 0.
                Return iHelpID
            Catch ex As Exception
                ExceptionHandler.HandleException(ex)
            End Try
        End Get
        Set(ByVal iValue As Integer)
            Try
                If My.Settings.HelpID.Contains(eTopicID.ToString) Then
                    ' Collection keys must be unique, so the old entry is removed before the new
                    ' value is added under the same topic name.
                    My.Settings.HelpID.Remove(eTopicID.ToString)
                End If
                My.Settings.HelpID.Add(iValue, eTopicID.ToString)

            Catch ex As Exception
                ExceptionHandler.HandleException(ex)
            End Try
        End Set
    End Property


    Public Property HelpFile() As String
        Get
            Return My.Settings.HelpFile

        End Get
        Set(ByVal Value As String)
            My.Settings.HelpFile = Value
        End Set
    End Property

    Public ReadOnly Property Authenticated() As Boolean
        Get
            Return bAuthenticated
        End Get
    End Property


    Public ReadOnly Property AuthenticationStatus() As String
        Get
            Return sAuthenticationStatus
        End Get
    End Property

    Public ReadOnly Property Font() As Drawing.Font
        Get
            Return oFont
        End Get

    End Property

    Public Property HeaderLabelText() As String
        Get
            Return sHeaderText
        End Get
        Set(ByVal Value As String)
            sHeaderText = Value
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' If the security manager throws, the handled exception leaves the function's default of
    ''' False, and bAuthenticated keeps whatever it held before the call.
    ''' </summary>
    Public Function Authenticate(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String) As Boolean
        Try
            Dim oSecurity As New Zalbevio.Remark.Security.Manager
            Dim sKey As String = "YOUR_PRODUCT_KEY"

            bAuthenticated = oSecurity.Authenticate(sKey, sSerialNumber, sAuthenticationCode)
            ' The status is refreshed after every attempt that completes, whether it passed or
            ' failed.
            sAuthenticationStatus = oSecurity.Status
            Return bAuthenticated
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    Public Sub ShowDialog()
        Try
            ' Before a successful Authenticate, this returns without showing anything or reporting
            ' why.
            If bAuthenticated Then
                ' A new form is built on every call, so nothing from an earlier dialog carries
                ' over.
                oFTPConfigForm = New FtpSiteConfigForm
                InheritTheme(oFTPConfigForm, oThemeBackcolor, oThemeHeaderBackcolor, oButtonTheme)
                oFTPConfigForm.BaseColor = oThemeBackcolor
                oFTPConfigForm.AccentColor = oThemeHeaderBackcolor
                oFTPConfigForm.ButtonTheme = oButtonTheme

                If oFont IsNot Nothing Then
                    oFTPConfigForm.Font = oFont
                    Dim oFamily As New Drawing.FontFamily(oFont.Name)
                    ' The title is one and a quarter points larger and bold, so a 9pt font gives a
                    ' 10.25pt bold title, while the message font keeps 9pt in italic.
                    Dim oNewFont As New Drawing.Font(oFamily, oFont.Size + 1.25F, FontStyle.Bold)
                    oFTPConfigForm.TitleFont = oNewFont
                    oNewFont = New Drawing.Font(oFamily, oFont.Size, FontStyle.Italic)
                    oFTPConfigForm.MessageFont = oNewFont
                    oFTPConfigForm.StatusFont = oFont
                End If

                ' With no header text, the form keeps its own title and caption.
                If Not String.IsNullOrEmpty(sHeaderText) Then
                    oFTPConfigForm.TitleLabel.Text = sHeaderText
                    oFTPConfigForm.Text = sHeaderText
                End If
                oFTPConfigForm.ShowDialog()
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Public Sub SetStdFont(ByVal oInputFont As stdole.StdFont)
        oStdFont = oInputFont
        ' Only the name and size are copied, so bold or italic set on the StdFont is dropped, and
        ' this replaces any font given through SetFont.
        Dim oFamily As New Drawing.FontFamily(oStdFont.Name)
        oFont = New Drawing.Font(oFamily, CSng(oStdFont.Size))
    End Sub
    ''' <summary>
    ''' COM clients cannot pass a Drawing.Font, so this is hidden from them and SetStdFont is their
    ''' route; whichever setter runs last decides the font.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Sub SetFont(ByVal oInputFont As Drawing.Font)
        oFont = oInputFont
    End Sub
#End Region

#Region "Constructor"
    Public Sub New()
        Try
            ' This makes the calling thread's UI culture follow its current culture.
            System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentCulture
            ' The HelpID property calls Contains and Add on this collection, so it must exist
            ' before either accessor runs.
            If My.Settings.HelpID Is Nothing Then
                My.Settings.HelpID = New Microsoft.VisualBasic.Collection
            End If
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

End Class
