Imports System.Security.Permissions
Imports System.IO
Imports Zalbevio.Remark.PublicEnums
Imports System.ComponentModel
Imports Zalbevio.Remark.Exceptions.Handler

Partial Public Class frmEmailTemplates

#Region "Enumerators"
    ''' <summary>
    ''' In View, Update acts as Select and returns OK. Modify and Create lock the template list
    ''' until the change is saved or cancelled, and differ only in the button caption and in which
    ''' name collisions prompt on save.
    ''' </summary>
    Public Enum DialogModes
        View
        Modify
        Create
    End Enum

#End Region
#Region "Class Variables"
    ''' <summary>
    ''' Current mode. It starts as View and is changed by DialogMode before display, by edits, by
    ''' New, and by save, delete and cancel.
    ''' </summary>
    Private eMode As DialogModes = DialogModes.View
    ''' <summary>
    ''' Starts True so that text set while the dialog loads is not taken as an edit. Load clears it,
    ''' and LoadEmailTemplate and cmdDelete_Click raise it again around their own programmatic
    ''' changes.
    ''' </summary>
    Private bLoadingTemplate As Boolean = True
    ''' <summary>
    ''' Maps the start index of each protected merge-field run to its inclusive end index.
    ''' EnsureProtectedRichTextSelections refills it before a format change, and
    ''' rteBody_FormatChanged reads it back to restore protection.
    ''' </summary>
    Private oKeywordCoordinates As New Dictionary(Of Int32, Int32)
    Private bAutoConverting As Boolean
    Private oTempRichText As New RichTextBox
    ''' <summary>
    ''' Set only once the form has been shown, so TextChanged events fired during construction and
    ''' Load never switch the mode to Modify.
    ''' </summary>
    Private bIsDialogInitialized As Boolean
    Private bIsSavingTemplate As Boolean
    ''' <summary>
    ''' Bound in Load to the editor's inner RichTextBox so its selection, key, mouse and text events
    ''' reach the handlers below.
    ''' </summary>
    Private WithEvents oRichTextBox As RichTextBox
    ''' <summary>
    ''' Lock object that serializes passes of EnsureProtectedRichTextSelections.
    ''' </summary>
    Private oSemaphore As New Object
#End Region
#Region "Public Properties"

    ''' <summary>
    ''' Full path of a template to open. When the file lies directly in EmailTemplateDirectory it is
    ''' preselected in the list; otherwise its contents are loaded as a new template.
    ''' </summary>
    Public Property LoadFile As String = String.Empty
    ''' <summary>
    ''' Chooses between showing caught exceptions through the handler, with this form as owner, and
    ''' only writing them to the event log.
    ''' </summary>
    Public Property DisplayErrors As Boolean
    ''' <summary>
    ''' Folder scanned for .xml templates and written to on save. It must be set before the form
    ''' loads, since Load enumerates it.
    ''' </summary>
    Public Property EmailTemplateDirectory As String = String.Empty
    ''' <summary>
    ''' Mode to open in; the ApplyActiveMode call at the end of Load applies it to the controls.
    ''' </summary>
    Public WriteOnly Property DialogMode() As DialogModes
        Set(ByVal value As DialogModes)
            eMode = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Builds the designer controls and sets the body font to 10 points in its current typeface.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Try
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            rteBody.RichTextBox.Font = New Font(rteBody.RichTextBox.Font.Name, 10)
        Catch ex As Exception
            ' A caller cannot have set DisplayErrors while the constructor is still running, so a
            ' failure here goes to the event log; every handler below uses the same report-or-log
            ' pattern.
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the template list from the folder. Each item stores the file's full path in its Tag
    ''' and its name without extension as its text, and the same names feed the name box's
    ''' auto-complete list.
    ''' </summary>
    Private Sub PopulateEmailTemplates(Optional sPreSelectTemplateName As String = Nothing)
        Try
            Dim oComboItem As DevComponents.DotNetBar.ComboBoxItem = Nothing
            Dim oAutoCompleteItems As AutoCompleteStringCollection = New AutoCompleteStringCollection()

            cboTemplates.Items.Clear()
            ' Sorting is switched off while items are added and back on afterwards, so the list is
            ' ordered once all items are in place.
            cboTemplates.Sorted = False

            'For each 'XML' file in the Email Templates directory pull info into combo
            For Each s In Directory.GetFiles(EmailTemplateDirectory)
                ' The extension match ignores case, so both Welcome.xml and Welcome.XML are
                ' listed; other files in the folder are skipped.
                If (String.Compare(Path.GetExtension(s), ".xml", True) = 0) Then
                    oComboItem = New DevComponents.DotNetBar.ComboBoxItem()
                    oComboItem.Text = Path.GetFileNameWithoutExtension(s)
                    oComboItem.Tag = s
                    cboTemplates.Items.Add(oComboItem)

                    'Add to the text area auto complete as well
                    oAutoCompleteItems.Add(oComboItem.Text)
                End If
            Next

            cboTemplates.Sorted = True
            txtName.AutoCompleteCustomSource = oAutoCompleteItems

            ' Setting SelectedIndex raises SelectedIndexChanged, which loads the matched template
            ' into the editor. After a save, this reselects the saved file and reloads it from
            ' disk.
            If (Not String.IsNullOrEmpty(sPreSelectTemplateName)) Then
                cboTemplates.SelectedIndex = cboTemplates.FindStringExact(sPreSelectTemplateName)
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the file behind the selected item into the name, subject and body fields. It returns
    ''' True only when that read succeeded; with no selection it just disables Delete and returns
    ''' False.
    ''' </summary>
    Private Function LoadEmailTemplate() As Boolean
        Try
            Dim oComboItem As DevComponents.DotNetBar.ComboBoxItem = TryCast(cboTemplates.SelectedItem, DevComponents.DotNetBar.ComboBoxItem)
            Dim sFileName As String
            Dim sMailBody As String = String.Empty
            Dim sMailSubject As String = String.Empty
            Dim bSuccess As Boolean

            If (oComboItem IsNot Nothing) Then

                ' The Tag holds the full file path stored by PopulateEmailTemplates.
                sFileName = CType(oComboItem.Tag, String)

                ' Raised so the text assignments below do not flip the mode to Modify through the
                ' TextChanged handlers; the Finally block lowers it again.
                bLoadingTemplate = True
                cmdDelete.Enabled = True

                txtName.Text = cboTemplates.Text

                If LoadEmailTemplateFromFile(sFileName, sMailBody, sMailSubject) Then

                    ' A subject read back as Nothing clears the box instead of leaving the
                    ' previous template's subject in place.
                    If (sMailSubject IsNot Nothing) Then
                        txtSubject.Text = sMailSubject
                    Else
                        txtSubject.ResetText()
                    End If

                    ' The body is kept as RTF, so protection on merge fields saved in the file
                    ' comes back along with the text.
                    rteBody.RichTextBox.Rtf = sMailBody

                    rteBody.Tag = True
                    bSuccess = True
                End If
            Else
                cmdDelete.Enabled = False
            End If

            Return bSuccess
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            Return False
        Finally
            ' Runs on every exit, so control availability is recomputed for the current selection
            ' and mode even after a failure.
            EnableEmailTemplateModification()

            bLoadingTemplate = False
        End Try
    End Function


    ''' <summary>
    ''' Wraps the keyword in [+ and +], puts it in place of the current selection, then selects and
    ''' protects it as one field. For example, with the caret at 4, keyword Name becomes [+Name+] (8
    ''' characters). After insertion the caret sits at 12, so the selection moves back to 4 with
    ''' length 8 before protection is set.
    ''' </summary>
    Private Function InsertMergeField(sKeyWord As String) As Boolean

        Try
            If (Not String.IsNullOrEmpty(sKeyWord)) Then

                With rteBody.RichTextBox

                    sKeyWord = "[+" & sKeyWord & "+]"
                    .SelectedText = sKeyWord
                    ' Guards against a negative start when the caret ends up before the inserted
                    ' length.
                    If (.SelectionStart >= sKeyWord.Length) Then
                        .SelectionStart -= sKeyWord.Length 'Move the selection to the start of the inserted text
                        .SelectionLength = sKeyWord.Length
                        .SelectionProtected = True

                    End If
                End With
            End If

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Each selection change reloads the chosen template and allows Select only while an item is
    ''' chosen.
    ''' </summary>
    Private Sub cboTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTemplates.SelectedIndexChanged
        Try
            LoadEmailTemplate()

            cmdUpdate.Enabled = (cboTemplates.SelectedItem IsNot Nothing)

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' In View the form closes without asking; in Modify or Create, answering No cancels the close
    ''' and keeps the unsaved edits.
    ''' </summary>
    Private Sub frmEmailTemplates_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If eMode <> DialogModes.View Then
                e.Cancel = MessageBox.Show(Me, "Are you sure you want to cancel email template modifications?", My.Settings.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Dialog load 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmEmailTemplates_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            Me.rteBody.HeaderText = My.Resources.resUIMessages.EMAIL_BODY
            'Disable the EMAIL action modes from the rich text editor
            rteBody.ToolVisible(Zalbevio.Remark.Editors.RichText.RichTextEditor.Tools.Email) = False

            'Get the latest spell checking plug in object
            Me.rteBody.RefreshSpellChecker()
            ' Binding here routes the inner box's selection, key, mouse and text events to this
            ' form's handlers.
            oRichTextBox = rteBody.RichTextBox

            cboTemplates.DrawMode = DrawMode.OwnerDrawFixed

            Dim sTempFileName As String = Nothing

            'If display was passed the path to look at templates
            If (File.Exists(LoadFile) AndAlso
                String.Equals(Path.GetDirectoryName(LoadFile), _
                            EmailTemplateDirectory.TrimEnd("\"c), _
                            StringComparison.OrdinalIgnoreCase)) Then
                ' The file sits directly in the template folder, so its bare name is used to
                ' preselect it. The folders are compared case-insensitively with trailing
                ' backslashes trimmed; for example, Templates\Welcome.xml against a folder of
                ' Templates\ yields Welcome.
                sTempFileName = Path.GetFileNameWithoutExtension(LoadFile)
            End If

            'Load the datasource type combo box with the email templates in the given template
            'directory
            PopulateEmailTemplates(sTempFileName)

            ' No list entry matched, so a file outside the template folder is opened as the start
            ' of a new template. Create mode makes the later save write a copy into the folder
            ' under the name shown.
            If (cboTemplates.SelectedItem Is Nothing AndAlso File.Exists(LoadFile)) Then
                Dim sMailbody As String = String.Empty
                Dim sSubject As String = String.Empty

                If LoadEmailTemplateFromFile(LoadFile, sMailbody, sSubject) Then
                    If (sSubject IsNot Nothing) Then
                        txtSubject.Text = sSubject
                    Else
                        txtSubject.ResetText()
                    End If

                    rteBody.RichTextBox.Rtf = sMailbody
                    rteBody.Tag = True
                    txtName.Text = Path.GetFileNameWithoutExtension(LoadFile)

                    DialogMode = DialogModes.Create
                End If
            End If

            ' Lowered only after the initial fill, so the text set above does not count as an
            ' edit.
            bLoadingTemplate = False

            ' Applies the mode the caller set through DialogMode, or Create when an outside file
            ' was loaded.
            ApplyActiveMode()

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' In View this is the Select button and closes the dialog with OK. In Modify or Create it
    ''' checks that name and subject are not blank, saves, and on success returns to View.
    ''' </summary>
    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        Try
            If eMode <> DialogModes.View Then


                If (String.IsNullOrWhiteSpace(txtName.Text)) Then
                    'No name provided... 
                    MessageBox.Show(Me, "Please provide a name for the email template before continuing.", My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Focus is moved only to a control that can take it.
                    If (txtName.Visible AndAlso txtName.Enabled) Then
                        txtName.Focus()
                    End If
                    Exit Sub
                End If

                If (String.IsNullOrWhiteSpace(txtSubject.Text)) Then
                    'No subject provided... 
                    MessageBox.Show(Me, "Please provide a subject for the email before continuing.", My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If (txtSubject.Visible AndAlso txtSubject.Enabled) Then
                        txtSubject.Focus()
                    End If
                    Exit Sub
                End If

                bIsSavingTemplate = True

                ' On failure the mode is left unchanged, so the edits remain and the user can
                ' retry or cancel.
                If (SaveEmailTemplate()) Then
                    eMode = DialogModes.View
                    'Reset the dialog view to the correct mode.
                    ApplyActiveMode()
                End If

                bIsSavingTemplate = False
            Else
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            bIsSavingTemplate = False
        End Try

    End Sub

    ''' <summary>
    ''' Shared by the name and subject boxes. The first user edit after the form is shown turns View
    ''' into Modify; edits made while loading, or while already in Modify or Create, change nothing.
    ''' </summary>
    Private Sub DataModification(sender As Object, e As System.EventArgs) Handles txtName.TextChanged, txtSubject.TextChanged
        Try
            If bIsDialogInitialized AndAlso Not bLoadingTemplate AndAlso eMode = DialogModes.View Then
                eMode = DialogModes.Modify
                ApplyActiveMode()
            End If

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets captions and enables the list, New and Update for the current mode, then refreshes the
    ''' editing controls through EnableEmailTemplateModification. The handlers call it after they
    ''' change the mode.
    ''' </summary>
    Public Sub ApplyActiveMode()

        Try
            Select Case eMode
                Case DialogModes.View
                    'Set close buttons correct text.
                    cmdClose.Text = My.Resources.LabelCancel
                    cboTemplates.Enabled = True
                    cmdNew.Enabled = True
                    ' In View, Select needs a chosen template.
                    cmdUpdate.Enabled = cboTemplates.SelectedItem IsNot Nothing
                    cmdUpdate.Text = My.Resources.LabelSelect
                Case DialogModes.Modify, DialogModes.Create
                    cmdUpdate.Enabled = True
                    cmdClose.Text = My.Resources.LabelCancel
                    ' The list and New are disabled while editing, so the template being edited
                    ' cannot be switched away from until the edit is saved or cancelled.
                    cboTemplates.Enabled = False
                    cmdNew.Enabled = False
                    ' Create shows Save and Modify shows Update.
                    cmdUpdate.Text = IIf(eMode = DialogModes.Create, My.Resources.LabelSave, My.Resources.LabelUpdate)
            End Select

            EnableEmailTemplateModification()
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Validates, then writes the subject and RTF body to the trimmed name plus .xml in the
    ''' template folder. It then rebuilds the list with the saved name preselected, and returns
    ''' False if validation or writing fails.
    ''' </summary>
    Private Function SaveEmailTemplate() As Boolean
        Dim bSuccess As Boolean
        Try
            If (IsEmailTemplateValid()) Then
                ' The name is trimmed, so " Welcome " is saved as Welcome.xml.
                Dim sName As String = txtName.Text.Trim()
                Dim sMailBody As String = rteBody.RichTextBox.Rtf

                If (SaveEmailTemplateToFile(Path.Combine(EmailTemplateDirectory, sName & ".xml"), txtSubject.Text, sMailBody)) Then
                    PopulateEmailTemplates(sName)
                    bSuccess = True
                End If
            End If
            Return bSuccess
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns False with a message when the trimmed name or the body's plain text is empty. When
    ''' the target file already exists, it may ask before replacing it.
    ''' </summary>
    Private Function IsEmailTemplateValid() As Boolean
        Dim bIsValid As Boolean = True
        Try
            Dim sName As String = txtName.Text.Trim()

            If String.IsNullOrEmpty(sName) Then
                bIsValid = False
                MessageBox.Show(Me, "Please provide a name for the email template.", My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtName.Focus()
            ElseIf String.IsNullOrEmpty(rteBody.RichTextBox.Text) Then
                bIsValid = False
                MessageBox.Show(Me, "Please specify an email template body.", My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                rteBody.RichTextBox.Focus()
            ElseIf File.Exists(Path.Combine(EmailTemplateDirectory, sName & ".xml")) Then
                'If an email template of the same name exists, ask the user if the old file should be replaced
                If (eMode = DialogModes.Create) Then
                    ' In Create mode, any existing file of that name prompts. Answering No returns
                    ' False and selects the name for editing.
                    bIsValid = MessageBox.Show(Me, "An email template with that name already exists." & vbCrLf & "Would you like to replace it?", My.Settings.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes

                    If (Not bIsValid) Then
                        If (txtName.Focus()) Then
                            txtName.SelectAll()
                        End If
                    End If
                ElseIf (eMode = DialogModes.Modify AndAlso String.Compare(cboTemplates.Text, sName, True) <> 0) Then

                    ' In Modify mode, only a rename onto another existing template prompts, with
                    ' names compared without case; saving under the template's own name overwrites
                    ' without asking. After a confirmed rename, the new file is written and the
                    ' file under the old name stays in the folder.
                    bIsValid = MessageBox.Show(Me, "An email template with that name already exists." & vbCrLf & "Would you like to replace it?", My.Settings.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes

                    If (Not bIsValid) Then
                        If (txtName.Focus()) Then
                            txtName.SelectAll()
                        End If
                    End If
                End If
            End If

            Return bIsValid
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the file behind the selected item and removes the item from the list. It returns
    ''' True once the item is removed, including when the file was already gone, and False with
    ''' nothing selected or after a failure.
    ''' </summary>
    Private Function DeleteEmailTemplate() As Boolean
        Dim bSuccess As Boolean
        ' Static, so the counter lives across calls; it is reset to zero before each delete.
        Static iFileDeleteCounter As Int32

        Try
            ' With nothing selected, or an item that is not a ComboBoxItem, no file is touched and
            ' False is returned.
            Dim oComboItem As DevComponents.DotNetBar.ComboBoxItem = TryCast(cboTemplates.SelectedItem, DevComponents.DotNetBar.ComboBoxItem)

            If (oComboItem IsNot Nothing) Then

                Dim sFileName As String = CType(oComboItem.Tag, String)

                If (File.Exists(sFileName)) Then
                    iFileDeleteCounter = 0
' A failed delete jumps back here at once, with no delay. That gives one attempt plus up to five
' retries, six in all; after that the last exception is rethrown to the outer handler, which
' reports it and returns False.
Retry:
                    Try
                        File.Delete(sFileName)
                    Catch ex As Exception
                        iFileDeleteCounter += 1
                        If iFileDeleteCounter <= 5 Then
                            GoTo Retry
                        Else
                            Throw ex
                        End If
                    End Try

                End If

                ' The item is removed only after the delete succeeded or the file was found
                ' missing.
                cboTemplates.Items.Remove(oComboItem)

                bSuccess = True
            End If

            Return bSuccess
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Because of AndAlso, nothing is deleted when the answer is No. After a Yes and a successful
    ''' delete, all fields are cleared under bLoadingTemplate, the mode returns to View and the list
    ''' is rebuilt.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        Try
            'prompt to see if we should delete this template
            If (cboTemplates.SelectedItem IsNot Nothing) Then
                If (MessageBox.Show(Me, My.Resources.resUIMessages.DELETE_EMAIL_TEMPLATE_PROMPT, My.Settings.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes AndAlso
                     DeleteEmailTemplate()) Then
                    'Clear the Email Template UI
                    bLoadingTemplate = True
                    txtName.Text = String.Empty
                    txtSubject.Text = String.Empty
                    rteBody.RichTextBox.ResetText()
                    eMode = DialogModes.View
                    ' Called without a name, so nothing is selected afterwards and the editing
                    ' controls end up disabled.
                    PopulateEmailTemplates()
                    ApplyActiveMode()
                End If
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            ' Lowered in Finally so a failure while clearing cannot leave later edits ignored.
            bLoadingTemplate = False
        End Try
    End Sub

    ''' <summary>
    ''' Enables name, subject and body when a template is selected or a new one is being created.
    ''' Insert also needs an empty text selection, and Delete is offered only in View with a
    ''' selection. Example: Create with no list selection and no text selected enables everything
    ''' except Delete.
    ''' </summary>
    Private Sub EnableEmailTemplateModification()
        Try
            Dim bSelectionAvailable As Boolean = cboTemplates.SelectedItem IsNot Nothing

            txtName.Enabled = (bSelectionAvailable OrElse eMode = DialogModes.Create)
            lblName.Enabled = (bSelectionAvailable OrElse eMode = DialogModes.Create)

            txtSubject.Enabled = (bSelectionAvailable OrElse eMode = DialogModes.Create)
            lblSubject.Enabled = (bSelectionAvailable OrElse eMode = DialogModes.Create)

            rteBody.Enabled = (bSelectionAvailable OrElse eMode = DialogModes.Create)

            cmdInsert.Enabled = (bSelectionAvailable OrElse eMode = DialogModes.Create) AndAlso rteBody.RichTextBox.SelectionLength = 0

            cmdDelete.Enabled = bSelectionAvailable AndAlso eMode = DialogModes.View
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The mode is set to Create before any field is cleared. The edit handlers act only in View,
    ''' so the resulting TextChanged events do not switch to Modify.
    ''' </summary>
    Private Sub cmdNew_Click(sender As Object, e As EventArgs) Handles cmdNew.Click
        Try
            eMode = DialogModes.Create

            If (cboTemplates.SelectedItem IsNot Nothing) Then
                'Reset based off of new template.
                Dim bResetFields As Boolean = MessageBox.Show(Me, "Would you like to create a new email template based off of the current message?", My.Settings.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No

                ' A No answer starts from blank fields; Yes keeps the current name, subject and
                ' body as the basis for the new template.
                If (bResetFields) Then
                    txtName.Text = String.Empty
                    txtSubject.ResetText()
                    rteBody.RichTextBox.ResetText()
                End If
            End If

            ApplyActiveMode()


            txtName.Focus()
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Cancel closes the dialog only in View. In Modify or Create, a confirmed cancel reverts the
    ''' fields and returns to View without closing.
    ''' </summary>
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try

            If eMode = DialogModes.View Then
                ' Setting DialogResult closes the modal dialog, and FormClosing does not prompt
                ' because the mode is View.
                DialogResult = Windows.Forms.DialogResult.Cancel
            Else
                If MessageBox.Show(Me, "Are you sure you want to cancel email template modifications?", My.Settings.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                    'Reload the selected template to revert any changes
                    If (cboTemplates.SelectedItem IsNot Nothing) Then
                        ' Reloading from disk discards the edits to an existing template.
                        LoadEmailTemplate()
                    Else
                        'All edits must have been for new email template
                        txtName.Text = String.Empty
                        txtSubject.ResetText()
                        rteBody.RichTextBox.ResetText()
                    End If

                    eMode = DialogModes.View
                    ApplyActiveMode()
                End If
            End If

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

#Region "RichTextBox Events"

    ''' <summary>
    ''' Every caret or selection move re-evaluates whether Insert is available.
    ''' </summary>
    Private Sub oRichTextBox_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles oRichTextBox.SelectionChanged
        Try
            UpdateTools()
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Insert is enabled only with an empty selection, so the button places a field at the caret
    ''' rather than over selected text.
    ''' </summary>
    Private Sub UpdateTools()
        Try

            With rteBody.RichTextBox
                cmdInsert.Enabled = (.SelectionLength = 0)
            End With

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Intercepts Delete and Backspace keys that would touch a merge field. The key's default
    ''' action is suppressed, the selection is widened to whole fields, and the text is removed only
    ''' if the user confirms.
    ''' </summary>
    Private Sub oRichTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles oRichTextBox.KeyDown
        Dim bDeleteSelectedProtectedFields As Boolean
        Try
            If (e.KeyCode = Windows.Forms.Keys.Delete OrElse e.KeyCode = Windows.Forms.Keys.Back) AndAlso
                (oRichTextBox.SelectionProtected OrElse rteBody.SelectionContainsProtectedText()) Then
                bDeleteSelectedProtectedFields = True
            ElseIf (e.KeyCode = Windows.Forms.Keys.Back AndAlso rteBody.IsPreviousCharacterProtected()) Then
                bDeleteSelectedProtectedFields = True
                rteBody.RichTextBox.SelectionStart -= 1
            End If

            If (bDeleteSelectedProtectedFields) Then
                ' Handled stops the RichTextBox from applying the key itself, whatever the user
                ' answers.
                e.Handled = True

                'Fire off self healing code so that we know which text is actually protected and which is not...that way we can prompt the user correctly
                'if they delete their current selection.
                EnsureProtectedRichTextSelections(rteBody.RichTextBox)

                If (MessageBox.Show(Me, "Are you sure you want to delete any selected merge fields?", My.Settings.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
                    ' Protection is cleared first because a RichTextBox will not change protected
                    ' text; replacing the selected RTF with an empty string then deletes the
                    ' selection.
                    rteBody.RichTextBox.SelectionProtected = False
                    rteBody.RichTextBox.SelectedRtf = String.Empty
                End If
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' After a mouse selection, widens it to whole fields. A right click pops up the merge-field
    ''' menu at the pointer when Insert is visible and enabled.
    ''' </summary>
    Private Sub oRichTextBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles oRichTextBox.MouseUp
        Try
            'Fire off self healing code so that we know which text is actually protected and which is not...that way we can prompt the user correctly
            'if they delete their current selection.
            EnsureProtectedRichTextSelections(rteBody.RichTextBox)

            If (e.Button = Windows.Forms.MouseButtons.Right AndAlso cmdInsert.Visible AndAlso cmdInsert.Enabled) Then
                cmdInsert.Popup(Windows.Forms.Control.MousePosition)
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Body edits switch View to Modify under the same conditions as DataModification.
    ''' </summary>
    Private Sub oRichTextBox_TextChanged(sender As Object, e As EventArgs) Handles oRichTextBox.TextChanged
        Try
            If bIsDialogInitialized AndAlso Not bLoadingTemplate AndAlso eMode = DialogModes.View Then
                eMode = DialogModes.Modify
                ApplyActiveMode()
            End If

            rteBody.Tag = True
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the editor before a protected selection is deleted. After the selection is
    ''' widened, a No answer sets bCancel to stop the deletion.
    ''' </summary>
    Private Sub rteBody_BeforeDeleteProtectedSelection(ByRef bCancel As Boolean) Handles rteBody.BeforeDeleteProtectedSelection
        Try
            'Fire off self healing code so that we know which text is actually protected and which is not...that way we can prompt the user correctly
            'if they delete their current selection.
            EnsureProtectedRichTextSelections(rteBody.RichTextBox)

            bCancel = MessageBox.Show(Me, "Are you sure you want to delete any selected merge fields or web form links?", My.Settings.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs before the editor applies formatting. It records every protected run in
    ''' oKeywordCoordinates, then clears protection on the selection so the format can be applied to
    ''' it; rteBody_FormatChanged restores the protection afterwards.
    ''' </summary>
    Private Sub rteBody_BeforeFormatChange() Handles rteBody.BeforeFormatChange
        Try
            'Fire off self healing code so that we know which text is actually protected and which is not...that way we can prompt the user correctly
            'if they delete their current selection.
            EnsureProtectedRichTextSelections(rteBody.RichTextBox, oKeywordCoordinates)

            'Temporarialy disable keyword selection.
            rteBody.RichTextBox.SelectionProtected = False
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Re-protects each recorded run once formatting is applied. On a scratch copy of the RTF it
    ''' selects each run from start through its inclusive end (length end − start + 1, so 3–10 gives
    ''' 8) and protects it. It then writes the RTF back and restores the selection captured on
    ''' entry.
    ''' </summary>
    Private Sub rteBody_FormatChanged() Handles rteBody.FormatChanged
        Dim oTempControl As RichTextBox = Nothing
        Try
            Dim iStart As Int32 = rteBody.RichTextBox.SelectionStart
            Dim iLength As Int32 = rteBody.RichTextBox.SelectionLength
            Dim iEnd As Int32

            If (oKeywordCoordinates IsNot Nothing) Then

                oTempControl = New RichTextBox
                oTempControl.Rtf = rteBody.RichTextBox.Rtf

                For Each iKeywordStart As Int32 In oKeywordCoordinates.Keys
                    iEnd = oKeywordCoordinates(iKeywordStart)
                    oTempControl.Select(iKeywordStart, iEnd - iKeywordStart + 1)
                    oTempControl.SelectionProtected = True
                Next

                rteBody.RichTextBox.Rtf = oTempControl.Rtf
                rteBody.RichTextBox.Select(iStart, iLength)
            End If
        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            ' The scratch box is disposed on every path, including failure.
            If (oTempControl IsNot Nothing) Then
                oTempControl.Dispose()
            End If
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' From here on, user edits can switch the mode; the spell checker is refreshed again once the
    ''' form is displayed.
    ''' </summary>
    Private Sub frmEmailTemplates_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try

            bIsDialogInitialized = True

            rteBody.RefreshSpellChecker()

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Gets whether or not the currently selected text contains any protected characters
    ''' </summary>
    ''' <param name="oRTB">Source Richtextbox we are working with</param>
    ''' <returns>True if the current selection contains at least one protected character; False otherwise.</returns>
    ''' <remarks></remarks>
    Friend Function SelectionContainsProtectedText(ByVal oRTB As RichTextBox, oTempRTB As RichTextBox) As Boolean

        ' Returns True on the first protected character in the selection, and False when nothing
        ' is selected or oRTB is Nothing. A caller-supplied oTempRTB has its Rtf overwritten and
        ' is left open; one created here is disposed.
        If oRTB IsNot Nothing AndAlso oRTB.SelectionLength > 0 Then
            Dim bDisposeTempRTB As Boolean = oTempRTB Is Nothing
            If oTempRTB Is Nothing Then
                oTempRTB = New RichTextBox
            End If

            oTempRTB.Rtf = oRTB.Rtf

            Dim iStartPos As Int32 = oRTB.SelectionStart

            ' Characters are probed one at a time in the copy, so the source box's selection is
            ' left untouched.
            For iPos As Int32 = iStartPos To (oRTB.SelectionStart + oRTB.SelectionLength - 1)
                oTempRTB.Select(iPos, 1)
                If oTempRTB.SelectionProtected Then
                    SelectionContainsProtectedText = True
                    Exit For
                End If
            Next iPos
            If bDisposeTempRTB Then oTempRTB.Dispose()
        End If

    End Function

    ''' <summary>
    ''' Widens the source box's selection so it does not cut through a protected run. It records
    ''' each run closed inside the loop in oProtectionCoordinates, plus a run reaching the end of
    ''' the text when the selection touches it. The dictionary is cleared first, or created when
    ''' Nothing is passed. Probing happens on a scratch copy, and the source is reselected only when
    ''' the selection changed.
    ''' </summary>
    Friend Sub EnsureProtectedRichTextSelections(ByRef oSourceRichTextBox As RichTextBox, Optional ByRef oProtectionCoordinates As Dictionary(Of Int32, Int32) = Nothing)

        Dim oTempControl As RichTextBox = New RichTextBox()

        Try

            SyncLock oSemaphore

                If oSourceRichTextBox IsNot Nothing AndAlso (Not oSourceRichTextBox.IsDisposed) Then
                    Dim iSelectionStart As Int32 = oSourceRichTextBox.SelectionStart
                    ' Inclusive end index of the selection; with nothing selected it equals the
                    ' caret position.
                    Dim iNewSelectionEnd As Int32 = iSelectionStart
                    Dim iSelectionLength As Int32 = oSourceRichTextBox.SelectionLength
                    ' -1 means no protected run is open.
                    Dim iProtectedRegionStart As Int32 = -1
                    Dim iProtectedRegionEnd As Int32 = -1
                    Dim bModifiedSelection As Boolean
                    ' Collects the text of the run being scanned so a closing ] can be seen, which
                    ' ends a field even when another protected field follows at once.
                    Dim sTempRetriever As New Text.StringBuilder
                    Dim sNextCharacter As String = Nothing


                    'Reset and initialize for keyword registration process.
                    If (oProtectionCoordinates IsNot Nothing) Then
                        oProtectionCoordinates.Clear()
                    Else
                        oProtectionCoordinates = New Dictionary(Of Int32, Int32)
                    End If


                    oTempControl.Rtf = oSourceRichTextBox.Rtf

                    If (iSelectionLength > 0) Then
                        iNewSelectionEnd = iSelectionStart + oSourceRichTextBox.SelectionLength - 1
                    End If


                    ' Take Hi [+Name+] x with positions 3–10 protected. The run opens on [ at 3.
                    ' At 10 the collected text [+Name+] ends with ], so the else branch runs. The
                    ' next character, a space at 11, is unprotected, so the run closes with end 10
                    ' and (3, 10) is recorded.
                    For iPos As Int32 = 0 To oTempControl.TextLength - 1

                        'Select this character.
                        oTempControl.SelectionStart = iPos
                        oTempControl.SelectionLength = 1

                        If (oTempControl.SelectionProtected) Then
                            sTempRetriever.Append(oTempControl.SelectedText)
                        End If

                        ' Protected characters open or extend a run until the collected text ends
                        ' with ]. That ], or the first unprotected character after a run, is
                        ' handled by the else branch.
                        If (oTempControl.SelectionProtected AndAlso (Not sTempRetriever.ToString.EndsWith("]"))) Then
                            'If this character is part of a protected block (keyword)...
                            If (iProtectedRegionStart < 0) Then
                                'store the position of the current position in the file..
                                iProtectedRegionStart = iPos
                            End If
                        Else
                            If (iProtectedRegionStart >= 0) Then

                                ' A run closes when the next character is unprotected, absent, or
                                ' the [ of another field; otherwise adjoining protected text keeps
                                ' the run open.
                                If (Not IsNextCharacterProtected(oTempControl, sNextCharacter) OrElse (Not String.IsNullOrEmpty(sNextCharacter) AndAlso String.Compare(sNextCharacter, "[", True) = 0)) Then
                                    sTempRetriever.Length = 0

                                    If (Not oTempControl.SelectionProtected) Then
                                        ' If the run ended on an unprotected character, its last
                                        ' index is the one before; if it ended on a ], the ]
                                        ' itself is the last index.
                                        iProtectedRegionEnd = iPos - 1
                                    Else
                                        iProtectedRegionEnd = iPos
                                    End If

                                    'we reached the end of a protected block of keywords 
                                    'register this block in the keyword coordinates dictionary
                                    'so we can 'self heal' future missteps..
                                    oProtectionCoordinates.Add(iProtectedRegionStart, iProtectedRegionEnd)

                                    'If the currently selected text contains all or some of
                                    'this protected region..
                                    If (iSelectionStart > iProtectedRegionStart) Then
                                        ' A selection starting at 5 inside a run at 3–10 moves
                                        ' back to start at 3.
                                        If (iSelectionStart <= iProtectedRegionEnd) Then
                                            bModifiedSelection = True

                                            'Make sure our current selection
                                            'starts on or before the start of the 
                                            'protected block.
                                            iSelectionStart = iProtectedRegionStart
                                        End If
                                    End If

                                    If (iNewSelectionEnd >= iProtectedRegionStart) Then
                                        ' A selection ending at 6 inside a run at 3–10 is extended
                                        ' to end at 10, so the Select below becomes (3, 8).
                                        If (iNewSelectionEnd < iProtectedRegionEnd) Then
                                            bModifiedSelection = True
                                            'Make sure our current selection
                                            'ends on or after the end of the protected block.
                                            iNewSelectionEnd = iProtectedRegionEnd
                                        End If
                                    End If


                                    'Reset for next keyword search
                                    iProtectedRegionStart = -1
                                End If
                            End If
                        End If

                    Next iPos

                    ' A run still open after the last character reaches the end of the text. It is
                    ' recorded only when the selection end is at or past its start, and in that
                    ' case the selection end is moved to the text's last index.
                    If (iProtectedRegionStart >= 0) Then
                        iProtectedRegionEnd = oTempControl.TextLength - 1

                        If (iSelectionStart > iProtectedRegionStart) Then
                            If (iSelectionStart <= iProtectedRegionEnd) Then
                                'Make sure our current selection
                                'starts on or before the start of the 
                                'protected block.
                                iSelectionStart = iProtectedRegionStart
                            End If
                        End If


                        If (iNewSelectionEnd >= iProtectedRegionStart) Then
                            'If the currently selected text contains all or some of
                            'this protected region..
                            oProtectionCoordinates.Add(iProtectedRegionStart, iProtectedRegionEnd)
                            bModifiedSelection = True
                            'Make sure our current selection
                            'ends after or on the protected block.
                            iNewSelectionEnd = iProtectedRegionEnd
                        End If
                    End If


                    If (bModifiedSelection) Then
                        ' The length is the inclusive end minus the start, plus one.
                        oSourceRichTextBox.Select(iSelectionStart, iNewSelectionEnd - iSelectionStart + 1)
                    End If
                End If

            End SyncLock

        Catch ex As Exception
            If DisplayErrors Then
                ExceptionHandler.HandleException(ex, Me)
            Else
                ExceptionHandler.WriteExceptionToEventLog(ex, EventLogEntryType.Error)
            End If
        Finally
            If (oTempControl IsNot Nothing) Then
                oTempControl.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns whether the character after the selection start is protected, then leaves a
    ''' one-character selection at the original start. It returns False when the start is at or past
    ''' the last character.
    ''' </summary>
    Private Function IsNextCharacterProtected(ByVal oRTB As RichTextBox) As Boolean

        If oRTB IsNot Nothing Then
            Dim iPos As Int32 = oRTB.SelectionStart

            If iPos < (oRTB.TextLength - 1) Then
                'Get next character and check it's protection
                oRTB.Select(iPos + 1, 1)
                IsNextCharacterProtected = oRTB.SelectionProtected
                oRTB.Select(iPos, 1)
            End If
        End If

    End Function

    ''' <summary>
    ''' Works like the overload above, but also returns the following character through
    ''' sNextCharacter, which stays Nothing when there is none. EnsureProtectedRichTextSelections
    ''' uses it to spot a [ that begins an adjoining field.
    ''' </summary>
    Private Function IsNextCharacterProtected(ByVal oRTB As RichTextBox, ByRef sNextCharacter As String) As Boolean

        sNextCharacter = Nothing

        If oRTB IsNot Nothing Then
            Dim iPos As Int32 = oRTB.SelectionStart

            If iPos < (oRTB.TextLength - 1) Then
                'Get next character and check it's protection
                oRTB.Select(iPos + 1, 1)
                sNextCharacter = oRTB.SelectedText
                IsNextCharacterProtected = oRTB.SelectionProtected
                oRTB.Select(iPos, 1)
            End If
        End If

    End Function

    ''' <summary>
    ''' Checks the character just before the caret in a copy of the RTF, returning False at position
    ''' 0 or when oRTB is Nothing. A supplied oTempRTB is overwritten and left open; a created one
    ''' is disposed.
    ''' </summary>
    Friend Function IsPreviousCharacterProtected(ByVal oRTB As RichTextBox, oTempRTB As RichTextBox) As Boolean

        If oRTB IsNot Nothing Then
            Dim iPrecedingCharPos As Int32 = oRTB.SelectionStart

            If iPrecedingCharPos > 0 Then
                Dim bDisposeTempRTB As Boolean = oTempRTB Is Nothing
                If (oTempRTB Is Nothing) Then
                    oTempRTB = New RichTextBox()
                End If

                oTempRTB.Rtf = oRTB.Rtf

                oTempRTB.Select(iPrecedingCharPos - 1, 1)
                IsPreviousCharacterProtected = oTempRTB.SelectionProtected
                If bDisposeTempRTB Then oTempRTB.Dispose()
            End If
        End If

    End Function

    ''' <summary>
    ''' Click handler for merge-field buttons. The clicked button's text becomes the keyword, so a
    ''' button labelled FirstName inserts [+FirstName+].
    ''' </summary>
    Friend Sub cmdInsertMergeField(sender As Object, e As EventArgs)
        Dim oButtonItem As DevComponents.DotNetBar.ButtonItem = CType(sender, DevComponents.DotNetBar.ButtonItem)

        InsertMergeField(oButtonItem.Text)
    End Sub

    Private Sub frmEmailTemplates_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

    End Sub
End Class
