' Part of the send wizard form: it declares designer control fields, exposes font and option
' properties, restores the controls to defaults, and fills the attachments box from the file list.
' Reset and LoadAttachments handle failures the same way. Each builds a
' MELTEDORException.clsException, sets its application name only when the setting is non-empty,
' then uses ShowErrors to choose between a dialog and an event log entry. LoadAttachments reads
' lvwFileList, chkZipAttachments, rbnMessageFriendly and txtFileNameBIT and writes only
' txtAttachments.
Imports MELTEDORException
Imports System.IO


Partial Friend Class frmSendWizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtSenderEmailAddress As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lvwFileList As DevComponents.DotNetBar.Controls.ListViewEx
    Friend WithEvents chkDeleteAttachments As System.Windows.Forms.CheckBox
    Friend WithEvents txtCommentTXT As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents chkEncryptFiles As System.Windows.Forms.CheckBox
    Friend WithEvents tabOptions As DevComponents.DotNetBar.TabControl
    Friend WithEvents txtDockTimeoutMin As DevComponents.Editors.DoubleInput
    Friend WithEvents chkFileNameBITAsEmailSubject As System.Windows.Forms.CheckBox
    Friend WithEvents txtTransmitTimeoutMin As DevComponents.Editors.DoubleInput
    Friend WithEvents tabMain As DevComponents.DotNetBar.TabControl
    Friend WithEvents txtRecipientDisplayName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtSender As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents rtxBody As Zalbevio.Remark.Editors.RichText.RichTextEditor
    Friend WithEvents chkAppendTimestampToSubject As System.Windows.Forms.CheckBox
    Friend WithEvents chkGroupTransfer As System.Windows.Forms.CheckBox
    Friend WithEvents txtFileNameBIT As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents chkDeleteAfterTransfer As System.Windows.Forms.CheckBox
    Friend WithEvents chkDockAndTransmitEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrependTimeToSubject As System.Windows.Forms.CheckBox
    Friend WithEvents txtRetryAttempts As DevComponents.Editors.IntegerInput
    Friend WithEvents txtRetryIntervalSec As DevComponents.Editors.IntegerInput
    Friend WithEvents txtRecipientCCEmail As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtRecipientBCCEmail As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtRecipientEmailAddress As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents rbnMessageFriendly As System.Windows.Forms.RadioButton

    Private mMessageDockAndTransmitTimeouts As Boolean
    Private mAppendTimestampToSubject As Boolean
    Private mPrependTimeSubjectTextEnabled As Boolean
    ''' <summary>
    ''' Backing field for ShowErrors, read by the catch blocks below to choose how a failure is
    ''' reported.
    ''' </summary>
    Private mShowErrors As Boolean

#Region "Window Event Handlers"

    Public Property TitleFont() As Font
        Get
            Return lblTitle.Font
        End Get
        Set(ByVal value As Font)
            lblTitle.Font = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns only tabMain's font, while the setter applies the value to both tabMain
    ''' and tabOptions.
    ''' </summary>
    Public Property TabFont() As Font
        Get
            Return tabMain.SelectedTabFont
        End Get
        Set(ByVal value As Font)
            tabMain.SelectedTabFont = value
            tabOptions.SelectedTabFont = value
        End Set
    End Property

    Public Property MessageDockAndTransmitTimeouts() As Boolean
        Get
            Return mMessageDockAndTransmitTimeouts
        End Get
        Set(ByVal value As Boolean)
            mMessageDockAndTransmitTimeouts = value
        End Set
    End Property

    Public Property AppendTimestampToSubject() As Boolean
        Get
            Return mAppendTimestampToSubject
        End Get
        Set(ByVal value As Boolean)
            mAppendTimestampToSubject = value
        End Set
    End Property

    Public Property PrependTimeSubjectTextEnabled() As Boolean
        Get
            Return mPrependTimeSubjectTextEnabled
        End Get
        Set(ByVal value As Boolean)
            mPrependTimeSubjectTextEnabled = value
        End Set
    End Property

    Public Property ShowErrors() As Boolean
        Get
            Return mShowErrors
        End Get
        Set(ByVal value As Boolean)
            mShowErrors = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the message to its default state.
    ''' </summary>
    ''' <remarks>An error is displayed to the user or written to the event log.</remarks>
    Public Sub Reset()
        ' The whole body runs inside one Try, so if any assignment throws, the controls after it
        ' keep their previous values.
        Try
            lvwFileList.Items.Clear()
            ' The count guards are needed because setting SelectedIndex to 0 on an empty ComboBox
            ' throws ArgumentOutOfRangeException.
            If cboTransferType.Items.Count > 0 Then cboTransferType.SelectedIndex = 0
            If cboFileExistsAction.Items.Count > 0 Then cboFileExistsAction.SelectedIndex = 0
            txtSenderEmailAddress.Text = Nothing
            txtSender.Text = Nothing
            txtPassword.Text = Nothing
            txtServerAddress.Text = Nothing
            txtRecipientEmailAddress.Text = Nothing
            txtRecipientCCEmail.Text = Nothing
            txtRecipientBCCEmail.Text = Nothing
            txtSenderEmailAddress.Text = Nothing
            txtSubject.Text = Nothing
            txtAttachments.Text = Nothing
            txtTargetDirectory.Text = Nothing
            txtRecipientDisplayName.Text = Nothing
            txtUsername.Text = Nothing
            txtFileNameBIT.Text = Nothing
            txtCommentTXT.Text = Nothing
            ' These are the default timeout, retry count and retry interval values the wizard
            ' returns to after a reset.
            txtDockTimeoutMin.Value = 30.0
            txtTransmitTimeoutMin.Value = 50.0
            txtRetryAttempts.Value = 25
            txtRetryIntervalSec.Value = 250
            chkDockAndTransmitEnabled.Checked = False
            chkDeleteAfterTransfer.Checked = False
            chkAppendTimestampToSubject.Checked = False
            chkPrependTimeToSubject.Checked = False
            chkGroupTransfer.Checked = False
            chkFileNameBITAsEmailSubject.Checked = False
            chkDeleteAttachments.Checked = False
            chkEncryptFiles.Checked = False
            ' This restores the option's visibility but leaves its checked state unchanged, so it
            ' can still affect LoadAttachments afterwards.
            rbnMessageFriendly.Visible = True
            rtxBody.RichTextBox.Clear()
        Catch ex As Exception
            Dim objErr As New MELTEDORException.clsException
            ' When the setting is empty, ApplicationName keeps whatever value clsException gives
            ' it.
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                objErr.ApplicationName = My.Settings.ApplicationName
            End If

            ' True shows the error to the user in a dialog; False records it silently as an Error
            ' entry in the event log.
            If Me.ShowErrors Then
                objErr.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            Else
                objErr.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the attachment list from the files in the file list.
    ''' </summary>
    Private Sub LoadAttachments()
        ' There are three branches. Zip with friendly naming lists each file with ".zip" appended.
        ' Zip without friendly naming lists only the txtFileNameBIT text. No zip lists the plain
        ' file names.
        Try
            Dim attachmentstr As String = Nothing
            ' The box is cleared first, so when no entries are collected it stays empty rather
            ' than keeping an old list.
            txtAttachments.Text = Nothing

            If chkZipAttachments.Checked Then
                If rbnMessageFriendly.Checked Then
                    For Each item As ListViewItem In lvwFileList.Items
                        ' An existing path contributes its file name only, with the folder
                        ' dropped. For example, "C:\out\a.txt" adds "a.txt.zip; ".
                        If IO.File.Exists(item.Text) Then
                            attachmentstr &= IO.Path.GetFileName(item.Text) & ".zip; "
                        Else
                            'Handle wildcard
                            If Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text).Contains("*") OrElse Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text).Contains("?") Then
                                ' The search covers only the pattern's own directory, not
                                ' subfolders. For example, "C:\out\*.csv" matching a.csv and b.csv
                                ' adds "a.csv.zip; b.csv.zip; ".
                                Dim newFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(item.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(item.Text))
                                For Each file As String In newFiles
                                    attachmentstr &= IO.Path.GetFileName(file) & ".zip; "
                                Next
                            End If
                        End If
                    Next
                Else
                    ' This branch produces a single entry however many items the list holds. If
                    ' txtFileNameBIT is empty, the result is just "; ".
                    attachmentstr &= txtFileNameBIT.Text & "; "
                End If
            Else
                ' This branch uses the same rules as the zip branch, but the names are added
                ' without the ".zip" suffix.
                For Each item As ListViewItem In lvwFileList.Items
                    If IO.File.Exists(item.Text) Then
                        attachmentstr &= IO.Path.GetFileName(item.Text) & "; "
                    Else
                        'Handle wildcard
                        If Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text).Contains("*") OrElse Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text).Contains("?") Then
                            ' GetFiles throws if the directory is missing, and that exception
                            ' falls through to the catch block below.
                            Dim newFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(IO.Path.GetDirectoryName(item.Text), FileIO.SearchOption.SearchTopLevelOnly, FileIO.FileSystem.GetName(item.Text))
                            For Each file As String In newFiles
                                attachmentstr &= IO.Path.GetFileName(file) & "; "
                            Next
                        End If
                    End If
                Next
            End If

            ' Every entry ends in "; ", so removing the last two characters drops the final
            ' separator. For example, "a.txt; b.txt; " becomes "a.txt; b.txt", and a lone "; "
            ' becomes an empty string.
            If Not attachmentstr Is Nothing Then
                If attachmentstr.Length > 0 Then
                    txtAttachments.Text = attachmentstr.Substring(0, attachmentstr.Length - 2)
                End If
            End If
        Catch ex As Exception
            ' Failures are reported exactly as in Reset, and txtAttachments keeps whatever it held
            ' when the exception was thrown.
            Dim objErr As New MELTEDORException.clsException
            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                objErr.ApplicationName = My.Settings.ApplicationName
            End If

            If Me.ShowErrors Then
                objErr.DisplayException(ex, True, MELTEDORException.ExceptionTypes.General, False, Nothing, False, Nothing)
            Else
                objErr.WriteToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

#End Region

End Class
