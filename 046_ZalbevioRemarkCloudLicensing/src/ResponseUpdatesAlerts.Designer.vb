<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResponseUpdatesAlerts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ResponseUpdatesAlerts))
        Me.tmrBanner = New System.Windows.Forms.Timer(Me.components)
        Me.webBanner = New System.Windows.Forms.WebBrowser()
        Me.chkHideBanner = New System.Windows.Forms.CheckBox()
        Me.tipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.txtHeaderStringContents = New System.Windows.Forms.TextBox()
        Me.tmrRetry = New System.Windows.Forms.Timer(Me.components)
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.lblExpiration = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lblDownloadProgress = New System.Windows.Forms.Label()
        Me.pgbDownload = New System.Windows.Forms.ProgressBar()
        Me.cmdDownloadInstall = New System.Windows.Forms.Button()
        Me.lblCurrentVersion = New System.Windows.Forms.Label()
        Me.lblResults = New System.Windows.Forms.Label()
        Me.pnlFooter.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrBanner
        '
        Me.tmrBanner.Interval = 2000
        '
        'webBanner
        '
        Me.webBanner.AllowWebBrowserDrop = False
        resources.ApplyResources(Me.webBanner, "webBanner")
        Me.webBanner.Name = "webBanner"
        Me.webBanner.ScriptErrorsSuppressed = True
        '
        'chkHideBanner
        '
        resources.ApplyResources(Me.chkHideBanner, "chkHideBanner")
        Me.chkHideBanner.BackColor = System.Drawing.Color.Transparent
        Me.chkHideBanner.Name = "chkHideBanner"
        Me.chkHideBanner.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdCancel.Name = "cmdCancel"
        Me.tipMain.SetToolTip(Me.cmdCancel, resources.GetString("cmdCancel.ToolTip"))
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'pnlFooter
        '
        Me.pnlFooter.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFooter.Controls.Add(Me.chkHideBanner)
        resources.ApplyResources(Me.pnlFooter, "pnlFooter")
        Me.pnlFooter.Name = "pnlFooter"
        '
        'txtHeaderStringContents
        '
        Me.txtHeaderStringContents.BackColor = System.Drawing.SystemColors.InactiveCaption
        resources.ApplyResources(Me.txtHeaderStringContents, "txtHeaderStringContents")
        Me.txtHeaderStringContents.Name = "txtHeaderStringContents"
        Me.txtHeaderStringContents.ReadOnly = True
        Me.txtHeaderStringContents.TabStop = False
        '
        'tmrRetry
        '
        Me.tmrRetry.Interval = 250
        '
        'tlpMain
        '
        resources.ApplyResources(Me.tlpMain, "tlpMain")
        Me.tlpMain.Controls.Add(Me.lblExpiration, 2, 0)
        Me.tlpMain.Controls.Add(Me.cmdCancel, 1, 3)
        Me.tlpMain.Controls.Add(Me.cmdClose, 4, 3)
        Me.tlpMain.Controls.Add(Me.lblDownloadProgress, 2, 2)
        Me.tlpMain.Controls.Add(Me.pgbDownload, 2, 3)
        Me.tlpMain.Controls.Add(Me.cmdDownloadInstall, 0, 3)
        Me.tlpMain.Controls.Add(Me.lblCurrentVersion, 0, 0)
        Me.tlpMain.Controls.Add(Me.lblResults, 0, 1)
        Me.tlpMain.Name = "tlpMain"
        '
        'lblExpiration
        '
        resources.ApplyResources(Me.lblExpiration, "lblExpiration")
        Me.tlpMain.SetColumnSpan(Me.lblExpiration, 3)
        Me.lblExpiration.ForeColor = System.Drawing.Color.Red
        Me.lblExpiration.Name = "lblExpiration"
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'lblDownloadProgress
        '
        resources.ApplyResources(Me.lblDownloadProgress, "lblDownloadProgress")
        Me.tlpMain.SetColumnSpan(Me.lblDownloadProgress, 3)
        Me.lblDownloadProgress.Name = "lblDownloadProgress"
        '
        'pgbDownload
        '
        Me.tlpMain.SetColumnSpan(Me.pgbDownload, 2)
        resources.ApplyResources(Me.pgbDownload, "pgbDownload")
        Me.pgbDownload.Name = "pgbDownload"
        Me.pgbDownload.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'cmdDownloadInstall
        '
        resources.ApplyResources(Me.cmdDownloadInstall, "cmdDownloadInstall")
        Me.cmdDownloadInstall.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdDownloadInstall.Name = "cmdDownloadInstall"
        Me.cmdDownloadInstall.UseVisualStyleBackColor = True
        '
        'lblCurrentVersion
        '
        resources.ApplyResources(Me.lblCurrentVersion, "lblCurrentVersion")
        Me.tlpMain.SetColumnSpan(Me.lblCurrentVersion, 2)
        Me.lblCurrentVersion.Name = "lblCurrentVersion"
        '
        'lblResults
        '
        resources.ApplyResources(Me.lblResults, "lblResults")
        Me.tlpMain.SetColumnSpan(Me.lblResults, 5)
        Me.lblResults.Name = "lblResults"
        '
        'ResponseUpdatesAlerts
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.txtHeaderStringContents)
        Me.Controls.Add(Me.webBanner)
        Me.Controls.Add(Me.tlpMain)
        Me.Controls.Add(Me.pnlFooter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "ResponseUpdatesAlerts"
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmrBanner As System.Windows.Forms.Timer
    Friend WithEvents webBanner As System.Windows.Forms.WebBrowser
    Friend WithEvents chkHideBanner As System.Windows.Forms.CheckBox
    Friend WithEvents tipMain As System.Windows.Forms.ToolTip
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents txtHeaderStringContents As System.Windows.Forms.TextBox
    Friend WithEvents tmrRetry As System.Windows.Forms.Timer
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblExpiration As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblDownloadProgress As System.Windows.Forms.Label
    Friend WithEvents pgbDownload As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdDownloadInstall As System.Windows.Forms.Button
    Friend WithEvents lblCurrentVersion As System.Windows.Forms.Label
    Friend WithEvents lblResults As System.Windows.Forms.Label
End Class
