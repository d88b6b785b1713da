' Finds the sync root by scanning a config database under LocalApplicationData as plain text for a
' key marker, then taking the text up to the next "Drive". The file is read through a temporary
' copy. The Finally block deletes that copy on every exit, including the GoTo jumps to nopath and
' rethrown exceptions. Folder returns an empty string when the file, key or directory is missing.
' Installed wraps it and answers False on any exception.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

<ComClass(GoogleDrive.ClassId, GoogleDrive.InterfaceId, GoogleDrive.EventsId)> _
Public Class GoogleDrive

#Region "COM GUIDs"
    Public Const ClassId As String = "4AAAABF3-FA21-4D9F-AB01-CAD7EB6D13A3"
    Public Const InterfaceId As String = "AB2A149D-71A3-4185-A233-6DF499AE13D6"
    Public Const EventsId As String = "CD151A38-2DAF-466E-B74F-D97C5B82797C"
#End Region

    Private Const GoogleDriveFolderName As String = "Google\Drive"

    Private Const GoogleDriveConfigName As String = "Sync_Config.db"

    Private Const GoogleDrivePathKey As String = "local_sync_root_pathvalue"

    Private Const GoogleDrivePathStart As String = "\\?\"

    Private Const GoogleDrivePathEnd As String = "Drive"

    Public Function Folder() As String

        Dim tempFile As String = String.Empty
        Try

            Dim appDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)

            Dim configPath As String = System.IO.Path.Combine(System.IO.Path.Combine(appDataPath, GoogleDriveFolderName), GoogleDriveConfigName)

            Dim googleDrivePath As String = String.Empty

            If File.Exists(configPath) Then
                tempFile = Path.GetTempFileName()
                ' Overwrite must be True because GetTempFileName has already created the empty
                ' temp file at that path.
                File.Copy(configPath, tempFile, True)
                Dim sFile As String = File.ReadAllText(tempFile, Encoding.UTF8)
                If String.IsNullOrEmpty(sFile) Then
                    GoTo nopath
                End If

                Dim start As Integer = sFile.IndexOf(GoogleDrivePathKey)
                Dim ends As Integer

                If start >= 0 Then
                    ends = sFile.IndexOf(GoogleDrivePathEnd, start + GoogleDrivePathEnd.Length)
                Else
                    ends = -1
                End If


                If start < 0 OrElse ends <= 0 Then
                    GoTo nopath
                End If

                ' Example: with the key at index 10 (length 25), start becomes 35; if "Drive" is
                ' found at 60, then ends = 60 + 5 - 35 = 30, so Substring(35, 30) runs from just
                ' after the key through the end of "Drive".
                start = start + GoogleDrivePathKey.Length
                ends = ends + GoogleDrivePathEnd.Length - start
                googleDrivePath = sFile.Substring(start, ends)

                ' A leading \\?\ long-path prefix is matched case-insensitively and stripped, so
                ' Directory.Exists sees an ordinary path.
                If StrComp(googleDrivePath.Substring(0, 4), GoogleDrivePathStart, CompareMethod.Text) = 0 Then
                    googleDrivePath = googleDrivePath.Substring(4)
                End If

                If Not Directory.Exists(googleDrivePath) Then
                    GoTo nopath
                End If
            End If

            Return googleDrivePath

nopath:
            Return String.Empty

        Catch ex As Exception
            Throw

        Finally
            If File.Exists(tempFile) Then
                File.Delete(tempFile)
            End If
        End Try

    End Function

    Public ReadOnly Property Installed() As Boolean
        Get
            Try
                Return Directory.Exists(Folder)
            Catch ex As Exception
                Return False
            End Try

        End Get
    End Property

End Class
