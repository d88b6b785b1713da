Imports Zalbevio.Remark.Transport

''' <summary>
''' The connection test window: once shown, it tests the site's connection, then writes and
''' deletes a test file there (033's FTPController.TestConnection), and shows each result.
''' </summary>
Friend Class frmConnectionTest

    Friend SiteID As String

    Friend Property HeaderLabelFont As Font
        Get
            Return lblConnectionTestHeader.Font
        End Get
        Set(ByVal value As Font)
            lblConnectionTestHeader.Font = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the three tests (connection alone, then write and delete) and shows their outcome:
    ''' image 0 passed, 2 failed.
    ''' </summary>
    Friend Sub RunTests()
        Dim oController As New FTPController
        oController.ReadConfigFile(frmConnectionProperties.ConfigFile, SiteID)
        oController.TestConnection(False)
        oController.TestConnection(True)
        ShowResult(lblConnectivityStatus, lblConnectivityIcon, oController.ConnectivityOK, oController.ConnectivityStatus)
        ShowResult(lblWritePermissionsStatus, lblWritePermissionsIcon, oController.WritePermissionsOK, oController.WritePermissionsStatus)
        ShowResult(lblDeletePermissionsStatus, lblDeletePermissionsIcon, oController.DeletePermissionsOK, oController.DeletePermissionsStatus)
    End Sub

    Private Sub ShowResult(ByVal lblStatus As Label, ByVal lblIcon As Label, ByVal bOK As Boolean, ByVal sStatus As String)
        lblStatus.Text = If(bOK, My.Resources.resUIMessages.TEST_PASSED, My.Resources.resUIMessages.TEST_FAILED) & Space(1) & sStatus
        lblIcon.Image = imlOKOrError.Images.Item(If(bOK, 0, 2))
    End Sub

    Private Sub TestShown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Cursor = Cursors.WaitCursor
        Refresh()
        Try
            RunTests()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex, Me)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub CloseClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub

End Class
