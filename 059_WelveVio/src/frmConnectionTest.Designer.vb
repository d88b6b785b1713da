<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConnectionTest
    Inherits DevComponents.DotNetBar.Office2007Form

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblConnectionTestHeader As Label
    Friend WithEvents lblConnectivityIcon As Label
    Friend WithEvents lblConnectivityStatus As Label
    Friend WithEvents lblWritePermissionsIcon As Label
    Friend WithEvents lblWritePermissionsStatus As Label
    Friend WithEvents lblDeletePermissionsIcon As Label
    Friend WithEvents lblDeletePermissionsStatus As Label
    Friend WithEvents imlOKOrError As ImageList
    Friend WithEvents cmdClose As DevComponents.DotNetBar.ButtonX

    ''' <summary>
    ''' One row per test: its icon and its status. The images (passed, pending, failed) are blank
    ''' placeholders in green, gray and red; the originals are not in the repository.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        imlOKOrError = New ImageList(components) With {.ImageSize = New Size(16, 16)}
        For Each oColor As Color In New Color() {Color.Green, Color.Gray, Color.Red}
            Dim oImage As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(oImage)
                g.Clear(oColor)
            End Using
            imlOKOrError.Images.Add(oImage)
        Next
        pnlHeader = New Panel With {.Name = "pnlHeader", .Dock = DockStyle.Top, .Height = 48, .BackColor = Color.White}
        lblConnectionTestHeader = New Label With {.Name = "lblConnectionTestHeader", .Location = New Point(12, 6), .Size = New Size(440, 38), .ForeColor = Color.FromArgb(11, 84, 129)}
        pnlHeader.Controls.Add(lblConnectionTestHeader)
        lblConnectivityIcon = New Label With {.Name = "lblConnectivityIcon", .Location = New Point(12, 62), .Size = New Size(20, 20)}
        lblConnectivityStatus = New Label With {.Name = "lblConnectivityStatus", .Location = New Point(40, 62), .Size = New Size(410, 40)}
        lblWritePermissionsIcon = New Label With {.Name = "lblWritePermissionsIcon", .Location = New Point(12, 108), .Size = New Size(20, 20)}
        lblWritePermissionsStatus = New Label With {.Name = "lblWritePermissionsStatus", .Location = New Point(40, 108), .Size = New Size(410, 40)}
        lblDeletePermissionsIcon = New Label With {.Name = "lblDeletePermissionsIcon", .Location = New Point(12, 154), .Size = New Size(20, 20)}
        lblDeletePermissionsStatus = New Label With {.Name = "lblDeletePermissionsStatus", .Location = New Point(40, 154), .Size = New Size(410, 40)}
        cmdClose = New DevComponents.DotNetBar.ButtonX With {.Name = "cmdClose", .Text = "&Close", .Location = New Point(370, 204), .Size = New Size(80, 26)}
        SuspendLayout()
        Controls.AddRange(New Control() {pnlHeader, lblConnectivityIcon, lblConnectivityStatus, lblWritePermissionsIcon, lblWritePermissionsStatus, lblDeletePermissionsIcon, lblDeletePermissionsStatus, cmdClose})
        CancelButton = cmdClose
        ClientSize = New Size(464, 242)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Name = "frmConnectionTest"
        Text = "FTP Connection Test"
        ResumeLayout(False)
    End Sub

End Class
