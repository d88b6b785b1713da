Imports System.Reflection

''' <summary>
''' 057/058/059: the FTP utility settings dialog, driven through its own code under Xvfb. Message
''' boxes the dialog raises are answered by a timer. The service stand-in keeps its state in a
''' temporary file; the connection test goes to pyftpdlib on 127.0.0.1.
''' </summary>
Public Class SettingsDialogTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "ftpui-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _config As String = frmConnectionProperties.ConfigFile
    Private ReadOnly _state As String = Path.Combine(_dir, "service.state")
    Private _server As LocalFtpServer
    Private WithEvents _answer As New System.Windows.Forms.Timer With {.Interval = 200}
    Private _button As String = "Yes"

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_dir, "root"))
        Environment.SetEnvironmentVariable("REMARK_SERVICE_STATE", _state)
        If File.Exists(_config) Then File.Delete(_config)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _answer.Stop()
        _server?.Dispose()
        For Each f As String In Directory.GetFiles(Path.GetDirectoryName(_config))
            File.Delete(f)
        Next
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>Clicks the given button of any message box that is open.</summary>
    Private Sub AnswerMessageBoxes(sender As Object, e As EventArgs) Handles _answer.Tick
        For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf oForm Is FtpSiteConfigForm Then Continue For
            Dim oButton As Button = oForm.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = _button)
            If oButton IsNot Nothing Then oButton.PerformClick() Else oForm.Close()
        Next
    End Sub

    Private Function AddSite(server As String, description As String) As String
        Using oEditor As New frmConnectionProperties With {.IsNewSite = True}
            oEditor.BindComboBoxes()
            oEditor.Show()
            oEditor.txtDescription.Text = description
            oEditor.txtServerAddress.Text = "ftp://" & server
            oEditor.txtUsername.Text = "tester"
            oEditor.txtPassword.Text = "secret"
            oEditor.cmdSaveNewSite.PerformClick()
            Assert.True(oEditor.DirtyConfig)
        End Using
        Return SiteIds().Last()
    End Function

    Private Function SiteIds() As List(Of String)
        Dim xdDoc As XDocument = XDocument.Load(_config)
        Return xdDoc.Descendants("FTPSite").Select(Function(s) s.Element("SiteID").Value).ToList()
    End Function

    Private Function OpenDialog() As FtpSiteConfigForm
        _answer.Start()
        Dim oForm As New FtpSiteConfigForm
        oForm.Show()
        Application.DoEvents()
        Return oForm
    End Function

    Private Shared Sub Run(oForm As FtpSiteConfigForm, method As String, ParamArray args As Object())
        GetType(FtpSiteConfigForm).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oForm, args)
    End Sub

    Private Function State(key As String) As String
        Return File.ReadAllLines(_state).First(Function(l) l.StartsWith(key & "=")).Substring(key.Length + 1)
    End Function

    <Fact>
    Public Sub DialogStaysClosedWithoutLicence()
        Dim oConfig As New FTPUtilityConfigForm
        Assert.False(oConfig.Authenticate("serial", "code"))
        oConfig.ShowDialog()
        Assert.Empty(Application.OpenForms.OfType(Of FtpSiteConfigForm))
    End Sub

    <Fact>
    Public Sub SitesAreAddedEditedAndDeletedInTheSettingsFile()
        Dim first As String = AddSite("127.0.0.1:2121", "First")
        Dim second As String = AddSite("127.0.0.1:2122", "Second")
        Using oEditor As New frmConnectionProperties With {.SiteID = first}
            oEditor.BindComboBoxes()
            oEditor.Show()
            oEditor.txtDescription.Text = "Renamed"
            oEditor.txtServerAddress.Text = "ftp://127.0.0.1:2123"
            oEditor.cmdSaveProperties.PerformClick()
        End Using
        Assert.Equal({first, second}, SiteIds())
        Dim oSite As New FTPConfigManager(_config, first)
        Assert.Equal("Renamed", oSite.Description)
        Assert.Equal("127.0.0.1:2123", oSite.ServerAddress)

        Using oForm As FtpSiteConfigForm = OpenDialog()
            Assert.Equal(2, oForm.SiteListBox.Items.Count)
            Assert.Equal({"Renamed", "Second"}, oForm.SiteListBox.Items.Cast(Of Object).Select(Function(i) oForm.SiteListBox.GetItemText(i)))
            oForm.SiteListBox.SelectedValue = first
            Run(oForm, "DeleteSite", first)
            Assert.Equal({second}, SiteIds())
            Assert.Equal(1, oForm.SiteListBox.Items.Count)
            oForm.SiteListBox.SelectedValue = second
            Dim wasActive As Boolean = New FTPConfigManager(_config, second).Active
            Run(oForm, "ToggleSelectedSite", Nothing, EventArgs.Empty)
            Assert.NotEqual(wasActive, New FTPConfigManager(_config, second).Active)
            oForm.LogMessagesCheckBox.Checked = Not oForm.LogMessagesCheckBox.Checked
            Assert.Equal(oForm.LogMessagesCheckBox.Checked, New FTPConfigManager(_config).LogMessages)
        End Using
    End Sub

    <Fact>
    Public Sub BrokenSettingsFileIsBackedUpAndReplaced()
        Directory.CreateDirectory(Path.GetDirectoryName(_config))
        File.WriteAllText(_config, "<Config><FTPSites>")
        _button = "OK"
        Using oForm As FtpSiteConfigForm = OpenDialog()
            Assert.Equal(0, oForm.SiteListBox.Items.Count)
        End Using
        Assert.Equal("Config", XDocument.Load(_config).Root.Name.LocalName)
        Dim backup As String = Directory.GetFiles(Path.GetDirectoryName(_config), "*.xml.bak").Single()
        Assert.Equal("<Config><FTPSites>", File.ReadAllText(backup))
    End Sub

    <Fact>
    Public Sub ConnectionTestReportsConnectWriteAndDelete()
        _server = LocalFtpServer.Start(Path.Combine(_dir, "root"))
        Dim siteId As String = AddSite("127.0.0.1:" & _server.Port, "Local")
        Using oTest As New frmConnectionTest With {.SiteID = siteId}
            oTest.RunTests()
            For Each oLabel As Label In {oTest.lblConnectivityStatus, oTest.lblWritePermissionsStatus, oTest.lblDeletePermissionsStatus}
                Assert.StartsWith("Passed", oLabel.Text)
            Next
        End Using
        Assert.Empty(Directory.GetFiles(Path.Combine(_dir, "root")))
        _server.Process.Kill()
        _server.Process.WaitForExit()
        Using oTest As New frmConnectionTest With {.SiteID = siteId}
            oTest.RunTests()
            Assert.StartsWith("Failed", oTest.lblConnectivityStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ServiceStartsStopsAndTakesStartTypeAndAccount()
        AddSite("127.0.0.1:2121", "Site")
        _button = "OK"
        Using oForm As FtpSiteConfigForm = OpenDialog()
            Assert.Equal("Stopped", oForm.ServiceStatusLabel.Text)
            oForm.CustomAccountRadio.Checked = True
            oForm.AccountNameBox.Text = "root"
            oForm.DescriptionTextBox.Text = "pw"
            Run(oForm, "StartService", False)
            Assert.Equal("4", State("Status"))
            Assert.EndsWith("\root", State("Account"))
            Assert.Contains("root:SeServiceLogonRight", State("Rights"))
            Run(oForm, "StopService", False)
            Assert.Equal("1", State("Status"))
            Run(oForm, "ChangeStartupType", 2)
            Assert.Equal("2", State("StartType"))
            ' Two option changes in a row still leave Apply offered.
            Run(oForm, "ToggleApplyButton", Nothing, EventArgs.Empty)
            Run(oForm, "ToggleApplyButton", Nothing, EventArgs.Empty)
            Assert.True(oForm.ApplyButton.Enabled)
            File.WriteAllText(_state, File.ReadAllText(_state).Replace("StartType=2", "StartType=4"))
            oForm.LocalSystemRadio.Checked = True
            Run(oForm, "StartService", False)
            Assert.Equal("1", State("Status"))
            Assert.Equal("LocalSystem", State("Account"))
        End Using
    End Sub

End Class
