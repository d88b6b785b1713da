''' <summary>
''' 034 (with 033): the send component. Each command creates Zalbevio.Transport.Sender as the main program
''' does and calls Authenticate with --serial/--code; while the licence library refuses, a job ends there.
''' send-template-parse and ftp-test run without it, as the code does.
''' </summary>
Module SendCommands

    ''' <summary>A Sender that reports errors to the event log, not in dialogs, after Authenticate.</summary>
    Private Function NewSender() As Zalbevio.Transport.Sender
        Dim oSender As New Zalbevio.Transport.Sender With {.DisplayErrors = False}
        If Not oSender.Authenticate(Program.Serial, Program.Code) Then Console.WriteLine("Not authenticated: " & oSender.AuthenticationStatus)
        Return oSender
    End Function

    Private Function Report(ok As Boolean, what As String) As Integer
        Console.WriteLine(what & ": " & If(ok, "done", "failed"))
        Return If(ok, 0, 1)
    End Function

    Sub Register()
        ' send-execute <config.xml>: zips, emails and uploads as the saved configuration says.
        Add("send-execute", Function(a)
                                Dim oSender = NewSender()
                                Return Report(oSender.LoadConfig(a(0)) AndAlso oSender.Execute(False), "Execute " & a(0))
                            End Function)
        ' send-email <smtp-server> <port> <from> <to> <subject> [attachment]
        Add("send-email", Function(a)
                              Dim oSender = NewSender()
                              oSender.SMTPSettings.Server = a(0)
                              oSender.SMTPSettings.Port = CInt(a(1))
                              Dim oMessage As New Zalbevio.Transport.EmailMessage With {.From = New Zalbevio.Transport.EmailAddress(a(2)), .Subject = a(4), .Body = a(4)}
                              oMessage.ToList.Add(New Zalbevio.Transport.EmailAddress(a(3)))
                              If a.Length > 5 Then oMessage.Attachments.Add(a(5))
                              Return Report(oSender.SendEmail(oMessage), "Email to " & a(3))
                          End Function)
        ' send-email-window <to> <from> <subject> <body> [zip] <file>...: the email window, which sends through the SMTP settings.
        Add("send-email-window", Function(a)
                                     Dim bZip As Boolean = a.Length > 4 AndAlso a(4) = "zip"
                                     Return Report(NewSender().ShowEmail(a.Skip(If(bZip, 5, 4)).ToArray(), a(0), a(1), a(2), a(3), bZip), "Email to " & a(0))
                                 End Function)
        ' send-client-show <to> <subject> <html body> [zip] <file>...: the message opened in the mail client.
        Add("send-client-show", Function(a)
                                    Dim bZip As Boolean = a.Length > 3 AndAlso a(3) = "zip"
                                    Return Report(NewSender().ShowEmailClient(a.Skip(If(bZip, 4, 3)).ToArray(), Zalbevio.Transport.Sender.EmailClients.Outlook, a(0), a(1), a(2), bZip), "Mail client to " & a(0))
                                End Function)
        ' send-client-send <to> <subject> <body> <file>...: the message sent through the mail client; to is ";"-separated.
        Add("send-client-send", Function(a)
                                    Dim oMessage As New Zalbevio.Transport.EmailMessage With {.Subject = a(1), .Body = a(2)}
                                    For Each sTo In a(0).Split(";"c)
                                        oMessage.ToList.Add(New Zalbevio.Transport.EmailAddress(sTo))
                                    Next
                                    For Each sFile In a.Skip(3)
                                        oMessage.Attachments.Add(sFile)
                                    Next
                                    Return Report(NewSender().SendEmailClient(oMessage), "Mail client to " & a(0))
                                End Function)
        ' send-ftp <server[:port]> <user> <password> <file>...
        Add("send-ftp", Function(a)
                            Dim oSender = NewSender()
                            Dim oSession As New Zalbevio.Transport.FTPSession With {.ServerAddress = a(0), .Username = a(1), .Password = a(2), .TargetDirectory = "", .FileLockTimeOut = 5}
                            For Each sFile In a.Skip(3)
                                oSession.SendFiles.Add(sFile)
                            Next
                            Return Report(oSender.SendFTP(oSession), "Upload to " & a(0))
                        End Function)
        ' send-template-parse <template.xml>: prints the template's subject and body.
        Add("send-template-parse", Function(a)
                                       Dim sBody As String = Nothing, sSubject As String = Nothing
                                       Dim ok = New Zalbevio.Transport.Sender().ParseEmailTemplate(a(0), sBody, sSubject)
                                       Console.WriteLine("Subject: " & sSubject)
                                       Console.WriteLine(sBody)
                                       Return If(ok, 0, 1)
                                   End Function)
        ' send-templates <folder> <merge field>...: the email template editor (a dialog).
        Add("send-templates", Function(a)
                                  Dim sFile As String = Nothing, sBody As String = Nothing, sSubject As String = Nothing
                                  Return Report(NewSender().ShowEmailTemplates(a(0), a.Skip(1).ToArray(), sFile, sBody, sSubject), "Template " & sFile)
                              End Function)
        ' send-wizard [config.xml]: the send-files wizard (a dialog); its Save writes a configuration.
        Add("send-wizard", Function(a)
                               Dim sConfig As String = If(a.Length > 0, a(0), Nothing)
                               Return Report(NewSender().ShowWizard(sConfig), "Wizard " & sConfig)
                           End Function)
        ' send-smtp-settings: the SMTP settings dialog.
        Add("send-smtp-settings", Function(a) Report(NewSender().ShowSMTPSettings(), "SMTP settings"))
        ' ftp-test <FTPUtilityConfig.xml> <site id>: 033 tests connecting, writing and deleting on the site.
        Add("ftp-test", Function(a)
                            Dim oController As New Zalbevio.Remark.Transport.FTPController()
                            oController.ReadConfigFile(a(0), a(1))
                            oController.TestConnection(False)
                            If oController.ConnectivityOK Then oController.TestConnection(True)
                            Console.WriteLine("Connect: " & oController.ConnectivityStatus)
                            Console.WriteLine("Write: " & oController.WritePermissionsStatus)
                            Console.WriteLine("Delete: " & oController.DeletePermissionsStatus)
                            Return If(oController.ConnectivityOK, 0, 1)
                        End Function)
    End Sub

End Module
