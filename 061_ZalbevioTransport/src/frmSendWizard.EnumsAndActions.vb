' Part of the send wizard form: enums for the wizard's steps, the FTP and email sub-steps, display
' modes and the action the user picked, plus the handlers for the Save, Execute and
' Save-and-Execute buttons. Each handler stores its ActionType in eActionType, validates with
' CheckOK(True, False), and sets DialogResult to OK only when validation passes. When the form is
' shown modally, that closes it and returns OK to the ShowDialog caller, which can then read
' eActionType. Any exception is caught inside the handler and reported through GVCException.
Partial Friend NotInheritable Class frmSendWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds [Nothing] (0) until a button is clicked. It is assigned before validation, so it keeps
    ''' the clicked action even when CheckOK fails and the form stays open.
    ''' </summary>
    Friend eActionType As frmSendWizard.ActionType

    Friend Enum WizardStep
        ScheduleTasks = 0
        ManualCompressEncrypt1 = 1
        ManualCompressEncrypt2 = 2
        SendFiles = 3
    End Enum

    Private Enum FTPStep
        ServerSettings = 0
        TransferSettings = 1
    End Enum

    Friend Enum EmailStep
        EmailSettings = 0
        SMTPSettings = 1
    End Enum

    ''' <summary>
    ''' SaveAndExecute (3) equals Save Or Execute (1 Or 2), so a bitwise test for either flag also
    ''' matches it.
    ''' </summary>
    Friend Enum ActionType
        [Nothing] = 0
        Save = 1
        Execute = 2
        SaveAndExecute = 3
    End Enum

    Friend Enum DisplayType
        All = 0
        Manual = 1
        Automatic = 2
    End Enum

    Public Delegate Sub LoadDefaultsEventHandler()

    Private Sub biSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles biSave.Click
        Try
            eActionType = ActionType.Save

            ' When CheckOK returns False, DialogResult is left unchanged and the form does not
            ' close.
            Dim oValid As Boolean = Me.CheckOK(True, False)

            If oValid Then
                ' Assigning DialogResult on a modal form closes it, and ShowDialog returns this
                ' value.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            ' Errors never leave the handler. ShowErrors chooses between
            ' showing a dialog and writing to the Windows event log.
            Dim oException As New GVCException.clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                oException.ApplicationName = My.Settings.ApplicationName
            End If
            If ShowErrors Then
                oException.DisplayException(ex, True, GVCException.ExceptionTypes.Error, False, Nothing, False, Nothing)
            Else
                oException.WriteToEventLog(ex, System.Diagnostics.EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub biExecute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles biExecute.Click
        Try
            ' Follows the same pattern as biSave_Click; only the ActionType stored differs.
            eActionType = ActionType.Execute

            Dim oValid As Boolean = Me.CheckOK(True, False)

            If oValid Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            ' Errors are reported the same way as in biSave_Click.
            Dim oException As New GVCException.clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                oException.ApplicationName = My.Settings.ApplicationName
            End If
            If ShowErrors Then
                oException.DisplayException(ex, True, GVCException.ExceptionTypes.Error, False, Nothing, False, Nothing)
            Else
                oException.WriteToEventLog(ex, System.Diagnostics.EventLogEntryType.Error)
            End If
        End Try
    End Sub

    Private Sub biSaveAndExecute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles biSaveAndExecute.Click
        Try
            ' The third button stores SaveAndExecute and otherwise repeats the same
            ' validate-then-close steps.
            eActionType = ActionType.SaveAndExecute

            Dim oValid As Boolean = Me.CheckOK(True, False)

            If oValid Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            Dim oException As New GVCException.clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                oException.ApplicationName = My.Settings.ApplicationName
            End If
            If ShowErrors Then
                oException.DisplayException(ex, True, GVCException.ExceptionTypes.Error, False, Nothing, False, Nothing)
            Else
                oException.WriteToEventLog(ex, System.Diagnostics.EventLogEntryType.Error)
            End If
        End Try
    End Sub

End Class
