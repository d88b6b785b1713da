<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomPrompt
    Inherits DevComponents.DotNetBar.Metro.MetroForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomPrompt))
        Me.lblMessage = New DevComponents.DotNetBar.LabelX()
        Me.imgIcon = New DevComponents.DotNetBar.Controls.ReflectionImage()
        Me.imlIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdLeftButton = New DevComponents.DotNetBar.ButtonX()
        Me.chkRemember = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.cmdRightButton = New DevComponents.DotNetBar.ButtonX()
        Me.cmdMiddleButton = New DevComponents.DotNetBar.ButtonX()
        Me.tlpFooter = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpFooter.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.AntiAlias = False
        Me.lblMessage.BackColor = System.Drawing.Color.White
        Me.lblMessage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.lblMessage, "lblMessage")
        Me.lblMessage.ForeColor = System.Drawing.Color.Black
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.TextLineAlignment = System.Drawing.StringAlignment.Near
        Me.lblMessage.WordWrap = True
        '
        'imgIcon
        '
        Me.imgIcon.BackColor = System.Drawing.Color.White
        Me.imgIcon.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.imgIcon.BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
        resources.ApplyResources(Me.imgIcon, "imgIcon")
        Me.imgIcon.ForeColor = System.Drawing.Color.Black
        Me.imgIcon.Image = CType(resources.GetObject("imgIcon.Image"), System.Drawing.Image)
        Me.imgIcon.Name = "imgIcon"
        Me.imgIcon.ReflectionEnabled = False
        Me.imgIcon.TabStop = False
        '
        'imlIcons
        '
        Me.imlIcons.ImageStream = CType(resources.GetObject("imlIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imlIcons.Images.SetKeyName(0, "Delete")
        Me.imlIcons.Images.SetKeyName(1, "Restricted")
        Me.imlIcons.Images.SetKeyName(2, "Exception")
        Me.imlIcons.Images.SetKeyName(3, "Information")
        Me.imlIcons.Images.SetKeyName(4, "Help")
        Me.imlIcons.Images.SetKeyName(5, "Warning")
        '
        'cmdLeftButton
        '
        Me.cmdLeftButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdLeftButton, "cmdLeftButton")
        Me.cmdLeftButton.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.cmdLeftButton.CustomColorName = "MetroBlue"
        Me.cmdLeftButton.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdLeftButton.Name = "cmdLeftButton"
        Me.cmdLeftButton.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        '
        'chkRemember
        '
        resources.ApplyResources(Me.chkRemember, "chkRemember")
        Me.chkRemember.BackColor = System.Drawing.Color.White
        Me.chkRemember.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.chkRemember.ForeColor = System.Drawing.Color.Black
        Me.chkRemember.Name = "chkRemember"
        Me.chkRemember.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        '
        'cmdRightButton
        '
        Me.cmdRightButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdRightButton, "cmdRightButton")
        Me.cmdRightButton.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.cmdRightButton.CustomColorName = "MetroBlue"
        Me.cmdRightButton.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.cmdRightButton.Name = "cmdRightButton"
        Me.cmdRightButton.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        '
        'cmdMiddleButton
        '
        Me.cmdMiddleButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdMiddleButton, "cmdMiddleButton")
        Me.cmdMiddleButton.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.cmdMiddleButton.CustomColorName = "MetroBlue"
        Me.cmdMiddleButton.DialogResult = System.Windows.Forms.DialogResult.No
        Me.cmdMiddleButton.Name = "cmdMiddleButton"
        Me.cmdMiddleButton.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        '
        'tlpFooter
        '
        resources.ApplyResources(Me.tlpFooter, "tlpFooter")
        Me.tlpFooter.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.tlpFooter.Controls.Add(Me.cmdRightButton, 3, 0)
        Me.tlpFooter.Controls.Add(Me.cmdMiddleButton, 2, 0)
        Me.tlpFooter.Controls.Add(Me.cmdLeftButton, 1, 0)
        Me.tlpFooter.Controls.Add(Me.chkRemember, 0, 0)
        Me.tlpFooter.ForeColor = System.Drawing.Color.Black
        Me.tlpFooter.Name = "tlpFooter"
        '
        'tlpMain
        '
        resources.ApplyResources(Me.tlpMain, "tlpMain")
        Me.tlpMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.tlpMain.Controls.Add(Me.imgIcon, 0, 0)
        Me.tlpMain.Controls.Add(Me.lblMessage, 1, 0)
        Me.tlpMain.ForeColor = System.Drawing.Color.Black
        Me.tlpMain.Name = "tlpMain"
        '
        'CustomPrompt
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.tlpMain)
        Me.Controls.Add(Me.tlpFooter)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "CustomPrompt"
        Me.tlpFooter.ResumeLayout(False)
        Me.tlpFooter.PerformLayout()
        Me.tlpMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMessage As DevComponents.DotNetBar.LabelX
    Friend WithEvents imgIcon As DevComponents.DotNetBar.Controls.ReflectionImage
    Friend WithEvents imlIcons As System.Windows.Forms.ImageList
    Friend WithEvents cmdLeftButton As DevComponents.DotNetBar.ButtonX
    Friend WithEvents chkRemember As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents cmdMiddleButton As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdRightButton As DevComponents.DotNetBar.ButtonX
    Friend WithEvents tlpFooter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel

End Class
