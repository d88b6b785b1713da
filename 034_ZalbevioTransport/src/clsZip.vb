' Wraps a zip component and an unzip component so the program can build an archive from a list of
' files and extract an archive into a folder, with an optional password for either. Zip joins the
' file list into one item string and hands it to a new CDZipNET. Unzip opens the archive with
' CDUnZipNET, then views and extracts each entry by index, asking callers through
' ExtractFileExists what to do with files already on disk. Results are kept in LastError,
' ExtractedFiles and FailedFileExtractions; the two lists are emptied at the start of each unzip.
' Progress callbacks from the components are raised again as this class's status events, with a
' Boolean cancel flag.
Imports System.Runtime.InteropServices
Imports System.Text

<ComVisible(False)> _
Friend Class clsZip

#Region " Constructor "
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Class Variables "
    ''' <summary>
    ''' Set to the component's error code as text when an operation fails, and cleared on success;
    ''' an empty file list leaves it unchanged.
    ''' </summary>
    Private sLastError As String = String.Empty
    ''' <summary>
    ''' Entry names are stored exactly as the archive reports them, not joined to the target path.
    ''' </summary>
    Private oExtractedFiles As New ArrayList()
    Private oFailedFileExtractions As New ArrayList()
#End Region

#Region " Enums "
    Friend Enum ZipOverwriteAction As Integer
        Cancel = 2
        Yes = 6
        No = 7
        YesToAll = 8
        NoToAll = 9
    End Enum
#End Region

#Region " Properties "
    Private WithEvents oZip As CDZipNET = Nothing
    Private WithEvents oUnzip As CDUnZipNET = Nothing

    ''' <summary>
    ''' Returns the same list object that the next Unzip call clears, so callers must copy it if
    ''' they need to keep it.
    ''' </summary>
    Public ReadOnly Property ExtractedFiles() As ArrayList
        Get
            Return oExtractedFiles
        End Get
    End Property

    Public ReadOnly Property FailedFileExtractions() As ArrayList
        Get
            Return oFailedFileExtractions
        End Get
    End Property
#End Region

#Region " Events "
    ''' <summary>
    ''' Cancel is passed ByRef so a handler can set it to True, and that value is passed back to the
    ''' zip component.
    ''' </summary>
    Friend Event ZipStatusUpdate(ByVal ItemName As String, ByVal Percent As Integer, ByRef Cancel As Boolean)
    Friend Event UnzipStatusUpdate(ByVal ItemName As String, ByVal Percent As Integer, ByRef Cancel As Boolean)
    ''' <summary>
    ''' Action arrives holding the previous choice, starting at Yes. A handler that leaves it
    ''' unchanged therefore repeats that choice.
    ''' </summary>
    Friend Event ExtractFileExists(ByVal FileName As String, ByRef Action As ZipOverwriteAction)
#End Region

#Region " Public "

    Public ReadOnly Property LastError() As String
        Get
            Return sLastError
        End Get
    End Property

    ''' <summary>
    ''' Any exception is rethrown as a new Exception with an empty message, and the original is kept
    ''' as InnerException; every public method here does the same.
    ''' </summary>
    Public Function Zip(ByVal sArchiveName As String, ByVal sFileList As List(Of String)) As Boolean
        Try
            Return ZipFiles(sArchiveName, sFileList)
        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try
    End Function

    Public Function Zip(ByVal sArchiveName As String, ByVal sFileList As List(Of String), ByVal sPassword As String) As Boolean
        Try
            Return ZipFiles(sArchiveName, sFileList, sPassword)
        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try
    End Function

    Private Function ZipFiles(ByVal sArchiveName As String, ByVal sFileList As List(Of String), Optional ByVal sPassword As String = Nothing) As Boolean
        Try
            Dim bReturn As Boolean

            ' With an empty list nothing runs and the function returns False.
            If (sFileList.Count > 0) Then
                oZip = New CDZipNET
                oZip.AllQuiet = True
                oZip.MajorStatusFlag = True
                oZip.NoDirectoryNamesFlag = True
                oZip.NoDirectoryEntriesFlag = True
                oZip.AddCommentFlag = True
                ' Stores this assembly's version as the archive comment.
                oZip.Comment = Me.GetType.Assembly.GetName.Version.ToString()

                ' A password that is Nothing or empty leaves the archive unencrypted. The same
                ' test is used in UnzipFiles.
                If ((Not (sPassword Is Nothing)) AndAlso (Not (sPassword.Equals(String.Empty)))) Then
                    oZip.EncryptFlag = True
                    oZip.EncryptCode = sPassword
                End If

                oZip.ZIPFile = sArchiveName
                ' Assigning a new CDZipNET to the WithEvents field attaches oZip_ZipMajorStatus to
                ' that instance.
                oZip.ItemList = ConvertListToItemList(sFileList)
                oZip.ActionDZ = CDZipNET.DZACTION.aZIPAdd

                ' ErrorCode is read right after ActionDZ is assigned, so the assignment is treated
                ' as running the add.
                If (oZip.ErrorCode = CDZipNET.ZIPRESPONSE.zrOK) Then
                    sLastError = String.Empty
                    bReturn = True
                Else
                    sLastError = oZip.ErrorCode.ToString()
                End If

            End If

            Return bReturn
        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try


    End Function

    Public Function Unzip(ByVal sArchiveName As String, sTargetPath As String) As Boolean
        Try
            Return UnzipFiles(sArchiveName, sTargetPath)
        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try
    End Function

    Public Function Unzip(ByVal sArchiveName As String, sTargetPath As String, ByVal sPassword As String) As Boolean
        Try
            Return UnzipFiles(sArchiveName, sTargetPath, sPassword)
        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try
    End Function

    Private Function UnzipFiles(ByVal sArchiveName As String, sTargetPath As String, Optional ByVal sPassword As String = Nothing) As Boolean
        Try
            Dim iFiles As Integer
            Dim sCurrentFile As String = String.Empty
            ' Holds the caller's last overwrite choice for the whole loop. Once it becomes
            ' YesToAll, existing files are no longer checked and are overwritten, because
            ' OverwriteFlag is True.
            Dim eSkipAllFiles As clsZip.ZipOverwriteAction = ZipOverwriteAction.Yes

            oUnzip = New CDUnZipNET
            oExtractedFiles.Clear()
            oFailedFileExtractions.Clear()

            oUnzip.Filespec = "*.*"
            oUnzip.UseEncodedBinary = False
            oUnzip.WaitSeconds = 0
            oUnzip.AllQuiet = True   ' DO NOT SET TO FALSE: This ensures that no user prompts are asked!
            oUnzip.QuietFlag = True
            oUnzip.MajorStatusFlag = True
            oUnzip.MinorStatusFlag = True
            oUnzip.OverwriteFlag = True
            oUnzip.NoDirectoryItemsFlag = True

            If ((Not (sPassword Is Nothing)) AndAlso (Not (sPassword.Equals(String.Empty)))) Then
                oUnzip.DecryptFlag = True
                oUnzip.DecryptCode = sPassword
            End If

            oUnzip.ZIPFile = sArchiveName
            oUnzip.Destination = sTargetPath
            ' Opening the archive first makes ReturnCount available, and the loop uses it as the
            ' number of entries.
            oUnzip.ActionDZ = CDUnZipNET.DUZACTION.dualOpenZip
            If (oUnzip.ErrorCode = CDUnZipNET.UNZIPRESPONSE.urOK) Then

                For iFiles = 0 To oUnzip.ReturnCount - 1

                    Dim bOKToExtract As Boolean = True
                    sCurrentFile = String.Empty
                    ' Each entry is selected by index, then viewed to read its name, then
                    ' extracted in a separate action.
                    oUnzip.UnZIPIndex = iFiles
                    oUnzip.ActionDZ = CDUnZipNET.DUZACTION.duaViewIndexed
                    If (oUnzip.ErrorCode = CDUnZipNET.UNZIPRESPONSE.urOK) Then
                        sCurrentFile = oUnzip.zi_FileName
                        ' If viewing fails, sCurrentFile stays empty and bOKToExtract stays True,
                        ' so extraction is still attempted. The entry is then added to neither
                        ' list.
                        If (eSkipAllFiles <> ZipOverwriteAction.YesToAll) Then
                            If (IO.File.Exists(IO.Path.Combine(sTargetPath, sCurrentFile))) Then
                                '
                                '   The caller chooses the action to take for a file that already exists.
                                '
                                RaiseEvent ExtractFileExists(IO.Path.Combine(sTargetPath, sCurrentFile), eSkipAllFiles)

                                ' Cancel ends the loop but the function still returns True. No and
                                ' NoToAll skip only this file; the next existing file raises the
                                ' event again with NoToAll preset.
                                Select Case eSkipAllFiles
                                    Case ZipOverwriteAction.Cancel
                                        Exit For
                                    Case ZipOverwriteAction.No, ZipOverwriteAction.NoToAll     ' Do not overwrite/create sCurrentFile!  Do not include sCurrentFile in oExtractedFiles!
                                        bOKToExtract = False
                                End Select
                            End If
                        End If
                    End If
                    If (bOKToExtract) Then
                        oUnzip.ActionDZ = CDUnZipNET.DUZACTION.duaExtractIndexed

                        If (oUnzip.ErrorCode = CDUnZipNET.UNZIPRESPONSE.urOK) Then
                            ' Because this is cleared on every success, an earlier failure can be
                            ' overwritten by a later success. FailedFileExtractions keeps every
                            ' failure.
                            sLastError = String.Empty

                            '
                            ' Add Filename since we successfully unzipped it
                            '
                            If (Not (String.IsNullOrEmpty(sCurrentFile))) Then
                                oExtractedFiles.Add(sCurrentFile)
                            End If
                        Else

                            sLastError = oUnzip.ErrorCode.ToString()

                            If (Not (String.IsNullOrEmpty(sCurrentFile))) Then
                                oFailedFileExtractions.Add(sCurrentFile)
                            End If

                        End If

                    End If

                Next ' iFiles

                ' True means only that the archive opened. Per-file results are in the two lists.
                Return True

            Else

                Return False

            End If

        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try

    End Function

    Private Function ConvertListToItemList(ByVal sFiles As List(Of String)) As String
        Try
            Dim sb As New StringBuilder

            For Each sFile As String In sFiles
                ' For files a and b the result is CDblQuote("a") & " " & CDblQuote("b"), since
                ' Trim removes the trailing space.
                sb.Append(CDblQuote(sFile.ToString()) & " ")
            Next

            Return sb.ToString().Trim()
        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try

    End Function

    ''' <summary>
    ''' CBool maps any nonzero value to True. A handler that sets True is passed back as CInt(True),
    ''' which is -1, and False is passed back as 0.
    ''' </summary>
    Private Sub oZip_ZipMajorStatus(ByVal ItemName As String, ByVal Percent As Integer, ByRef iCancel As Integer) Handles oZip.ZipMajorStatus
        Dim bCancel As Boolean = CBool(iCancel)
        RaiseEvent ZipStatusUpdate(ItemName, Percent, bCancel)
        iCancel = CInt(bCancel)
    End Sub

    Private Sub oUnzip_UnZipMajorStatus(ByVal ItemName As String, ByVal Percent As Integer, ByRef bCancel As Integer) Handles oUnzip.UnZipMajorStatus

    End Sub

    ''' <summary>
    ''' The same conversion as the zip handler is used here. The unzip major-status handler above
    ''' raises no event, so only minor-status progress reaches callers.
    ''' </summary>
    Private Sub oUnzip_UnZipMinorStatus(ByVal ItemName As String, ByVal Percent As Integer, ByRef iCancel As Integer) Handles oUnzip.UnZipMinorStatus
        Dim bCancel As Boolean = CBool(iCancel)
        RaiseEvent UnzipStatusUpdate(ItemName, Percent, bCancel)
        iCancel = CInt(bCancel)
    End Sub
#End Region

End Class
