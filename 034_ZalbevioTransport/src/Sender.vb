Imports System.Drawing.Imaging.ColorMatrix
Imports System.IO
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports EasyByte
Imports Zalbevio.Remark.Security
Imports Zalbevio.Remark.Transport
Imports DevComponents.DotNetBar
Imports System.Threading
Imports Keyoti.RapidSpell
Imports Zalbevio.Remark.Exceptions

''' <summary>
''' The ComClass attribute exposes Sender to COM clients under the three GUIDs declared below. Most
''' public operations first check Authenticated and throw otherwise, so Authenticate must succeed
''' before any of them does real work. Most failures are caught inside each member: when
''' DisplayErrors is True they go to ExceptionHandler.HandleException, otherwise they are written to
''' the event log.
''' </summary>
<ComClass(Sender.ClassId, Sender.InterfaceId, Sender.EventsId)> _
Public Class Sender

    ''' <summary>
    ''' Selected through ButtonThemeColor and passed to InheritTheme along with the two theme
    ''' colours whenever a form is prepared.
    ''' </summary>
    Public Enum ButtonTheme
        [Default]
        Blue
        Orange
        Gray
    End Enum

    ''' <summary>
    ''' The member names, turned into text by ToString, are the keys of the My.Settings.HelpID
    ''' collection read and written by the HelpID property.
    ''' </summary>
    Public Enum HelpTopics
        Files
        Types
        FTP
        Email
    End Enum

    ''' <summary>
    ''' Only Outlook has a branch in IsClientAvailable, ShowEmailClient and SendEmailClient. Passing
    ''' None makes IsClientAvailable return False and makes the other two fall through their Select
    ''' Case and return False.
    ''' </summary>
    Public Enum EmailClients
        None
        Outlook
    End Enum

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "0880eddf-913d-4dc3-8c2d-7eac4a54236e"
    Public Const InterfaceId As String = "17589fae-3f2c-4498-afcf-247fdd138b37"
    Public Const EventsId As String = "92e9bd2c-feb7-44d0-a78f-c4d95f1bd68b"
#End Region

#Region "Interface Variables"
    ''' <summary>
    ''' Holds the last font passed to SetStdFont; the font actually applied to the forms is the
    ''' separate oFont built from it.
    ''' </summary>
    Private _StandardFont As stdole.StdFont
    ''' <summary>
    ''' Set only by Authenticate and tested at the start of most public members; it stays False
    ''' until a call to Authenticate succeeds.
    ''' </summary>
    Private _Authenticated As Boolean
    Private _AuthenticationStatus As String
    ''' <summary>
    ''' The single wizard form shared by LoadConfig, LoadFiles, ShowSMTPSettings, ShowEmail,
    ''' ShowWizard, Execute and Reset. It is created lazily on first use. Because it is declared
    ''' WithEvents, its LoadDefaults event reaches fSendWizard_LoadDefaults.
    ''' </summary>
    Private WithEvents fSendWizard As frmSendWizard
    ''' <summary>
    ''' Lock object that SetSpellCheckerProperties holds while it configures a spell checker, so two
    ''' calls cannot interleave their updates to SpellSettings and the dialog.
    ''' </summary>
    Private oSemaphore As New Object

    ''' <summary>
    ''' Transparent is the starting value for both theme colours; it is handed to InheritTheme
    ''' unchanged until a caller sets the properties.
    ''' </summary>
    Private _ThemeBackcolor As Color = Color.Transparent
    Private _ThemeHeaderBackcolor As Color = Color.Transparent
    Private _ButtonThemeColor As ButtonTheme = ButtonTheme.Default
    ''' <summary>
    ''' When True, LoadWizardDefaults does not use it; only ShowEmail copies it onto the wizard
    ''' before showing the email page.
    ''' </summary>
    Private _DynamicFileList As Boolean = False
    Private _EnableFileList As Boolean = True
    Private _ShowFileList As Boolean = True
    Private _DisplayErrors As Boolean = True
    ''' <summary>
    ''' When True, ShowWizard saves the configuration on OK and returns without calling Execute.
    ''' </summary>
    Private _DisableExecute As Boolean = False
    ''' <summary>
    ''' Both folders start at the user's Documents folder. ShowWizard's Finally block overwrites
    ''' them with the folders last used in the wizard's file dialogs.
    ''' </summary>
    Private _DefaultConfigFolder As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
    Private _DefaultFilesFolder As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
    ''' <summary>
    ''' These three settings objects are created eagerly, so the getters never return Nothing unless
    ''' a caller assigns Nothing through the setters.
    ''' </summary>
    Private _SMTPSettings As New SMTPSettings
    Private _SpellSettings As New SpellSettings
    Private _FTPSettings As New FTPSettings


#End Region

#Region "Wizard Properties"

    ''' <summary>
    ''' SendEmail reads this object directly. The setters replace the whole object, and
    ''' GetSettings/GetSMTPSettings write the wizard's values back into the current one.
    ''' </summary>
    Public Property SMTPSettings As SMTPSettings
        Get
            Return Me._SMTPSettings
        End Get
        Set(value As SMTPSettings)
            Me._SMTPSettings = value
        End Set
    End Property

    Public Property SpellSettings As SpellSettings
        Get
            Return Me._SpellSettings
        End Get
        Set(value As SpellSettings)
            Me._SpellSettings = value
        End Set
    End Property

    Public Property FTPSettings As FTPSettings
        Get
            Return Me._FTPSettings
        End Get
        Set(value As FTPSettings)
            Me._FTPSettings = value
        End Set
    End Property

    Public Property ThemeBackcolor As Color
        Get
            Return Me._ThemeBackcolor
        End Get
        Set(ByVal value As Color)
            Me._ThemeBackcolor = value
        End Set
    End Property

    Public Property ThemeHeaderBackcolor As Color
        Get
            Return Me._ThemeHeaderBackcolor
        End Get
        Set(ByVal value As Color)
            Me._ThemeHeaderBackcolor = value
        End Set
    End Property

    Public Property ButtonThemeColor As ButtonTheme
        Get
            Return Me._ButtonThemeColor
        End Get
        Set(ByVal value As ButtonTheme)
            Me._ButtonThemeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by My.Settings rather than by a field, so every Sender instance in the process reads
    ''' and writes the same value.
    ''' </summary>
    Public Property ApplicationName As String
        Get
            Return My.Settings.ApplicationName
        End Get
        Set(ByVal value As String)
            My.Settings.ApplicationName = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the number stored in My.Settings.HelpID under the topic's name, for example
    ''' the key "Email" for HelpTopics.Email.
    ''' </summary>
    Public Property HelpID(ByVal eTopicID As HelpTopics) As Integer
        Get
            ' If the topic has no entry, or the read throws, the getter finishes without a Return
            ' and yields 0. Val parses the stored item as a number, so a stored value that does
            ' not start with digits also reads back as 0.
            Try
                If My.Settings.HelpID.Contains(eTopicID.ToString) Then
                    Return Val(My.Settings.HelpID(eTopicID.ToString))
                End If
            Catch ex As Exception
                If Me.DisplayErrors Then
                    ExceptionHandler.HandleException(ex)
                Else
                    ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
                End If
            End Try
        End Get
        Set(value As Integer)
            ' Collection keys must be unique, so any existing entry for the topic is removed
            ' before Add stores the new value under the same key. Setting Email twice therefore
            ' leaves one entry holding the second value.
            Try
                If My.Settings.HelpID.Contains(eTopicID.ToString) Then
                    My.Settings.HelpID.Remove(eTopicID.ToString)
                End If
                My.Settings.HelpID.Add(value, eTopicID.ToString)
            Catch ex As Exception
                If Me.DisplayErrors Then
                    ExceptionHandler.HandleException(ex)
                Else
                    ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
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

    ''' <summary>
    ''' Read-only to callers; only Authenticate changes it. AuthenticationStatus keeps the Manager's
    ''' status text, which is placed into the NOT_AUTHENTICATED message when a guarded call is
    ''' refused.
    ''' </summary>
    Public ReadOnly Property Authenticated() As Boolean
        Get
            Return _Authenticated
        End Get
    End Property

    Public ReadOnly Property AuthenticationStatus() As String
        Get
            Return _AuthenticationStatus
        End Get
    End Property

    ''' <summary>
    ''' Returns oFont as set by SetStdFont or SetFont. It is hidden from COM because Drawing.Font is
    ''' a .NET type; COM callers supply a font through SetStdFont instead.
    ''' </summary>
    <ComVisible(False)>
    Public ReadOnly Property Font() As Drawing.Font
        Get
            Return oFont
        End Get
    End Property

    ''' <summary>
    ''' LoadWizardDefaults copies this flag onto the wizard and uses it to enable or disable the
    ''' file list and every control used to add files or patterns.
    ''' </summary>
    Public Property EnableFileList() As Boolean
        Get
            Return _EnableFileList
        End Get
        Set(ByVal value As Boolean)
            _EnableFileList = value
        End Set
    End Property

    ''' <summary>
    ''' ShowWizard opens on the Files step when this is True and on the Types step when it is False;
    ''' LoadWizardDefaults also copies it onto the form.
    ''' </summary>
    Public Property ShowFileList() As Boolean
        Get
            Return _ShowFileList
        End Get
        Set(ByVal value As Boolean)
            _ShowFileList = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses how caught exceptions are reported throughout the class: True shows them through
    ''' ExceptionHandler, False writes them to the event log only. SendFTP and ShowWizard also check
    ''' it before showing their own message boxes.
    ''' </summary>
    Public Property DisplayErrors() As Boolean
        Get
            Return _DisplayErrors
        End Get
        Set(ByVal value As Boolean)
            _DisplayErrors = value
        End Set
    End Property

    Public Property DisableExecute() As Boolean
        Get
            Return _DisableExecute
        End Get
        Set(ByVal value As Boolean)
            _DisableExecute = value
        End Set
    End Property

    Public Property DynamicFileList() As Boolean
        Get
            Return Me._DynamicFileList
        End Get
        Set(ByVal value As Boolean)
            Me._DynamicFileList = value
        End Set
    End Property

    Public Property DefaultConfigFolder() As String
        Get
            Return _DefaultConfigFolder
        End Get
        Set(ByVal value As String)
            _DefaultConfigFolder = value
        End Set
    End Property

    Public Property DefaultFilesFolder() As String
        Get
            Return _DefaultFilesFolder
        End Get
        Set(ByVal value As String)
            _DefaultFilesFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Any failure inside the Try, including one thrown by Manager, is reported and the function
    ''' then returns False without changing _Authenticated.
    ''' </summary>
    Public Function Authenticate(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String) As Boolean
        Try
            Dim oManager As New Manager
            Dim sKey As String = "<LICENSE_KEY>"
            ' The result and the status text are stored together, so AuthenticationStatus always
            ' describes the outcome of the most recent successful call to Authenticate.
            _Authenticated = oManager.Authenticate(sKey, sSerialNumber, sAuthenticationCode)
            _AuthenticationStatus = oManager.Status
            Return _Authenticated
        Catch ex As Exception
            If Me.DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one message synchronously over SMTP using SMTPSettings. Returns True only after a send
    ''' has completed, and False when the To list is empty or any exception was caught.
    ''' SmtpException is reported with a friendly message box or as an event-log warning; all other
    ''' exceptions are reported as errors.
    ''' </summary>
    Public Function SendEmail(ByVal oEmail As EmailMessage) As Boolean
        ' The certificate callback on ServicePointManager is process-wide, so the current one is
        ' saved here and put back in Finally, whatever path the method takes.
        Dim oOldCertValidation = System.Net.ServicePointManager.ServerCertificateValidationCallback
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            If Me.Authenticated Then

                ' An empty To list skips sending altogether, and the function falls through to its
                ' default result of False.
                If oEmail.ToList.Count > 0 Then
                    ' The port is kept as text in SMTPSettings, and Val turns it into a number. A
                    ' port of "587" becomes 587, while an empty or non-numeric value becomes 0.
                    Using oClient As New System.Net.Mail.SmtpClient(Me.SMTPSettings.Server, Val(Me.SMTPSettings.Port))
                        ' With default credentials the stored user name and password are ignored.
                        ' Otherwise credentials are attached only when a user name is stored; with
                        ' no user name, the client connects with no credentials at all.
                        If Me.SMTPSettings.UseDefaultCredentials Then
                            oClient.UseDefaultCredentials = True
                        Else
                            oClient.UseDefaultCredentials = False
                            Dim oTDes As TDes = GetTDes()
                            If Not String.IsNullOrEmpty(Me.SMTPSettings.UserName) Then
                                ' The stored user name and password are decrypted with the same
                                ' TDes instance and key parts used everywhere else in this class,
                                ' and trimmed before they are put into the NetworkCredential.
                                oClient.Credentials = New Net.NetworkCredential(oTDes.Decrypt(Me.SMTPSettings.UserName, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim, oTDes.Decrypt(Me.SMTPSettings.Password, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim)
                            End If
                        End If
                        oClient.EnableSsl = Me.SMTPSettings.EnableSSL
                        oClient.DeliveryMethod = SmtpDeliveryMethod.Network
                        ' SmtpClient.Timeout is in milliseconds, so a send that hangs is abandoned
                        ' after 100 seconds with an SmtpException.
                        oClient.Timeout = 100000
                        ' Lets the UI thread process pending messages before the blocking Send
                        ' call, since this method runs on the caller's thread.
                        Application.DoEvents()
                        ' Installed just before sending, so the SSL handshake accepts only
                        ' certificates that show no policy errors; the original callback returns
                        ' in Finally.
                        System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateCertificate
                        ' The MailMessage built by the EmailMessage is disposed right after Send,
                        ' which releases any attachment streams it holds.
                        Using oMessage As System.Net.Mail.MailMessage = oEmail.GetMailMessage
                            oClient.Send(oMessage)
                        End Using
                    End Using
                    ' ThrottleRate is a pause in milliseconds after each successful send. For
                    ' example, a value of 2000 puts at least two seconds between consecutive
                    ' SendEmail calls made by Execute or by a caller's loop.
                    Thread.Sleep(Me.SMTPSettings.ThrottleRate)
                    Application.DoEvents()
                    Return True
                End If
            End If
        Catch ex As System.Net.Mail.SmtpException
            If Me.DisplayErrors Then
                ExceptionHandler.ShowMessageBox(ExceptionHandler.GetFriendlyExceptionMessage(ex), My.Resources.Resources.TitleSmtpError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing, MessageBoxDefaultButton.Button1)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Warning)
            End If
        Catch ex As Exception
            If Me.DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally

            'Restore the original callback 
            System.Net.ServicePointManager.ServerCertificateValidationCallback = oOldCertValidation

        End Try
    End Function

    ''' <summary>
    ''' Matches the RemoteCertificateValidationCallback signature, so SendEmail can install it on
    ''' ServicePointManager for the duration of one send.
    ''' </summary>
    Private Function ValidateCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        'Accept only certificates without policy errors.
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Uploads every file in the session through FTPController, which is configured from a
    ''' throw-away XML file. Returns True only when the number of successful transfers equals
    ''' SendFiles.Count, so an empty file list also gives True. Exceptions thrown outside the
    ''' per-file loop are reported and give False.
    ''' </summary>
    Public Function SendFTP(ByVal oSession As FTPSession) As Boolean
        ' A unique temporary path for the FTP configuration file; Finally deletes it whether the
        ' upload succeeds or fails.
        Dim sCfgFile As String = GetUniqueFileName(Nothing, Nothing, Nothing)
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            Dim oFTPManager As New FTPConfigManager
            oFTPManager.XMLConfigFile = sCfgFile
            ' If the blank config file with root "Config" cannot be created, nothing is uploaded
            ' and the method returns False.
            If Not oFTPManager.CreateBlankXMLFile(sCfgFile, "Config", False) Then
                Return False
            End If

            ' The session values are copied onto the manager first, because CreateNewSite below
            ' writes a new site from those values into the config file.
            oFTPManager.FileExistsAction = oSession.FileExistsAction
            oFTPManager.FileFilter = "*.*"
            oFTPManager.FileLockTimeOut = oSession.FileLockTimeOut
            oFTPManager.MaxFileSize = oSession.MaxFileSize
            oFTPManager.Password = oSession.Password
            oFTPManager.ServerAddress = oSession.ServerAddress
            oFTPManager.TargetDirectory = oSession.TargetDirectory
            oFTPManager.TransferType = oSession.TransferType
            oFTPManager.Username = oSession.Username
            ' Both flags are set on the manager and also written into the config file, so the
            ' controller that reads the file throws and logs transfer errors as well.
            oFTPManager.ThrowErrors = True
            oFTPManager.LogErrors = True

            oFTPManager.UpdateConfigFlag(sCfgFile, "LogErrors", True)
            oFTPManager.UpdateConfigFlag(sCfgFile, "ThrowErrors", True)

            ' CreateNewSite fills in SiteID. The controller then loads that one site from the same
            ' file, and uploads start only if ConfigOK confirms the file was read.
            If oFTPManager.CreateNewSite(sCfgFile) Then
                Dim sSiteID As String = oFTPManager.SiteID
                Dim oFTPController As New FTPController
                oFTPController.ReadConfigFile(sCfgFile, sSiteID)

                If oFTPController.ConfigOK Then
                    Dim iCount As Integer = 0
                    ' Local flag that lets only the first failed upload show a dialog; later
                    ' failures in the same run go to the event log, so a batch of bad files
                    ' produces one popup instead of one per file.
                    Dim bDisplayErrors As Boolean = True

                    For Each sFile As String In oSession.SendFiles
                        Try
                            oFTPController.UploadFile(sFile)
                        Catch ex As Exception
                            If bDisplayErrors AndAlso DisplayErrors Then
                                ExceptionHandler.HandleException(ex)
                                bDisplayErrors = False
                            Else
                                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
                            End If
                            ' After an upload error, the loop stops if the controller reports that
                            ' write permission is missing, since the remaining files would fail
                            ' the same way. Other errors let the loop carry on with the next file.
                            If Not oFTPController.WritePermissionsOK Then Exit For
                        End Try

                        ' TransferOK is read after every attempt, including failed ones, and only
                        ' successful transfers are counted.
                        If oFTPController.TransferOK Then iCount += 1
                    Next

                    ' Assigning to the function name sets the return value without leaving the
                    ' method. With three files of which two transfer, iCount is 2, so the result
                    ' is False.
                    SendFTP = (iCount = oSession.SendFiles.Count)
                    ' The summary box appears only for multi-file sessions with at least one
                    ' failure. In the example above it reports 2 of 3. A single failed file has
                    ' already been reported inside the loop.
                    If iCount < oSession.SendFiles.Count AndAlso oSession.SendFiles.Count > 1 AndAlso DisplayErrors Then
                        MessageBox.Show(String.Format(My.Resources.resUIMessages.UPLOAD_PROBLEMS, iCount, oSession.SendFiles.Count), My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            ' Errors while deleting the temporary config file are swallowed, so cleanup never
            ' replaces the method's result or raises an exception of its own.
            Try
                If File.Exists(sCfgFile) Then File.Delete(sCfgFile)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Entry point for COM callers. It keeps the StdFont and builds an equivalent
    ''' System.Drawing.Font from its Name and Size, and the Show methods then apply that font to
    ''' their forms.
    ''' </summary>
    Public Sub SetStdFont(ByVal oInputFont As stdole.StdFont)
        _StandardFont = oInputFont

        ' Only the family and size are carried over, so bold, italic and other StdFont attributes
        ' are not reflected in oFont.
        Dim oFamily As New System.Drawing.FontFamily(_StandardFont.Name)
        oFont = New System.Drawing.Font(oFamily, _StandardFont.Size)
    End Sub

    ''' <summary>
    ''' .NET-only counterpart of SetStdFont that stores the given font unchanged. Nothing resets
    ''' oFont to empty here, so passing Nothing makes later Show calls skip their font setup.
    ''' </summary>
    <ComVisible(False)>
    Public Sub SetFont(ByVal oInputFont As System.Drawing.Font)
        oFont = oInputFont
    End Sub

    ''' <summary>
    ''' Loads a saved configuration into the shared wizard without showing it, so Execute can run
    ''' afterwards. Returns True only when the file loads and CheckOK accepts the result. A file
    ''' that fails to load gives False without any Reset.
    ''' </summary>
    Public Function LoadConfig(ByVal sConfigFile As String) As Boolean
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            ' The form is reused if it already exists, so files added earlier with LoadFiles stay
            ' in the wizard unless the config file replaces them.
            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard
            InheritTheme(fSendWizard, ThemeBackcolor, ThemeHeaderBackcolor, ButtonThemeColor)

            With fSendWizard
                ' The second argument is False here and also in ShowWizard's call; the wizard is
                ' not shown while it loads.
                If .LoadConfig(sConfigFile, False) Then
                    ' Copies the loaded SMTP and FTP values back into this object's settings, so
                    ' later calls to SendEmail or the settings dialogs use what the file
                    ' contained.
                    GetSettings(fSendWizard, SMTPSettings, FTPSettings)

                    If fSendWizard.CheckOK(DisplayErrors, True) Then
                        Return True
                    Else
                        ' A configuration that fails CheckOK is not left half-loaded: Reset clears
                        ' the wizard before False is returned.
                        Reset()
                        Return False
                    End If
                End If
            End With
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Replaces the wizard's file list with the given paths and returns True if at least one path
    ''' was added. Paths are added as given; unlike ShowEmail, this method does not check whether
    ''' the files exist.
    ''' </summary>
    <ComVisible(False)>
    Public Function LoadFiles(ByVal sFileArr As ArrayList) As Boolean
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard
            InheritTheme(fSendWizard, ThemeBackcolor, ThemeHeaderBackcolor, ButtonThemeColor)
            ' The list is emptied first, so each call replaces the previous file selection instead
            ' of adding to it.
            fSendWizard.lstSendFiles.Clear()

            For Each sFile As String In sFileArr
                ' Each path is both the key and the text of its list item, so a path that appears
                ' twice in the input is added only once.
                If Not fSendWizard.lstSendFiles.Items.ContainsKey(sFile) Then
                    fSendWizard.lstSendFiles.Items.Add(sFile, sFile)
                End If
            Next

            Return fSendWizard.lstSendFiles.Items.Count > 0
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' COM-friendly overload that copies the string array into an ArrayList and defers to the
    ''' ArrayList version. An array passed as Nothing makes the For Each throw, and that exception
    ''' is reported here.
    ''' </summary>
    Public Function LoadFiles(ByRef sFileArr() As String) As Boolean
        Try
            Dim alVersion As New ArrayList
            For Each sFile As String In sFileArr
                alVersion.Add(sFile)
            Next

            Return LoadFiles(alVersion)
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Function


    ''' <summary>
    ''' Walks the control tree depth-first and forces left-to-right layout on the control and every
    ''' descendant.
    ''' </summary>
    Private Sub TurnOffRTL(ByRef oControl As Control)
        oControl.RightToLeft = RightToLeft.No
        For Each oChild As Control In oControl.Controls
            TurnOffRTL(oChild)
        Next
    End Sub

#End Region

#Region "Wizard Entrypoints"
    ''' <summary>
    ''' Displays the SMTP Settings Dialog.
    ''' </summary>
    Public Function ShowSMTPSettings() As Boolean
        ' The settings come from SMTPSettings and are written back only when the user confirms
        ' with OK. The shared wizard form is closed in Finally on every path.
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard
            ' Right-to-left layout is switched off on the form itself before the theme and
            ' controls are prepared.
            fSendWizard.RightToLeft = RightToLeft.No
            fSendWizard.RightToLeftLayout = False

            InheritTheme(fSendWizard, ThemeBackcolor, ThemeHeaderBackcolor, ButtonThemeColor)

            ' The same wizard form is narrowed to its email settings page. The first email tab is
            ' hidden, Next and Back are hidden, and the Close and Finish buttons are relabelled as
            ' Cancel and OK.
            fSendWizard.eDisplayType = frmSendWizard.DisplayType.SMTP
            fSendWizard.cmdFinish.ShowSubItems = False
            fSendWizard.chkEmail.Checked = True
            fSendWizard.Text = My.Resources.resUIMessages.EMAIL_SETTINGS_TITLE

            If Not oFont Is Nothing Then
                fSendWizard.Font = oFont
                Dim oFontFamily As New FontFamily(oFont.Name)
                ' The header font is the base font 1.25 points larger and bold; the selected-tab
                ' font is the same size as the base font but bold. For a 9-point font that gives a
                ' 10.25-point header.
                Dim oHeaderFont As New System.Drawing.Font(oFontFamily, oFont.Size + 1.25F, FontStyle.Bold)
                fSendWizard.HeaderLabelFont = oHeaderFont
                oHeaderFont = New System.Drawing.Font(oFontFamily, oFont.Size, FontStyle.Bold)
                fSendWizard.SelectedTabFont = oHeaderFont
            End If

            ' The stored user name and password are decrypted with the same TDes instance and key
            ' parts used in SendEmail, so the user edits them as plain text.
            Dim oTDes As TDes = GetTDes()
            fSendWizard.txtSMTPServer.Text = Me.SMTPSettings.Server
            fSendWizard.updSMTPPort.Value = Me.SMTPSettings.Port
            fSendWizard.txtSMTPUsername.Text = oTDes.Decrypt(Me.SMTPSettings.UserName, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim
            fSendWizard.txtSMTPPassword.Text = oTDes.Decrypt(Me.SMTPSettings.Password, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim

            fSendWizard.updThrottle.Value = Me.SMTPSettings.ThrottleRate
            fSendWizard.chkEnableSSL.Checked = Me.SMTPSettings.EnableSSL
            fSendWizard.chkDefaultCredentials.Checked = Me.SMTPSettings.UseDefaultCredentials
            fSendWizard.chkEmail.Checked = True
            fSendWizard.tabWizard.SelectTab(frmSendWizard.WizardStep.Email)
            fSendWizard.tabEmail.SelectedTabIndex = frmSendWizard.EmailStep.Settings
            fSendWizard.tabEmail.Tabs(0).Visible = False

            fSendWizard.cmdNext.Visible = False
            fSendWizard.cmdBack.Visible = False
            fSendWizard.cmdClose.Text = My.Resources.resUIMessages.CANCEL_BUTTON
            fSendWizard.cmdFinish.Text = My.Resources.resUIMessages.OK_BUTTON

            ' The two buttons trade places. Close moves to Finish's old position, and Finish moves
            ' to its left with a 6-pixel gap. With Finish at Left 400 and Width 75, Close ends at
            ' 400 and Finish at 319.
            fSendWizard.cmdClose.Left = fSendWizard.cmdFinish.Left
            fSendWizard.cmdFinish.Left = fSendWizard.cmdClose.Left - (fSendWizard.cmdFinish.Width + 6)

            If fSendWizard.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The edited values are copied into the existing SMTPSettings object only on OK;
                ' Cancel leaves the stored settings untouched.
                GetSMTPSettings(fSendWizard, Me.SMTPSettings)
                Return True
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            If Not fSendWizard Is Nothing Then
                fSendWizard.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EmailAddress.IsValid and does not require authentication.
    ''' </summary>
    Public Function IsValidEmailAddress(sAddress As String) As Boolean
        Return EmailAddress.IsValid(sAddress)
    End Function

    ''' <summary>
    ''' Checks that the client's executable exists at the folder recorded in the machine's App Paths
    ''' registry entry. Only Outlook is handled; any other value leaves the path empty, and
    ''' File.Exists then returns False.
    ''' </summary>
    Public Function IsClientAvailable(Optional ByVal eClient As EmailClients = EmailClients.Outlook) As Boolean
        Try
            Dim sClientPath As String = String.Empty
            Select Case eClient
                Case EmailClients.Outlook
                    ' The registry view is chosen from the operating system's bitness, so on a
                    ' 64-bit system the 64-bit registry is read even from a 32-bit process.
                    Using oKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, If(Environment.Is64BitOperatingSystem, Microsoft.Win32.RegistryView.Registry64, Microsoft.Win32.RegistryView.Registry32))
                        Using oSubKey As Microsoft.Win32.RegistryKey = oKey.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\OUTLOOK.EXE")
                            ' If the key or its Path value is missing, a NullReferenceException is
                            ' thrown here and caught below, so the result is False.
                            sClientPath = Path.Combine(oSubKey.GetValue("Path").ToString, "Outlook.exe")
                        End Using
                    End Using
            End Select
            Return IO.File.Exists(sClientPath)
        Catch ex As Exception
            ' Every failure, from the registry or the file system, is reported as the client being
            ' unavailable, with no dialog and no event-log entry.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a new message in the desktop client, filled with recipients, subject, HTML body and
    ''' attachments, for the user to review and send. Returns True once the message window is
    ''' displayed, and False for a client other than Outlook or after a caught exception.
    ''' </summary>
    Public Function ShowEmailClient(ByRef sAttachmentArr() As String, Optional ByVal eClient As EmailClients = EmailClients.Outlook, Optional sToEmailList As String = Nothing, Optional sSubject As String = Nothing, Optional sHTMLBody As String = Nothing, Optional bZipFiles As Boolean = False) As Boolean
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            Select Case eClient
                Case EmailClients.Outlook
                    ' Late binding through CreateObject starts or attaches to the client over COM,
                    ' so the item's members are resolved at run time and there is no compile-time
                    ' reference to the client library.
                    Dim oMessage As Object = CreateObject("Outlook.Application").CreateItem(0)
                    oMessage.To = sToEmailList
                    oMessage.Subject = sSubject
                    ' The body format is set before HTMLBody is assigned, so the body text is
                    ' treated as HTML.
                    oMessage.BodyFormat = 2
                    oMessage.HTMLBody = sHTMLBody

                    If bZipFiles Then
                        'This section will zip the files together and attach collectively.
                        'We use this only because Outlook limits the totla size of an email 
                        'and we can get past those limitations by zipping the files together.
                        Dim sFolder As String = GetUniqueFileName(Nothing, Nothing, Nothing)
                        ' Each zipped attachment is written into this uniquely named temporary
                        ' folder, and the whole folder is removed once every attachment has been
                        ' added.
                        If Not IO.Directory.Exists(sFolder) Then IO.Directory.CreateDirectory(sFolder)

                        Dim sZipFile As String
                        Dim oZip As New clsZip
                        For Each sFile As String In sAttachmentArr
                            ' Each file gets its own archive named after it, so "report.pdf"
                            ' becomes "report.pdf.zip". The files are not combined into a single
                            ' archive.
                            sZipFile = IO.Path.Combine(sFolder, IO.Path.GetFileName(sFile) & ".zip")
                            Dim alFiles As New List(Of String)
                            alFiles.Add(sFile)
                            ' An archive is attached only when Zip reports success and the archive
                            ' file exists; a file that fails to zip is left out silently.
                            If oZip.Zip(sZipFile, alFiles, String.Empty) AndAlso File.Exists(sZipFile) Then
                                oMessage.Attachments.Add(sZipFile)
                            End If
                        Next

                        ' The temporary folder is deleted before Display is called, after all of
                        ' its archives have been passed to Attachments.Add.
                        If IO.Directory.Exists(sFolder) Then IO.Directory.Delete(sFolder, True)
                    Else
                        ' Without zipping, files are attached directly, and any path that does not
                        ' exist is skipped without notice.
                        For Each sFile As String In sAttachmentArr
                            If File.Exists(sFile) Then
                                oMessage.Attachments.Add(sFile)
                            End If
                        Next
                    End If

                    oMessage.Display()
                    Return True
            End Select
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds a message from an EmailMessage and sends it straight through the desktop client
    ''' without showing it. Returns True after Send, and False on any caught exception or when the
    ''' client is not Outlook.
    ''' </summary>
    Public Function SendEmailClient(ByVal oEmail As EmailMessage, Optional ByVal eClient As EmailClients = EmailClients.Outlook) As Boolean
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            Select Case eClient
                Case EmailClients.Outlook
                    Dim oMessage As Object = CreateObject("Outlook.Application").CreateItem(0)
                    ' The recipients are joined with semicolons, which the client accepts as its
                    ' separator for several addresses in the To field.
                    oMessage.To = oEmail.ToList.AsString(";")
                    oMessage.Subject = oEmail.Subject
                    oMessage.BodyFormat = 2
                    ' The body is wrapped in minimal html and body tags before it is assigned, so
                    ' plain text from EmailMessage.Body is sent as HTML.
                    oMessage.HTMLBody = "<html><body>" & oEmail.Body & "</body></html>"
                    For I As Integer = 0 To oEmail.Attachments.Count - 1
                        If IO.File.Exists(oEmail.Attachments.Item(I)) Then
                            oMessage.Attachments.Add(oEmail.Attachments.Item(I))
                        End If
                    Next
                    ' Unlike ShowEmailClient, the message is sent immediately and the user never
                    ' sees it.
                    oMessage.Send()
                    Return True
            End Select
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the wizard's email page filled with the given values. On OK it sends the message over
    ''' SMTP through SendEmail and writes the edited values back through the ByRef parameters.
    ''' Returns the result of SendEmail, or False when the dialog is cancelled, no attachments are
    ''' left, or an exception is caught.
    ''' </summary>
    Public Function ShowEmail(ByRef sAttachmentArr() As String, Optional ByRef sToEmailList As String = Nothing, Optional ByRef sFromEmail As String = Nothing, Optional ByRef sSubject As String = Nothing, Optional ByRef sBody As String = Nothing, Optional bZipFiles As Boolean = False, Optional ByRef bSaveSettings As Boolean = False) As Boolean
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard
            InheritTheme(fSendWizard, ThemeBackcolor, ThemeHeaderBackcolor, ButtonThemeColor)

            fSendWizard.eDisplayType = frmSendWizard.DisplayType.Email
            fSendWizard.cmdFinish.ShowSubItems = False
            fSendWizard.chkEmail.Checked = True
            fSendWizard.Text = My.Resources.resUIMessages.EMAIL_MESSAGE_TITLE

            If Not oFont Is Nothing Then
                fSendWizard.Font = oFont
                Dim oFontFamily As New FontFamily(oFont.Name)
                Dim oHeaderFont As New System.Drawing.Font(oFontFamily, oFont.Size + 1.25F, FontStyle.Bold)
                fSendWizard.HeaderLabelFont = oHeaderFont
                oHeaderFont = New System.Drawing.Font(oFontFamily, oFont.Size, FontStyle.Bold)
                fSendWizard.SelectedTabFont = oHeaderFont
            End If

            Dim oTDes As TDes = GetTDes()
            fSendWizard.txtSMTPServer.Text = Me.SMTPSettings.Server
            fSendWizard.updSMTPPort.Value = Me.SMTPSettings.Port
            fSendWizard.txtSMTPUsername.Text = oTDes.Decrypt(Me.SMTPSettings.UserName, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim
            fSendWizard.txtSMTPPassword.Text = oTDes.Decrypt(Me.SMTPSettings.Password, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim
            fSendWizard.updThrottle.Value = Me.SMTPSettings.ThrottleRate
            fSendWizard.chkEnableSSL.Checked = Me.SMTPSettings.EnableSSL
            fSendWizard.chkDefaultCredentials.Checked = Me.SMTPSettings.UseDefaultCredentials

            ' Attachments are added only if the file exists and is not already in the list.
            ' Because the list is not cleared first, files added earlier with LoadFiles stay
            ' alongside these.
            For Each sFile As String In sAttachmentArr
                If Not fSendWizard.lstSendFiles.Items.ContainsKey(sFile) Then
                    If File.Exists(sFile) Then
                        fSendWizard.lstSendFiles.Items.Add(sFile, sFile)
                    End If
                End If
            Next
            fSendWizard.chkZipCompress.Checked = bZipFiles
            fSendWizard.optSingle.Checked = False
            ' DynamicFileList is passed to the form here only; ShowWizard does not copy it onto
            ' the form itself.
            fSendWizard.DynamicFileList = Me.DynamicFileList

            fSendWizard.tabWizard.SelectTab(frmSendWizard.WizardStep.Email)

            fSendWizard.cmdNext.Visible = False
            fSendWizard.cmdBack.Visible = False
            fSendWizard.cmdClose.Text = My.Resources.resUIMessages.CANCEL_BUTTON
            fSendWizard.cmdFinish.Text = My.Resources.resUIMessages.SEND_BUTTON

            fSendWizard.cmdClose.Left = fSendWizard.cmdFinish.Left
            fSendWizard.cmdFinish.Left = fSendWizard.cmdClose.Left - (fSendWizard.cmdFinish.Width + 6)
            fSendWizard.txtFrom.Text = sFromEmail
            fSendWizard.txtTo.Text = sToEmailList
            fSendWizard.txtSubject.Text = sSubject
            fSendWizard.rteBody.RichTextBox.Text = sBody
            ' Called after the text fields are filled, so the form can enable or disable its
            ' buttons according to the values now shown.
            fSendWizard.EnableButtons()

            If fSendWizard.ShowDialog = Windows.Forms.DialogResult.OK Then
                sFromEmail = fSendWizard.txtFrom.Text
                sToEmailList = fSendWizard.txtTo.Text
                sSubject = fSendWizard.txtSubject.Text
                sBody = fSendWizard.rteBody.RichTextBox.Text
                GetSMTPSettings(fSendWizard, Me.SMTPSettings)
                ' Set as soon as the user confirms, before the send is attempted, so a caller can
                ' keep the edited SMTP settings even if sending then fails.
                bSaveSettings = True

                Dim oEmail As EmailMessage = fSendWizard.GetEmailMessage()

                ' Sending is refused when the message ends up with no attachments. Exit Function
                ' returns False, although the ByRef outputs and SMTP settings have already been
                ' updated.
                If oEmail.Attachments.Count = 0 Then
                    MessageBox.Show(My.Resources.resUIMessages.MISSING_SEND_FILES, My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Function
                End If
                Return SendEmail(oEmail)
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            If Not fSendWizard Is Nothing Then
                fSendWizard.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads a template file through LoadEmailTemplateFromFile and returns its body and subject
    ''' through the ByRef parameters. No authentication check is made here.
    ''' </summary>
    Public Function ParseEmailTemplate(ByVal sFileName As String, ByRef sBody As String, ByRef sSubject As String) As Boolean
        Return LoadEmailTemplateFromFile(sFileName, sBody, sSubject)
    End Function

    ''' <summary>
    ''' Lets the user pick or edit an email template, offering one menu entry per distinct merge
    ''' field. Returns True on OK, with the body as RTF, the subject and the template's .xml path in
    ''' the ByRef parameters. On cancel all three outputs are set to empty strings and the result is
    ''' False.
    ''' </summary>
    Public Function ShowEmailTemplates(ByVal sEmailTemplateDirectory As String, ByRef sMergeFieldsArr() As String, Optional ByRef sFileName As String = Nothing, Optional ByRef sBody As String = Nothing, Optional ByRef sSubject As String = Nothing) As Boolean
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            ' A directory that does not exist raises ArgumentException. It is caught below like
            ' any other error, and the function returns False.
            If Not IO.Directory.Exists(sEmailTemplateDirectory) Then
                Throw New ArgumentException()
            End If

            Dim bOK As Boolean = False
            ' This template form is created fresh for every call and disposed at the end, unlike
            ' the shared wizard form.
            Dim oForm As New frmEmailTemplates With {.RightToLeft = RightToLeft.No, .RightToLeftLayout = False}
            InheritTheme(oForm, ThemeBackcolor, ThemeHeaderBackcolor, ButtonThemeColor)

            oForm.EmailTemplateDirectory = sEmailTemplateDirectory
            oForm.LoadFile = sFileName

            SetSpellCheckerProperties(oForm.rteBody.SpellChecker)
            oForm.txtSubject.Text = sSubject
            CType(oForm.cmdInsert, DevComponents.DotNetBar.ButtonX).SubItems.Clear()

            ' Duplicate merge field names are dropped, so {"Name","Name","Date"} yields two menu
            ' entries.
            Dim alMergeFieldChoices As List(Of String) = (From sMergeField In sMergeFieldsArr Select sMergeField).Distinct.ToList
            For Each sMergeField As String In alMergeFieldChoices
                Dim oCmd As New ButtonItem(sMergeField, sMergeField)
                oForm.cmdInsert.SubItems.Add(oCmd)
                ' Each entry's Click event is wired to the form's insert handler, which receives
                ' the entry whose text is the field name.
                AddHandler oCmd.Click, AddressOf oForm.cmdInsertMergeField
            Next

            With oForm
                Dim oResult As DialogResult = .ShowDialog

                If oResult = Windows.Forms.DialogResult.OK Then
                    sBody = .rteBody.RichTextBox.Rtf
                    sSubject = .txtSubject.Text
                    ' The template's file path is rebuilt from the directory and the text of the
                    ' template combo box, so a template named "Welcome" maps to "Welcome.xml"
                    ' inside sEmailTemplateDirectory.
                    sFileName = IO.Path.Combine(sEmailTemplateDirectory, .cboTemplates.Text & ".xml")
                    bOK = True
                Else
                    sBody = String.Empty
                    sSubject = String.Empty
                    sFileName = String.Empty
                End If
            End With

            ' The handlers are removed before Dispose, so the form's insert handler is no longer
            ' referenced by the menu entries.
            For Each othemp As ButtonItem In oForm.cmdInsert.SubItems
                RemoveHandler othemp.Click, AddressOf oForm.cmdInsertMergeField
            Next

            oForm.Dispose()
            Return bOK
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the full interactive wizard and, depending on the action the user picks, saves the
    ''' configuration, executes the transfer, or both. sConfigFile is ByRef: it is cleared when it
    ''' does not name a loadable file, and SaveConfig may change it. Returns True when a save (with
    ''' DisableExecute) or an Execute call succeeds.
    ''' </summary>
    Public Function ShowWizard(Optional ByRef sConfigFile As String = Nothing) As Boolean
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            If fSendWizard Is Nothing Then fSendWizard = New frmSendWizard
            InheritTheme(fSendWizard, ThemeBackcolor, ThemeHeaderBackcolor, ButtonThemeColor)
            fSendWizard.eDisplayType = frmSendWizard.DisplayType.Wizard
            fSendWizard.cmdFinish.ShowSubItems = True

            If Not oFont Is Nothing Then
                fSendWizard.Font = oFont
                Dim oFontFamily As New FontFamily(oFont.Name)
                Dim oHeaderFont As New System.Drawing.Font(oFontFamily, oFont.Size + 1.25F, FontStyle.Bold)
                fSendWizard.HeaderLabelFont = oHeaderFont
                oHeaderFont = New System.Drawing.Font(oFontFamily, oFont.Size, FontStyle.Bold)
                fSendWizard.SelectedTabFont = oHeaderFont
            End If

            ' Defaults from the stored settings are loaded first, so a configuration file loaded
            ' below overrides them.
            LoadWizardDefaults()

            SetSpellCheckerProperties(fSendWizard.rteBody.SpellChecker)

            If ShowFileList Then
                fSendWizard.tabWizard.SelectTab(frmSendWizard.WizardStep.Files)
            Else
                fSendWizard.tabWizard.SelectTab(frmSendWizard.WizardStep.Types)
            End If

            ' File.Exists returns False for Nothing, so calling with no file starts the wizard
            ' from the defaults and leaves sConfigFile as Nothing.
            If File.Exists(sConfigFile) Then
                If Not fSendWizard.LoadConfig(sConfigFile, False) Then
                    sConfigFile = Nothing
                End If
            Else
                sConfigFile = Nothing
            End If

            Dim bShowForm As Boolean
            Dim bShowSave As Boolean

            ' The dialog is shown again while bShowForm is True. Both flags are reset at the start
            ' of each pass, so only the outcome of the current pass decides whether the wizard
            ' reappears. Any dialog result other than OK ends the loop, and the function returns
            ' False.
            Do
                bShowForm = False
                bShowSave = False
                Dim oResult As DialogResult = fSendWizard.ShowDialog

                ' Settings are copied back on every OK, before the action runs, so SMTPSettings
                ' and FTPSettings reflect the wizard even when execution later fails.
                If oResult = Windows.Forms.DialogResult.OK Then
                    GetSettings(fSendWizard, Me.SMTPSettings, Me.FTPSettings)

                    ' With DisableExecute set, OK only saves. A failed save shows the wizard again
                    ' only if SaveConfig sets bShowForm; otherwise the function ends with False.
                    If Me.DisableExecute Then
                        If fSendWizard.SaveConfig(sConfigFile, bShowForm) Then
                            Return True
                        End If
                    Else
                        Select Case fSendWizard.eActionType
                            Case frmSendWizard.ActionType.PromptAndExecute
                                ' For PromptAndExecute the user chooses: Yes saves and then
                                ' executes, No executes without saving, and Cancel returns to the
                                ' wizard.
                                Select Case MessageBox.Show(My.Resources.resUIMessages.SAVE_CONFIG_PROMPT, My.Resources.resUIMessages.SAVE_CONFIG_PROMPT_TITLE, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                                    Case System.Windows.Forms.DialogResult.Yes
                                        ' A failed save re-shows the wizard only when SaveConfig
                                        ' reports through bShowSave that it should; otherwise the
                                        ' loop ends with False.
                                        If fSendWizard.SaveConfig(sConfigFile, bShowSave) Then
                                            Return Execute(True)
                                        ElseIf bShowSave Then
                                            bShowForm = True
                                        End If
                                    Case System.Windows.Forms.DialogResult.No
                                        Return Execute(True)
                                    Case System.Windows.Forms.DialogResult.Cancel
                                        bShowForm = True
                                End Select
                            Case frmSendWizard.ActionType.Execute
                                Return Execute(True)
                            ' Save keeps the wizard open after a successful save and a
                            ' confirmation box. The loop repeats until the user picks an action
                            ' that executes or closes the wizard.
                            Case frmSendWizard.ActionType.Save
                                If fSendWizard.SaveConfig(sConfigFile, bShowForm) Then
                                    MessageBox.Show(My.Resources.resUIMessages.SAVE_CONFIG_SUCCESS, My.Resources.resUIMessages.SAVE_CONFIG_PROMPT_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    bShowForm = True
                                End If
                            Case frmSendWizard.ActionType.SaveAndExecute
                                If fSendWizard.SaveConfig(sConfigFile, bShowSave) Then
                                    Return Execute(True)
                                ElseIf bShowSave Then
                                    bShowForm = True
                                End If
                        End Select
                    End If
                End If
            Loop While bShowForm = True
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            ' Runs on every exit, including a return from inside the loop. It remembers the
            ' folders used in the file dialogs for the next time LoadWizardDefaults sets them, and
            ' then closes the form.
            If Not fSendWizard Is Nothing Then
                DefaultFilesFolder = fSendWizard.ofdWizardFiles.InitialDirectory
                ' Both config dialogs start at DefaultConfigFolder. If the save dialog's folder
                ' still equals it (ignoring case), the open dialog's folder is kept instead. For
                ' example, with a default of C:\Cfg, saving into C:\Jobs makes C:\Jobs the new
                ' default, while only opening from C:\Old makes C:\Old the default.
                If String.Compare(fSendWizard.sfdWizard.InitialDirectory, DefaultConfigFolder, True) = 0 Then
                    DefaultConfigFolder = fSendWizard.ofdWizardConfig.InitialDirectory
                Else
                    DefaultConfigFolder = fSendWizard.sfdWizard.InitialDirectory
                End If
                fSendWizard.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends the wizard's current job, first by email and then by FTP, for whichever channels are
    ''' checked. Returns True only if every enabled channel succeeded. bVerbose chooses between
    ''' message boxes and event-log entries for the checks made here.
    ''' </summary>
    Public Function Execute(Optional bVerbose As Boolean = False) As Boolean
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            Dim bFTPOK As Boolean = False
            Dim bSMTPOK As Boolean = False

            ' Without a wizard form there is nothing to execute: the problem is reported and the
            ' function returns False.
            If fSendWizard Is Nothing Then
                If bVerbose Then
                    MessageBox.Show(My.Resources.resUIMessages.INVALID_FORM, My.Resources.resUIMessages.WIZARD_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    WriteEvent(My.Resources.resUIMessages.INVALID_FORM, EventLogEntryType.Error, 9103)
                End If
                Exit Function
            End If

            ' CheckOK validates the form first; a failure returns False, and any reporting is left
            ' to CheckOK according to bVerbose.
            If Not fSendWizard.CheckOK(bVerbose, True) Then Exit Function

            ' A channel that is not checked counts as successful, so a job with only FTP enabled
            ' depends on SendFTP alone.
            If fSendWizard.chkEmail.Checked Then
                Dim oEmail As EmailMessage = fSendWizard.GetEmailMessage()

                ' An email with no attachments stops the whole run, including the FTP part, and
                ' returns False.
                If oEmail.Attachments.Count = 0 Then
                    If bVerbose Then
                        MessageBox.Show(My.Resources.resUIMessages.MISSING_SEND_FILES, My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        WriteEvent(My.Resources.resUIMessages.MISSING_SEND_FILES, EventLogEntryType.Error, 9101)
                    End If
                    Exit Function
                End If

                ' SendEmail handles its own errors and returns False on failure. Execute then
                ' continues to the FTP step, so a failed email does not prevent the upload.
                bSMTPOK = SendEmail(oEmail)
            Else
                bSMTPOK = True
            End If

            If fSendWizard.chkFTP.Checked Then
                Dim oSession As FTPSession = fSendWizard.GetFTPSession()

                ' An FTP session with no files also ends the run with False; any email has already
                ' been sent by this point.
                If oSession.SendFiles.Count = 0 Then
                    If bVerbose Then
                        MessageBox.Show(My.Resources.resUIMessages.MISSING_SEND_FILES, My.Resources.resUIMessages.NO_SEND_FILES_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        WriteEvent(My.Resources.resUIMessages.MISSING_SEND_FILES, EventLogEntryType.Warning, 9101)
                    End If
                    Exit Function
                End If

                bFTPOK = SendFTP(oSession)
            Else
                bFTPOK = True
            End If

            ' The wizard's temporary folder is removed after both channels have run, whatever
            ' their results; deletion errors are ignored.
            If Not String.IsNullOrEmpty(fSendWizard.sTempFolder) AndAlso IO.Directory.Exists(fSendWizard.sTempFolder) Then
                Try
                    IO.Directory.Delete(fSendWizard.sTempFolder, True)
                Catch ex As Exception
                End Try
            End If

            ' Local files are deleted only when every enabled channel succeeded and the user asked
            ' for it. And is used here on two Booleans, so it gives the same result as AndAlso.
            If bSMTPOK And bFTPOK AndAlso fSendWizard.chkDeleteLocal.Checked Then
                Try
                    ' Each list entry is either an existing file, which is deleted directly, or a
                    ' pattern whose folder exists. A pattern containing * or ? is expanded in its
                    ' folder, and each match is deleted. For example, C:\Out\*.pdf deletes every
                    ' .pdf file in C:\Out.
                    For Each oItem As ListViewItem In fSendWizard.lstSendFiles.Items
                        If File.Exists(oItem.Text) Then
                            File.Delete(oItem.Text)
                        ElseIf Directory.Exists(Path.GetDirectoryName(oItem.Text)) Then
                            If oItem.Text.Contains("*") OrElse oItem.Text.Contains("?") Then
                                For Each sFile As String In Directory.GetFiles(Path.GetDirectoryName(oItem.Text), Path.GetFileName(oItem.Text))
                                    If File.Exists(sFile) Then
                                        File.Delete(sFile)
                                    End If
                                Next
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ' A failure stops the remaining deletions and is reported as a warning. The
                    ' transfer result is kept, so the function still returns True.
                    If bVerbose Then
                        MessageBox.Show(My.Resources.resUIMessages.DELETE_LOCAL_FAILED, My.Resources.resUIMessages.WIZARD_NAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        WriteEvent(My.Resources.resUIMessages.DELETE_LOCAL_FAILED, EventLogEntryType.Warning, 9102)
                    End If
                End Try
            End If

            ' The form is closed only on this normal path; the early Exit Function returns above
            ' leave it as it was.
            fSendWizard.Close()

            Return bSMTPOK And bFTPOK
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Asks the shared wizard to reset itself, if one exists; the settings objects held by this
    ''' class are not touched.
    ''' </summary>
    Public Sub Reset()
        Try
            If Not Me.Authenticated Then
                Throw New Exception(String.Format(My.Resources.resUIMessages.NOT_AUTHENTICATED, Me.AuthenticationStatus))
            End If

            If Not fSendWizard Is Nothing Then
                fSendWizard.Reset()
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies SMTP settings, FTP settings, file-list permissions and remembered folders onto the
    ''' shared wizard. It expects fSendWizard to exist; if it does not, the resulting exception is
    ''' reported through the usual error path. It is also run when the form raises LoadDefaults.
    ''' </summary>
    Public Sub LoadWizardDefaults()
        Try
            ' The SMTP and FTP user names and passwords are decrypted with one TDes instance and
            ' the same key parts used in SendEmail.
            Dim oDecrypt As TDes = GetTDes()
            fSendWizard.txtSMTPServer.Text = Me.SMTPSettings.Server
            fSendWizard.updSMTPPort.Value = Me.SMTPSettings.Port
            fSendWizard.txtSMTPUsername.Text = oDecrypt.Decrypt(Me.SMTPSettings.UserName, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim
            fSendWizard.txtSMTPPassword.Text = oDecrypt.Decrypt(Me.SMTPSettings.Password, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim
            fSendWizard.updThrottle.Value = Me.SMTPSettings.ThrottleRate
            fSendWizard.chkEnableSSL.Checked = Me.SMTPSettings.EnableSSL
            fSendWizard.chkDefaultCredentials.Checked = Me.SMTPSettings.UseDefaultCredentials

            fSendWizard.txtServerAddress.Text = Me.FTPSettings.ServerAddress
            fSendWizard.txtUsername.Text = oDecrypt.Decrypt(Me.FTPSettings.Username, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim
            fSendWizard.txtPassword.Text = oDecrypt.Decrypt(Me.FTPSettings.Password, basPublic.TDES1, basPublic.TDES2, basPublic.TDES3, False).Trim

            ' The stored index is applied only if it lies inside the combo box's range. With two
            ' items, an index of 2 or -1 leaves the current selection unchanged.
            If Me.FTPSettings.TransferType > -1 And Me.FTPSettings.TransferType < fSendWizard.cboTransferType.Items.Count Then
                fSendWizard.cboTransferType.SelectedIndex = Me.FTPSettings.TransferType
            End If
            If Me.FTPSettings.FileExistsAction > -1 And Me.FTPSettings.FileExistsAction < fSendWizard.cboFileExistsAction.Items.Count Then
                fSendWizard.cboFileExistsAction.SelectedIndex = Me.FTPSettings.FileExistsAction
            End If

            fSendWizard.txtTargetDirectory.Text = Me.FTPSettings.TargetDirectory
            ' A MaxFileSize of 0 or less means no limit. The box is unchecked and the up-down
            ' control keeps its previous value.
            fSendWizard.chkUseMaxFileSize.Checked = Me.FTPSettings.MaxFileSize > 0
            If Me.FTPSettings.MaxFileSize > 0 Then
                fSendWizard.updMaxFileSize.Value = Me.FTPSettings.MaxFileSize
            End If
            fSendWizard.updFileLockTimeout.Value = Me.FTPSettings.FileLockTimeOut


            ' The saved FTP site list is handed to the form as a whole, so the wizard can offer
            ' those sites.
            fSendWizard.SetFTPSites(Me.FTPSettings.Sites)


            ' Besides setting the form's own flags, every control that adds, removes or loads
            ' files is enabled or disabled directly, so EnableFileList = False leaves the list
            ' visible but read-only.
            fSendWizard.EnableFileList = Me.EnableFileList
            fSendWizard.ShowFileList = Me.ShowFileList
            fSendWizard.lstSendFiles.Enabled = Me.EnableFileList
            fSendWizard.cmdAddFile.Enabled = Me.EnableFileList
            fSendWizard.cmdRemoveFile.Enabled = Me.EnableFileList

            fSendWizard.gpbSendFiles.Enabled = EnableFileList
            fSendWizard.gpbLoad.Enabled = EnableFileList
            fSendWizard.txtLoad.Enabled = EnableFileList
            fSendWizard.gpbPattern.Enabled = EnableFileList
            fSendWizard.txtPatternFilter.Enabled = EnableFileList
            fSendWizard.txtPatternFolder.Enabled = EnableFileList
            fSendWizard.lblPatternFilter.Enabled = EnableFileList
            fSendWizard.cmdPatternFolder.Enabled = EnableFileList
            fSendWizard.cmdAddPattern.Enabled = EnableFileList


            ' Both config dialogs start in DefaultConfigFolder. ShowWizard compares the save
            ' dialog's folder with this value afterwards to see which dialog was used.
            fSendWizard.ofdWizardConfig.InitialDirectory = DefaultConfigFolder
            fSendWizard.sfdWizard.InitialDirectory = DefaultConfigFolder
            fSendWizard.ofdWizardFiles.InitialDirectory = DefaultFilesFolder

            ' When FTP sites are shown, the settings panel is placed 12 pixels below the sites
            ' panel. With the sites panel at Top 10 and Height 100, the settings panel moves to
            ' 122. Otherwise it takes the sites panel's Top, and the sites panel is disabled.
            fSendWizard.gpnFTPSettings.Top = IIf(Me.FTPSettings.ShowFTPSites, fSendWizard.gpnFTPSites.Top + fSendWizard.gpnFTPSites.Height + 12, fSendWizard.gpnFTPSites.Top)
            fSendWizard.gpnFTPSites.Enabled = Me.FTPSettings.ShowFTPSites

            ' Called last, so button states reflect all the values loaded above.
            fSendWizard.EnableButtons()
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub
    
#End Region


#Region "Send Email Basics"

    ''' <summary>
    ''' Each constructor gives My.Settings.HelpID a new, empty Collection. Because My.Settings is
    ''' shared by the application, help IDs set through an earlier instance are lost when another
    ''' Sender is created.
    ''' </summary>
    Public Sub New()

        My.Settings.HelpID = New Microsoft.VisualBasic.Collection

    End Sub

    Public Sub New(ByVal sFileArr() As String)

        My.Settings.HelpID = New Microsoft.VisualBasic.Collection

        ' The file list is loaded immediately with the given paths, through the same LoadFiles
        ' path that callers use directly.
        LoadFiles(sFileArr)

    End Sub

    Public Sub New(ByVal sFileArr As ArrayList)

        My.Settings.HelpID = New Microsoft.VisualBasic.Collection

        LoadFiles(sFileArr)

    End Sub

#End Region

    ''' <summary>
    ''' Raised by the wizard form when it asks for its defaults. It reloads them from this object's
    ''' current settings.
    ''' </summary>
    Private Sub fSendWizard_LoadDefaults() Handles fSendWizard.LoadDefaults
        LoadWizardDefaults()
    End Sub

    ''' <summary>
    ''' Configures a spell-check dialog and its CheckerEngine from SpellSettings. Each option is set
    ''' on both objects so that they agree. Used for the wizard's body editor in ShowWizard and the
    ''' template editor in ShowEmailTemplates.
    ''' </summary>
    Friend Sub SetSpellCheckerProperties(ByRef oSpellChecker As RapidSpellDialog)
        Try
            SyncLock oSemaphore
                oSpellChecker.BackColor = System.Drawing.Color.WhiteSmoke
                oSpellChecker.LanguageParser = Me.SpellSettings.LanguageParser
                oSpellChecker.CheckerEngine.LanguageParser = Me.SpellSettings.LanguageParser

                ' A configured dictionary path that does not exist is replaced in SpellSettings
                ' itself with the default file next to the application, so later calls and callers
                ' see the fallback path.
                If Not IO.File.Exists(Me.SpellSettings.MainDictionary) Then Me.SpellSettings.MainDictionary = IO.Path.Combine(My.Application.Info.DirectoryPath, "US-English.dict")
                If Not IO.File.Exists(Me.SpellSettings.CustomDictionary) Then Me.SpellSettings.CustomDictionary = IO.Path.Combine(My.Application.Info.DirectoryPath, "Custom.dict")

                ' The main dictionary is assigned only if the file exists, even after the
                ' fallback. Otherwise the dialog keeps its current DictFilePath, and the engine
                ' copies that value on the next line.
                If IO.File.Exists(Me.SpellSettings.MainDictionary) Then
                    oSpellChecker.DictFilePath = Me.SpellSettings.MainDictionary
                End If
                oSpellChecker.CheckerEngine.DictFilePath = oSpellChecker.DictFilePath
                oSpellChecker.UserDictionaryFile = Me.SpellSettings.CustomDictionary
                oSpellChecker.CheckerEngine.SetUserDictionary(oSpellChecker.UserDictionaryFile)
                oSpellChecker.CheckCompoundWords = Me.SpellSettings.CheckCompoundWords
                oSpellChecker.CheckerEngine.CheckCompoundWords = Me.SpellSettings.CheckCompoundWords
                oSpellChecker.LookIntoHyphenatedText = Me.SpellSettings.CheckHyphenatedWords
                oSpellChecker.CheckerEngine.LookIntoHyphenatedText = Me.SpellSettings.CheckHyphenatedWords
                oSpellChecker.IgnoreCapitalizedWords = Me.SpellSettings.IgnoreWordsInUppercase
                oSpellChecker.CheckerEngine.SetIgnoreCapitalizedWords(Me.SpellSettings.IgnoreWordsInUppercase)
                oSpellChecker.IgnoreURLsAndEmailAddresses = Me.SpellSettings.IgnoreURLsAndEmailAddresses
                oSpellChecker.CheckerEngine.IgnoreURLsAndEmailAddresses = Me.SpellSettings.IgnoreURLsAndEmailAddresses
                oSpellChecker.IgnoreWordsWithDigits = Me.SpellSettings.IgnoreWordsWithDigits
                oSpellChecker.CheckerEngine.IgnoreWordsWithDigits = Me.SpellSettings.IgnoreWordsWithDigits
                ' The setting stores an exclusion, so it is inverted: ExcludeCustomInSuggestions =
                ' True means the user dictionary is left out of suggestions.
                oSpellChecker.IncludeUserDictionaryInSuggestions = Not Me.SpellSettings.ExcludeCustomInSuggestions
                oSpellChecker.CheckerEngine.SetIncludeUserDictionaryInSuggestions(Not Me.SpellSettings.ExcludeCustomInSuggestions)
            End SyncLock
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Serialises the message to FileName with WriteToBinaryFile. LoadEmailMessageFromFile reads
    ''' such a file back into an EmailMessage.
    ''' </summary>
    Public Sub SaveEmailMessageToFile(Message As EmailMessage, FileName As String)
        WriteToBinaryFile(Of EmailMessage)(FileName, Message, False)
    End Sub

    ''' <summary>
    ''' Reverses SaveEmailMessageToFile by reading the file with ReadFromBinaryFile. No
    ''' authentication check or error handling is done here, so exceptions reach the caller.
    ''' </summary>
    Public Function LoadEmailMessageFromFile(FileName As String) As EmailMessage
        Return ReadFromBinaryFile(Of EmailMessage)(FileName)
    End Function

End Class
