''' <summary>
''' The FTP utility settings dialog (059's FTPUtilityConfigForm, which opens 057's form), created
''' and called as the main program does: Authenticate, then ShowDialog.
''' </summary>
Module FtpUtilityCommands

    Sub Register()
        Add("ftp-utility-settings", Function(a)
                                        Dim oConfig As New WelveVio.FTPUtilityConfigForm
                                        If Not oConfig.Authenticate(Program.Serial, Program.Code) Then
                                            Console.WriteLine("Not authenticated: " & oConfig.AuthenticationStatus)
                                            Return 1
                                        End If
                                        oConfig.ShowDialog()
                                        Console.WriteLine("Settings dialog closed.")
                                        Return 0
                                    End Function)
    End Sub

End Module
