Imports System.Reflection

''' <summary>
''' 034: a saved send configuration is executed against a local SMTP server (Debian's python3-aiosmtpd)
''' and a local FTP server (python3-pyftpdlib), both started here on 127.0.0.1. Each test begins behind
''' the licence check: it sets the state a passed Sender.Authenticate and TDes.Authenticate leave.
''' </summary>
Public Class SenderTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "send-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Every server process started is kept so that Dispose can stop the ones still running.
    ''' </summary>
    Private ReadOnly _servers As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_dir, "ftproot"))
        Directory.CreateDirectory(Path.Combine(_dir, "files"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In _servers
            ' Only processes still running are killed. The folder holding the maildir, the FTP
            ' root and the sent files is then removed.
            If Not p.HasExited Then p.Kill()
        Next
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>aiosmtpd keeps every message it receives in the maildir "mail".</summary>
    Private Function StartSmtp() As Integer
        ' The FTP helper's free-port lookup also supplies the SMTP port.
        Dim port As Integer = LocalFtpServer.FreePort()
        ' The Mailbox handler writes each received message into the maildir under "mail". The
        ' tests read it from mail/new.
        _servers.Add(LocalFtpServer.StartPython("-m aiosmtpd -n -l 127.0.0.1:" & port & " -c aiosmtpd.handlers.Mailbox " & Path.Combine(_dir, "mail"), port))
        Return port
    End Function

    Private Function StartFtp() As Integer
        Dim server As LocalFtpServer = LocalFtpServer.Start(Path.Combine(_dir, "ftproot"))
        ' The process is kept for Dispose, and the port is returned for the config.
        _servers.Add(server.Process)
        Return server.Port
    End Function

    ''' <summary>A Sender past its licence check, as Authenticate leaves it when the licence library accepts.</summary>
    Private Shared Function AuthenticatedSender() As Sender
        Dim oSender As New Sender With {.DisplayErrors = False}
        ' The private _Authenticated field is set directly on the Sender, as a passed Authenticate
        ' would leave it.
        GetType(Sender).GetField("_Authenticated", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oSender, True)
        ' The TDes object comes from the non-public shared GetTDes of modUtils. It gets its own
        ' _Authenticated flag set too.
        Dim oTDes As Object = GetType(Sender).Assembly.GetType("Zalbevio.Transport.modUtils").
            GetMethod("GetTDes", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        oTDes.GetType().GetField("_Authenticated", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oTDes, True)
        Return oSender
    End Function

    ''' <summary>
    ''' WriteConfig writes two small CSV files and a SendConfig that zips both into one encrypted
    ''' results.zip, mails it and uploads it. deleteLocal decides whether the sources are removed
    ''' afterwards.
    ''' </summary>
    Private Function WriteConfig(ByVal smtpPort As Integer, ByVal ftpPort As Integer, ByVal deleteLocal As Boolean) As String
        Dim a As String = Path.Combine(_dir, "files", "scores.csv")
        Dim b As String = Path.Combine(_dir, "files", "names.csv")
        File.WriteAllText(a, "id,score" & vbLf & "1,17" & vbLf)
        File.WriteAllText(b, "id,name" & vbLf & "1,Ann" & vbLf)
        ' SingleZipFileName "results" yields the results.zip checked later. TargetDirectory is
        ' empty, so the upload lands in the FTP root. The email body is RTF.
        Dim config As New XElement("SendConfig",
            New XElement("SendFiles", New XAttribute("ZipCompress", True), New XAttribute("SingleZipFile", True),
                New XAttribute("SingleZipFileName", "results"), New XAttribute("ZipEncrypt", True),
                New XAttribute("ZipPassword", "pa55word"), New XAttribute("DeleteLocalFiles", deleteLocal),
                New XElement("SendFile", a), New XElement("SendFile", b)),
            New XElement("EmailSettings", New XAttribute("Active", True),
                New XElement("EmailToList", "teacher@example.org"), New XElement("EmailFrom", "remark@example.org"),
                New XElement("EmailSubject", "Scores"), New XElement("EmailBody", "{\rtf1\ansi Scores attached.\par}"),
                New XElement("SMTPSettings", New XAttribute("Server", "127.0.0.1"), New XAttribute("Port", smtpPort),
                    New XAttribute("SSL", False), New XAttribute("UseDefaultCredentials", False), New XAttribute("ThrottleRate", 0))),
            New XElement("FTPSettings", New XAttribute("Active", True), New XAttribute("ServerAddress", "127.0.0.1:" & ftpPort),
                New XAttribute("TargetDirectory", ""), New XAttribute("UserName", "tester"), New XAttribute("Password", "secret"),
                New XAttribute("TransferType", 0), New XAttribute("FileExists", 0), New XAttribute("FileLockTimeout", 5)))
        Dim sFile As String = Path.Combine(_dir, "send.xml")
        config.Save(sFile)
        Return sFile
    End Function

    <Fact>
    Public Sub ExecuteZipsMailsAndUploadsThenDeletes()
        Dim smtpPort As Integer = StartSmtp()
        Dim ftpPort As Integer = StartFtp()
        Dim oSender As Sender = AuthenticatedSender()

        Assert.True(oSender.LoadConfig(WriteConfig(smtpPort, ftpPort, True)))
        ' Execute returns True here. FailedSendKeepsLocalFiles shows it returns False when sending
        ' fails.
        Assert.True(oSender.Execute(False))

        Dim uploaded As String = Path.Combine(_dir, "ftproot", "results.zip")
        Assert.True(File.Exists(uploaded))
        ' The one archive holds both CSV files. Extracting without the password throws, while
        ' extracting with it gives the original rows.
        Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(uploaded)
            Assert.Equal(2, zip.Count)
            Dim entry As Ionic.Zip.ZipEntry = zip.First(Function(e) e.FileName.EndsWith("scores.csv"))
            Assert.True(entry.UsesEncryption)
            Assert.ThrowsAny(Of Exception)(Sub() entry.Extract(New MemoryStream()))
            Using ms As New MemoryStream()
                entry.ExtractWithPassword(ms, "pa55word")
                Assert.Contains("1,17", Text.Encoding.ASCII.GetString(ms.ToArray()))
            End Using
        End Using

        ' The maildir keeps each new message as one file under "new". Exactly one message means
        ' one email for both files.
        Dim mails As String() = Directory.GetFiles(Path.Combine(_dir, "mail", "new"))
        Assert.Single(mails)
        Dim mail As String = File.ReadAllText(mails(0))
        Assert.Contains("Subject: Scores", mail)
        Assert.Contains("teacher@example.org", mail)
        ' The attachment name, results.zip, appears in the raw message.
        Assert.Contains("results.zip", mail)

        ' With DeleteLocalFiles on and a successful send, the source file is gone.
        Assert.False(File.Exists(Path.Combine(_dir, "files", "scores.csv")))
    End Sub

    <Fact>
    Public Sub SeparateZipsOfSameNamedFilesAreAllUploaded()
        ' Two files named scores.csv in different folders, each sent in a zip of its own.
        Dim sConfig As String = WriteConfig(LocalFtpServer.FreePort(), StartFtp(), False)
        Dim sOther As String = Path.Combine(_dir, "files", "other", "scores.csv")
        Directory.CreateDirectory(Path.GetDirectoryName(sOther))
        File.WriteAllText(sOther, "id,score" & vbLf & "2,9" & vbLf)
        Dim config As XElement = XElement.Load(sConfig)
        ' With SingleZipFile off, each file gets a zip of its own.
        config.Element("SendFiles").SetAttributeValue("SingleZipFile", False)
        ' The second source becomes another scores.csv in a subfolder. Both zips start with the
        ' same name, so the uploads must not overwrite each other: the pattern scores.csv*.zip
        ' must match two files.
        config.Element("SendFiles").Elements("SendFile").Last().Value = sOther
        config.Element("EmailSettings").SetAttributeValue("Active", False)
        config.Save(sConfig)

        Dim oSender As Sender = AuthenticatedSender()
        Assert.True(oSender.LoadConfig(sConfig))
        Assert.True(oSender.Execute(False))
        Assert.Equal(2, Directory.GetFiles(Path.Combine(_dir, "ftproot"), "scores.csv*.zip").Length)
    End Sub

    <Fact>
    Public Sub FailedSendKeepsLocalFiles()
        ' Nothing listens on these ports: the email and the upload fail, and the files stay.
        Dim oSender As Sender = AuthenticatedSender()
        ' Both ports come from the free-port lookup with no server started on them.
        Assert.True(oSender.LoadConfig(WriteConfig(LocalFtpServer.FreePort(), LocalFtpServer.FreePort(), True)))
        Assert.False(oSender.Execute(False))
        ' The send failed, so DeleteLocalFiles True does not remove the sources.
        Assert.True(File.Exists(Path.Combine(_dir, "files", "scores.csv")))
    End Sub

    <Fact>
    Public Sub MergeFieldFillsTemplateAndParsesBack()
        ' The template editor without its modal loop: the merge-field handler ShowEmailTemplates wires
        ' to each field button, then the editor's Save, then ParseEmailTemplate.
        Using oForm As New frmEmailTemplates With {.EmailTemplateDirectory = _dir, .DialogMode = frmEmailTemplates.DialogModes.Create}
            oForm.Show()
            ' Controls.Find with True searches nested controls too; the first match is taken.
            Dim rte As Zalbevio.Remark.Editors.RichText.RichTextEditor = oForm.Controls.Find("rteBody", True)(0)
            rte.RichTextBox.Text = "Dear "
            ' The caret sits just after "Dear ", so the field is inserted at the end.
            rte.RichTextBox.SelectionStart = 5
            ' The handler is invoked as a click on a button whose name and text are "FirstName".
            GetType(frmEmailTemplates).GetMethod("cmdInsertMergeField", BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(oForm, {New DevComponents.DotNetBar.ButtonItem("FirstName", "FirstName"), EventArgs.Empty})
            ' The template name gives the saved file's name: Welcome.xml in the template
            ' directory.
            oForm.Controls.Find("txtName", True)(0).Text = "Welcome"
            oForm.Controls.Find("txtSubject", True)(0).Text = "Your scores"
            ' Clicking cmdUpdate runs the editor's Save.
            CType(oForm.Controls.Find("cmdUpdate", True)(0), Button).PerformClick()
        End Using

        Dim sBody As String = Nothing, sSubject As String = Nothing
        ' ParseEmailTemplate hands back the RTF body and the subject through its ByRef arguments.
        Assert.True(AuthenticatedSender().ParseEmailTemplate(Path.Combine(_dir, "Welcome.xml"), sBody, sSubject))
        Assert.Equal("Your scores", sSubject)
        Dim rtb As New RichTextBox With {.Rtf = sBody}
        ' The field is stored as [+FirstName+]. TrimEnd drops the trailing line break that
        ' RichTextBox adds to the text.
        Assert.Equal("Dear [+FirstName+]", rtb.Text.TrimEnd())
    End Sub

    <Fact>
    Public Sub MailClientMessageHoldsZippedAttachments()
        ' The mail client's stand-in writes the message it is shown into REMARK_MAIL_FOLDER.
        Environment.SetEnvironmentVariable("REMARK_MAIL_FOLDER", Path.Combine(_dir, "outbox"))
        Dim sFile As String = Path.Combine(_dir, "files", "scores.csv")
        File.WriteAllText(sFile, "id,score" & vbLf & "1,17" & vbLf)
        ' The recipients are separated by a semicolon. The last argument True has the attachment
        ' zipped, which gives scores.csv.zip.
        Assert.True(AuthenticatedSender().ShowEmailClient({sFile}, Sender.EmailClients.Outlook, "teacher@example.org;head@example.org", "Scores", "<p>Attached.</p>", True))
        Environment.SetEnvironmentVariable("REMARK_MAIL_FOLDER", Nothing)

        Dim mail As String = File.ReadAllText(Directory.GetFiles(Path.Combine(_dir, "outbox"), "*.eml").Single())
        ' The semicolon list comes out in the To header separated by commas.
        Assert.Contains("To: teacher@example.org, head@example.org", mail)
        Assert.Contains("Subject: Scores", mail)
        Assert.Contains("<p>Attached.</p>", mail)
        ' The search starts at the zip attachment's header, not at the HTML part.
        Dim part As String = mail.Substring(mail.IndexOf("filename=""scores.csv.zip""", StringComparison.Ordinal))
        ' The part body begins after the first blank line and ends at the next "-", where the MIME
        ' boundary starts. The base64 alphabet has no "-", so the cut falls exactly there.
        Dim data As Byte() = Convert.FromBase64String(part.Split({vbCrLf & vbCrLf}, 2, StringSplitOptions.None)(1).Split("-"c)(0))
        Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(New MemoryStream(data)), ms As New MemoryStream()
            ' This zip has no password, so a plain Extract works.
            zip("scores.csv").Extract(ms)
            Assert.Contains("1,17", Text.Encoding.ASCII.GetString(ms.ToArray()))
        End Using
    End Sub

    <Fact>
    Public Sub NotAuthenticatedSendsNothing()
        Dim smtpPort As Integer = StartSmtp()
        Dim oSender As New Sender With {.DisplayErrors = False}
        ' These values do not pass the licence check, so the Sender stays locked.
        Assert.False(oSender.Authenticate("serial", "code"))
        Dim message As New EmailMessage()
        message.ToList.Add(New EmailAddress("teacher@example.org"))
        oSender.SMTPSettings.Server = "127.0.0.1"
        oSender.SMTPSettings.Port = smtpPort
        ' A locked Sender refuses to send even with a live SMTP server configured.
        Assert.False(oSender.SendEmail(message))
        Assert.False(Directory.Exists(Path.Combine(_dir, "mail", "new")) AndAlso Directory.GetFiles(Path.Combine(_dir, "mail", "new")).Length > 0)
    End Sub

End Class
