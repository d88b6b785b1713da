''' <summary>
''' Finds the local Dropbox folder by reading the second line of Dropbox\Host.db under the roaming
''' application data folder and decoding it from Base64 as UTF-8 text. Folder returns that path only
''' if the directory exists, and an empty string otherwise. Installed calls Folder and reports
''' whether the path exists, turning any exception into False.
''' </summary>
<ComClass(Dropbox.ClassId, Dropbox.InterfaceId, Dropbox.EventsId)> _
Public Class Dropbox

    Public Const ClassId As String = "4A281010-287A-4B13-9F3A-6B21F32A7C35"
    Public Const InterfaceId As String = "96BCD932-8E14-4699-9BD8-36E2A8EAA825"
    Public Const EventsId As String = "EA9F8626-A05C-43A9-A122-6A6926D4C284"

    Private Const dropboxFolderName = "Dropbox"
    Private Const dropboxConfigName = "Host.db"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Folder() As String
        Dim configFile = System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), dropboxFolderName), dropboxConfigName)
        Dim dropPath = String.Empty
        If (System.IO.File.Exists(configFile)) Then
            Dim reader = System.IO.File.ReadAllLines(configFile)
            ' The path is read only from the second line, so a file with fewer than two lines
            ' leaves dropPath empty.
            If (reader.Length >= 2) Then
                If (Not String.IsNullOrEmpty(reader(1))) Then
                    ' FromBase64String throws FormatException on malformed text, and Folder passes
                    ' that exception to its caller.
                    dropPath = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(reader(1)))
                End If
            End If
            ' Directory.Exists returns False for an empty string, so a missing or blank line also
            ' ends here with an empty result.
            If (System.IO.Directory.Exists(dropPath) = False) Then
                dropPath = String.Empty
            End If
        End If

        Return dropPath
    End Function

    Public ReadOnly Property Installed() As Boolean
        Get
            Try
                ' This catches a decode failure inside Folder, and an empty Folder result also
                ' gives False.
                Return System.IO.Directory.Exists(Folder)
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

End Class
