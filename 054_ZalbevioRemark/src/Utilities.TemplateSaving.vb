Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports Zalbevio.Remark.Image
Imports System.Drawing.Printing
Imports System.Collections.Generic
Imports System.Reflection
Imports Zalbevio.Remark.RMTDes
Imports Zalbevio.Remark.Template14
Imports Ionic.Zip

Partial Friend Module Utilities

    ''' <summary>
    ''' Create a ZIP file containing the assembled display template
    ''' 
    ''' </summary>
    ''' <param name="sFileName">
    ''' The name of the file.  This could either be the template filename or the image filename
    ''' </param>
    ''' 
    ''' <param name="oTemplate">
    ''' The template object which will be saved
    ''' </param>
    ''' 
    ''' <returns>Boolean flag to indicate the success or failure of this function</returns>
    ''' 
    Friend Function SaveTemplate(ByVal sFileName As String, ByVal oTemplate As Template, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String, ByVal bRegisterFields As Boolean, ByVal bIncludeImages As Boolean) As Boolean

        Dim bReturnStatus As Boolean = False
        Dim sTemplateName As String
        Dim sNewImageFileName As String
        Dim sTempFolder As String = String.Empty

        Try

            Do 
                ' Pick a name that is neither an existing folder nor a file, because the Finally
                ' block deletes this folder with all its contents.
                sTempFolder = Path.Combine(Path.GetTempPath(),Path.GetRandomFileName())
            Loop While Directory.Exists(sTempFolder) OrElse File.Exists(sTempFolder) 

            Directory.CreateDirectory(sTempFolder)

            ' Save the template file to the temp folder first
            ' After we're done, we then add those temp files to a zip file for distribution

            sTemplateName = Path.Combine(sTempFolder, Path.GetFileNameWithoutExtension(sFileName) & DebugDetection.EmbeddedStringTable.ReadString(7776)) 
            Using oWriter As StreamWriter = New StreamWriter(sTemplateName, False, Encoding.Default)
                ' The existence check runs only if the writer-based save reports success, so both
                ' are required for True.
                bReturnStatus = SaveTemplate(oWriter, oTemplate, bTemplateIsInvalid, sWarningMessage, bRegisterFields) AndAlso File.Exists(sTemplateName)
            End Using

            If bReturnStatus Then

            ' Now create a ZIP file: Use the template filename as the zip file's name
            ' Add the template file and the page image files to the zip file

            ' Check to see if the file already exists:
            If File.Exists(sFileName) Then File.Delete(sFileName)

            Using oZipFile As ZipFile = New ZipFile(sFileName)

                ' Set the encryption and password before adding entries so that every entry added
                ' afterwards is protected.
                oZipFile.Encryption = EncryptionAlgorithm.PkzipWeak
                oZipFile.Password = DebugDetection.EmbeddedStringTable.ReadString(5070)

                ' Add the saved template file to the ZIP file:
                Dim oEntry As ZipEntry = oZipFile.AddFile(sTemplateName, String.Empty)

                ' Add the saved image files to the ZIP file:
                If bIncludeImages Then

                    For Each page As Page In oTemplate.Pages

                        ' Pages whose image file is missing are skipped without failing the save.
                        If File.Exists(page.ImageFile) Then

                            ' Copy all image files to the temp folder before adding them to the zip file
                            sNewImageFileName = Path.Combine(sTempFolder, Path.GetFileNameWithoutExtension(sTemplateName) & "_" & Format(page.ReturnIndex() + 1, DebugDetection.EmbeddedStringTable.ReadString(7785)))
                            File.Copy(page.ImageFile, sNewImageFileName, True)

                            oEntry = oZipFile.AddFile(sNewImageFileName, String.Empty)
                        End If

                    Next

                End If

                ' Add everything to the new zip file:
                oZipFile.Save()
                bReturnStatus = File.Exists(sFileName)

            End Using
            End If

            Return bReturnStatus

        Catch ex As Exception
            Throw
        Finally
            ' Cleanup runs on success and on exception, and its own errors are swallowed so they
            ' cannot hide the result.
            If Directory.Exists(sTempFolder) Then
                Try
                    FileIO.FileSystem.DeleteDirectory(sTempFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                Catch
                End Try
            End If
        End Try

    End Function

    ''' <summary>
    ''' Create a ZIP file containing the assembled display template
    ''' 
    ''' </summary>
    ''' <param name="sFileName">
    ''' The name of the file.  This could either be the template filename or the image filename
    ''' </param>
    ''' 
    ''' <param name="oTemplate">
    ''' The template object which will be saved
    ''' </param>
    ''' 
    ''' <returns>Boolean flag to indicate the success or failure of this function</returns>
    ''' 
    Friend Function SaveTemplate(oStream As System.IO.Stream, oTemplate As Template, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String, bRegisterFields As Boolean, bIncludeImages As Boolean) As Boolean

        Dim bReturnStatus As Boolean
        Dim sTempFullFileName As String = String.Empty

        Try

            If oStream Is Nothing OrElse oTemplate Is Nothing Then Throw New ArgumentNullException()

            ' This creates an empty file, which the file-based overload deletes before writing the
            ' ZIP.
            sTempFullFileName = System.IO.Path.GetTempFileName

            If SaveTemplate(sTempFullFileName, oTemplate, bTemplateIsInvalid, sWarningMessage, bRegisterFields, bIncludeImages) Then

                ' The BinaryWriter leaves the caller's stream open when it is disposed.
                Using Reader As New FileStream(sTempFullFileName, FileMode.Open, FileAccess.Read),
                Writer As New BinaryWriter(oStream, Encoding.UTF8, True)

                    ' Copying starts at the stream's current position and does not rewind it.
                    Reader.CopyTo(Writer.BaseStream)
                    Writer.Flush()
                    bReturnStatus = True
                End Using
            End If

            Return bReturnStatus

        Catch ex As Exception
            Throw
        Finally
            Try
                If Not String.IsNullOrEmpty(sTempFullFileName) AndAlso File.Exists(sTempFullFileName) Then
                    File.Delete(sTempFullFileName)
                End If
            Catch
            End Try
        End Try

    End Function

End Module
