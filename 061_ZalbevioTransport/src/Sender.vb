' Wraps a modal send wizard form behind a COM-visible class so callers can send a set of files by
' SMTP email, FTP upload, or a locally created mail item. Nearly every public operation first
' checks the flag set by Authenticate and throws otherwise; the exception is caught in that method
' and either shown or written to the event log, depending on DisplayErrors. One form instance is
' created lazily by whichever entry point runs first, and later calls reuse it. Connection
' defaults are held in fields that round-trip through the form: LoadWizardDefaults copies them in,
' and the Show methods copy them back after an OK. Credentials are kept in encrypted form and
' decrypted only while the form is filled. Execute reads the form's choices and runs SendEmail
' and/or SendFTP, then optionally deletes the local files.
Imports System.IO, DevComponents.DotNetBar, Zalbevio.Encryption, System.Text, System.Net, System.Net.Mail, System.Net.Security, System.Threading, System.Runtime.InteropServices

''' <summary>
''' The three constants below are passed to ComClass so the class, its interface and its event
''' interface keep fixed identities for COM clients; changing any of them breaks clients already
''' registered against the old values.
''' </summary>
<ComClass(Sender.ClassId, Sender.InterfaceId, Sender.EventsId)> _
Public NotInheritable Class Sender

#Region " COM GUIDs "

    Public Const ClassId As String = "BC7E061A-4F16-432a-8077-4E2F292F8610"
    Public Const InterfaceId As String = "AE6AB018-E738-4e9a-BF3E-DB52DAEFC46D"
    Public Const EventsId As String = "8539A38E-1226-439f-B50F-E50E062ABCD9"

#End Region

#Region " Constants and class variables "

    Private m_Font As System.Drawing.Font
    Private m_StdFont As stdole.StdFont
    Private m_blnAuthenticated As Boolean
    Private m_strAuthenticationStatus As String
    ''' <summary>
    ''' Shared by every entry point. It is created on first use and kept after Close, so list
    ''' contents, checkboxes and button layout carry over between calls. WithEvents lets
    ''' fSendWizard_LoadDefaults react to the form's LoadDefaults event.
    ''' </summary>
    Private WithEvents fSendWizard As frmSendWizard
    ''' <summary>
    ''' Records that the Cancel and OK buttons have already been moved on the reused form, so the
    ''' swap in ShowSMTPSettings and ShowEmail runs only once per Sender instance instead of
    ''' shifting the buttons further on each call.
    ''' </summary>
    Private m_ButtonsSwapped As Boolean

    ''' <summary>
    ''' These flags are only read when the form is prepared. LoadWizardDefaults passes them to the
    ''' form, and ShowWizard uses ShowFileList to pick the first tab. DisableExecute makes
    ''' ShowWizard save the configuration rather than send.
    ''' </summary>
    Private m_EnableFileList As Boolean = True
    Private m_ShowFileList As Boolean = True
    Private m_DisableExecute As Boolean = False
    Private m_DynamicFileList As Boolean = False
    Private m_ShowFTPSites As Boolean = False
    Private m_DisplayErrors As Boolean = True

    Private m_DefaultSMTPSMTPServer As String = String.Empty
    ''' <summary>
    ''' After any Show method returns OK, the user name and password fields hold text produced by
    ''' TripleDES.Encrypt, not plain text. LoadWizardDefaults and the Show methods decrypt them
    ''' again before display, so callers assigning these properties directly must supply values in
    ''' that same encrypted form.
    ''' </summary>
    Private m_DefaultSMTPUserName As String = String.Empty
    Private m_DefaultSMTPPassword As String = String.Empty
    Private m_DefaultFTPSites As String = String.Empty
    Private m_DefaultSMTPPort As Int32 = 25
    ''' <summary>
    ''' Milliseconds that SendEmail sleeps after each recipient, via Thread.Sleep. With the default
    ''' 500 and four recipients, a send takes at least two seconds plus network time.
    ''' </summary>
    Private m_DefaultSMTPThrottleRate As Int32 = 500
    Private m_DefaultSMTPEnableSSL As Boolean = False
    Private m_DefaultSMTPUseDefaultCredentials As Boolean = False

    Private m_DefaultFTPServerAddress As String = String.Empty
    Private m_DefaultFTPUsername As String = String.Empty
    Private m_DefaultFTPPassword As String = String.Empty
    Private m_DefaultFTPTransferType As Int32 = 0
    Private m_DefaultFTPTargetDirectory As String = String.Empty
    Private m_DefaultFTPFileExistsAction As Int32 = 0
    ''' <summary>
    ''' A value of 0 means no size limit. ShowWizard stores 0 when the max-size checkbox is cleared,
    ''' and LoadWizardDefaults clears that checkbox when it reads 0.
    ''' </summary>
    Private m_DefaultFTPMaxFileSize As Double = 50
    ''' <summary>
    ''' Only positive values are accepted; the DefaultFTPFileLockTimeOut setter ignores zero or
    ''' negative input and keeps the previous value.
    ''' </summary>
    Private m_DefaultFTPFileLockTimeOut As Int16 = 30

    Private m_DefaultFilesFolder As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
    Private m_DefaultConfigFolder As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments

    ''' <summary>
    ''' Set by every Default* setter so a host can tell whether the defaults need persisting.
    ''' Nothing in this class clears it; the host resets it through DefaultsDirty after saving.
    ''' </summary>
    Private m_DefaultsDirty As Boolean = False

    Private m_ThemeBackcolor As Color = Color.Transparent
    Private m_ThemeHeaderBackcolor As Color = Color.Transparent
    Private m_ButtonTheme As ButtonTheme = ButtonTheme.Default

#End Region

#Region " Interface properties, events, and methods "

#Region " Definintions "

    Public Enum ButtonTheme As Integer
        [Default] = 0
        Blue = 1
        Orange = 2
        Gray = 3
    End Enum

    Public Enum EmailClients As Integer
        None = 0
        Outlook = 1
    End Enum

    Public Enum HelpTopics As Integer
        Files = 0
        Types = 1
        FTP = 2
        Email = 3
    End Enum

#End Region

    ''' <summary>
    ''' My.Settings is application-wide, so each new Sender replaces the help-topic collection and
    ''' drops any HelpID values an earlier instance set.
    ''' </summary>
    Public Sub New()
        My.Settings.HelpID = New Collection
    End Sub

    ''' <summary>
    ''' The overloads taking a file list pass it straight to LoadFiles, which needs Authenticated
    ''' and therefore depends on state set before the call.
    ''' </summary>
    Public Sub New(ByVal sFileArr() As String)

        My.Settings.HelpID = New Collection
        LoadFiles(sFileArr)

    End Sub

    Public Sub New(ByVal sFileArr As ArrayList)

        My.Settings.HelpID = New Collection
        LoadFiles(sFileArr)

    End Sub

    Public Property ThemeBackcolor() As System.Drawing.Color
        Get
            Return Me.m_ThemeBackcolor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_ThemeBackcolor = Value
        End Set
    End Property

    Public Property ThemeHeaderBackcolor() As System.Drawing.Color
        Get
            Return m_ThemeHeaderBackcolor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_ThemeHeaderBackcolor = Value
        End Set
    End Property

    Public Property ButtonThemeColor() As Zalbevio.Transport.Sender.ButtonTheme
        Get
            Return Me.m_ButtonTheme
        End Get
        Set(ByVal Value As Zalbevio.Transport.Sender.ButtonTheme)
            m_ButtonTheme = Value
        End Set
    End Property

    Public Property ApplicationName() As String
        Get
            Return My.Settings.ApplicationName
        End Get
        Set(ByVal Value As String)
            My.Settings.ApplicationName = Value
        End Set
    End Property

    ''' <summary>
    ''' Help ids are stored in a VB Collection keyed by the topic's enum name, for example "Email".
    ''' The getter returns 0 for a topic never set, and Val turns the stored item into a number.
    ''' </summary>
    Public Property HelpID(ByVal eTopicID As Zalbevio.Transport.Sender.HelpTopics) As Integer
        Get
            Try
                HelpID = 0
                If My.Settings.HelpID.Contains(eTopicID.ToString) Then HelpID = Val(My.Settings.HelpID.Item(eTopicID.ToString))
            Catch oEX As Exception
                Dim oError As New MELTEDORException.clsException
                If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
                If DisplayErrors Then
                    oError.DisplayException(oEX, True)
                Else
                    oError.WriteToEventLog(oEX, EventLogEntryType.Error)
                End If
            End Try
        End Get
        Set(ByVal iValue As Integer)
            Try
                ' VB Collection.Add throws on a duplicate key, so an existing entry for the topic
                ' is removed first. Setting Email to 12 and then 15 leaves a single item holding
                ' 15.
                If My.Settings.HelpID.Contains(eTopicID.ToString) Then My.Settings.HelpID.Remove(eTopicID.ToString)
                My.Settings.HelpID.Add(iValue, eTopicID.ToString)
            Catch oEX As Exception
                Dim oError As New MELTEDORException.clsException
                If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
                If DisplayErrors Then
                    oError.DisplayException(oEX, True)
                Else
                    oError.WriteToEventLog(oEX, EventLogEntryType.Error)
                End If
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
            Return m_blnAuthenticated
        End Get
    End Property

    Public ReadOnly Property AuthenticationStatus() As String
        Get
            Return m_strAuthenticationStatus
        End Get
    End Property

    ''' <summary>
    ''' Hidden from COM because System.Drawing.Font cannot be marshalled; COM callers supply the
    ''' font through SetStdFont instead. When it is set, the Show methods apply it to the form and
    ''' derive bold title fonts from it.
    ''' </summary>
    <ComVisible(False)> Public ReadOnly Property Font() As System.Drawing.Font
        Get
            Font = m_Font
        End Get
    End Property

    Public Property EnableFileList() As Boolean
        Get
            Return m_EnableFileList
        End Get
        Set(ByVal Value As Boolean)
            m_EnableFileList = Value
        End Set
    End Property

    Public Property ShowFileList() As Boolean
        Get
            Return m_ShowFileList
        End Get
        Set(ByVal Value As Boolean)
            m_ShowFileList = Value
        End Set
    End Property

    Public Property ShowFTPSites() As Boolean
        Get
            Return m_ShowFTPSites
        End Get
        Set(ByVal Value As Boolean)
            m_ShowFTPSites = Value
        End Set
    End Property

    Public Property DisplayErrors() As Boolean
        Get
            Return m_DisplayErrors
        End Get
        Set(ByVal Value As Boolean)
            m_DisplayErrors = Value
        End Set
    End Property

    Public Property DisableExecute() As Boolean
        Get
            Return m_DisableExecute
        End Get
        Set(ByVal Value As Boolean)
            m_DisableExecute = Value
        End Set
    End Property

    Public Property DynamicFileList() As Boolean
        Get
            Return m_DynamicFileList
        End Get
        Set(ByVal Value As Boolean)
            m_DynamicFileList = Value
        End Set
    End Property

    Public Property DefaultConfigFolder() As String
        Get
            Return m_DefaultConfigFolder
        End Get
        Set(ByVal Value As String)
            ' Each Default* setter below stores the value and raises m_DefaultsDirty, even when
            ' the new value equals the old one.
            m_DefaultConfigFolder = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFilesFolder() As String
        Get
            Return m_DefaultFilesFolder
        End Get
        Set(ByVal Value As String)
            m_DefaultFilesFolder = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultSMTPEnableSSL() As Boolean
        Get
            Return m_DefaultSMTPEnableSSL
        End Get
        Set(ByVal Value As Boolean)
            m_DefaultSMTPEnableSSL = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultSMTPThrottleRate() As Integer
        Get
            Return m_DefaultSMTPThrottleRate
        End Get
        Set(ByVal Value As Integer)
            m_DefaultSMTPThrottleRate = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultSMTPSMTPServer() As String
        Get
            Return m_DefaultSMTPSMTPServer
        End Get
        Set(ByVal Value As String)
            m_DefaultSMTPSMTPServer = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultSMTPUserName() As String
        Get
            Return m_DefaultSMTPUserName
        End Get
        Set(ByVal Value As String)
            m_DefaultSMTPUserName = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultSMTPPassword() As String
        Get
            Return m_DefaultSMTPPassword
        End Get
        Set(ByVal Value As String)
            m_DefaultSMTPPassword = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultSMTPUseDefaultCredentials() As Boolean
        Get
            Return m_DefaultSMTPUseDefaultCredentials
        End Get
        Set(ByVal Value As Boolean)
            m_DefaultSMTPUseDefaultCredentials = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultSMTPPort() As Integer
        Get
            Return m_DefaultSMTPPort
        End Get
        Set(ByVal Value As Integer)
            m_DefaultSMTPPort = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFTPUsername() As String
        Get
            Return m_DefaultFTPUsername
        End Get
        Set(ByVal Value As String)
            m_DefaultFTPUsername = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFTPTransferType() As Integer
        Get
            Return m_DefaultFTPTransferType
        End Get
        Set(ByVal Value As Integer)
            m_DefaultFTPTransferType = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFTPTargetDirectory() As String
        Get
            Return m_DefaultFTPTargetDirectory
        End Get
        Set(ByVal Value As String)
            m_DefaultFTPTargetDirectory = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFTPServerAddress() As String
        Get
            Return m_DefaultFTPServerAddress
        End Get
        Set(ByVal Value As String)
            m_DefaultFTPServerAddress = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFTPSites() As String
        Get
            Return m_DefaultFTPSites
        End Get
        Set(ByVal Value As String)
            m_DefaultFTPSites = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFTPPassword() As String
        Get
            Return m_DefaultFTPPassword
        End Get
        Set(ByVal Value As String)
            m_DefaultFTPPassword = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFTPMaxFileSize() As Double
        Get
            Return m_DefaultFTPMaxFileSize
        End Get
        Set(ByVal Value As Double)
            m_DefaultFTPMaxFileSize = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultFTPFileLockTimeOut() As Short
        Get
            Return m_DefaultFTPFileLockTimeOut
        End Get
        Set(ByVal Value As Short)
            ' Zero or a negative timeout is silently ignored, so the property keeps its previous
            ' value (30 on a new instance), and the dirty flag stays unchanged for that call.
            If Value > 0 Then
                m_DefaultFTPFileLockTimeOut = Value
                m_DefaultsDirty = True
            End If
        End Set
    End Property

    Public Property DefaultFTPFileExistsAction() As Integer
        Get
            Return m_DefaultFTPFileExistsAction
        End Get
        Set(ByVal Value As Integer)
            m_DefaultFTPFileExistsAction = Value
            m_DefaultsDirty = True
        End Set
    End Property

    Public Property DefaultsDirty() As Boolean
        Get
            Return m_DefaultsDirty
        End Get
        Set(ByVal value As Boolean)
            m_DefaultsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Authentication gates the rest of the class. The result and the manager's Status text are
    ''' cached, and AuthenticationStatus feeds the NOT_AUTHENTICATED message that later calls throw.
    ''' If the manager itself throws, the function returns False and the cached flag keeps its
    ''' previous value.
    ''' </summary>
    Public Function Authenticate(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String) As Boolean
        Try
            Dim oSecurityKey As New Zalbevio.Security.Manager
            Dim sAssemblyName As String = "<PRODUCT_ID>"

            m_blnAuthenticated = oSecurityKey.Authenticate(sAssemblyName, sSerialNumber, sAuthenticationCode)
            m_strAuthenticationStatus = oSecurityKey.Status
            Authenticate = m_blnAuthenticated

        Catch oEX As Exception
            ' Same reporting pattern used throughout this class: the host's ApplicationName is
            ' attached when set, then the exception is either shown to the user or written to the
            ' event log as an error, and the method returns its default value, False here.
            Dim oError As New MELTEDORException.clsException
            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends the same MailMessage once per address in ToList, replacing the To list each time, so
    ''' every recipient gets an individual copy and never sees the other addresses. It returns True
    ''' only when the loop finishes for every address; any Send failure jumps to the Catch with the
    ''' result still False. An empty ToList sends nothing and also returns False.
    ''' </summary>
    Public Function SendEmail(ByVal oEmail As EmailMessage) As Boolean
        Dim iSendCount As Integer
        ' ServerCertificateValidationCallback is process-wide, so the current one is saved here
        ' and restored in Finally whether the send succeeds or throws.
        Dim oCurrentCallBack As RemoteCertificateValidationCallback = ServicePointManager.ServerCertificateValidationCallback

        Try
            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))

            If Not Authenticated Then Exit Try

            ' Count is used as a Boolean here; any non-zero recipient count counts as True.
            If oEmail.ToList.Count Then

                ' Val converts the Port property to a number before it is passed to SmtpClient,
                ' which expects an integer.
                Using SMTP As New SmtpClient(oEmail.SMTPServer, Val(oEmail.Port))

                ' With default credentials the Windows identity of the process is used. Otherwise
                ' explicit credentials are attached only when a user name is present; a blank name
                ' sends without authentication.
                If oEmail.UseDefaultCredentials Then
                    SMTP.UseDefaultCredentials = True
                Else
                    SMTP.UseDefaultCredentials = False
                    If Not String.IsNullOrEmpty(oEmail.SMTPUserName) Then
                        SMTP.Credentials = New NetworkCredential(oEmail.SMTPUserName, oEmail.SMTPPassword)
                    End If
                End If
                SMTP.EnableSsl = oEmail.EnableSSL

                Dim access As SmtpAccess = SmtpAccess.Connect

                SMTP.DeliveryMethod = SmtpDeliveryMethod.Network
                ' SmtpClient.Timeout is in milliseconds, so each Send may wait up to 100 seconds.
                SMTP.Timeout = 100000

                ' DoEvents keeps the calling UI responsive before and between the blocking Send
                ' calls and throttle sleeps.
                Application.DoEvents()
                ' During the loop, server certificates are accepted only when ValidateCertificate
                ' sees no policy errors.
                ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateCertificate
                For Each sTo As String In oEmail.ToList
                    iSendCount = iSendCount + 1
                    oEmail.Message.To.Clear()
                    oEmail.Message.To.Add(sTo.Trim)
                    SMTP.Send(oEmail.Message)
                    Thread.Sleep(oEmail.ThrottleRate)
                    Application.DoEvents()
                Next
                SendEmail = (iSendCount = oEmail.ToList.Count)
                End Using
            End If


        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException
            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        Finally
            ServicePointManager.ServerCertificateValidationCallback = oCurrentCallBack
        End Try
    End Function

    ''' <summary>
    ''' Accepts a certificate only when the SSL policy check found no errors; a name mismatch or an
    ''' untrusted chain makes the connection fail.
    ''' </summary>
    Private Function ValidateCertificate(ByVal oSender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal policyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return policyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Builds a temporary single-site configuration file for the FTP utility, uploads each session
    ''' file through a controller that reads that file, and deletes the file in Finally. It returns
    ''' True only when the count of successful transfers equals the number of files in the session.
    ''' </summary>
    Public Function SendFTP(ByVal oSession As FTPSession) As Boolean
        Dim sTempFTPSettingsFile As String = GetUniqueFileName(Nothing, Nothing, Nothing)
        Dim sAppSettingsFile As String = sTempFTPSettingsFile

        Dim oFTPConfig As GVCFTPUtility13.FTPConfigManager
        Dim oFTPController As GVCFTPUtility13.FTPController
        Dim sNewSiteID As String
        Dim oResults As Boolean
        Dim i As Integer
        Dim bContinue As Boolean

        Try

            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))

            oFTPConfig = New GVCFTPUtility13.FTPConfigManager
            oFTPConfig.XMLConfigFile = sTempFTPSettingsFile

            ' If the blank XML file cannot be created, the method exits with False before any site
            ' or controller exists. Finally still tries to remove whatever file may exist.
            If Not oFTPConfig.CreateBlankXMLFile(sTempFTPSettingsFile, "Config", False) Then
                SendFTP = False
                Exit Try
            End If

            With oFTPConfig
                .FileExistsAction = oSession.FileExistsAction
                .FileFilter = "*.*"
                .FileLockTimeOut = oSession.FileLockTimeOut
                .MaxFileSize = oSession.MaxFileSize
                .Password = oSession.Password
                .ServerAddress = oSession.ServerAddress
                .TargetDirectory = oSession.TargetDirectory
                .TransferType = oSession.TransferType
                .Username = oSession.Username
                .ThrowErrors = True
                .LogErrors = True
            End With

            ' LogErrors and ThrowErrors are written directly into the file as well as set on the
            ' object, so the controller that reads the file throws upload errors that the loop
            ' below can catch.
            oResults = oFTPConfig.UpdateConfigFlag(sTempFTPSettingsFile, "LogErrors", True)
            oResults = oFTPConfig.UpdateConfigFlag(sTempFTPSettingsFile, "ThrowErrors", True)

            ' CreateNewSite writes the settings above as a site in the temporary file; its SiteID
            ' tells the controller which site entry to read.
            If oFTPConfig.CreateNewSite(sTempFTPSettingsFile) Then
                sNewSiteID = oFTPConfig.SiteID
                oFTPController = New GVCFTPUtility13.FTPController
                oFTPController.ReadConfigFile(sTempFTPSettingsFile, sNewSiteID)

                If oFTPController.ConfigOK Then
                    i = 0
                    bContinue = True

                    For Each sFile As String In oSession.SendFiles
                        ' Errors are handled per file so one failed upload does not stop the rest.
                        ' When DisplayErrors is on, only the first error is shown; after that
                        ' bContinue is False and later errors go only to the event log. When
                        ' DisplayErrors is off, every error is logged.
                        Try
                            oFTPController.UploadFile(sFile)
                        Catch oEX As Exception
                            Dim oError As New MELTEDORException.clsException

                            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
                            If bContinue Then
                                If DisplayErrors Then
                                    oError.DisplayException(oEX, True)
                                    bContinue = False
                                Else
                                    oError.WriteToEventLog(oEX, EventLogEntryType.Error)
                                End If
                            Else
                                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
                            End If

                            ' A missing write permission on the server would fail every remaining
                            ' file too, so the loop stops early and the result becomes False.
                            If Not oFTPController.WritePermissionsOK Then
                                Exit For
                            End If
                        End Try

                        ' TransferOK is read after every attempt, including failed ones, and only
                        ' successes raise the count. For example, with three files where the
                        ' second fails, i ends at 2 and the method returns False.
                        If oFTPController.TransferOK Then i = i + 1
                    Next

                    SendFTP = (i = oSession.SendFiles.Count)

                    ' The summary box appears only for multi-file sessions where something failed,
                    ' for example 2 of 3. A single failed file has already been reported by the
                    ' per-file handler.
                    If i < oSession.SendFiles.Count AndAlso oSession.SendFiles.Count > 1 Then
                        If DisplayErrors Then
                            Dim sMessage As String = String.Format(My.Resources.resUIMessages.UPLOAD_PROBLEMS, i, oSession.SendFiles.Count)
                            Dim sTitle As String = My.Resources.resUIMessages.NO_SEND_FILES_TITLE
                            Dim oResult As DialogResult = MessageBox.Show(sMessage, sTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

                        End If
                    End If

                End If

            End If

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        Finally
            ' Deletion errors are swallowed so that cleanup can never replace the real result or
            ' error of the upload.
            Try
                'Try to delete temp config file
                If File.Exists(sTempFTPSettingsFile) Then File.Delete(sTempFTPSettingsFile)
            Catch oEX As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Converts a COM StdFont into a System.Drawing.Font using only the family name and point size.
    ''' Style settings such as bold or italic are not carried over.
    ''' </summary>
    Public Sub SetStdFont(ByVal oInputFont As stdole.StdFont)
        m_StdFont = oInputFont
        Dim ofam As New FontFamily(m_StdFont.Name)
        m_Font = New System.Drawing.Font(ofam, m_StdFont.Size)
    End Sub

    <ComVisible(False)> Public Sub SetFont(ByVal oInputFont As System.Drawing.Font)
        m_Font = oInputFont
    End Sub

    ''' <summary>
    ''' Loads a saved configuration into the form, then validates it with CheckOK. When validation
    ''' fails, the form is reset so no half-applied settings remain. The return stays False both
    ''' when the file fails to load and when the check fails.
    ''' </summary>
    Public Function LoadConfig(ByVal sConfigFile As String) As Boolean
        Dim bdonothing As Boolean

        Try

            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))
            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard
            modTheme.InheritTheme(fSendWizard, m_ThemeBackcolor, m_ThemeHeaderBackcolor, m_ButtonTheme)

            ' The Boolean passed as the second argument is a placeholder; its value after the call
            ' is not used.
            If fSendWizard.LoadConfig(sConfigFile, bdonothing) Then
                LoadConfig = fSendWizard.CheckOK(DisplayErrors, True)
                If Not LoadConfig Then Reset()
            End If

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Replaces the form's file list with the given paths. Each path is both key and text, so
    ''' duplicates are skipped; for example, {"a.txt", "a.txt", "b.txt"} gives two items. The
    ''' function returns True when at least one item remains and False for an empty list.
    ''' </summary>
    <ComVisible(False)> Public Function LoadFiles(ByVal sFileArr As ArrayList) As Boolean
        Dim sFilePath As String

        Try
            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))
            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard
            modTheme.InheritTheme(fSendWizard, m_ThemeBackcolor, m_ThemeHeaderBackcolor, m_ButtonTheme)

            ' ListView.Clear removes the existing entries before the new set is loaded, so this
            ' replaces rather than appends.
            fSendWizard.lvFiles.Clear()
            For Each sFilePath In sFileArr
                If Not fSendWizard.lvFiles.Items.ContainsKey(sFilePath) Then fSendWizard.lvFiles.Items.Add(sFilePath, sFilePath)
            Next

            LoadFiles = fSendWizard.lvFiles.Items.Count > 0

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' COM-friendly overload: copies the string array into an ArrayList and delegates. A Nothing
    ''' array throws in the For Each and is reported through the usual catch, returning False.
    ''' </summary>
    Public Function LoadFiles(ByRef sFileArr() As String) As Boolean
        Dim oFiles As ArrayList
        Dim sFilePath As String

        Try
            oFiles = New ArrayList
            For Each sFilePath In sFileArr
                oFiles.Add(sFilePath)
            Next

            LoadFiles = LoadFiles(oFiles)

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Shows the form as an email-settings editor only. It hides the other send-type tab and the
    ''' navigation buttons, and relabels the buttons as Cancel and OK. On OK, the edited values are
    ''' written back through the Default* setters, re-encrypting the user name and password, and
    ''' True is returned; Cancel leaves the defaults untouched and returns False.
    ''' </summary>
    Public Function ShowSMTPSettings() As Boolean
        Dim oTripleDES As Zalbevio.Encryption.TripleDES

        Try

            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))
            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard

            modTheme.InheritTheme(fSendWizard, m_ThemeBackcolor, m_ThemeHeaderBackcolor, m_ButtonTheme)

            fSendWizard.CurrentActionView = frmSendWizard.DisplayType.Email
            fSendWizard.NextButton.ShowSubItems = False
            fSendWizard.chkEmail.Checked = True
            fSendWizard.Text = My.Resources.resUIMessages.EMAIL_SETTINGS_TITLE

            If Not m_Font Is Nothing Then
                fSendWizard.Font = m_Font
                Dim ofam As New FontFamily(m_Font.Name)
                ' Title fonts are derived from the host font: the title is 1.25 points larger and
                ' bold, the subtitle the same size and bold. For a 9-point host font that gives
                ' 10.25 and 9.
                Dim oTitleFont As New System.Drawing.Font(ofam, m_Font.Size + 1.25F, FontStyle.Bold)
                fSendWizard.TitleFont = oTitleFont
                oTitleFont = New System.Drawing.Font(ofam, m_Font.Size, FontStyle.Bold)
                fSendWizard.SubTitleFont = oTitleFont
            End If

            ' The encryption object must be authenticated before Decrypt or Encrypt is called. The
            ' same instance is later used to encrypt the edited values on OK.
            oTripleDES = New TripleDES
            oTripleDES.Authenticate("<ENCRYPTION_LICENSE_KEY>")

            fSendWizard.txtSMTPServer.Text = DefaultSMTPSMTPServer
            fSendWizard.nPort.Value = DefaultSMTPPort
            ' Stored credentials are turned back into text by decrypting, converting the hex
            ' result to characters, and trimming surrounding spaces; the save path applies
            ' EightBytes before Encrypt.
            fSendWizard.txtUsername.Text = oTripleDES.HexToAscii(oTripleDES.Decrypt(DefaultSMTPUserName, "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")).Trim
            fSendWizard.txtPassword.Text = oTripleDES.HexToAscii(oTripleDES.Decrypt(DefaultSMTPPassword, "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")).Trim
            fSendWizard.nThrottleRate.Value = DefaultSMTPThrottleRate
            fSendWizard.chkEnableSSL.Checked = DefaultSMTPEnableSSL
            fSendWizard.chkUseDefaultCredentials.Checked = DefaultSMTPUseDefaultCredentials

            fSendWizard.chkEmail.Checked = True
            ' Tab index 3 and tabsSendTypes index 1 refer to the form's email settings page, and
            ' hiding tab 0 keeps the user from switching to the other send type.
            fSendWizard.TabControl1.SelectTab(3)
            fSendWizard.tabsSendTypes.SelectedTabIndex = 1
            fSendWizard.tabsSendTypes.Tabs(0).Visible = False

            fSendWizard.LeftButton.Visible = False
            fSendWizard.RightButton.Visible = False
            fSendWizard.CancelButton.Text = My.Resources.resUIMessages.CANCEL_BUTTON
            fSendWizard.NextButton.Text = My.Resources.resUIMessages.OK_BUTTON

            'Swap buttons
            If Not m_ButtonsSwapped Then
                ' Places Cancel where OK was and moves OK to its left with a 6-pixel gap. For
                ' example, with OK at Left 300 and Width 75, Cancel moves to 300 and OK to 219.
                fSendWizard.CancelButton.Left = fSendWizard.NextButton.Left
                fSendWizard.NextButton.Left = fSendWizard.CancelButton.Left - (fSendWizard.NextButton.Width + 6)
                m_ButtonsSwapped = True
            End If

            If fSendWizard.ShowDialog = DialogResult.OK Then
                DefaultSMTPSMTPServer = fSendWizard.txtSMTPServer.Text
                DefaultSMTPPort = fSendWizard.nPort.Value
                DefaultSMTPUserName = oTripleDES.Encrypt(EightBytes(fSendWizard.txtUsername.Text.Trim, True), "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")
                DefaultSMTPPassword = oTripleDES.Encrypt(EightBytes(fSendWizard.txtPassword.Text.Trim, True), "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")
                DefaultSMTPThrottleRate = fSendWizard.nThrottleRate.Value
                DefaultSMTPEnableSSL = fSendWizard.chkEnableSSL.Checked
                DefaultSMTPUseDefaultCredentials = fSendWizard.chkUseDefaultCredentials.Checked

                ShowSMTPSettings = True
            End If

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException
            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If

        Finally
            ' Close on a form shown with ShowDialog hides it without disposing it, so the reused
            ' instance keeps its state for the next call.
            If Not fSendWizard Is Nothing Then fSendWizard.Close()
        End Try

    End Function

    ''' <summary>
    ''' Probes for the mail client by late-bound COM creation and checks that it reports a non-empty
    ''' version. Any failure, such as the ProgID not being registered, yields False rather than an
    ''' error.
    ''' </summary>
    Public Function IsClientAvailable(Optional ByVal eClient As Zalbevio.Transport.Sender.EmailClients = EmailClients.Outlook) As Boolean
        Try
            Dim oOutlook As Object = CreateObject("Outlook.Application")
            IsClientAvailable = oOutlook.Version.Length > 0
        Catch oEX As Exception
            IsClientAvailable = False
        End Try
    End Function

    ''' <summary>
    ''' Opens a new, unsent mail item in the local mail client through late-bound COM, filled with
    ''' the recipients, subject, body and attachments, and leaves sending to the user. It returns
    ''' True once the item is displayed. Any client value other than EmailClients.Outlook matches no
    ''' case and returns False.
    ''' </summary>
    Public Function ShowEmailClient(ByRef sAttachmentArr() As String, _
                           Optional ByVal eClient As EmailClients = EmailClients.Outlook, _
                           Optional ByVal sToEmailList As String = Nothing, _
                           Optional ByVal sSubject As String = Nothing, _
                           Optional ByVal sHTMLBody As String = Nothing, _
                           Optional ByVal bZipFiles As Boolean = False) As Boolean

        Dim oMessage As Object
        Dim oOutlook As Object

        Try
            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))

            Select Case eClient
                Case Zalbevio.Transport.Sender.EmailClients.Outlook
                    oOutlook = CreateObject("Outlook.Application")
                    oMessage = oOutlook.CreateItem(0)
                    oMessage.To = sToEmailList

                    oMessage.Subject = sSubject
                    oMessage.BodyFormat = 2
                    oMessage.Body = sHTMLBody

                    Dim sTempZipFolder As String
                    Dim oZip As clsZip
                    Dim sZipFile As String
                    Dim oFilesList As List(Of String)

                    ' When zipping is requested, each attachment is compressed into its own
                    ' archive named after the file plus ".zip" inside a fresh temporary folder.
                    ' For example, report.pdf becomes report.pdf.zip. An archive is attached only
                    ' when Zip reports success and the file exists.
                    If bZipFiles Then
                        sTempZipFolder = GetUniqueFileName(Nothing, Nothing, Nothing)
                        If Not Directory.Exists(sTempZipFolder) Then
                            Dim oi As DirectoryInfo = Directory.CreateDirectory(sTempZipFolder)
                        End If
                        oZip = New clsZip

                        For Each sFile In sAttachmentArr
                            sZipFile = Path.Combine(sTempZipFolder, Path.GetFileName(sFile) + ".zip")
                            oFilesList = New List(Of String)
                            oFilesList.Add(sFile)

                            If oZip.Zip(sZipFile, oFilesList, String.Empty) Then
                                If File.Exists(sZipFile) Then
                                    oMessage.Attachments.Add(sZipFile)
                                End If
                            End If
                        Next

                        ' The temporary folder and its archives are removed recursively once all
                        ' attachments have been added, before the item is displayed.
                        If Directory.Exists(sTempZipFolder) Then Directory.Delete(sTempZipFolder, True)

                    Else
                        ' Without zipping, paths that do not exist are skipped silently rather
                        ' than failing the whole message.
                        For Each sFile In sAttachmentArr
                            If File.Exists(sFile) Then oMessage.Attachments.Add(sFile)
                        Next
                    End If

                    oMessage.Display()
                    ShowEmailClient = True
            End Select

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Shows the form as a compose-and-send email dialog, prefilled from the arguments and the SMTP
    ''' defaults. On OK, the ByRef arguments receive what the user typed, the SMTP defaults are
    ''' updated, and the message is sent through SendEmail, whose result is returned. Cancel returns
    ''' False without sending.
    ''' </summary>
    Public Function ShowEmail(ByRef sAttachmentArr() As String, Optional ByRef sToEmailList As String = Nothing, Optional ByRef sFromEmail As String = Nothing, Optional ByRef sSubject As String = Nothing, Optional ByRef sBody As String = Nothing, Optional ByVal bZipFiles As Boolean = False) As Boolean
        Dim oTripleDES As Zalbevio.Encryption.TripleDES
        Dim oMessage As EmailMessage = Nothing

        Try
            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))
            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard

            modTheme.InheritTheme(fSendWizard, m_ThemeBackcolor, m_ThemeHeaderBackcolor, m_ButtonTheme)
            fSendWizard.CurrentActionView = frmSendWizard.DisplayType.Wizard
            fSendWizard.NextButton.ShowSubItems = False
            fSendWizard.chkEmail.Checked = True
            fSendWizard.Text = My.Resources.resUIMessages.EMAIL_MESSAGE_TITLE

            If Not m_Font Is Nothing Then
                fSendWizard.Font = m_Font
                Dim ofam As New FontFamily(m_Font.Name)
                Dim oTitleFont As New System.Drawing.Font(ofam, m_Font.Size + 1.25F, FontStyle.Bold)
                Dim oSubTitleFont As New System.Drawing.Font(ofam, m_Font.Size, FontStyle.Bold)

                fSendWizard.TitleFont = oTitleFont
                fSendWizard.SubTitleFont = oSubTitleFont
            End If

            oTripleDES = New TripleDES
            oTripleDES.Authenticate("<ENCRYPTION_LICENSE_KEY>")

            fSendWizard.txtSMTPServer.Text = DefaultSMTPSMTPServer
            fSendWizard.nPort.Value = DefaultSMTPPort
            fSendWizard.txtUsername.Text = oTripleDES.HexToAscii(oTripleDES.Decrypt(DefaultSMTPUserName, "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")).Trim
            fSendWizard.txtPassword.Text = oTripleDES.HexToAscii(oTripleDES.Decrypt(DefaultSMTPPassword, "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")).Trim
            fSendWizard.nThrottleRate.Value = DefaultSMTPThrottleRate
            fSendWizard.chkEnableSSL.Checked = DefaultSMTPEnableSSL
            fSendWizard.chkUseDefaultCredentials.Checked = DefaultSMTPUseDefaultCredentials

            ' Only existing files not already in the list are added. Because the form is reused
            ' and this method does not clear lvFiles, files from earlier calls remain listed.
            For Each sFile In sAttachmentArr
                If Not fSendWizard.lvFiles.Items.ContainsKey(sFile) AndAlso System.IO.File.Exists(sFile) Then fSendWizard.lvFiles.Items.Add(sFile, sFile)
            Next

            fSendWizard.chkZipFiles.Checked = bZipFiles
            ' Both the checkbox and the form's flag are cleared so this dialog can only send; it
            ' never runs the form's execute path.
            fSendWizard.chkExecute.Checked = False
            fSendWizard.m_blnExecute = False
            fSendWizard.TabControl1.SelectTab(3)

            fSendWizard.LeftButton.Visible = False
            fSendWizard.RightButton.Visible = False
            fSendWizard.CancelButton.Text = My.Resources.resUIMessages.CANCEL_BUTTON
            fSendWizard.NextButton.Text = My.Resources.resUIMessages.SEND_BUTTON

            'Swap buttons
            If Not m_ButtonsSwapped Then
                fSendWizard.CancelButton.Left = fSendWizard.NextButton.Left
                fSendWizard.NextButton.Left = fSendWizard.CancelButton.Left - (fSendWizard.NextButton.Width + 6)
                m_ButtonsSwapped = True
            End If

            'Load input
            fSendWizard.txtFrom.Text = sFromEmail
            fSendWizard.txtTo.Text = sToEmailList
            fSendWizard.txtSubject.Text = sSubject
            fSendWizard.rtMessage.RichTextBox.Text = sBody

            ' Called after the fields are filled so the button states reflect the prefilled
            ' recipient and subject values.
            fSendWizard.EnableButtons()

            If fSendWizard.ShowDialog = DialogResult.OK Then
                'Update returned values
                sFromEmail = fSendWizard.txtFrom.Text
                sToEmailList = fSendWizard.txtTo.Text
                sSubject = fSendWizard.txtSubject.Text
                sBody = fSendWizard.rtMessage.RichTextBox.Text

                DefaultSMTPSMTPServer = fSendWizard.txtSMTPServer.Text
                DefaultSMTPPort = fSendWizard.nPort.Value
                DefaultSMTPUserName = oTripleDES.Encrypt(EightBytes(fSendWizard.txtUsername.Text.Trim, True), "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")
                DefaultSMTPPassword = oTripleDES.Encrypt(EightBytes(fSendWizard.txtPassword.Text.Trim, True), "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")
                DefaultSMTPThrottleRate = fSendWizard.nThrottleRate.Value
                DefaultSMTPEnableSSL = fSendWizard.chkEnableSSL.Checked
                DefaultSMTPUseDefaultCredentials = fSendWizard.chkUseDefaultCredentials.Checked

                oMessage = fSendWizard.GetEmailMessage
                ' Count is used as a Boolean here: a message with no attachments is refused with
                ' an error box and the function returns False.
                If oMessage.Message.Attachments.Count Then
                    ShowEmail = SendEmail(oMessage)
                Else
                    MessageBox.Show(My.Resources.resUIMessages.MISSING_SEND_FILES, My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If

        Finally
            If Not fSendWizard Is Nothing Then fSendWizard.Close()
            ' The MailMessage holds attachment file handles, so it is disposed even when sending
            ' fails or throws.
            If Not oMessage Is Nothing Then oMessage.Message.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the full wizard in a loop. The dialog is shown again while bLoop is True, which happens
    ''' when a save prompt is cancelled, a save asks to retry, or a save-and-exit succeeds. On OK,
    ''' the defaults for the checked channels are updated, then the chosen action decides whether to
    ''' save, send through Execute, or reopen. Closing the dialog any other way ends the loop and
    ''' returns False. sConfigFile is cleared when the file is missing or fails to load.
    ''' </summary>
    Public Function ShowWizard(Optional ByRef sConfigFile As String = Nothing) As Boolean
        Dim oDialogResult As DialogResult, bLoop As Boolean, bForce As Boolean
        Dim oTripleDES As Zalbevio.Encryption.TripleDES

        Try

            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))
            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard

            modTheme.InheritTheme(fSendWizard, m_ThemeBackcolor, m_ThemeHeaderBackcolor, m_ButtonTheme)
            fSendWizard.CurrentActionView = frmSendWizard.DisplayType.All
            fSendWizard.NextButton.ShowSubItems = True

            If Not m_Font Is Nothing Then
                fSendWizard.Font = m_Font
                Dim ofam As New FontFamily(m_Font.Name)

                Dim oTitleFont As New System.Drawing.Font(ofam, m_Font.Size + 1.25F, FontStyle.Bold)
                Dim oSubTitleFont As New System.Drawing.Font(ofam, m_Font.Size, FontStyle.Bold)

                fSendWizard.TitleFont = oTitleFont
                fSendWizard.SubTitleFont = oSubTitleFont
            End If

            ' Fills the form with the current defaults before any saved configuration is loaded,
            ' so values from the configuration file override the defaults.
            LoadWizardDefaults()

            If ShowFileList Then
                fSendWizard.TabControl1.SelectTab(0)
            Else
                fSendWizard.TabControl1.SelectTab(1)
            End If

            If File.Exists(sConfigFile) Then
                ' When LoadConfig fails, sConfigFile is set to Nothing, and a later SaveConfig
                ' call receives that value instead of the unreadable path.
                If Not fSendWizard.LoadConfig(sConfigFile, False) Then sConfigFile = Nothing
            Else
                sConfigFile = Nothing
            End If

            Do
                ' Both flags are cleared on each pass so only the current pass's save outcome
                ' decides whether the dialog reopens.
                bLoop = False
                bForce = False

                If fSendWizard.ShowDialog = DialogResult.OK Then
                    oTripleDES = New TripleDES
                    oTripleDES.Authenticate("<ENCRYPTION_LICENSE_KEY>")

                    'Update defaults
                    If fSendWizard.chkEmail.Checked Then
                        DefaultSMTPSMTPServer = fSendWizard.txtSMTPServer.Text
                        DefaultSMTPPort = fSendWizard.nPort.Value
                        DefaultSMTPUserName = oTripleDES.Encrypt(EightBytes(fSendWizard.txtUsername.Text.Trim, True), "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")
                        DefaultSMTPPassword = oTripleDES.Encrypt(EightBytes(fSendWizard.txtPassword.Text.Trim, True), "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")
                        DefaultSMTPThrottleRate = fSendWizard.nThrottleRate.Value
                        DefaultSMTPEnableSSL = fSendWizard.chkEnableSSL.Checked
                        DefaultSMTPUseDefaultCredentials = fSendWizard.chkUseDefaultCredentials.Checked
                    End If

                    If fSendWizard.chkFTP.Checked Then
                        DefaultFTPServerAddress = fSendWizard.txtFTPServer.Text
                        DefaultFTPUsername = oTripleDES.Encrypt(EightBytes(fSendWizard.txtFTPUsername.Text.Trim, True), "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")
                        DefaultFTPPassword = oTripleDES.Encrypt(EightBytes(fSendWizard.txtFTPPassword.Text.Trim, True), "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")
                        DefaultFTPTargetDirectory = fSendWizard.txtRemoteFolder.Text
                        ' An unchecked max-size box is stored as 0, which LoadWizardDefaults reads
                        ' back as "no limit".
                        DefaultFTPMaxFileSize = IIf(fSendWizard.chkMaxFileSize.Checked, fSendWizard.nMaxFileSize.Value, 0)
                        DefaultFTPFileLockTimeOut = fSendWizard.nTimeOut.Value
                        DefaultFTPTransferType = fSendWizard.cboTransType.SelectedIndex
                        DefaultFTPFileExistsAction = fSendWizard.cboExistAction.SelectedIndex
                    End If

                    ' The site list is stored on every OK, whether or not FTP is checked.
                    DefaultFTPSites = fSendWizard.GetFTPSites

                    'Get Action
                    If DisableExecute Then
                        If fSendWizard.SaveConfig(sConfigFile, bLoop) Then
                            ShowWizard = True
                            Exit Do
                        End If

                        Continue Do

                    Else
                        Select Case fSendWizard.GetAction

                            Case Zalbevio.Transport.frmSendWizard.ActionType.CancelSend
                                ' Cancelling the send asks whether to save first. Yes saves and
                                ' then sends, No sends without saving, and Cancel returns to the
                                ' wizard.
                                oDialogResult = MessageBox.Show(My.Resources.resUIMessages.SAVE_CONFIG_PROMPT, My.Resources.resUIMessages.SAVE_CONFIG_PROMPT_TITLE, _
                                                                MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                                Select Case oDialogResult
                                    Case DialogResult.Yes
                                        If fSendWizard.SaveConfig(sConfigFile, bForce) Then
                                            ShowWizard = Execute(True)
                                            Exit Do
                                        Else
                                            'Did user choose to save or cancel the save config dialog?
                                            If bForce Then bLoop = True

                                            'Skip setting possible bLoop = True
                                            Continue Do
                                        End If

                                    Case DialogResult.No
                                        ShowWizard = Execute(True)
                                        Exit Do

                                    Case DialogResult.Cancel
                                        bLoop = True

                                End Select

                            Case Zalbevio.Transport.frmSendWizard.ActionType.ExecuteSend
                                ShowWizard = Execute(True)
                                Exit Do

                            ' After a successful save, the success box is shown and bLoop is set,
                            ' so the wizard reopens instead of closing. A failed save reopens only
                            ' if SaveConfig set bLoop.
                            Case Zalbevio.Transport.frmSendWizard.ActionType.SaveConfigExit
                                If fSendWizard.SaveConfig(sConfigFile, bLoop) Then
                                    Dim oResult As DialogResult = MessageBox.Show(My.Resources.resUIMessages.SAVE_CONFIG_SUCCESS, My.Resources.resUIMessages.SAVE_CONFIG_PROMPT_TITLE, _
                                                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    bLoop = True
                                End If

                                Continue Do

                            ' Saves and then sends. If the save fails, the dialog reopens only
                            ' when SaveConfig set bForce; otherwise the loop ends and the function
                            ' returns False.
                            Case Zalbevio.Transport.frmSendWizard.ActionType.SaveConfigSend
                                If fSendWizard.SaveConfig(sConfigFile, bForce) Then
                                    ShowWizard = Execute(True)
                                    Exit Do
                                ElseIf bForce Then
                                    bLoop = True
                                End If

                        End Select
                    End If
                End If

            Loop While bLoop

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        Finally
            If Not fSendWizard Is Nothing Then
                ' The form's last-used folders are copied back into the defaults on every exit,
                ' which also marks the defaults dirty.
                DefaultFilesFolder = fSendWizard.OpenFileDialog1.InitialDirectory
                ' If the folder browser still points at the old config folder, the user did not
                ' browse with it, so the save dialog's folder is taken instead. For example, with
                ' default C:\Cfg, browser C:\Cfg and save dialog D:\Out, the new default becomes
                ' D:\Out.
                If String.Compare(fSendWizard.FolderBrowserDialog1.InitialDirectory, DefaultConfigFolder, True) = 0 Then
                    DefaultConfigFolder = fSendWizard.SaveFileDialog1.InitialDirectory
                Else
                    DefaultConfigFolder = fSendWizard.FolderBrowserDialog1.InitialDirectory
                End If
                fSendWizard.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends using whatever the form currently holds: email first if checked, then FTP if checked.
    ''' A channel that is not checked counts as success. The function returns True only when both
    ''' counts hold. When bVerbose is False, problems go to the event log with ids 9101 to 9103
    ''' instead of message boxes, so the method can run unattended after LoadConfig.
    ''' </summary>
    Public Function Execute(Optional ByVal bVerbose As Boolean = False) As Boolean
        Dim bSMTPSuccess As Boolean, bFTPSuccess As Boolean
        Dim oMessage As EmailMessage, oSession As FTPSession, oResult As DialogResult
        Dim sFile As String

        Try

            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))

            bFTPSuccess = False
            bSMTPSuccess = False

            ' Without a form there is nothing to send, for example when neither LoadConfig,
            ' LoadFiles nor a Show method has run, so the method returns False.
            If fSendWizard Is Nothing Then
                If bVerbose Then
                    oResult = MessageBox.Show(My.Resources.resUIMessages.INVALID_FORM, My.Resources.resUIMessages.WIZARD_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    WriteEvent(My.Resources.resUIMessages.INVALID_FORM, EventLogEntryType.Error, 9103)
                End If

                Exit Try
            End If

            'Check
            If Not fSendWizard.CheckOK(bVerbose, True) Then Exit Try

            If fSendWizard.chkEmail.Checked Then
                'Send Email
                oMessage = fSendWizard.GetEmailMessage
                ' An email with no attachments stops the whole run before FTP is tried, and the
                ' method returns False.
                If oMessage.Message.Attachments.Count = 0 Then
                    If bVerbose Then
                        oResult = MessageBox.Show(My.Resources.resUIMessages.MISSING_SEND_FILES, My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        WriteEvent(My.Resources.resUIMessages.MISSING_SEND_FILES, EventLogEntryType.Error, 9101)
                    End If

                    Exit Try
                End If

                bSMTPSuccess = SendEmail(oMessage)
                ' Disposed right after sending to release the attachment files before they may be
                ' deleted below.
                oMessage.Message.Dispose()

            Else
                bSMTPSuccess = True
            End If

            If fSendWizard.chkFTP.Checked Then
                oSession = fSendWizard.GetFTPSession
                ' With no files to upload, the run ends here with False even when the email above
                ' was sent successfully.
                If oSession.SendFiles.Count = 0 Then
                    If bVerbose Then
                        MessageBox.Show(My.Resources.resUIMessages.MISSING_SEND_FILES, My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        WriteEvent(My.Resources.resUIMessages.MISSING_SEND_FILES, EventLogEntryType.Warning, 9101)
                    End If

                    Exit Try
                End If

                bFTPSuccess = SendFTP(oSession)

            Else
                bFTPSuccess = True
            End If

            'Remove temp share folder
            If Not String.IsNullOrEmpty(fSendWizard.tempFolderPath) Then
                If Directory.Exists(fSendWizard.tempFolderPath) Then
                    Try
                        Directory.Delete(fSendWizard.tempFolderPath, True)
                    Catch ex As Exception
                    End Try
                End If
            End If

            If (bSMTPSuccess And bFTPSuccess) Then
                ' Local files are deleted only when every selected channel succeeded. Entries
                ' containing * or ? that are not real files are expanded with Directory.GetFiles
                ' in their folder; for example, C:\Out\*.csv deletes every .csv file in C:\Out. A
                ' failure stops further deletions but only produces a warning.
                If fSendWizard.chkDelete.Checked Then
                    Try
                        'Delete the listed files, and the files matching any listed file pattern (containing * or ?)
                        For Each oItem As ListViewItem In fSendWizard.lvFiles.Items
                            If File.Exists(oItem.Text) Then
                                File.Delete(oItem.Text)
                            ElseIf Directory.Exists(Path.GetDirectoryName(oItem.Text)) Then
                                If oItem.Text.Contains("*") OrElse oItem.Text.Contains("?") Then
                                    Dim FileList() As String = Directory.GetFiles(Path.GetDirectoryName(oItem.Text), Path.GetFileName(oItem.Text))

                                    'Delete the matching files
                                    For Each sFile In FileList
                                        If File.Exists(sFile) Then File.Delete(sFile)
                                    Next
                                End If
                            End If
                        Next
                    Catch oEX As Exception
                        If bVerbose Then
                            MessageBox.Show(My.Resources.resUIMessages.DELETE_LOCAL_FAILED, My.Resources.resUIMessages.WIZARD_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            WriteEvent(My.Resources.resUIMessages.DELETE_LOCAL_FAILED, EventLogEntryType.Warning, 9102)
                        End If
                    End Try

                End If
            End If

            ' Close is reached only on this success path; every early Exit Try leaves the form
            ' open.
            fSendWizard.Close()
            Execute = bSMTPSuccess And bFTPSuccess

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Clears the form's contents if one exists. Without authentication, the error is reported and
    ''' nothing is cleared.
    ''' </summary>
    Public Sub Reset()
        Try
            If Not Authenticated Then Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, AuthenticationStatus))
            If Not fSendWizard Is Nothing Then fSendWizard.Reset()

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies every stored default into the form: SMTP and FTP settings with decrypted credentials,
    ''' the site list, the enabled state of the file-list controls, the dialogs' starting folders,
    ''' and the site-list layout. It assumes the form already exists; if it does not, the resulting
    ''' exception is reported through the usual handler.
    ''' </summary>
    Public Sub LoadWizardDefaults()
        Try

            'Load SMTP Defaults
            Dim oTripleDES As New Zalbevio.Encryption.TripleDES
            oTripleDES.Authenticate("<ENCRYPTION_LICENSE_KEY>")

            fSendWizard.txtSMTPServer.Text = DefaultSMTPSMTPServer
            fSendWizard.nPort.Value = DefaultSMTPPort
            fSendWizard.txtUsername.Text = oTripleDES.HexToAscii(oTripleDES.Decrypt(DefaultSMTPUserName, "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")).Trim
            fSendWizard.txtPassword.Text = oTripleDES.HexToAscii(oTripleDES.Decrypt(DefaultSMTPPassword, "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")).Trim
            fSendWizard.nThrottleRate.Value = DefaultSMTPThrottleRate
            fSendWizard.chkEnableSSL.Checked = DefaultSMTPEnableSSL
            fSendWizard.chkUseDefaultCredentials.Checked = DefaultSMTPUseDefaultCredentials

            'Load FTP defaults
            fSendWizard.txtFTPServer.Text = DefaultFTPServerAddress
            fSendWizard.txtFTPUsername.Text = oTripleDES.HexToAscii(oTripleDES.Decrypt(DefaultFTPUsername, "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")).Trim
            fSendWizard.txtFTPPassword.Text = oTripleDES.HexToAscii(oTripleDES.Decrypt(DefaultFTPPassword, "<KEY_PART_1>", "<KEY_PART_2>", "<KEY_PART_3>")).Trim
            ' Stored indexes outside the combo box's range are ignored, leaving the current
            ' selection. For example, with three transfer types, a stored 5 or -1 changes nothing.
            If DefaultFTPTransferType > -1 And DefaultFTPTransferType < fSendWizard.cboTransType.Items.Count Then fSendWizard.cboTransType.SelectedIndex = DefaultFTPTransferType
            If DefaultFTPFileExistsAction > -1 And DefaultFTPFileExistsAction < fSendWizard.cboExistAction.Items.Count Then fSendWizard.cboExistAction.SelectedIndex = DefaultFTPFileExistsAction
            fSendWizard.txtRemoteFolder.Text = DefaultFTPTargetDirectory
            fSendWizard.chkMaxFileSize.Checked = (DefaultFTPMaxFileSize > 0)
            ' The numeric box is written only for positive sizes, so a 0 ("no limit") leaves its
            ' previous value in place while the checkbox is cleared.
            If DefaultFTPMaxFileSize > 0 Then fSendWizard.nMaxFileSize.Value = DefaultFTPMaxFileSize
            fSendWizard.nTimeOut.Value = DefaultFTPFileLockTimeOut

            'Load FTP Default Site List
            fSendWizard.SetFTPSites(DefaultFTPSites)

            'Enable File List Page
            fSendWizard.EnableFileList = EnableFileList

            fSendWizard.ShowFileList = ShowFileList

            'Enable File List
            fSendWizard.lvFiles.Enabled = EnableFileList
            fSendWizard.btnAddFile.Enabled = EnableFileList
            fSendWizard.txtFileView.Enabled = EnableFileList
            fSendWizard.lblFileView.Enabled = EnableFileList
            fSendWizard.lblFilter.Enabled = EnableFileList
            fSendWizard.txtShowExtensions.Enabled = EnableFileList
            fSendWizard.lblShareFolder.Enabled = EnableFileList
            fSendWizard.txtShareFolder.Enabled = EnableFileList
            fSendWizard.btnBrowse.Enabled = EnableFileList
            fSendWizard.lbl7Zip.Enabled = EnableFileList
            fSendWizard.cbo7Zip.Enabled = EnableFileList
            fSendWizard.btnRemove.Enabled = EnableFileList

            'Load Defaults
            fSendWizard.SaveFileDialog1.InitialDirectory = DefaultConfigFolder
            fSendWizard.FolderBrowserDialog1.InitialDirectory = DefaultConfigFolder
            fSendWizard.OpenFileDialog1.InitialDirectory = DefaultFilesFolder

            'WizardPage4
            fSendWizard.txtFTPSites.Top = IIf(ShowFTPSites, fSendWizard.lblSites.Top + fSendWizard.lblSites.Height + 12, fSendWizard.lblSites.Top)
            fSendWizard.lblSites.Enabled = ShowFTPSites

            'Reset buttons to reflect what is checked
            fSendWizard.EnableButtons()

        Catch oEX As Exception
            Dim oError As New MELTEDORException.clsException

            If Not String.IsNullOrEmpty(ApplicationName) Then oError.ApplicationName = ApplicationName
            If DisplayErrors Then
                oError.DisplayException(oEX, True)
            Else
                oError.WriteToEventLog(oEX, EventLogEntryType.Error)
            End If
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Lets the form ask for its defaults again, for example after its own reset, by re-running the
    ''' same fill used when the wizard opens.
    ''' </summary>
    Private Sub fSendWizard_LoadDefaults() Handles fSendWizard.LoadDefaults
        LoadWizardDefaults()
    End Sub

End Class
