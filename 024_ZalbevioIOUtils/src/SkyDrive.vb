' Finds the SkyDrive folder from the UserFolder value under the current user's SkyDrive registry
' key. Folder returns that path only if the directory exists, otherwise an empty string. Installed
' reports whether the folder exists and returns False on any exception.
Option Strict On
Option Explicit On
Option Infer On

Imports System.IO
Imports Microsoft.Win32

<ComClass(SkyDrive.ClassId, SkyDrive.InterfaceId, SkyDrive.EventsId)> _
Public Class SkyDrive

#Region "COM GUIDs"
    Public Const ClassId As String = "E3D3099C-5F8E-412C-B0E7-BB4F8EB30BC2"
    Public Const InterfaceId As String = "45EE7B97-495C-4846-A9A3-43E4CC4D37B4"
    Public Const EventsId As String = "ABC24869-4449-4C22-9307-9D08660E5E70"
#End Region

#Region "SkyDrive Constants"
    Private Const SkyDriveRegistryPath As String = "HKEY_CURRENT_USER\Software\Microsoft\SkyDrive"
    Private Const SkyDriveRegistryKey As String = "UserFolder"
#End Region

    Public Function Folder() As String
        Try
            ' SkyDrive user folder which directory path is indicated in
            ' the registry HKEY_CURRENT_USER\Software\Microsoft\SkyDrive\UserFolder
            Dim sFolder As String = Convert.ToString(My.Computer.Registry.GetValue(SkyDriveRegistryPath, SkyDriveRegistryKey, String.Empty))
            If Not Directory.Exists(sFolder) Then
                sFolder = String.Empty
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
