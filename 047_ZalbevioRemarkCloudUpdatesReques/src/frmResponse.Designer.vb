<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResponse
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmResponse))
        Me.tmrBanner = New System.Windows.Forms.Timer(Me.components)
        Me.webBanner = New System.Windows.Forms.WebBrowser()
        Me.lblResults = New System.Windows.Forms.Label()
        Me.lblCurrentVersion = New System.Windows.Forms.Label()
        Me.lblExpiration = New System.Windows.Forms.Label()
        Me.chkHideBanner = New System.Windows.Forms.CheckBox()
        Me.cmdDownloadInstall = New System.Windows.Forms.Button()
        Me.pgbDownload = New System.Windows.Forms.ProgressBar()
        Me.lblDownloadProgress = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.tipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.txtHeaderStringContents = New System.Windows.Forms.TextBox()
        Me.tmrRetry = New System.Windows.Forms.Timer(Me.components)
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrBanner
        '
        Me.tmrBanner.Interval = 2000
        '
        'webBanner
        '
        Me.webBanner.AllowWebBrowserDrop = False
        Me.webBanner.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.webBanner.Location = New System.Drawing.Point(0, 120)
        Me.webBanner.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.webBanner.MinimumSize = New System.Drawing.Size(23, 26)
        Me.webBanner.Name = "webBanner"
        Me.webBanner.ScriptErrorsSuppressed = True
        Me.webBanner.Size = New System.Drawing.Size(718, 306)
        Me.webBanner.TabIndex = 8
        '
        'lblResults
        '
        Me.lblResults.AutoSize = True
        Me.lblResults.Location = New System.Drawing.Point(12, 39)
        Me.lblResults.Name = "lblResults"
        Me.lblResults.Size = New System.Drawing.Size(353, 17)
        Me.lblResults.TabIndex = 2
        Me.lblResults.Text = "You are currently running the latest version of the software."
        '
        'lblCurrentVersion
        '
        Me.lblCurrentVersion.AutoSize = True
        Me.lblCurrentVersion.Location = New System.Drawing.Point(12, 9)
        Me.lblCurrentVersion.Name = "lblCurrentVersion"
        Me.lblCurrentVersion.Size = New System.Drawing.Size(79, 17)
        Me.lblCurrentVersion.TabIndex = 0
        Me.lblCurrentVersion.Text = "My version: "
        '
        'lblExpiration
        '
        Me.lblExpiration.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExpiration.ForeColor = System.Drawing.Color.Red
        Me.lblExpiration.Location = New System.Drawing.Point(299, 9)
        Me.lblExpiration.Name = "lblExpiration"
        Me.lblExpiration.Size = New System.Drawing.Size(407, 30)
        Me.lblExpiration.TabIndex = 1
        Me.lblExpiration.Text = "Your subscription expires in 30 days."
        Me.lblExpiration.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblExpiration.Visible = False
        '
        'chkHideBanner
        '
        Me.chkHideBanner.AutoSize = True
        Me.chkHideBanner.BackColor = System.Drawing.Color.WhiteSmoke
        Me.chkHideBanner.Dock = System.Windows.Forms.DockStyle.Left
        Me.chkHideBanner.ForeColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(49, Byte), Integer), CType(CType(49, Byte), Integer))
        Me.chkHideBanner.Location = New System.Drawing.Point(0, 0)
        Me.chkHideBanner.Name = "chkHideBanner"
        Me.chkHideBanner.Padding = New System.Windows.Forms.Padding(5, 5, 0, 0)
        Me.chkHideBanner.Size = New System.Drawing.Size(198, 36)
        Me.chkHideBanner.TabIndex = 11
        Me.chkHideBanner.Text = "Do not show &message again"
        Me.chkHideBanner.UseVisualStyleBackColor = False
        '
        'cmdDownloadInstall
        '
        Me.cmdDownloadInstall.Location = New System.Drawing.Point(15, 82)
        Me.cmdDownloadInstall.Name = "cmdDownloadInstall"
        Me.cmdDownloadInstall.Size = New System.Drawing.Size(221, 31)
        Me.cmdDownloadInstall.TabIndex = 3
        Me.cmdDownloadInstall.Text = "DOWNLOAD AND &INSTALL"
        Me.cmdDownloadInstall.UseVisualStyleBackColor = True
        Me.cmdDownloadInstall.Visible = False
        '
        'pgbDownload
        '
        Me.pgbDownload.Location = New System.Drawing.Point(420, 92)
        Me.pgbDownload.Name = "pgbDownload"
        Me.pgbDownload.Size = New System.Drawing.Size(286, 21)
        Me.pgbDownload.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbDownload.TabIndex = 6
        Me.pgbDownload.Visible = False
        '
        'lblDownloadProgress
        '
        Me.lblDownloadProgress.AutoSize = True
        Me.lblDownloadProgress.Location = New System.Drawing.Point(417, 70)
        Me.lblDownloadProgress.Name = "lblDownloadProgress"
        Me.lblDownloadProgress.Size = New System.Drawing.Size(175, 17)
        Me.lblDownloadProgress.TabIndex = 5
        Me.lblDownloadProgress.Text = "Downloading latest version..."
        Me.lblDownloadProgress.Visible = False
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.Location = New System.Drawing.Point(615, 82)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(91, 31)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "&CLOSE"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCancel.Location = New System.Drawing.Point(242, 82)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(91, 31)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&CANCEL"
        Me.tipMain.SetToolTip(Me.cmdCancel, "Cancel Software Update Download")
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.Visible = False
        '
        'pnlFooter
        '
        Me.pnlFooter.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFooter.Controls.Add(Me.chkHideBanner)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 426)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(718, 36)
        Me.pnlFooter.TabIndex = 10
        '
        'txtHeaderStringContents
        '
        Me.txtHeaderStringContents.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.txtHeaderStringContents.Location = New System.Drawing.Point(8, 275)
        Me.txtHeaderStringContents.Multiline = True
        Me.txtHeaderStringContents.Name = "txtHeaderStringContents"
        Me.txtHeaderStringContents.ReadOnly = True
        Me.txtHeaderStringContents.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtHeaderStringContents.Size = New System.Drawing.Size(683, 140)
        Me.txtHeaderStringContents.TabIndex = 9
        Me.txtHeaderStringContents.TabStop = False
        Me.txtHeaderStringContents.Text = resources.GetString("txtHeaderStringContents.Text")
        Me.txtHeaderStringContents.Visible = False
        '
        'tmrRetry
        '
        Me.tmrRetry.Interval = 250
        '
        'frmResponse
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(718, 462)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.txtHeaderStringContents)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblDownloadProgress)
        Me.Controls.Add(Me.pgbDownload)
        Me.Controls.Add(Me.lblExpiration)
        Me.Controls.Add(Me.lblCurrentVersion)
        Me.Controls.Add(Me.lblResults)
        Me.Controls.Add(Me.webBanner)
        Me.Controls.Add(Me.cmdDownloadInstall)
        Me.Controls.Add(Me.pnlFooter)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "frmResponse"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Remark Software Update"
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmrBanner As System.Windows.Forms.Timer
    Friend WithEvents webBanner As System.Windows.Forms.WebBrowser
    Friend WithEvents lblResults As System.Windows.Forms.Label
    Friend WithEvents lblCurrentVersion As System.Windows.Forms.Label
    Friend WithEvents lblExpiration As System.Windows.Forms.Label
    Friend WithEvents chkHideBanner As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDownloadInstall As System.Windows.Forms.Button
    Friend WithEvents pgbDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDownloadProgress As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents tipMain As System.Windows.Forms.ToolTip
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents txtHeaderStringContents As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tmrRetry As System.Windows.Forms.Timer
End Class
