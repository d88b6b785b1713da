<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInsertHyperlink
    Inherits DevComponents.DotNetBar.Office2007Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInsertHyperlink))
        Me.lblAdminScriptURL = New System.Windows.Forms.Label()
        Me.txtAddress = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.lblWebFormName = New System.Windows.Forms.Label()
        Me.txtDisplay = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.chkNewWindow = New System.Windows.Forms.CheckBox()
        Me.cmdOK = New DevComponents.DotNetBar.ButtonX()
        Me.cmdCancel = New DevComponents.DotNetBar.ButtonX()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblAdminScriptURL
        '
        resources.ApplyResources(Me.lblAdminScriptURL, "lblAdminScriptURL")
        Me.lblAdminScriptURL.BackColor = System.Drawing.Color.Transparent
        Me.lblAdminScriptURL.Name = "lblAdminScriptURL"
        '
        'txtAddress
        '
        Me.txtAddress.AutoCompleteCustomSource.AddRange(New String() {resources.GetString("txtAddress.AutoCompleteCustomSource"), resources.GetString("txtAddress.AutoCompleteCustomSource1"), resources.GetString("txtAddress.AutoCompleteCustomSource2"), resources.GetString("txtAddress.AutoCompleteCustomSource3"), resources.GetString("txtAddress.AutoCompleteCustomSource4")})
        Me.txtAddress.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtAddress.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtAddress.Border.Class = "TextBoxBorder"
        Me.txtAddress.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtAddress, "txtAddress")
        Me.txtAddress.Name = "txtAddress"
        '
        'lblWebFormName
        '
        resources.ApplyResources(Me.lblWebFormName, "lblWebFormName")
        Me.lblWebFormName.BackColor = System.Drawing.Color.Transparent
        Me.lblWebFormName.Name = "lblWebFormName"
        '
        'txtDisplay
        '
        Me.txtDisplay.Border.Class = "TextBoxBorder"
        Me.txtDisplay.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtDisplay, "txtDisplay")
        Me.txtDisplay.Name = "txtDisplay"
        '
        'pnlFooter
        '
        Me.pnlFooter.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlFooter.Controls.Add(Me.chkNewWindow)
        Me.pnlFooter.Controls.Add(Me.cmdOK)
        Me.pnlFooter.Controls.Add(Me.cmdCancel)
        resources.ApplyResources(Me.pnlFooter, "pnlFooter")
        Me.pnlFooter.Name = "pnlFooter"
        '
        'chkNewWindow
        '
        resources.ApplyResources(Me.chkNewWindow, "chkNewWindow")
        Me.chkNewWindow.Name = "chkNewWindow"
        Me.chkNewWindow.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        '
        'frmInsertHyperlink
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.lblAdminScriptURL)
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.lblWebFormName)
        Me.Controls.Add(Me.txtDisplay)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsertHyperlink"
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAdminScriptURL As System.Windows.Forms.Label
    Friend WithEvents txtAddress As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblWebFormName As System.Windows.Forms.Label
    Friend WithEvents txtDisplay As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents chkNewWindow As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdCancel As DevComponents.DotNetBar.ButtonX
End Class
