<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ResponseActivations
    Inherits AeroForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ResponseActivations))
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lnkSupport = New System.Windows.Forms.LinkLabel()
        Me.cmdRetry = New System.Windows.Forms.Button()
        Me.tlpFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdTransfer = New System.Windows.Forms.Button()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSerial = New System.Windows.Forms.Label()
        Me.lblAuthCode = New System.Windows.Forms.Label()
        Me.lnkChangeCredentials = New System.Windows.Forms.LinkLabel()
        Me.lblSystem = New System.Windows.Forms.Label()
        Me.lnkManuallyActivate = New System.Windows.Forms.LinkLabel()
        Me.lnkTransfer = New System.Windows.Forms.LinkLabel()
        Me.lnkManualToken = New System.Windows.Forms.LinkLabel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblSubTitle = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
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
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdClose.ForeColor = System.Drawing.Color.Black
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = False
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
        'cmdRetry
        '
        resources.ApplyResources(Me.cmdRetry, "cmdRetry")
        Me.cmdRetry.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.cmdRetry.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdRetry.ForeColor = System.Drawing.Color.Black
        Me.cmdRetry.Name = "cmdRetry"
        Me.cmdRetry.UseVisualStyleBackColor = True
        '
        'tlpFooter
        '
        resources.ApplyResources(Me.tlpFooter, "tlpFooter")
        Me.tlpFooter.Controls.Add(Me.cmdTransfer, 0, 0)
        Me.tlpFooter.Controls.Add(Me.cmdClose, 3, 0)
        Me.tlpFooter.Controls.Add(Me.cmdRetry, 2, 0)
        Me.tlpFooter.Controls.Add(Me.lnkSupport, 0, 0)
        Me.tlpFooter.Name = "tlpFooter"
        '
        'cmdTransfer
        '
        resources.ApplyResources(Me.cmdTransfer, "cmdTransfer")
        Me.cmdTransfer.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.cmdTransfer.ForeColor = System.Drawing.Color.Black
        Me.cmdTransfer.Name = "cmdTransfer"
        Me.cmdTransfer.UseVisualStyleBackColor = True
        '
        'tlpMain
        '
        resources.ApplyResources(Me.tlpMain, "tlpMain")
        Me.tlpMain.Controls.Add(Me.lblSerial, 0, 0)
        Me.tlpMain.Controls.Add(Me.lblAuthCode, 0, 1)
        Me.tlpMain.Controls.Add(Me.lnkChangeCredentials, 2, 3)
        Me.tlpMain.Controls.Add(Me.lblSystem, 2, 2)
        Me.tlpMain.Controls.Add(Me.lnkManuallyActivate, 1, 7)
        Me.tlpMain.Controls.Add(Me.lnkTransfer, 1, 5)
        Me.tlpMain.Controls.Add(Me.lnkManualToken, 1, 6)
        Me.tlpMain.Controls.Add(Me.lblTitle, 1, 2)
        Me.tlpMain.Controls.Add(Me.lblSubTitle, 1, 3)
        Me.tlpMain.Controls.Add(Me.lblMessage, 1, 4)
        Me.tlpMain.Name = "tlpMain"
        '
        'lblSerial
        '
        Me.tlpMain.SetColumnSpan(Me.lblSerial, 3)
        resources.ApplyResources(Me.lblSerial, "lblSerial")
        Me.lblSerial.ForeColor = System.Drawing.Color.DarkGray
        Me.lblSerial.Name = "lblSerial"
        '
        'lblAuthCode
        '
        Me.tlpMain.SetColumnSpan(Me.lblAuthCode, 3)
        resources.ApplyResources(Me.lblAuthCode, "lblAuthCode")
        Me.lblAuthCode.ForeColor = System.Drawing.Color.DarkGray
        Me.lblAuthCode.Name = "lblAuthCode"
        '
        'lnkChangeCredentials
        '
        Me.lnkChangeCredentials.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        resources.ApplyResources(Me.lnkChangeCredentials, "lnkChangeCredentials")
        Me.lnkChangeCredentials.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkChangeCredentials.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lnkChangeCredentials.Name = "lnkChangeCredentials"
        Me.lnkChangeCredentials.TabStop = True
        Me.lnkChangeCredentials.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        '
        'lblSystem
        '
        resources.ApplyResources(Me.lblSystem, "lblSystem")
        Me.lblSystem.ForeColor = System.Drawing.Color.DarkGray
        Me.lblSystem.Name = "lblSystem"
        '
        'lnkManuallyActivate
        '
        Me.lnkManuallyActivate.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        resources.ApplyResources(Me.lnkManuallyActivate, "lnkManuallyActivate")
        Me.tlpMain.SetColumnSpan(Me.lnkManuallyActivate, 2)
        Me.lnkManuallyActivate.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkManuallyActivate.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lnkManuallyActivate.Name = "lnkManuallyActivate"
        Me.lnkManuallyActivate.TabStop = True
        Me.lnkManuallyActivate.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        '
        'lnkTransfer
        '
        Me.lnkTransfer.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        resources.ApplyResources(Me.lnkTransfer, "lnkTransfer")
        Me.tlpMain.SetColumnSpan(Me.lnkTransfer, 2)
        Me.lnkTransfer.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkTransfer.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lnkTransfer.Name = "lnkTransfer"
        Me.lnkTransfer.TabStop = True
        Me.lnkTransfer.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        '
        'lnkManualToken
        '
        Me.lnkManualToken.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        resources.ApplyResources(Me.lnkManualToken, "lnkManualToken")
        Me.tlpMain.SetColumnSpan(Me.lnkManualToken, 2)
        Me.lnkManualToken.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkManualToken.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        Me.lnkManualToken.Name = "lnkManualToken"
        Me.lnkManualToken.TabStop = True
        Me.lnkManualToken.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(189, Byte), Integer))
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblTitle.Name = "lblTitle"
        '
        'lblSubTitle
        '
        resources.ApplyResources(Me.lblSubTitle, "lblSubTitle")
        Me.lblSubTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(86, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lblSubTitle.Name = "lblSubTitle"
        '
        'lblMessage
        '
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.tlpMain.SetColumnSpan(Me.lblMessage, 2)
        Me.lblMessage.Name = "lblMessage"
        '
        'ResponseActivations
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.tlpMain)
        Me.Controls.Add(Me.tlpFooter)
        Me.Controls.Add(Me.lblHeader)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(78, Byte), Integer), CType(CType(78, Byte), Integer), CType(CType(78, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ResponseActivations"
        Me.ShowIcon = False
        Me.tlpFooter.ResumeLayout(False)
        Me.tlpFooter.PerformLayout()
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblHeader As Label
    Friend WithEvents cmdClose As Button
    Friend WithEvents lnkSupport As LinkLabel
    Friend WithEvents cmdRetry As Button
    Friend WithEvents tlpFooter As TableLayoutPanel
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents lblSerial As Label
    Friend WithEvents lblAuthCode As Label
    Friend WithEvents lnkChangeCredentials As LinkLabel
    Friend WithEvents lblSystem As Label
    Friend WithEvents lnkManuallyActivate As LinkLabel
    Friend WithEvents lnkTransfer As LinkLabel
    Friend WithEvents lnkManualToken As LinkLabel
    Friend WithEvents lblTitle As Label
    Friend WithEvents lblSubTitle As Label
    Friend WithEvents lblMessage As Label
    Friend WithEvents cmdTransfer As Button
End Class
