<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExceptionDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExceptionDialog))
        Me.pnlException = New System.Windows.Forms.Panel()
        Me.cmdNextError = New System.Windows.Forms.Button()
        Me.cmdPreviousError = New System.Windows.Forms.Button()
        Me.rtbSupport = New System.Windows.Forms.RichTextBox()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lnkClipboard = New System.Windows.Forms.LinkLabel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.tipSupport = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblAdmin = New System.Windows.Forms.Label()
        Me.cmdButton2 = New System.Windows.Forms.Button()
        Me.cmdButton3 = New System.Windows.Forms.Button()
        Me.imlIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlNavigation = New System.Windows.Forms.Panel()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblAdminIcon = New System.Windows.Forms.Label()
        Me.pnlException.SuspendLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNavigation.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlException
        '
        Me.pnlException.BackColor = System.Drawing.Color.White
        Me.pnlException.Controls.Add(Me.cmdNextError)
        Me.pnlException.Controls.Add(Me.cmdPreviousError)
        Me.pnlException.Controls.Add(Me.rtbSupport)
        Me.pnlException.Controls.Add(Me.picIcon)
        Me.pnlException.Controls.Add(Me.lblDetails)
        Me.pnlException.Controls.Add(Me.lblMessage)
        Me.pnlException.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlException.Location = New System.Drawing.Point(0, 0)
        Me.pnlException.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlException.Name = "pnlException"
        Me.pnlException.Size = New System.Drawing.Size(545, 152)
        Me.pnlException.TabIndex = 2
        '
        'cmdNextError
        '
        Me.cmdNextError.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdNextError.FlatAppearance.BorderSize = 0
        Me.cmdNextError.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.cmdNextError.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdNextError.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNextError.Image = CType(resources.GetObject("cmdNextError.Image"), System.Drawing.Image)
        Me.cmdNextError.Location = New System.Drawing.Point(34, 70)
        Me.cmdNextError.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdNextError.Name = "cmdNextError"
        Me.cmdNextError.Size = New System.Drawing.Size(18, 18)
        Me.cmdNextError.TabIndex = 13
        '
        'cmdPreviousError
        '
        Me.cmdPreviousError.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdPreviousError.FlatAppearance.BorderSize = 0
        Me.cmdPreviousError.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.cmdPreviousError.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdPreviousError.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPreviousError.Image = CType(resources.GetObject("cmdPreviousError.Image"), System.Drawing.Image)
        Me.cmdPreviousError.Location = New System.Drawing.Point(15, 70)
        Me.cmdPreviousError.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPreviousError.Name = "cmdPreviousError"
        Me.cmdPreviousError.Size = New System.Drawing.Size(18, 18)
        Me.cmdPreviousError.TabIndex = 14
        '
        'rtbSupport
        '
        Me.rtbSupport.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.rtbSupport.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbSupport.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.rtbSupport.Location = New System.Drawing.Point(505, 4)
        Me.rtbSupport.Margin = New System.Windows.Forms.Padding(4)
        Me.rtbSupport.Name = "rtbSupport"
        Me.rtbSupport.Size = New System.Drawing.Size(36, 28)
        Me.rtbSupport.TabIndex = 12
        Me.rtbSupport.Text = ""
        Me.rtbSupport.Visible = False
        '
        'picIcon
        '
        Me.picIcon.Image = CType(resources.GetObject("picIcon.Image"), System.Drawing.Image)
        Me.picIcon.Location = New System.Drawing.Point(12, 12)
        Me.picIcon.Margin = New System.Windows.Forms.Padding(4)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(48, 48)
        Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picIcon.TabIndex = 3
        Me.picIcon.TabStop = False
        '
        'lblDetails
        '
        Me.lblDetails.AutoSize = True
        Me.lblDetails.Location = New System.Drawing.Point(74, 38)
        Me.lblDetails.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDetails.MaximumSize = New System.Drawing.Size(461, 0)
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.Size = New System.Drawing.Size(331, 15)
        Me.lblDetails.TabIndex = 5
        Me.lblDetails.Text = "Message 1 of 1. The details of the exception are the following:"
        '
        'lblMessage
        '
        Me.lblMessage.AutoEllipsis = True
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblMessage.Location = New System.Drawing.Point(74, 17)
        Me.lblMessage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMessage.MaximumSize = New System.Drawing.Size(461, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(117, 15)
        Me.lblMessage.TabIndex = 4
        Me.lblMessage.Text = "Exception Occurred"
        '
        'lnkClipboard
        '
        Me.lnkClipboard.AccessibleDescription = "Click here to place the details of the exception on the clipboard to send to supp" & _
    "ort."
        Me.lnkClipboard.AccessibleName = "Support"
        Me.lnkClipboard.ActiveLinkColor = System.Drawing.Color.RoyalBlue
        Me.lnkClipboard.AutoSize = True
        Me.lnkClipboard.LinkColor = System.Drawing.Color.RoyalBlue
        Me.lnkClipboard.Location = New System.Drawing.Point(74, 2)
        Me.lnkClipboard.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lnkClipboard.Name = "lnkClipboard"
        Me.lnkClipboard.Size = New System.Drawing.Size(130, 15)
        Me.lnkClipboard.TabIndex = 11
        Me.lnkClipboard.TabStop = True
        Me.lnkClipboard.Text = "&Report Issue to Support"
        Me.lnkClipboard.VisitedLinkColor = System.Drawing.Color.RoyalBlue
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(443, 184)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(93, 28)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'tipSupport
        '
        Me.tipSupport.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.tipSupport.ToolTipTitle = "Tech Support Tip"
        '
        'lblAdmin
        '
        Me.lblAdmin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAdmin.AutoSize = True
        Me.lblAdmin.Location = New System.Drawing.Point(37, 188)
        Me.lblAdmin.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAdmin.MaximumSize = New System.Drawing.Size(461, 0)
        Me.lblAdmin.Name = "lblAdmin"
        Me.lblAdmin.Size = New System.Drawing.Size(160, 15)
        Me.lblAdmin.TabIndex = 14
        Me.lblAdmin.Text = "Not running as administrator"
        Me.tipSupport.SetToolTip(Me.lblAdmin, "This application is not being run with administrator privileges." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You may need to run this " & _
        "application as an administrator to resolve system access problems.")
        Me.lblAdmin.Visible = False
        '
        'cmdButton2
        '
        Me.cmdButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdButton2.Location = New System.Drawing.Point(342, 184)
        Me.cmdButton2.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdButton2.Name = "cmdButton2"
        Me.cmdButton2.Size = New System.Drawing.Size(93, 28)
        Me.cmdButton2.TabIndex = 3
        Me.cmdButton2.Text = "Button 2"
        Me.cmdButton2.UseVisualStyleBackColor = True
        Me.cmdButton2.Visible = False
        '
        'cmdButton3
        '
        Me.cmdButton3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdButton3.Location = New System.Drawing.Point(241, 184)
        Me.cmdButton3.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdButton3.Name = "cmdButton3"
        Me.cmdButton3.Size = New System.Drawing.Size(93, 28)
        Me.cmdButton3.TabIndex = 4
        Me.cmdButton3.Text = "Button 3"
        Me.cmdButton3.UseVisualStyleBackColor = True
        Me.cmdButton3.Visible = False
        '
        'imlIcons
        '
        Me.imlIcons.ImageStream = CType(resources.GetObject("imlIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imlIcons.Images.SetKeyName(0, "Warning")
        Me.imlIcons.Images.SetKeyName(1, "Information")
        Me.imlIcons.Images.SetKeyName(2, "Error")
        '
        'pnlNavigation
        '
        Me.pnlNavigation.BackColor = System.Drawing.Color.White
        Me.pnlNavigation.Controls.Add(Me.lblVersion)
        Me.pnlNavigation.Controls.Add(Me.lnkClipboard)
        Me.pnlNavigation.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNavigation.Location = New System.Drawing.Point(0, 152)
        Me.pnlNavigation.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlNavigation.Name = "pnlNavigation"
        Me.pnlNavigation.Size = New System.Drawing.Size(545, 21)
        Me.pnlNavigation.TabIndex = 13
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(492, 4)
        Me.lblVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblVersion.MaximumSize = New System.Drawing.Size(461, 0)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(40, 15)
        Me.lblVersion.TabIndex = 15
        Me.lblVersion.Text = "1.0.0.0"
        Me.lblVersion.Visible = False
        '
        'lblAdminIcon
        '
        Me.lblAdminIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAdminIcon.Image = CType(resources.GetObject("lblAdminIcon.Image"), System.Drawing.Image)
        Me.lblAdminIcon.Location = New System.Drawing.Point(9, 179)
        Me.lblAdminIcon.Name = "lblAdminIcon"
        Me.lblAdminIcon.Size = New System.Drawing.Size(26, 32)
        Me.lblAdminIcon.TabIndex = 12
        Me.lblAdminIcon.Visible = False
        '
        'frmExceptionDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(545, 218)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblAdmin)
        Me.Controls.Add(Me.lblAdminIcon)
        Me.Controls.Add(Me.pnlNavigation)
        Me.Controls.Add(Me.cmdButton3)
        Me.Controls.Add(Me.cmdButton2)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.pnlException)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmExceptionDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Application Exception"
        Me.pnlException.ResumeLayout(False)
        Me.pnlException.PerformLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNavigation.ResumeLayout(False)
        Me.pnlNavigation.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlException As System.Windows.Forms.Panel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblDetails As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents lnkClipboard As System.Windows.Forms.LinkLabel
    Friend WithEvents tipSupport As System.Windows.Forms.ToolTip
    Friend WithEvents cmdButton2 As System.Windows.Forms.Button
    Friend WithEvents cmdButton3 As System.Windows.Forms.Button
    Friend WithEvents imlIcons As System.Windows.Forms.ImageList
    Friend WithEvents rtbSupport As System.Windows.Forms.RichTextBox
    Friend WithEvents pnlNavigation As System.Windows.Forms.Panel
    Friend WithEvents lblAdminIcon As System.Windows.Forms.Label
    Friend WithEvents lblAdmin As System.Windows.Forms.Label
    Friend WithEvents cmdPreviousError As System.Windows.Forms.Button
    Friend WithEvents cmdNextError As System.Windows.Forms.Button
    Friend WithEvents lblVersion As System.Windows.Forms.Label
End Class
