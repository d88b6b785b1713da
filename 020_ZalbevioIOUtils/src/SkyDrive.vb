' Reads the sync folder path from the UserFolder value under the current user's registry key. The
' path is returned only if that directory exists, otherwise an empty string. Installed reports
' False on any exception.
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.IO
Imports Microsoft.Win32
<ComClass(SkyDrive.ClassId, SkyDrive.InterfaceId, SkyDrive.EventsId)> _
Public Class SkyDrive

#Region "COM GUIDs"
    Public Const ClassId As String = "141E6831-2900-4B1D-A477-938BAE063C48"
    Public Const InterfaceId As String = "A32E8D17-199F-4E3C-A02F-B611A942DDFC"
    Public Const EventsId As String = "73BC8003-E98A-43B5-85DE-7C51BAE70BB3"
#End Region

    Private Const SkyDriveRegistryPath As String = "HKEY_CURRENT_USER\Software\Microsoft\SkyDrive"
    Private Const SkyDriveRegistryKey As String = "UserFolder"

    Public Function Folder() As String

        Try
            ' A missing value yields the String.Empty default. A missing key makes GetValue return
            ' Nothing, so ToString throws and Folder rethrows it.
            Dim skyDrivePath As String = My.Computer.Registry.GetValue(SkyDriveRegistryPath, SkyDriveRegistryKey, String.Empty).ToString()

            If Not Directory.Exists(skyDrivePath) Then
                skyDrivePath = String.Empty
            End If

            Return skyDrivePath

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
