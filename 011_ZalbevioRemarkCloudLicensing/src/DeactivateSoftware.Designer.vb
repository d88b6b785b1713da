<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeactivateSoftware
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeactivateSoftware))
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblSystem = New System.Windows.Forms.Label()
        Me.lblAuthCode = New System.Windows.Forms.Label()
        Me.lblSerial = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblSubTitle = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lnkSupport = New System.Windows.Forms.LinkLabel()
        Me.chkAgree = New System.Windows.Forms.CheckBox()
        Me.pgbMain = New System.Windows.Forms.ProgressBar()
        Me.tlpFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdDeactivate = New System.Windows.Forms.Button()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpFooter.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblHeader
        '
        Me.lblHeader.BackColor = System.Drawing.Color.DarkOrange
        resources.ApplyResources(Me.lblHeader, "lblHeader")
        Me.lblHeader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer))
        Me.lblHeader.Name = "lblHeader"
        '
        'lblSystem
        '
        resources.ApplyResources(Me.lblSystem, "lblSystem")
        Me.lblSystem.ForeColor = System.Drawing.Color.DarkGray
        Me.lblSystem.Name = "lblSystem"
        '
        'lblAuthCode
        '
        resources.ApplyResources(Me.lblAuthCode, "lblAuthCode")
        Me.tlpMain.SetColumnSpan(Me.lblAuthCode, 3)
        Me.lblAuthCode.ForeColor = System.Drawing.Color.DarkGray
        Me.lblAuthCode.Name = "lblAuthCode"
        '
        'lblSerial
        '
        resources.ApplyResources(Me.lblSerial, "lblSerial")
        Me.tlpMain.SetColumnSpan(Me.lblSerial, 3)
        Me.lblSerial.ForeColor = System.Drawing.Color.DarkGray
        Me.lblSerial.Name = "lblSerial"
        '
        'lblMessage
        '
        Me.tlpMain.SetColumnSpan(Me.lblMessage, 2)
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.lblMessage.Name = "lblMessage"
        '
        'lblSubTitle
        '
        resources.ApplyResources(Me.lblSubTitle, "lblSubTitle")
        Me.tlpMain.SetColumnSpan(Me.lblSubTitle, 2)
        Me.lblSubTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(86, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblSubTitle.Name = "lblSubTitle"
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblTitle.Name = "lblTitle"
        '
        'lnkSupport
        '
        Me.lnkSupport.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        resources.ApplyResources(Me.lnkSupport, "lnkSupport")
        Me.lnkSupport.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkSupport.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.TabStop = True
        Me.lnkSupport.UseCompatibleTextRendering = True
        Me.lnkSupport.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        '
        'chkAgree
        '
        resources.ApplyResources(Me.chkAgree, "chkAgree")
        Me.tlpMain.SetColumnSpan(Me.chkAgree, 2)
        Me.chkAgree.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.chkAgree.ForeColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer), CType(CType(24, Byte), Integer))
        Me.chkAgree.Name = "chkAgree"
        Me.chkAgree.UseVisualStyleBackColor = True
        '
        'pgbMain
        '
        resources.ApplyResources(Me.pgbMain, "pgbMain")
        Me.pgbMain.Name = "pgbMain"
        Me.pgbMain.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'tlpFooter
        '
        resources.ApplyResources(Me.tlpFooter, "tlpFooter")
        Me.tlpFooter.Controls.Add(Me.cmdClose, 2, 0)
        Me.tlpFooter.Controls.Add(Me.cmdDeactivate, 1, 0)
        Me.tlpFooter.Controls.Add(Me.lnkSupport, 0, 0)
        Me.tlpFooter.Name = "tlpFooter"
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdClose.ForeColor = System.Drawing.Color.Black
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdDeactivate
        '
        resources.ApplyResources(Me.cmdDeactivate, "cmdDeactivate")
        Me.cmdDeactivate.BackColor = System.Drawing.Color.LightGray
        Me.cmdDeactivate.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.cmdDeactivate.ForeColor = System.Drawing.Color.Black
        Me.cmdDeactivate.Name = "cmdDeactivate"
        Me.cmdDeactivate.UseVisualStyleBackColor = False
        '
        'tlpMain
        '
        resources.ApplyResources(Me.tlpMain, "tlpMain")
        Me.tlpMain.Controls.Add(Me.lblAuthCode, 0, 1)
        Me.tlpMain.Controls.Add(Me.lblSerial, 0, 0)
        Me.tlpMain.Controls.Add(Me.chkAgree, 1, 6)
        Me.tlpMain.Controls.Add(Me.lblMessage, 1, 5)
        Me.tlpMain.Controls.Add(Me.lblTitle, 1, 2)
        Me.tlpMain.Controls.Add(Me.lblSubTitle, 1, 3)
        Me.tlpMain.Controls.Add(Me.lblSystem, 2, 2)
        Me.tlpMain.Name = "tlpMain"
        '
        'DeactivateSoftware
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.tlpMain)
        Me.Controls.Add(Me.tlpFooter)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.pgbMain)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.DimGray
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeactivateSoftware"
        Me.ShowIcon = False
        Me.tlpFooter.ResumeLayout(False)
        Me.tlpFooter.PerformLayout()
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblHeader As Label
    Friend WithEvents lblSystem As Label
    Friend WithEvents lblAuthCode As Label
    Friend WithEvents lblSerial As Label
    Friend WithEvents lblMessage As Label
    Friend WithEvents lblSubTitle As Label
    Friend WithEvents lblTitle As Label
    Friend WithEvents lnkSupport As LinkLabel
    Friend WithEvents chkAgree As CheckBox
    Friend WithEvents pgbMain As ProgressBar
    Friend WithEvents tlpFooter As TableLayoutPanel
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents cmdClose As Button
    Friend WithEvents cmdDeactivate As Button
End Class
