''' <summary>
''' 033: the settings file FTPConfigManager writes is the one FTPController reads, and an upload
''' goes to a local FTP server (Debian's python3-pyftpdlib on 127.0.0.1, started here).
''' </summary>
Public Class FTPConfigManagerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test has its own folder under the temp path, and Dispose removes it with everything in
    ''' it.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "ftpcfg-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Only the upload test starts a server, so in the other tests this stays Nothing; that is why
    ''' Dispose uses ?.
    ''' </summary>
    Private _server As LocalFtpServer

    Public Sub New()
        ' "root" is the directory the local FTP server serves. Uploaded files are checked there.
        Directory.CreateDirectory(Path.Combine(_dir, "root"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server?.Dispose()
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' WriteSite writes a fresh config file holding one site and returns that site's generated ID.
    ''' Every reader in these tests is given this ID.
    ''' </summary>
    Private Function WriteSite(ByVal server As String, ByVal action As FTPConfigManager.FileExistsAct) As String
        Dim file As String = Path.Combine(_dir, "FTPUtilityConfig.xml")
        Dim manager As New FTPConfigManager With {.ServerAddress = server, .Username = "tester", .Password = "secret",
            .FileExistsAction = action, .FileLockTimeOut = 5, .Description = "Local"}
        Assert.True(manager.CreateBlankXMLFile(file, "Config", True))
        ' ThrowErrors in the file makes controller failures surface as exceptions;
        ' UnreachableServerIsReported relies on this.
        Assert.True(manager.UpdateConfigFlag(file, "ThrowErrors", True))
        Assert.True(manager.CreateNewSite(file), manager.ErrorMessage)
        Return manager.SiteID
    End Function

    <Fact>
    Public Sub SiteIsReadBackWithDecryptedCredentials()
        Dim siteId As String = WriteSite("127.0.0.1:2121", FTPConfigManager.FileExistsAct.DoNotUpload)
        Dim file As String = Path.Combine(_dir, "FTPUtilityConfig.xml")
        Dim text As String = IO.File.ReadAllText(file)
        ' The password must not be written as plain text. The file carries an EncryptedData
        ' element instead, which reading back decrypts.
        Assert.DoesNotContain("secret", text)
        Assert.Contains("EncryptedData", text)

        Dim read As New FTPConfigManager(file, siteId)
        Assert.True(read.ConfigOK, read.ErrorMessage)
        Assert.Equal("tester", read.Username)
        Assert.Equal("secret", read.Password)
        Assert.Equal("127.0.0.1:2121", read.ServerAddress)
        Assert.Equal(FTPConfigManager.FileExistsAct.DoNotUpload, read.FileExistsAction)
        Assert.True(read.ThrowErrors)

        ' An unknown site ID leaves ConfigOK False rather than throwing.
        Assert.False(New FTPConfigManager(file, "no-such-site").ConfigOK)
        Assert.True(read.DeleteSite(file, siteId))
        ' After DeleteSite, the same ID no longer loads.
        Assert.False(New FTPConfigManager(file, siteId).ConfigOK)
    End Sub

    <Fact>
    Public Sub UploadGoesToServerAndExistingFileFollowsAction()
        ' The server picks its own port, which goes into the site's address below.
        _server = LocalFtpServer.Start(Path.Combine(_dir, "root"))
        Dim port As Integer = _server.Port
        Dim siteId As String = WriteSite("127.0.0.1:" & port, FTPConfigManager.FileExistsAct.DoNotUpload)
        Dim local As String = Path.Combine(_dir, "report.txt")
        IO.File.WriteAllText(local, "first")

        Dim controller As New FTPController()
        controller.ReadConfigFile(Path.Combine(_dir, "FTPUtilityConfig.xml"), siteId)
        Assert.True(controller.ConfigOK)
        controller.UploadFile(local, True)
        Assert.True(controller.TransferOK)
        ' The upload lands in the served root under the local file's name.
        Assert.Equal("first", IO.File.ReadAllText(Path.Combine(_dir, "root", "report.txt")))

        ' DoNotUpload: the copy on the server stays, and the skip counts as done.
        IO.File.WriteAllText(local, "second")
        controller.UploadFile(local, True)
        Assert.True(controller.TransferOK)
        Assert.Equal("first", IO.File.ReadAllText(Path.Combine(_dir, "root", "report.txt")))
    End Sub

    <Fact>
    Public Sub UnreachableServerIsReported()
        ' Nothing listens on port 1, so the connection fails. The Overwrite action plays no part.
        Dim siteId As String = WriteSite("127.0.0.1:1", FTPConfigManager.FileExistsAct.Overwrite)
        Dim controller As New FTPController()
        controller.ReadConfigFile(Path.Combine(_dir, "FTPUtilityConfig.xml"), siteId)
        ' The site's ThrowErrors flag is on, so the failure comes back as an exception.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() controller.TestConnection(False))
        Assert.Contains("Test connection error", ex.Message)
        ' A failed test connection also leaves ConnectivityOK False.
        Assert.False(controller.ConnectivityOK)
    End Sub

    <Fact>
    Public Sub AFailedUploadIsCountedForARetry()
        Dim file As String = Path.Combine(_dir, "FTPUtilityConfig.xml")
        ' No ThrowErrors flag is set here, unlike WriteSite, so the failed upload is reported
        ' through TransferOK. UseRetries is on, so the failure is counted for a retry.
        Dim manager As New FTPConfigManager With {.ServerAddress = "127.0.0.1:1", .Username = "tester", .Password = "secret", .FileLockTimeOut = 5, .UseRetries = True}
        Assert.True(manager.CreateBlankXMLFile(file, "Config", True))
        Assert.True(manager.CreateNewSite(file), manager.ErrorMessage)
        Dim local As String = Path.Combine(_dir, "report.txt")
        IO.File.WriteAllText(local, "first")

        Dim controller As New FTPController()
        controller.ReadConfigFile(file, manager.SiteID)
        controller.UploadFile(local, True)
        Assert.False(controller.TransferOK)
        Assert.Equal(1, controller.TotalTries)
        ' The retry pause is in milliseconds: 5 × 60 × 1000 = 300000, which is five minutes.
        Assert.Equal(5 * 60 * 1000, controller.RetryPause)
    End Sub

End Class
