Imports System.IO
Imports Zalbevio.Remark.Image
Imports Zalbevio.Remark.Security.Manager
Imports Ionic.Zip
Imports Open.Collections
Imports Open.Disposable

Partial Friend Module Utilities

    Friend Const rooPageDefaultDropOutThreshold As Integer = 20
    Private Const TemplateKeyCode As String = "ROO3316^" 'workaround to decrypt documents created with previous Template Manager apps.

    ' This method has been modified to support the new UNICODE format, as well as continuing to work with template files that were created with Template Designer 6.5, which doesn't support UNICODE.
    ' As STMO does not support unicode, provide option to force save the stream in system default encoding.
    Friend Function SaveTemplate(ByVal fileName As String, ByVal template As Template, ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String, ByVal registerFields As Boolean, ByVal includeImages As Boolean, ByVal forceSystemDefaultEncoding As Boolean) As Boolean

        ' Every temporary file for this save goes in this directory, so the Finally block can
        ' remove them all with one call.
        Dim tempDirectory As String = CreateRandomTempDirectory()
        Try
            ' Create a temporary file to compress into a zip file
            Dim tempTemplate As String = GetRandomTemplateName(tempDirectory)

            ' Use the specified encoding.
            Dim encoding As System.Text.Encoding
            ' Encoding.Default is the system ANSI code page and writes no byte-order mark.
            ' Encoding.Unicode is UTF-16 little-endian, and StreamWriter starts the file with
            ' its byte-order mark.
            If forceSystemDefaultEncoding Then
                encoding = System.Text.Encoding.Default
            Else
                encoding = System.Text.Encoding.Unicode
            End If

            Using output As StreamWriter = New StreamWriter(tempTemplate, False, encoding)
                If Not SaveTemplate(output, template, isTemplateInvalid, warningMessage, registerFields) AndAlso File.Exists(tempTemplate) Then
                    Return False
                End If
            End Using

            ' A backup is made only when writing Unicode and IsUnicodeTemplate reports False
            ' for the existing file. Every other existing file is deleted.
            If File.Exists(fileName) Then
                ' Only backup the template if we're using Unicode and therefore know that the file is not an Template Designer 6.5 template.
                ' We don't want to create backup files at all with Template Designer 6.5 templates.
                If encoding Is System.Text.Encoding.Unicode AndAlso Not IsUnicodeTemplate(fileName) Then

                    FileBackup(fileName, True, 20)
                Else
                    ' Always delete the file if it exists. This preserves the previous behavior when backups were created.
                    Try
                        ' Clearing attributes such as read-only lets Delete go ahead. A
                        ' failure here is ignored, but Delete can still throw.
                        File.SetAttributes(fileName, FileAttributes.Normal)
                    Catch
                    End Try
                    File.Delete(fileName)
                End If
            End If

            ' Create template file.
            Using z As ZipFile = New ZipFile(fileName)
                z.Encryption = EncryptionAlgorithm.PkzipWeak

                ' Since the template file extension is ".dat" and not zip, we must use the legacy password instead of fileToCompress.
                z.Password = TemplateKeyCode
                ' An empty directory path puts the entry at the root of the archive. The image
                ' files below are placed the same way.
                z.AddFile(tempTemplate, String.Empty)

                If includeImages Then
                    Dim basename As String = Path.GetFileNameWithoutExtension(tempTemplate)
                    Dim imageFiles As List(Of String) = GetTemplateImageFiles(template, tempDirectory, basename)
                    z.AddFiles(imageFiles, String.Empty)
                End If

                z.Save()
            End Using

            ' Success means the archive exists after Save; its contents are not checked.
            Return File.Exists(fileName)
        Finally
            ' This runs on every exit, including early returns and exceptions, and removes the
            ' template text and image copies.
            TryDeleteFileSystemPath(tempDirectory)
        End Try
    End Function

    Private Function GetTemplateImageFiles(ByVal template As Template, ByVal tempDirectory As String, ByVal basename As String) As List(Of String)

        Dim imageFiles As New List(Of String)
        ' With no template, the archive holds only the template text.
        If template Is Nothing Then
            Return imageFiles
        End If

        For Each templatePage As Page In template.Pages.Values
            ' Pages whose image file is missing are skipped without any warning.
            If File.Exists(templatePage.ImageFile) Then
                ' create a copy of the original image file
                Dim pageImageFile As String = Path.Combine(tempDirectory, basename) + "." & Format(templatePage.ReturnIndex + 1, "000")
                File.Copy(templatePage.ImageFile, pageImageFile, True)
                imageFiles.Add(pageImageFile)
            End If
        Next

        Return imageFiles
    End Function

    ''' <summary>
    ''' Tries to delete a file or directory at the given path. No exception will be thrown if this fails.
    ''' </summary>
    Friend Sub TryDeleteFileSystemPath(ByVal path As String)
        Try
            ' Null or blank paths are ignored, so callers can pass a path that was never set.
            If String.IsNullOrWhiteSpace(path) Then
                Return
            End If

            If Directory.Exists(path) Then
                ' Deletes recursively, including all files inside.
                Directory.Delete(path, True)
            ElseIf File.Exists(path) Then
                File.Delete(path)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' This method has been modified to support the new UNICODE format, as well as continuing to work with template files that were created with Template Designer 6.5, which doesn't support UNICODE.
    ' As STMO does not support unicode, provide option to force save the stream in system default encoding.
    Friend Function SaveTemplate(ByVal outputStream As Stream, ByVal template As Template, ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String, ByVal registerFields As Boolean, ByVal includeImages As Boolean, ByVal forceSystemDefaultEncoding As Boolean) As Boolean
        Dim tempFileName As String = String.Empty

        Try
            If outputStream Is Nothing Then
                Throw New ArgumentNullException("outputStream")
            End If

            If template Is Nothing Then
                Throw New ArgumentNullException("template")
            End If

            ' GetTempFileName creates an empty file, so the file overload finds it already
            ' there and backs it up or deletes it before writing the archive.
            tempFileName = Path.GetTempFileName()
            If (SaveTemplate(tempFileName, template, isTemplateInvalid, warningMessage, registerFields, includeImages, forceSystemDefaultEncoding) = False) Then
                Return False
            End If

            Dim tempFile As FileInfo = New FileInfo(tempFileName)
            Dim fileContents() As Byte

            Using tempStream As Stream = tempFile.OpenRead()
                ' CInt limits this to archives under 2 GB. A zero-length file gives an empty
                ' array.
                ReDim fileContents(CInt(tempStream.Length) - 1)
                tempStream.Read(fileContents, 0, CInt(tempStream.Length))
            End Using

            outputStream.Write(fileContents, 0, fileContents.Length)
            outputStream.Flush()

            Return True
        Finally
            ' This also runs when an argument check throws; the path is then still empty and
            ' is ignored.
            TryDeleteFileSystemPath(tempFileName)
        End Try
    End Function

End Module
