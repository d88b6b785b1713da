' Provides the send wizard's public settings, prepares its controls on construction, restores
' default field values in Reset, and builds the attachment summary from the file list. The font
' properties write straight to the title label and both tab controls. The four Boolean properties
' only store flags in private fields. The constructor, Reset and LoadAttachments each catch their
' own exceptions and pass them to ExceptionHandler, either shown against the form or written to
' the event log, depending on DisplayErrors.
Imports Zalbevio.Remark.Editors.RichText
Imports Microsoft.Win32
Imports Zalbevio.Remark.Exceptions
Imports Zalbevio.Remark.Transport
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar

Partial Friend Class frmSendWizard
    Inherits System.Windows.Forms.Form

#Region " Public Properties "

    Public Property HeaderLabelFont() As Font
        Get
            Return lblTitle.Font
        End Get
        Set(ByVal Value As Font)
            lblTitle.Font = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads only the email tab, while the setter writes both tabs, so the value read
    ''' back matches both only if nothing changes the FTP tab separately.
    ''' </summary>
    Public Property SelectedTabFont() As Font
        Get
            Return Me.tabEmail.SelectedTabFont
        End Get
        Set(ByVal Value As Font)
            Me.tabEmail.SelectedTabFont = Value
            Me.tabFTP.SelectedTabFont = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this and the next three properties only stores the flag; no control in this file is
    ''' updated when they are set.
    ''' </summary>
    Public Property EnableFileList() As Boolean
        Get
            Return Me.bEnableFileList
        End Get
        Set(ByVal value As Boolean)
            Me.bEnableFileList = value
        End Set
    End Property

    Public Property ShowFileList() As Boolean
        Get
            Return Me.bShowFileList
        End Get
        Set(ByVal value As Boolean)
            Me.bShowFileList = value
        End Set
    End Property

    Public Property DynamicFileList() As Boolean
        Get
            Return Me.bDynamicFileList
        End Get
        Set(ByVal value As Boolean)
            Me.bDynamicFileList = value
        End Set
    End Property

    Public Property DisplayErrors() As Boolean
        Get
            Return Me.bDisplayErrors
        End Get
        Set(ByVal value As Boolean)
            Me.bDisplayErrors = value
        End Set
    End Property


#End Region

#Region " Form Events "

    Sub New()
        Me.InitializeComponent()

        Try
            ' Each enum type is bound to its combo box; the count checks below avoid selecting
            ' index 0 when binding left a combo empty.
            Me.ComboBind(GetType(FTPConfigManager.TransType), Me.cboTransferType)
            Me.ComboBind(GetType(FTPConfigManager.FileExistsAct), Me.cboFileExistsAction)

            If Me.cboTransferType.Items.Count > 0 Then
                Me.cboTransferType.SelectedIndex = 0
            End If

            If Me.cboFileExistsAction.Items.Count > 0 Then
                Me.cboFileExistsAction.SelectedIndex = 0
            End If

            ' Keeps the header panel in front of the other controls on the form.
            Me.pnlHeader.BringToFront()

            Me.EnableButtons()

            Me.lblTitle.Text = My.Resources.resUIMessages.FILES_TITLE
            Me.lblSubtitle.Text = My.Resources.resUIMessages.FILES_SUBTITLE_ENABLED
            ' The folder dialog starts at My Documents, and the pattern folder box is filled from
            ' the dialog so both show the same path.
            Me.fbdWizard.SelectedPath = Microsoft.VisualBasic.FileIO.SpecialDirectories.MyDocuments
            Me.txtPatternFolder.Text = Me.fbdWizard.SelectedPath

            'set these defaults, for now
            Me.rteBody.ToolVisible(RichTextEditor.Tools.Bold) = False

            Me.rteBody.RefreshSpellChecker()

        Catch ex As Exception
            ' While the constructor runs, DisplayErrors still holds its initializer value True,
            ' because no caller can set it until construction finishes.
            If Me.DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the fields to fixed defaults: empty text boxes, unchecked options, and timeout 30,
    ''' max size 50, SMTP port 25, throttle 250. Any exception is caught and reported in the same
    ''' way as in the constructor.
    ''' </summary>
    Public Sub Reset()
        Try
            Me.lstSendFiles.Items.Clear()
            If Me.cboTransferType.Items.Count > 0 Then
                Me.cboTransferType.SelectedIndex = 0
            End If

            If Me.cboFileExistsAction.Items.Count > 0 Then
                Me.cboFileExistsAction.SelectedIndex = 0
            End If

            Me.txtLoad.Text = Nothing
            Me.txtFrom.Text = Nothing
            Me.txtPassword.Text = Nothing
            Me.txtServerAddress.Text = Nothing
            Me.txtSMTPPassword.Text = Nothing
            Me.txtSMTPServer.Text = Nothing
            Me.txtSMTPUsername.Text = Nothing
            Me.txtLoad.Text = Nothing
            Me.txtSubject.Text = Nothing
            Me.txtAttachments.Text = Nothing
            Me.txtTargetDirectory.Text = Nothing
            Me.txtTo.Text = Nothing
            Me.txtUsername.Text = Nothing
            Me.txtZipName.Text = Nothing
            Me.txtZipPassword.Text = Nothing

            ' Setting an up-down Value outside its Minimum and Maximum throws; that exception
            ' lands in the Catch below and the remaining lines are skipped.
            Me.updFileLockTimeout.Value = 30
            Me.updMaxFileSize.Value = 50
            Me.updSMTPPort.Value = 25
            Me.updThrottle.Value = 250

            Me.chkDefaultCredentials.Checked = False
            Me.chkDeleteLocal.Checked = False
            Me.chkEmail.Checked = False
            Me.chkEnableSSL.Checked = False
            Me.chkFTP.Checked = False
            Me.chkUseMaxFileSize.Checked = False
            Me.chkZipCompress.Checked = False
            Me.chkZipEncrypt.Checked = False
            ' Only visibility is restored here; whether optSeparate is checked is left as it was.
            Me.optSeparate.Visible = True
            Me.rteBody.RichTextBox.Clear()

        Catch ex As Exception
            If Me.DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

#End Region

#Region "Properties "

    Friend eDisplayType As DisplayType = DisplayType.Wizard
    Friend eActionType As ActionType = ActionType.PromptAndExecute
    Private bEnableFileList As Boolean = True
    Private bShowFileList As Boolean = True
    Private bDynamicFileList As Boolean = False
    Private bDisplayErrors As Boolean = True

#End Region

#Region "private and utility functions "


    ''' <summary>
    ''' Rebuilds txtAttachments from lstSendFiles. When zipping into a single file, only txtZipName
    ''' is listed. Otherwise existing files and wildcard matches are listed by name, with ".zip"
    ''' added when zipping separately. Items that are neither existing files nor wildcard patterns
    ''' add nothing.
    ''' </summary>
    Private Sub LoadAttachments()
        Try
            ' Appending to a Nothing string with &= treats it as empty, so the first entry needs
            ' no special case.
            Dim strAttachments As String = Nothing
            ' Cleared first so that an empty result leaves the box blank instead of showing the
            ' previous list.
            Me.txtAttachments.Text = Nothing

            'If we are checking to send a Zip File
            If Me.chkZipCompress.Checked Then
                'If we want one Zip per file
                If Me.optSeparate.Checked Then

                    'Add each file separate Zip file name in the list
                    For Each item As ListViewItem In Me.lstSendFiles.Items
                        ' File.Exists is False for directories and missing paths, so those items
                        ' fall through to the wildcard test.
                        If System.IO.File.Exists(item.Text) Then
                            strAttachments &= System.IO.Path.GetFileName(item.Text) + ".zip; "
                        ElseIf FileIO.FileSystem.GetName(item.Text).Contains("*") OrElse _
                            Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text).Contains("?") Then
                            Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                            ' Splits the item into folder and name, then searches only that
                            ' folder's top level using the name as the pattern; e.g.
                            ' "C:\logs\*.log" matching a.log and b.log adds "a.log.zip; b.log.zip;
                            ' ".
                            files = Microsoft.VisualBasic.FileIO.FileSystem.GetFiles(System.IO.Path.GetDirectoryName(item.Text), Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text))
                            For Each s As String In files
                                strAttachments &= System.IO.Path.GetFileName(s) + ".zip; "
                            Next
                        End If
                    Next
                Else
                    'we're supposed to send only one Zip file.
                    'just add it to the list, assuming they've given us their wisdom and have entered a valid name.
                    strAttachments &= Me.txtZipName.Text + "; "
                End If
            Else
                'We aren't zipping. Just add our file listings in here.

                'nip through each file in the listview
                For Each item As ListViewItem In Me.lstSendFiles.Items
                    'if the file exists, then add that to the list
                    If System.IO.File.Exists(item.Text) Then
                        ' Only the file name is listed, not its folder, so two items with the same
                        ' name from different folders appear twice.
                        strAttachments &= System.IO.Path.GetFileName(item.Text) + "; "
                    ElseIf FileIO.FileSystem.GetName(item.Text).Contains("*") OrElse _
                        Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text).Contains("?") Then

                        'if the pattern we just loaded is not a file (has wildcard characters),
                        ' then for each pattern that matches, add those to the list.
                        Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                        ' Same top-level pattern search as in the zipped branch, but without the
                        ' ".zip" suffix.
                        files = Microsoft.VisualBasic.FileIO.FileSystem.GetFiles(System.IO.Path.GetDirectoryName(item.Text), Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, Microsoft.VisualBasic.FileIO.FileSystem.GetName(item.Text))
                        For Each s As String In files
                            strAttachments &= System.IO.Path.GetFileName(s) + "; "
                        Next


                    End If
                Next
            End If

            'OK. We've made our list. Now verify we have files at all in it and display them for the user.
            If Not strAttachments Is Nothing AndAlso strAttachments.Length > 0 Then
                ' Every entry ends with "; ", so removing the last two characters drops the
                ' trailing separator: "x.txt; y.txt; " becomes "x.txt; y.txt". In the single-zip
                ' case an empty zip name gives "; ", which becomes an empty string.
                Me.txtAttachments.Text = strAttachments.Substring(0, strAttachments.Length - 2)
            End If
        Catch ex As Exception
            ' Same reporting choice as the constructor and Reset, so a failed directory search
            ' shows an error or writes a log entry instead of stopping the wizard.
            If Me.DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

#End Region

End Class
