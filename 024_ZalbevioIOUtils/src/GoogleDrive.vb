' Finds the Google Drive folder by scanning the text of Sync_Config.db in the local
' application-data folder. Folder reads a temporary copy of that file as UTF-8 and cuts out the
' text after the key local_sync_root_pathvalue, up to and including the next "Drive". It drops a
' leading \\?\ prefix and returns the path only when that directory exists, otherwise an empty
' string. Installed reports whether that folder exists and maps any exception to False.
Option Strict On
Option Explicit On
Option Infer On

Imports System.IO
Imports Microsoft.Win32

<ComClass(GoogleDrive.ClassId, GoogleDrive.InterfaceId, GoogleDrive.EventsId)> _
Public Class GoogleDrive

#Region "COM GUIDs"
    Public Const ClassId As String = "4D46B2F2-85A8-4080-BA83-8AC6802C68F5"
    Public Const InterfaceId As String = "3CF65D6E-2756-4833-A98F-C73796A3D1AC"
    Public Const EventsId As String = "45F2048E-4691-4046-9E3B-4EA866F1DAAE"
#End Region

#Region "Google Drive Constants"
    Private Const GoogleDriveFolderName As String = "Google\Drive"
    Private Const GoogleDriveConfigName As String = "Sync_Config.db"
    Private Const GoogleDrivePathKey As String = "local_sync_root_pathvalue"
    Private Const GoogleDrivePathStart As String = "\\?\"
    Private Const GoogleDrivePathEnd As String = "Drive"
#End Region

    Public Function Folder() As String
        ' This is declared outside the Try so that the Finally block can delete the temporary copy
        ' on every exit path.
        Dim sDbPath As String = String.Empty
        Try
            ' %LocalAppData%\Google\Drive\Sync_Config.db
            Dim sDbFile = Path.Combine(Path.Combine( _
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _
                GoogleDriveFolderName), GoogleDriveConfigName)
            Dim sFolder As String = String.Empty
            If File.Exists(sDbFile) Then
                sDbPath = Path.GetTempFileName()
                ' Only this copy is read. The original file is touched just by File.Copy.
                File.Copy(sDbFile, sDbPath, True)
                Dim sDbContent As String = File.ReadAllText(sDbPath, System.Text.Encoding.UTF8)
                If Not String.IsNullOrEmpty(sDbContent) Then
                    Dim iBeg As Integer = sDbContent.IndexOf(GoogleDrivePathKey)
                    ' The search for "Drive" starts 5 characters past the key's start, which is
                    ' inside the key, so it finds the first "Drive" after the key.
                    Dim iEnd As Integer = If( _
                        iBeg >= 0, sDbContent.IndexOf(GoogleDrivePathEnd, iBeg + GoogleDrivePathEnd.Length), _
                        -1 _
                    )
                    If iBeg >= 0 AndAlso iEnd > 0 Then
                        iBeg += GoogleDrivePathKey.Length
                        ' Example: the key is at 100 and "Drive" is at 140. iBeg becomes 125, and
                        ' iEnd becomes 140 - (125 - 5) = 20, so the substring covers 125 to 144
                        ' and ends with "Drive".
                        iEnd -= iBeg - GoogleDrivePathEnd.Length
                        sFolder = sDbContent.Substring(iBeg, iEnd)
                        ' Return path without leading "\\?\"
                        If StrComp(sFolder.Substring(0, 4), GoogleDrivePathStart, CompareMethod.Text) = 0 Then
                            sFolder = sFolder.Substring(4)
                        End If
                        If Not Directory.Exists(sFolder) Then
                            sFolder = String.Empty
                        End If
                    End If
                End If
            End If
            Return sFolder
        Catch ex As Exception
            Throw
        Finally
            If File.Exists(sDbPath) Then
                ' Remove temp file after use
                File.Delete(sDbPath)
            End If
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
