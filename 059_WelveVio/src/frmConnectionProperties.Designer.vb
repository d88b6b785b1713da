<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConnectionProperties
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
    Friend WithEvents lblHeader As Label
    Friend WithEvents txtDescription As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtServerAddress As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtTargetDirectory As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtUsername As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtPassword As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents cboTransferType As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents cboFileExistsAction As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents txtFileFilter As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtSourceDirectory As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents chkUseMaxFileSize As CheckBox
    Friend WithEvents updMaxFileSize As DevComponents.Editors.DoubleInput
    Friend WithEvents lblMegabytes As Label
    Friend WithEvents chkActive As CheckBox
    Friend WithEvents updFileLockTimeout As DevComponents.Editors.DoubleInput
    Friend WithEvents updUploadDelay As DevComponents.Editors.DoubleInput
    Friend WithEvents chkRetryFailedUploads As CheckBox
    Friend WithEvents lblRetryInterval As Label
    Friend WithEvents updRetryIntervalValue As DevComponents.Editors.DoubleInput
    Friend WithEvents cboRetryTimeUnit As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents lblStopRetrying As Label
    Friend WithEvents updMaxRetries As DevComponents.Editors.DoubleInput
    Friend WithEvents cmdSaveProperties As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdSaveNewSite As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdCancelEdit As DevComponents.DotNetBar.ButtonX

    ''' <summary>
    ''' Lays the editor out in rows of a caption and its control (the form has no .resx).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        pnlHeader = New Panel With {.Name = "pnlHeader", .Dock = DockStyle.Top, .Height = 40, .BackColor = Color.White}
        lblHeader = New Label With {.Name = "lblHeader", .Text = "FTP Site Properties", .Location = New Point(12, 12), .AutoSize = True, .ForeColor = Color.FromArgb(11, 84, 129)}
        pnlHeader.Controls.Add(lblHeader)
        txtDescription = New DevComponents.DotNetBar.Controls.TextBoxX With {.Name = "txtDescription"}
        txtServerAddress = New DevComponents.DotNetBar.Controls.TextBoxX With {.Name = "txtServerAddress"}
        txtTargetDirectory = New DevComponents.DotNetBar.Controls.TextBoxX With {.Name = "txtTargetDirectory"}
        txtUsername = New DevComponents.DotNetBar.Controls.TextBoxX With {.Name = "txtUsername"}
        txtPassword = New DevComponents.DotNetBar.Controls.TextBoxX With {.Name = "txtPassword", .UseSystemPasswordChar = True}
        cboTransferType = New DevComponents.DotNetBar.Controls.ComboBoxEx With {.Name = "cboTransferType", .DropDownStyle = ComboBoxStyle.DropDownList}
        cboFileExistsAction = New DevComponents.DotNetBar.Controls.ComboBoxEx With {.Name = "cboFileExistsAction", .DropDownStyle = ComboBoxStyle.DropDownList}
        txtFileFilter = New DevComponents.DotNetBar.Controls.TextBoxX With {.Name = "txtFileFilter"}
        txtSourceDirectory = New DevComponents.DotNetBar.Controls.TextBoxX With {.Name = "txtSourceDirectory"}
        chkUseMaxFileSize = New CheckBox With {.Name = "chkUseMaxFileSize", .Text = "Largest file (MB):", .AutoSize = True}
        updMaxFileSize = New DevComponents.Editors.DoubleInput With {.Name = "updMaxFileSize", .MinValue = 1, .MaxValue = 2048, .DisplayFormat = "0"}
        lblMegabytes = New Label With {.Name = "lblMegabytes", .Text = "MB", .AutoSize = True}
        chkActive = New CheckBox With {.Name = "chkActive", .Text = "Active", .AutoSize = True}
        updFileLockTimeout = New DevComponents.Editors.DoubleInput With {.Name = "updFileLockTimeout", .MinValue = 0, .MaxValue = 3600, .DisplayFormat = "0"}
        updUploadDelay = New DevComponents.Editors.DoubleInput With {.Name = "updUploadDelay", .MinValue = 0, .MaxValue = 3600, .DisplayFormat = "0"}
        chkRetryFailedUploads = New CheckBox With {.Name = "chkRetryFailedUploads", .Text = "Retry failed uploads", .AutoSize = True}
        lblRetryInterval = New Label With {.Name = "lblRetryInterval", .Text = "Retry every:", .AutoSize = True}
        updRetryIntervalValue = New DevComponents.Editors.DoubleInput With {.Name = "updRetryIntervalValue", .MinValue = 1, .MaxValue = 999, .DisplayFormat = "0"}
        cboRetryTimeUnit = New DevComponents.DotNetBar.Controls.ComboBoxEx With {.Name = "cboRetryTimeUnit", .DropDownStyle = ComboBoxStyle.DropDownList}
        lblStopRetrying = New Label With {.Name = "lblStopRetrying", .Text = "Stop after (tries):", .AutoSize = True}
        updMaxRetries = New DevComponents.Editors.DoubleInput With {.Name = "updMaxRetries", .MinValue = 0, .MaxValue = 999, .DisplayFormat = "0"}
        cmdSaveProperties = New DevComponents.DotNetBar.ButtonX With {.Name = "cmdSaveProperties", .Text = "&Save", .Size = New Size(90, 26)}
        cmdSaveNewSite = New DevComponents.DotNetBar.ButtonX With {.Name = "cmdSaveNewSite", .Text = "&Add Site", .Size = New Size(90, 26)}
        cmdCancelEdit = New DevComponents.DotNetBar.ButtonX With {.Name = "cmdCancelEdit", .Text = "&Cancel", .Size = New Size(90, 26)}
        SuspendLayout()
        Dim iTop As Integer = 52
        For Each oRow As Object() In New Object()() {
                New Object() {"Description:", txtDescription}, New Object() {"Server:", txtServerAddress}, New Object() {"Target folder:", txtTargetDirectory},
                New Object() {"User name:", txtUsername}, New Object() {"Password:", txtPassword}, New Object() {"Transfer type:", cboTransferType},
                New Object() {"If the file exists:", cboFileExistsAction}, New Object() {"Files to upload:", txtFileFilter}, New Object() {"Source folder:", txtSourceDirectory},
                New Object() {chkUseMaxFileSize, updMaxFileSize, lblMegabytes}, New Object() {"File lock timeout (s):", updFileLockTimeout},
                New Object() {"Upload delay (s):", updUploadDelay}, New Object() {chkActive}, New Object() {chkRetryFailedUploads},
                New Object() {lblRetryInterval, updRetryIntervalValue, cboRetryTimeUnit}, New Object() {lblStopRetrying, updMaxRetries}}
            Dim oCaption As Control = If(TypeOf oRow(0) Is String, New Label With {.Text = CStr(oRow(0)), .AutoSize = True}, CType(oRow(0), Control))
            oCaption.Location = New Point(12, iTop + 3)
            Controls.Add(oCaption)
            For i As Integer = 1 To oRow.Length - 1
                Dim oControl As Control = CType(oRow(i), Control)
                oControl.Location = New Point(150 + (i - 1) * 130, iTop)
                If oControl.Width < 120 OrElse i = 1 Then oControl.Width = If(oRow.Length = 2, 260, 120)
                Controls.Add(oControl)
            Next
            iTop += 28
        Next
        cmdSaveProperties.Location = New Point(126, iTop + 8)
        cmdSaveNewSite.Location = New Point(126, iTop + 8)
        cmdCancelEdit.Location = New Point(226, iTop + 8)
        Controls.AddRange(New Control() {pnlHeader, cmdSaveProperties, cmdSaveNewSite, cmdCancelEdit})
        AcceptButton = cmdSaveProperties
        CancelButton = cmdCancelEdit
        ClientSize = New Size(430, iTop + 46)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        KeyPreview = True
        Name = "frmConnectionProperties"
        Text = "FTP Site Properties"
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
