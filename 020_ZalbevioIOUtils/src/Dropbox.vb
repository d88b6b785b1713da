' Finds the user's sync folder by reading a config file under the roaming ApplicationData folder.
' It decodes the file's second line from Base64 as a UTF-8 path and keeps that path only if the
' directory exists. Folder returns an empty string when no valid path is found and lets errors
' propagate. Installed wraps Folder and reports False on any exception.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

<ComClass(Dropbox.ClassId, Dropbox.InterfaceId, Dropbox.EventsId)> _
Public Class Dropbox

#Region "COM GUIDs"
    Public Const ClassId As String = "B0AB35D6-3CBD-422F-AC20-3F67451D5EF9"
    Public Const InterfaceId As String = "6C163157-B99E-4F69-8BDF-CFD28994ECE6"
    Public Const EventsId As String = "DA11730A-6672-4AAE-93F3-D9151383004C"
#End Region

    Private Const dropboxFolderName As String = "Dropbox"

    Private Const dropboxConfigName As String = "Host.db"

    Public Function Folder() As String

        Try

            Dim appDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)

            Dim configPath As String = System.IO.Path.Combine(System.IO.Path.Combine(appDataPath, dropboxFolderName), dropboxConfigName)

            Dim dropboxPath As String = String.Empty

            If System.IO.File.Exists(configPath) Then
                Dim allLines() As String = File.ReadAllLines(configPath)

                ' Only the second line (index 1) holds the path, so a shorter file or a blank
                ' second line leaves the result empty.
                If allLines.Length >= 2 AndAlso Not String.IsNullOrEmpty(allLines(1)) Then
                    ' Convert.FromBase64String throws FormatException on text that is not valid
                    ' Base64, and Folder rethrows it.
                    dropboxPath = Encoding.UTF8.GetString(Convert.FromBase64String(allLines(1)))
                End If


                If Not Directory.Exists(dropboxPath) Then
                    dropboxPath = String.Empty
                End If
            End If

            Return dropboxPath

        Catch ex As Exception
            Throw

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
