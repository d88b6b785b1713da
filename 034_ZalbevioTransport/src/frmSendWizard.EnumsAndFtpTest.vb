' Declares the enumerations the send wizard uses for actions, display modes and wizard steps, and
' handles a group of form events. Edits to the FTP fields re-run EnableButtons so button state
' follows the entered values. The FTP test button copies the current FTP session into a temporary
' config file, registers a site from it, reads that site back into a controller and tests
' connectivity and then permissions, reporting the first failure it finds. The save and execute
' buttons record the chosen action, and CheckOK decides whether the dialog closes with OK.
Option Strict Off
Option Explicit On
Imports Zalbevio.Remark.Exceptions.Handler
Imports Zalbevio.Remark.Security.Manager
Partial Friend Class frmSendWizard

	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Each member has an explicit value, so reordering the members does not change the numbers
    ''' they carry; PromptAndExecute is zero and is therefore the default of an unset field of this
    ''' type.
    ''' </summary>
    Friend Enum ActionType
        PromptAndExecute = 0
        Save = 1
        Execute = 2
        SaveAndExecute = 3
    End Enum

    Public Delegate Sub LoadDefaultsEventHandler()
	
	Friend Enum DisplayType
		Wizard = 0
		Email = 1
		SMTP = 2
        Preview = 3
	End Enum

	Friend Enum WizardStep
        Files = 0
		Types = 1
		FTP = 2
		Email = 3
	End Enum

	Private Enum FTPStep
		Basic = 0
		Advanced = 1
	End Enum

	Friend Enum EmailStep
		Message = 0
		Settings = 1
	End Enum

    ''' <summary>
    ''' Inserts a space before each uppercase ASCII letter that is not the first character and does
    ''' not follow a space, e.g. "FileName" becomes "File Name" and "FTPStep" becomes "F T P Step".
    ''' Text with no lowercase letters, such as "SMTP", comes back unchanged. Null, empty or failing
    ''' input returns an empty string.
    ''' </summary>
    Private Function SpaceCamelCase(ByVal sCamelCaseString As String) As String
        If Not String.IsNullOrEmpty(sCamelCaseString) Then
            Try
                Dim sWorkString As String = String.Empty
                ' ToUpper leaves the text unchanged only when it has no lowercase letters, so
                ' acronyms are not split letter by letter.
                If String.Compare(sCamelCaseString.ToUpper(), sCamelCaseString) = 0 Then
                    sWorkString = sCamelCaseString
                Else
                    For i As Integer = 0 To sCamelCaseString.Length - 1
                        Dim sWorkingChar As String = sCamelCaseString.Substring(i, 1)
                        ' Asc values 65 to 90 are "A" to "Z", so accented or non-Latin capitals
                        ' never get a space.
                        If Asc(sWorkingChar) >= 65 AndAlso Asc(sWorkingChar) <= 90 AndAlso i > 0 AndAlso String.Compare(sCamelCaseString.Substring(i - 1, 1), " ") <> 0 Then
                            sWorkString &= Space(1)
                        End If
                        sWorkString &= sCamelCaseString.Substring(i, 1)
                    Next
                End If
                Return sWorkString
            Catch ex As Exception
                ' DisplayErrors chooses between showing the error on this form and only logging it
                ' to the event log.
                If DisplayErrors Then
                    ExceptionHandler.HandleException(ex, Me)
                Else
                    Call ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
                End If
                Return String.Empty
            End Try
        Else
            Return String.Empty
        End If
    End Function

    Private Sub txtServerAddress_TextChanged(sender As Object, e As EventArgs) Handles txtServerAddress.TextChanged
        Call EnableButtons()
    End Sub

    Private Sub txtTargetDirectory_TextChanged(sender As Object, e As EventArgs) Handles txtTargetDirectory.TextChanged
        Call EnableButtons()
    End Sub

    Private Sub txtUsername_TextChanged(sender As Object, e As EventArgs) Handles txtUsername.TextChanged
        Call EnableButtons()
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtPassword.TextChanged
        Call EnableButtons()
    End Sub

    Private Sub cmdFTPTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFTPTest.Click
        ' The name is taken outside the Try so that the Finally block can always delete the file,
        ' whichever way the test ends.
        Dim sConfigFile As String = GetUniqueFileName(Nothing, Nothing, Nothing)
        Try
            Dim oFTPSession As FTPSession = GetFTPSession()
            ' Exit Try skips the rest of the test but still runs Finally, so the temporary file is
            ' still cleaned up.
            If oFTPSession Is Nothing Then Exit Try

            Dim oTestFTPConfigManager As New Zalbevio.Remark.Transport.FTPConfigManager()
            oTestFTPConfigManager.XMLConfigFile = sConfigFile
            If Not oTestFTPConfigManager.CreateBlankXMLFile(sConfigFile, "Config", False) Then Exit Try

            With oTestFTPConfigManager
                .FileExistsAction = oFTPSession.FileExistsAction
                .FileFilter = "*.*"
                .FileLockTimeOut = oFTPSession.FileLockTimeOut
                .MaxFileSize = oFTPSession.MaxFileSize
                .Password = oFTPSession.Password
                .ServerAddress = oFTPSession.ServerAddress
                .TargetDirectory = oFTPSession.TargetDirectory
                .TransferType = oFTPSession.TransferType
                .Username = oFTPSession.Username
                ' Errors are logged rather than thrown, so failures come back through the status
                ' properties read below instead of as exceptions. Both flags are also written into
                ' the file that ReadConfigFile loads.
                .ThrowErrors = False
                .LogErrors = True

                Call .UpdateConfigFlag(sConfigFile, "LogErrors", True)
                Call .UpdateConfigFlag(sConfigFile, "ThrowErrors", False)
            End With

            ' The test only continues once a site exists in the file; its SiteID is the key
            ' ReadConfigFile uses to find these settings again.
            If oTestFTPConfigManager.CreateNewSite(sConfigFile) Then
                Dim sSiteID As String = oTestFTPConfigManager.SiteID

                With New Zalbevio.Remark.Transport.FTPController
                    Call .ReadConfigFile(sConfigFile, sSiteID)

                    If .ConfigOK Then
                        Me.Cursor = Cursors.WaitCursor
                        Call .TestConnection(False)
                        ' The second call, with True, runs only after the first call has reported
                        ' connectivity, so nothing further is tried against a server that could
                        ' not be reached.
                        If .ConnectivityOK Then Call .TestConnection(True)
                        Me.Cursor = Cursors.Default
                        If .ConnectivityOK AndAlso .WritePermissionsOK AndAlso _
                           .DeletePermissionsOK Then
                            MsgBox(My.Resources.resUIMessages.FTP_TEST_CONNECTION_SUCCESSFUL, vbInformation, My.Resources.resUIMessages.FTP_TEST_CONNECTION)
                        Else
                            ' Only one message is shown, in the order connectivity, write, delete.
                            ' A missing delete permission gets an exclamation icon instead of the
                            ' critical icon.
                            If Not .ConnectivityOK Then
                                MsgBox(My.Resources.resUIMessages.FTP_TEST_CONNECTION_FAILED & vbNewLine & vbNewLine & .ConnectivityStatus, vbCritical, My.Resources.resUIMessages.FTP_TEST_CONNECTION)
                            ElseIf Not .WritePermissionsOK Then
                                MsgBox(My.Resources.resUIMessages.FTP_TEST_CONNECTION_NO_WRITE & vbNewLine & vbNewLine & .WritePermissionsStatus, vbCritical, My.Resources.resUIMessages.FTP_TEST_CONNECTION)
                            Else
                                MsgBox(My.Resources.resUIMessages.FTP_TEST_CONNECTION_NO_DELETE & vbNewLine & vbNewLine & .DeletePermissionsStatus, vbExclamation, My.Resources.resUIMessages.FTP_TEST_CONNECTION)
                            End If
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                Call ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            Try
                ' A failed delete is ignored so that cleanup cannot raise an error of its own
                ' after the result has been shown.
                If System.IO.File.Exists(sConfigFile) Then System.IO.File.Delete(sConfigFile)
            Catch ex As Exception

            End Try
        End Try
    End Sub

	Private Sub biSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles biSave.Click
		' The action is recorded before validation, so it stays set even when CheckOK fails and
		' the dialog stays open.
		eActionType = ActionType.Save
        If CheckOK(True, False) Then Me.DialogResult = Windows.Forms.DialogResult.OK
	End Sub

	Private Sub biExecute_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles biExecute.Click
		eActionType = ActionType.Execute
        If CheckOK(True, False) Then Me.DialogResult = Windows.Forms.DialogResult.OK
	End Sub

    Private Sub biSaveAndExecute_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles biSaveAndExecute.Click
        eActionType = ActionType.SaveAndExecute
        If CheckOK(True, False) Then Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

	Private Sub frmSendWizard_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Moves the header panel to the back of the z-order, so sibling controls that overlap it
		' are drawn above it.
		pnlHeader.SendToBack()
	End Sub
End Class
