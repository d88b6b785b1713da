<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TransferActivation
    Inherits AeroForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TransferActivation))
        Me.lblChooseLicense = New System.Windows.Forms.Label()
        Me.cboSystems = New System.Windows.Forms.ComboBox()
        Me.cmdTransfer = New System.Windows.Forms.Button()
        Me.pgbMain = New System.Windows.Forms.ProgressBar()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lblSystem = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblSubTitle = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.chkAgree = New System.Windows.Forms.CheckBox()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.lblOldLicense = New System.Windows.Forms.Label()
        Me.lblWarningIcon = New System.Windows.Forms.Label()
        Me.lnkSupport = New System.Windows.Forms.LinkLabel()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSerial = New System.Windows.Forms.Label()
        Me.lblAuthCode = New System.Windows.Forms.Label()
        Me.tlpFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMain.SuspendLayout
        Me.tlpFooter.SuspendLayout
        Me.SuspendLayout
        '
        'lblChooseLicense
        '
        resources.ApplyResources(Me.lblChooseLicense, "lblChooseLicense")
        Me.tlpMain.SetColumnSpan(Me.lblChooseLicense, 2)
        Me.lblChooseLicense.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24,Byte),Integer), CType(CType(24,Byte),Integer), CType(CType(24,Byte),Integer))
        Me.lblChooseLicense.Name = "lblChooseLicense"
        '
        'cboSystems
        '
        Me.tlpMain.SetColumnSpan(Me.cboSystems, 2)
        Me.cboSystems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSystems.FormattingEnabled = true
        resources.ApplyResources(Me.cboSystems, "cboSystems")
        Me.cboSystems.Name = "cboSystems"
        '
        'cmdTransfer
        '
        resources.ApplyResources(Me.cmdTransfer, "cmdTransfer")
        Me.cmdTransfer.BackColor = System.Drawing.Color.LightGray
        Me.cmdTransfer.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.cmdTransfer.ForeColor = System.Drawing.Color.Black
        Me.cmdTransfer.Name = "cmdTransfer"
        Me.cmdTransfer.UseVisualStyleBackColor = false
        '
        'pgbMain
        '
        resources.ApplyResources(Me.pgbMain, "pgbMain")
        Me.pgbMain.Name = "pgbMain"
        Me.pgbMain.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'lblHeader
        '
        Me.lblHeader.BackColor = System.Drawing.Color.DarkOrange
        resources.ApplyResources(Me.lblHeader, "lblHeader")
        Me.lblHeader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24,Byte),Integer), CType(CType(24,Byte),Integer), CType(CType(24,Byte),Integer))
        Me.lblHeader.Name = "lblHeader"
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdClose.ForeColor = System.Drawing.Color.Black
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = true
        '
        'lblSystem
        '
        resources.ApplyResources(Me.lblSystem, "lblSystem")
        Me.lblSystem.ForeColor = System.Drawing.Color.DarkGray
        Me.lblSystem.Name = "lblSystem"
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.tlpMain.SetColumnSpan(Me.lblMessage, 3)
        Me.lblMessage.Name = "lblMessage"
        '
        'lblSubTitle
        '
        resources.ApplyResources(Me.lblSubTitle, "lblSubTitle")
        Me.tlpMain.SetColumnSpan(Me.lblSubTitle, 2)
        Me.lblSubTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(86,Byte),Integer), CType(CType(86,Byte),Integer), CType(CType(86,Byte),Integer))
        Me.lblSubTitle.Name = "lblSubTitle"
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.tlpMain.SetColumnSpan(Me.lblTitle, 2)
        Me.lblTitle.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblTitle.Name = "lblTitle"
        '
        'chkAgree
        '
        Me.tlpMain.SetColumnSpan(Me.chkAgree, 3)
        resources.ApplyResources(Me.chkAgree, "chkAgree")
        Me.chkAgree.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.chkAgree.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24,Byte),Integer), CType(CType(24,Byte),Integer), CType(CType(24,Byte),Integer))
        Me.chkAgree.Name = "chkAgree"
        Me.chkAgree.UseVisualStyleBackColor = true
        '
        'lblWarning
        '
        resources.ApplyResources(Me.lblWarning, "lblWarning")
        Me.lblWarning.BackColor = System.Drawing.Color.Transparent
        Me.tlpMain.SetColumnSpan(Me.lblWarning, 2)
        Me.lblWarning.Name = "lblWarning"
        '
        'lblOldLicense
        '
        resources.ApplyResources(Me.lblOldLicense, "lblOldLicense")
        Me.tlpMain.SetColumnSpan(Me.lblOldLicense, 2)
        Me.lblOldLicense.Name = "lblOldLicense"
        '
        'lblWarningIcon
        '
        Me.lblWarningIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblWarningIcon, "lblWarningIcon")
        Me.lblWarningIcon.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24,Byte),Integer), CType(CType(24,Byte),Integer), CType(CType(24,Byte),Integer))
        Me.lblWarningIcon.Name = "lblWarningIcon"
        '
        'lnkSupport
        '
        Me.lnkSupport.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77,Byte),Integer), CType(CType(125,Byte),Integer), CType(CType(189,Byte),Integer))
        resources.ApplyResources(Me.lnkSupport, "lnkSupport")
        Me.lnkSupport.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkSupport.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77,Byte),Integer), CType(CType(125,Byte),Integer), CType(CType(189,Byte),Integer))
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.TabStop = true
        Me.lnkSupport.UseCompatibleTextRendering = true
        Me.lnkSupport.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77,Byte),Integer), CType(CType(125,Byte),Integer), CType(CType(189,Byte),Integer))
        '
        'tlpMain
        '
        resources.ApplyResources(Me.tlpMain, "tlpMain")
        Me.tlpMain.Controls.Add(Me.lblSerial, 0, 0)
        Me.tlpMain.Controls.Add(Me.chkAgree, 1, 9)
        Me.tlpMain.Controls.Add(Me.lblWarning, 2, 8)
        Me.tlpMain.Controls.Add(Me.lblWarningIcon, 1, 8)
        Me.tlpMain.Controls.Add(Me.lblAuthCode, 0, 1)
        Me.tlpMain.Controls.Add(Me.lblSubTitle, 1, 3)
        Me.tlpMain.Controls.Add(Me.lblSystem, 3, 2)
        Me.tlpMain.Controls.Add(Me.lblMessage, 1, 4)
        Me.tlpMain.Controls.Add(Me.cboSystems, 1, 6)
        Me.tlpMain.Controls.Add(Me.lblChooseLicense, 1, 5)
        Me.tlpMain.Controls.Add(Me.lblTitle, 1, 2)
        Me.tlpMain.Controls.Add(Me.lblOldLicense, 1, 7)
        Me.tlpMain.Name = "tlpMain"
        '
        'lblSerial
        '
        resources.ApplyResources(Me.lblSerial, "lblSerial")
        Me.tlpMain.SetColumnSpan(Me.lblSerial, 4)
        Me.lblSerial.ForeColor = System.Drawing.Color.DarkGray
        Me.lblSerial.Name = "lblSerial"
        '
        'lblAuthCode
        '
        resources.ApplyResources(Me.lblAuthCode, "lblAuthCode")
        Me.tlpMain.SetColumnSpan(Me.lblAuthCode, 4)
        Me.lblAuthCode.ForeColor = System.Drawing.Color.DarkGray
        Me.lblAuthCode.Name = "lblAuthCode"
        '
        'tlpFooter
        '
        resources.ApplyResources(Me.tlpFooter, "tlpFooter")
        Me.tlpFooter.Controls.Add(Me.cmdClose, 2, 0)
        Me.tlpFooter.Controls.Add(Me.cmdTransfer, 1, 0)
        Me.tlpFooter.Controls.Add(Me.lnkSupport, 0, 0)
        Me.tlpFooter.Name = "tlpFooter"
        '
        'TransferActivation
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.tlpFooter)
        Me.Controls.Add(Me.tlpMain)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.pgbMain)
        Me.DoubleBuffered = true
        Me.ForeColor = System.Drawing.Color.DimGray
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "TransferActivation"
        Me.ShowIcon = false
        Me.tlpMain.ResumeLayout(false)
        Me.tlpMain.PerformLayout
        Me.tlpFooter.ResumeLayout(false)
        Me.tlpFooter.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents lblChooseLicense As System.Windows.Forms.Label
    Friend WithEvents cboSystems As System.Windows.Forms.ComboBox
    Friend WithEvents cmdTransfer As System.Windows.Forms.Button
    Friend WithEvents pgbMain As System.Windows.Forms.ProgressBar
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblSystem As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblSubTitle As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents chkAgree As System.Windows.Forms.CheckBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblOldLicense As System.Windows.Forms.Label
    Friend WithEvents lblWarningIcon As Label
    Friend WithEvents lnkSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpFooter As TableLayoutPanel
    Friend WithEvents lblSerial As Label
    Friend WithEvents lblAuthCode As Label
End Class
