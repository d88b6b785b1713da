Imports System.IO

Public Class Generator
    Private Const ExceptionLogSuffix As String = "-exception-log.txt"
    Private Const FillablePDFSuffix As String = "-fillable.pdf"
    Private Const MaxFilenameLength As Integer = 260
    Private isGenerating As Boolean

    Private Function IsPathLengthLimitExceeded(path As String, verbose As Boolean) As Boolean
        If String.IsNullOrEmpty(path) Then Return False
        ' Exactly 260 characters counts as exceeded: a 259-character path passes and a
        ' 260-character one fails. Null or empty paths never count as exceeded.
        If path.Length < MaxFilenameLength Then Return False
        If verbose Then
            MessageBox.Show(Me, $"The maximum filename length will be exceeded during generation.{vbNewLine}{vbNewLine}Please move your templates to a new location or rename your templates and try again.", $"Path Limit ({MaxFilenameLength})", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Displays a Browse For Folder dialog, allowing the user to select a directory containing Office templates (*.omr files).
    ''' If a subsequent browse is triggered and the currently selected directory exists, it will be the default directory shown in the dialog 
    ''' (so that the user can select another folder a level up if their templates are spread between nested/child folders).
    ''' If the selected directory would cause Office files to exceed the filename length limit, the selection is not applied.
    ''' </summary>
    Private Sub cmdTemplateDirectory_Click(sender As Object, e As EventArgs) Handles cmdTemplateDirectory.Click
        If Directory.Exists(txtTemplateDirectory.Text) Then fbdFolder.SelectedPath = txtTemplateDirectory.Text

        If fbdFolder.ShowDialog() = DialogResult.OK Then
            If Not IsPathLengthLimitExceeded(fbdFolder.SelectedPath, verbose:=True) Then txtTemplateDirectory.Text = fbdFolder.SelectedPath
        End If
    End Sub

    Private Sub cmdGenerate_Click(sender As Object, e As EventArgs) Handles cmdGenerate.Click
        Try
            Me.GenerateFillableAnswerSheets(txtTemplateDirectory.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Generation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning Or MessageBoxIcon.Error)
            EnableButtons()
        End Try
    End Sub

    Private Sub CleanupExistingFiles(directory As DirectoryInfo)
        ' Checks to see if the directory exists
        If directory IsNot Nothing AndAlso directory.Exists Then
            ' Deletes any existing exception log files
            For Each file As FileInfo In directory.GetFiles($"*{ExceptionLogSuffix}")
                TryDeleteFile(file)
            Next

            ' Deletes any existing fillable PDFs
            For Each file As FileInfo In directory.GetFiles($"*{FillablePDFSuffix}")
                TryDeleteFile(file)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Failures are swallowed. A locked fillable PDF survives cleanup and is reported by the delete
    ''' attempt in the loop.
    ''' </summary>
    Private Sub TryDeleteFile(file As FileInfo)
        Try
            ' Verifies the file exists before trying to delete it
            If file.Exists Then file.Delete()
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub

    Private Function GenerateFillableAnswerSheets(templateDirectory As String) As Boolean
        ' This check sits outside the Try, so a missing folder throws to the caller without
        ' touching the cursor or isGenerating.
        Dim templateDirectoryInfo As DirectoryInfo = New DirectoryInfo(templateDirectory)
        If Not templateDirectoryInfo.Exists Then
            Throw New Exception($"The specified folder does not exist: {templateDirectory}")
        End If

        Try
            Me.Cursor = Cursors.AppStarting
            ' isGenerating must be set before EnableButtons so both buttons are disabled for the
            ' run. The Finally block resets it even after an early Return.
            isGenerating = True
            EnableButtons()

            ' Clearing earlier outputs first means the File.Exists check after generation reflects
            ' this run only, and stale logs don't linger.
            CleanupExistingFiles(templateDirectoryInfo)

            Dim templateFiles() As FileInfo = templateDirectoryInfo.GetFiles("*.omr")
            Dim successfulPdfFiles As New List(Of String)
            Dim failedTemplateFiles As New List(Of String)

            pgbProgress.Minimum = 0
            pgbProgress.Maximum = templateFiles.Count
            pgbProgress.Value = 0
            pgbProgress.Visible = True

            For Each template As FileInfo In templateFiles
                ' Incrementing before the work means the bar reaches Maximum (the template count)
                ' on the last template and never exceeds it.
                pgbProgress.Value += 1
                ' The loop runs on the UI thread, so the form is repainted explicitly to show
                ' progress.
                Me.Refresh()

                Dim templateFileName As String = template.FullName
                ' Exit For ends the whole run, not just this template. The remaining templates go
                ' untried and count as unsuccessful in the summary.
                If IsPathLengthLimitExceeded(templateFileName, verbose:=True) Then Exit For

                Dim nonFillablePdfFileName As String = Path.Combine(template.DirectoryName, $"{Path.GetFileNameWithoutExtension(template.Name)}.pdf")
                If IsPathLengthLimitExceeded(nonFillablePdfFileName, verbose:=True) Then Exit For

                ' For example, "Exam1.omr" yields "Exam1-fillable.pdf", using "Exam1.pdf" as the
                ' source when present.
                Dim fillablePdfFileName As String = Path.Combine(template.DirectoryName, $"{Path.GetFileNameWithoutExtension(template.Name)}{FillablePDFSuffix}")
                If IsPathLengthLimitExceeded(fillablePdfFileName, verbose:=True) Then Exit For

                ' If the fillable PDF already exists, delete it so that it can be regenerated
                If File.Exists(fillablePdfFileName) Then
                    ' After cleanup, this is reached only for files that cleanup could not delete.
                    Try
                        File.Delete(fillablePdfFileName)
                    Catch fileAccessException As Exception
                        ' Multiple file-access conditions could reach this point:
                        ' - The user already has the PDF open in, for example, Adobe Reader, and Windows is preventing it from being overwritten.
                        ' - The PDF is marked as read-only.
                        ' - The user doesn't have write rights on the directory.
                        '
                        ' In these cases, we want to terminate the generation for this template because regenerating the fillable PDF will fail because of the access issue above.

                        ' Shows an error explaining the cause and skips this template, generation will process the next template file.
                        MessageBox.Show($"The fillable PDF already exists and could not be deleted. This means it's probably open in another application. This fillable PDF will not be regenerated: {vbNewLine}{vbNewLine}{Path.GetFileName(fillablePdfFileName)}", $"File Access Error - {Path.GetFileName(fillablePdfFileName)}", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        ' Treats file-access exceptions like template-generation exceptions by logging the exception for subsequent resolution into a text file in the template's directory.
                        ' Does not, however, attempt to open any related templates.
                        LogTemplateException(templateFileName, fileAccessException)

                        ' Continue For skips the status check, so this template is in neither list
                        ' and is not opened for editing.
                        Continue For
                    End Try
                End If


                Try
                    ' An empty string is passed when no PDF with the template's base name exists
                    ' beside it.
                    Utility.Generate(template.FullName, If(File.Exists(nonFillablePdfFileName), nonFillablePdfFileName, String.Empty), fillablePdfFileName, False)
                Catch notSupportedException As NotSupportedException
                    ' This block executes if the current template is not using the latest Remark Office OMR template structure
                    Dim convert As New ROOTc97.clsConvert
                    ' This Throw is not caught by the sibling Catch below. It reaches the outer
                    ' handler, which shows the error and ends the run for all remaining templates.
                    If Not convert.IsOldTemplate(template.FullName) Then Throw New Exception($"{template.FullName} is invalid or corrupt.")
                    convert.ConvertTemplate(template.FullName, Nothing)
                    Try
                        Utility.Generate(template.FullName, If(File.Exists(nonFillablePdfFileName), nonFillablePdfFileName, String.Empty), fillablePdfFileName, False)
                    Catch ex As Exception
                        LogTemplateException(templateFileName, ex)
                    End Try
                Catch ex As Exception
                    ' Logs exceptions to a text file for resolution in the template's directory.
                    LogTemplateException(templateFileName, ex)
                End Try

                ' Tried to generate, now determines status
                If File.Exists(fillablePdfFileName) Then
                    successfulPdfFiles.Add(fillablePdfFileName)
                ElseIf File.Exists(templateFileName) Then
                    failedTemplateFiles.Add(templateFileName)
                End If
            Next

            ' With no templates, 0 = 0 makes this True and the summary reads "0 of 0".
            Dim status As Boolean = successfulPdfFiles.Count = templateFiles.Count

            ' Displays a single result of how many templates were generated successfully.
            MessageBox.Show($"{successfulPdfFiles.Count} of {templateFiles.Count} fillable PDFs were generated successfully.", "Generation Results", MessageBoxButtons.OK, If(status, MessageBoxIcon.Information, MessageBoxIcon.Error Or MessageBoxIcon.Warning))
            pgbProgress.Visible = False

            If chkOpenOnSuccess.Checked Then
                For Each pdfFile As String In successfulPdfFiles
                    OpenPDF(pdfFile)
                Next
            End If

            If chkEditOnFailure.Checked Then
                For Each templateFile As String In failedTemplateFiles
                    EditTemplate(templateFile)
                Next
            End If

            Return status
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Generation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning Or MessageBoxIcon.Error)
            Return False
        Finally
            isGenerating = False
            EnableButtons()
            pgbProgress.Hide()
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Sub LogTemplateException(templateFileName As String, ex As Exception)
        Dim exceptionLogPath As String = Path.Combine(
            Path.GetDirectoryName(templateFileName),
            Path.GetFileNameWithoutExtension(templateFileName) & ExceptionLogSuffix)

        ' Logs the exception to the appropriate text file in the template directory. A log that
        ' cannot be written is skipped, so generation goes on with the next template.
        Try
            Using fs As New FileStream(exceptionLogPath, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                Using wr As StreamWriter = New StreamWriter(fs)
                    wr.Write(ex.ToString)
                End Using
            End Using
        Catch
        End Try
    End Sub

    Private Sub EnableButtons()
        cmdGenerate.Enabled = Not isGenerating AndAlso Directory.Exists(txtTemplateDirectory.Text) ' Only enable generation if there's a working directory and no generation is running
        cmdTemplateDirectory.Enabled = Not isGenerating
    End Sub

    Private Sub EditTemplate(templateFile As String)
        Try
            Dim info As New ProcessStartInfo With {
                .FileName = templateFile,
                .Verb = "edit"
            }
            ' Uses the shell "edit" verb registered for the template file type.
            Process.Start(info)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Unable to edit template", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub OpenPDF(pdfFile As String)
        Try
            Process.Start(pdfFile)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Unable to open PDF", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub Generator_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblVersion.Text = My.Application.Info.Version.ToString

        txtTemplateDirectory.Text = My.Settings.templatesDirectory
        chkEditOnFailure.Checked = My.Settings.editTemplatesOnFailure
        chkOpenOnSuccess.Checked = My.Settings.openPdfsOnSuccess

        EnableButtons()
    End Sub

    Private Sub Generator_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        My.Settings.templatesDirectory = txtTemplateDirectory.Text
        My.Settings.editTemplatesOnFailure = chkEditOnFailure.Checked
        My.Settings.openPdfsOnSuccess = chkOpenOnSuccess.Checked
    End Sub

    Private Sub txtTemplateDirectory_TextChanged(sender As Object, e As EventArgs) Handles txtTemplateDirectory.TextChanged
        EnableButtons()
    End Sub

    Private Sub pgbProgress_VisibleChanged(sender As Object, e As EventArgs) Handles pgbProgress.VisibleChanged
        ' The progress bar and version label share the bottom edge and are shown alternately.
        lblVersion.Visible = Not pgbProgress.Visible
    End Sub
End Class
