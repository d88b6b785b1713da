' Finds the Dropbox folder by reading the Host.db file in the roaming application-data folder,
' whose second line holds the folder path as Base64-encoded UTF-8 text. Folder returns that path
' only when it names an existing directory, and an empty string otherwise. Read and decode errors
' pass through Folder to the caller, while Installed calls Folder and turns any such error into
' False.
Option Strict On
Option Explicit On
Option Infer On

Imports System.IO
Imports Microsoft.Win32

<ComClass(Dropbox.ClassId, Dropbox.InterfaceId, Dropbox.EventsId)> _
Public Class Dropbox

#Region "COM GUIDs"
    Public Const ClassId As String = "EA26F1C3-7FCB-4F39-9D73-8B5555331C54"
    Public Const InterfaceId As String = "03AE7F98-925C-407F-8748-30E48A690D27"
    Public Const EventsId As String = "A6EE9EAD-2AF6-4F6F-BEA7-57C680FE2C83"
#End Region

#Region "Dropbox Constants"
    Private Const dropboxFolderName As String = "Dropbox"
    Private Const dropboxConfigName As String = "Host.db"
#End Region

    Public Function Folder() As String
        Try
            ' C:\Users\user\AppData\Roaming\Dropbox\Host.db
            Dim sDbFile = Path.Combine(Path.Combine( _
                Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _
                dropboxFolderName), dropboxConfigName)
            Dim sFolder As String = String.Empty
            If File.Exists(sDbFile) Then
                Dim arrContent() As String = File.ReadAllLines(sDbFile)
                If arrContent.Length >= 2 AndAlso Not String.IsNullOrEmpty(arrContent(1)) Then
                    ' Index 1 is the second line. A value that is not valid Base64 throws a
                    ' FormatException here, which Folder rethrows.
                    sFolder = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(arrContent(1)))
                End If
                ' This check is also reached when the file has fewer than two lines. An empty
                ' sFolder fails Directory.Exists, so the result stays empty.
                If Not Directory.Exists(sFolder) Then
                    sFolder = String.Empty
                End If
            End If
            Return sFolder
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public ReadOnly Property Installed() As Boolean
        Get
            Try
                Return Directory.Exists(Me.Folder())
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

End Class
