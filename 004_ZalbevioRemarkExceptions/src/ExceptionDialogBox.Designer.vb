<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExceptionDialogBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExceptionDialogBox))
        Me.components = New System.ComponentModel.Container()
        Me.tipSupport = New System.Windows.Forms.ToolTip(Me.components)
        Me.imlWindows = New System.Windows.Forms.ImageList(Me.components)
        Me.tlpWindows = New System.Windows.Forms.TableLayoutPanel()
        Me.lblWindowsIcon = New System.Windows.Forms.Label()
        Me.lblWindowsUser = New System.Windows.Forms.Label()
        Me.lblOS = New System.Windows.Forms.Label()
        Me.tlpBody = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSourceLabel = New System.Windows.Forms.Label()
        Me.lblMethod = New System.Windows.Forms.Label()
        Me.lblMethodLabel = New System.Windows.Forms.Label()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.lblNext = New System.Windows.Forms.Label()
        Me.lblPrevious = New System.Windows.Forms.Label()
        Me.lblMessageCursor = New System.Windows.Forms.Label()
        Me.tlpHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblTranslate = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.tlpFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdSupport = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.tlpWindows.SuspendLayout()
        Me.tlpBody.SuspendLayout()
        Me.tlpHeader.SuspendLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'tipSupport
        '
        Me.tipSupport.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tipSupport.ForeColor = System.Drawing.Color.RoyalBlue
        '
        'imlWindows
        '
        Me.imlWindows.ImageStream = CType(resources.GetObject("imlWindows.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlWindows.TransparentColor = System.Drawing.Color.Transparent
        Me.imlWindows.Images.SetKeyName(0, "WIN8")
        Me.imlWindows.Images.SetKeyName(1, "WIN7")
        '
        'tlpWindows
        '
        resources.ApplyResources(Me.tlpWindows, "tlpWindows")
        Me.tlpWindows.Controls.Add(Me.lblWindowsIcon, 0, 0)
        Me.tlpWindows.Controls.Add(Me.lblWindowsUser, 1, 0)
        Me.tlpWindows.Controls.Add(Me.lblOS, 1, 1)
        Me.tlpWindows.Name = "tlpWindows"
        '
        'lblWindowsIcon
        '
        resources.ApplyResources(Me.lblWindowsIcon, "lblWindowsIcon")
        Me.lblWindowsIcon.Name = "lblWindowsIcon"
        Me.tlpWindows.SetRowSpan(Me.lblWindowsIcon, 2)
        '
        'lblWindowsUser
        '
        resources.ApplyResources(Me.lblWindowsUser, "lblWindowsUser")
        Me.lblWindowsUser.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblWindowsUser.Name = "lblWindowsUser"
        '
        'lblOS
        '
        resources.ApplyResources(Me.lblOS, "lblOS")
        Me.lblOS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblOS.Name = "lblOS"
        '
        'tlpBody
        '
        resources.ApplyResources(Me.tlpBody, "tlpBody")
        Me.tlpBody.Controls.Add(Me.lblSourceLabel, 0, 1)
        Me.tlpBody.Controls.Add(Me.lblMethod, 1, 2)
        Me.tlpBody.Controls.Add(Me.lblMethodLabel, 0, 2)
        Me.tlpBody.Controls.Add(Me.lblSource, 1, 1)
        Me.tlpBody.Controls.Add(Me.lblNext, 3, 0)
        Me.tlpBody.Controls.Add(Me.lblPrevious, 2, 0)
        Me.tlpBody.Controls.Add(Me.lblMessageCursor, 1, 0)
        Me.tlpBody.Name = "tlpBody"
        '
        'lblSourceLabel
        '
        Me.lblSourceLabel.AutoEllipsis = True
        resources.ApplyResources(Me.lblSourceLabel, "lblSourceLabel")
        Me.lblSourceLabel.BackColor = System.Drawing.Color.White
        Me.lblSourceLabel.ForeColor = System.Drawing.Color.Gray
        Me.lblSourceLabel.Name = "lblSourceLabel"
        '
        'lblMethod
        '
        Me.lblMethod.AutoEllipsis = True
        Me.tlpBody.SetColumnSpan(Me.lblMethod, 3)
        resources.ApplyResources(Me.lblMethod, "lblMethod")
        Me.lblMethod.ForeColor = System.Drawing.Color.Gray
        Me.lblMethod.Name = "lblMethod"
        '
        'lblMethodLabel
        '
        Me.lblMethodLabel.AutoEllipsis = True
        resources.ApplyResources(Me.lblMethodLabel, "lblMethodLabel")
        Me.lblMethodLabel.ForeColor = System.Drawing.Color.Gray
        Me.lblMethodLabel.Name = "lblMethodLabel"
        '
        'lblSource
        '
        Me.lblSource.AutoEllipsis = True
        Me.lblSource.BackColor = System.Drawing.Color.White
        Me.tlpBody.SetColumnSpan(Me.lblSource, 3)
        resources.ApplyResources(Me.lblSource, "lblSource")
        Me.lblSource.ForeColor = System.Drawing.Color.Gray
        Me.lblSource.Name = "lblSource"
        '
        'lblNext
        '
        Me.lblNext.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lblNext, "lblNext")
        Me.lblNext.Name = "lblNext"
        '
        'lblPrevious
        '
        Me.lblPrevious.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lblPrevious, "lblPrevious")
        Me.lblPrevious.Name = "lblPrevious"
        '
        'lblMessageCursor
        '
        resources.ApplyResources(Me.lblMessageCursor, "lblMessageCursor")
        Me.lblMessageCursor.ForeColor = System.Drawing.Color.Gray
        Me.lblMessageCursor.Name = "lblMessageCursor"
        '
        'tlpHeader
        '
        resources.ApplyResources(Me.tlpHeader, "tlpHeader")
        Me.tlpHeader.Controls.Add(Me.lblMessage, 1, 1)
        Me.tlpHeader.Controls.Add(Me.lblTranslate, 2, 0)
        Me.tlpHeader.Controls.Add(Me.lblTitle, 1, 0)
        Me.tlpHeader.Controls.Add(Me.picIcon, 0, 0)
        Me.tlpHeader.Name = "tlpHeader"
        '
        'lblMessage
        '
        Me.lblMessage.AutoEllipsis = True
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.tlpHeader.SetColumnSpan(Me.lblMessage, 2)
        Me.lblMessage.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblMessage.Name = "lblMessage"
        '
        'lblTranslate
        '
        Me.lblTranslate.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.lblTranslate, "lblTranslate")
        Me.lblTranslate.Name = "lblTranslate"
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.Name = "lblTitle"
        '
        'picIcon
        '
        resources.ApplyResources(Me.picIcon, "picIcon")
        Me.picIcon.Name = "picIcon"
        Me.tlpHeader.SetRowSpan(Me.picIcon, 2)
        Me.picIcon.TabStop = False
        '
        'tlpFooter
        '
        resources.ApplyResources(Me.tlpFooter, "tlpFooter")
        Me.tlpFooter.Controls.Add(Me.cmdSupport, 0, 0)
        Me.tlpFooter.Controls.Add(Me.cmdOK, 1, 0)
        Me.tlpFooter.Name = "tlpFooter"
        '
        'cmdSupport
        '
        resources.ApplyResources(Me.cmdSupport, "cmdSupport")
        Me.cmdSupport.Name = "cmdSupport"
        Me.cmdSupport.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'ExceptionDialogBox
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.tlpBody)
        Me.Controls.Add(Me.tlpHeader)
        Me.Controls.Add(Me.tlpWindows)
        Me.Controls.Add(Me.tlpFooter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ExceptionDialogBox"
        Me.tlpWindows.ResumeLayout(False)
        Me.tlpWindows.PerformLayout()
        Me.tlpBody.ResumeLayout(False)
        Me.tlpBody.PerformLayout()
        Me.tlpHeader.ResumeLayout(False)
        Me.tlpHeader.PerformLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpFooter.ResumeLayout(False)
        Me.tlpFooter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tipSupport As System.Windows.Forms.ToolTip
    Friend WithEvents imlWindows As System.Windows.Forms.ImageList
    Friend WithEvents tlpWindows As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblWindowsIcon As System.Windows.Forms.Label
    Friend WithEvents lblWindowsUser As System.Windows.Forms.Label
    Friend WithEvents lblOS As System.Windows.Forms.Label
    Friend WithEvents tlpBody As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblSourceLabel As System.Windows.Forms.Label
    Friend WithEvents lblMethod As System.Windows.Forms.Label
    Friend WithEvents lblMethodLabel As System.Windows.Forms.Label
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents lblNext As System.Windows.Forms.Label
    Friend WithEvents lblPrevious As System.Windows.Forms.Label
    Friend WithEvents lblMessageCursor As System.Windows.Forms.Label
    Friend WithEvents tlpHeader As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblTranslate As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents tlpFooter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdSupport As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
