<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmailTemplates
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEmailTemplates))
        Me.cmdContextMenuCut = New DevComponents.DotNetBar.ButtonItem
        Me.cmdContextMenuCopy = New DevComponents.DotNetBar.ButtonItem
        Me.cmdContextMenuPaste = New DevComponents.DotNetBar.ButtonItem
        Me.cmdContextMenuDelete = New DevComponents.DotNetBar.ButtonItem
        Me.cmdContextItalic = New DevComponents.DotNetBar.ButtonItem
        Me.cmdContextInsertLink = New DevComponents.DotNetBar.ButtonItem
        Me.cmdContextBold = New DevComponents.DotNetBar.ButtonItem
        Me.cmdContextUnderline = New DevComponents.DotNetBar.ButtonItem
        Me.tipMain = New DevComponents.DotNetBar.SuperTooltip
        Me.tabRTF = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.lblTemplates = New System.Windows.Forms.Label
        Me.cboTemplates = New DevComponents.DotNetBar.Controls.ComboBoxEx
        Me.lblName = New System.Windows.Forms.Label
        Me.txtName = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.cmdDelete = New DevComponents.DotNetBar.ButtonX
        Me.lblSubject = New System.Windows.Forms.Label
        Me.txtSubject = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.pnlBackground = New System.Windows.Forms.Panel
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.pnlBody = New System.Windows.Forms.Panel
        Me.rteBody = New Zalbevio.Remark.Editors.RichText.RichTextEditor
        Me.cmdClose = New DevComponents.DotNetBar.ButtonX()
        Me.cmdUpdate = New DevComponents.DotNetBar.ButtonX()
        Me.cmdNew = New DevComponents.DotNetBar.ButtonX
        Me.cmdInsert = New DevComponents.DotNetBar.ButtonX
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlBackground.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlBody.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdContextMenuCut
        '
        Me.cmdContextMenuCut.Icon = CType(resources.GetObject("cmdContextMenuCut.Icon"), System.Drawing.Icon)
        Me.cmdContextMenuCut.Name = "cmdContextMenuCut"
        resources.ApplyResources(Me.cmdContextMenuCut, "cmdContextMenuCut")
        '
        'cmdContextMenuCopy
        '
        Me.cmdContextMenuCopy.Icon = CType(resources.GetObject("cmdContextMenuCopy.Icon"), System.Drawing.Icon)
        Me.cmdContextMenuCopy.Name = "cmdContextMenuCopy"
        resources.ApplyResources(Me.cmdContextMenuCopy, "cmdContextMenuCopy")
        '
        'cmdContextMenuPaste
        '
        Me.cmdContextMenuPaste.Icon = CType(resources.GetObject("cmdContextMenuPaste.Icon"), System.Drawing.Icon)
        Me.cmdContextMenuPaste.Name = "cmdContextMenuPaste"
        resources.ApplyResources(Me.cmdContextMenuPaste, "cmdContextMenuPaste")
        '
        'cmdContextMenuDelete
        '
        Me.cmdContextMenuDelete.BeginGroup = True
        Me.cmdContextMenuDelete.Icon = CType(resources.GetObject("cmdContextMenuDelete.Icon"), System.Drawing.Icon)
        Me.cmdContextMenuDelete.Name = "cmdContextMenuDelete"
        resources.ApplyResources(Me.cmdContextMenuDelete, "cmdContextMenuDelete")
        '
        'cmdContextItalic
        '
        Me.cmdContextItalic.Name = "cmdContextItalic"
        Me.cmdContextItalic.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmdContextInsertLink})
        resources.ApplyResources(Me.cmdContextItalic, "cmdContextItalic")
        '
        'cmdContextInsertLink
        '
        Me.cmdContextInsertLink.BeginGroup = True
        Me.cmdContextInsertLink.Name = "cmdContextInsertLink"
        Me.cmdContextInsertLink.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmdContextBold})
        resources.ApplyResources(Me.cmdContextInsertLink, "cmdContextInsertLink")
        '
        'cmdContextBold
        '
        Me.cmdContextBold.BeginGroup = True
        Me.cmdContextBold.Name = "cmdContextBold"
        resources.ApplyResources(Me.cmdContextBold, "cmdContextBold")
        '
        'cmdContextUnderline
        '
        Me.cmdContextUnderline.Name = "cmdContextUnderline"
        resources.ApplyResources(Me.cmdContextUnderline, "cmdContextUnderline")
        '
        'tipMain
        '
        Me.tipMain.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        '
        'tabRTF
        '
        Me.tabRTF.BorderColor = System.Drawing.Color.Transparent
        Me.tabRTF.Image = CType(resources.GetObject("tabRTF.Image"), System.Drawing.Image)
        Me.tabRTF.Name = "tabRTF"
        Me.tipMain.SetSuperTooltip(Me.tabRTF, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("tabRTF.SuperTooltip"), resources.GetString("tabRTF.SuperTooltip1"), resources.GetString("tabRTF.SuperTooltip2"), CType(resources.GetObject("tabRTF.SuperTooltip3"), System.Drawing.Image), CType(resources.GetObject("tabRTF.SuperTooltip4"), System.Drawing.Image), CType(resources.GetObject("tabRTF.SuperTooltip5"), DevComponents.DotNetBar.eTooltipColor)))
        resources.ApplyResources(Me.tabRTF, "tabRTF")
        '
        'lblTemplates
        '
        resources.ApplyResources(Me.lblTemplates, "lblTemplates")
        Me.lblTemplates.Name = "lblTemplates"
        '
        'cboTemplates
        '
        Me.cboTemplates.DisplayMember = "Text"
        Me.cboTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTemplates.FormattingEnabled = True
        resources.ApplyResources(Me.cboTemplates, "cboTemplates")
        Me.cboTemplates.Name = "cboTemplates"
        '
        'lblName
        '
        resources.ApplyResources(Me.lblName, "lblName")
        Me.lblName.Name = "lblName"
        '
        'txtName
        '
        Me.txtName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        '
        '
        '
        Me.txtName.Border.Class = "TextBoxBorder"
        Me.txtName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtName, 2)
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.Name = "txtName"
        '
        'cmdDelete
        '
        Me.cmdDelete.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdDelete, "cmdDelete")
        Me.cmdDelete.Name = "cmdDelete"
        Me.TableLayoutPanel1.SetRowSpan(Me.cmdDelete, 2)
        '
        'lblSubject
        '
        resources.ApplyResources(Me.lblSubject, "lblSubject")
        Me.lblSubject.Name = "lblSubject"
        '
        'txtSubject
        '
        Me.txtSubject.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtSubject.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        '
        '
        '
        Me.txtSubject.Border.Class = "TextBoxBorder"
        Me.txtSubject.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtSubject, 2)
        resources.ApplyResources(Me.txtSubject, "txtSubject")
        Me.txtSubject.Name = "txtSubject"
        '
        'pnlBackground
        '
        Me.pnlBackground.BackColor = System.Drawing.Color.White
        Me.pnlBackground.Controls.Add(Me.TableLayoutPanel1)
        resources.ApplyResources(Me.pnlBackground, "pnlBackground")
        Me.pnlBackground.Name = "pnlBackground"
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.pnlBody, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTemplates, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSubject, 3, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.lblName, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtName, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdDelete, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSubject, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.cboTemplates, 3, 1)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableLayoutPanel1.SetColumnSpan(Me.pnlBody, 4)
        Me.pnlBody.Controls.Add(Me.rteBody)
        resources.ApplyResources(Me.pnlBody, "pnlBody")
        Me.pnlBody.Name = "pnlBody"
        '
        'rteBody
        '
        Me.rteBody.Borders = DevComponents.DotNetBar.eBorderSide.All
        Me.rteBody.Cursor = System.Windows.Forms.Cursors.Default
        Me.rteBody.DefaultRTFFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rteBody.DetectUrls = True
        resources.ApplyResources(Me.rteBody, "rteBody")
        Me.rteBody.EnableRichTextToolbar = True
        Me.rteBody.HeaderFont = Nothing
        Me.rteBody.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.rteBody.HeaderText = "Email Body"
        Me.rteBody.HeaderTextAlignment = System.Drawing.StringAlignment.Near
        Me.rteBody.InnerBorder = DevComponents.DotNetBar.eBorderType.None
        Me.rteBody.IsCustomContextMenuOption1Visible = False
        Me.rteBody.IsCustomContextMenuOption2Visible = False
        Me.rteBody.IsInsertHyperlinkContextMenuOptionVisible = False
        Me.rteBody.Multiline = True
        Me.rteBody.Name = "rteBody"
        Me.rteBody.ReadOnly = False
        Me.rteBody.TopBorderVisible = False
        Me.rteBody.TransparentColor = System.Drawing.Color.Empty
        Me.rteBody.WatermarkFont = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rteBody.WatermarkText = "[Watermark]"
        Me.rteBody.WatermarkVisible = False
        Me.rteBody.WrappableToolbar = True
        '
        'cmdClose
        '
        Me.cmdClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.Name = "cmdClose"
        '
        'cmdUpdate
        '
        Me.cmdUpdate.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdUpdate, "cmdUpdate")
        Me.cmdUpdate.Name = "cmdUpdate"
        '
        'cmdNew
        '
        Me.cmdNew.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdNew, "cmdNew")
        Me.cmdNew.Name = "cmdNew"
        '
        'cmdInsert
        '
        Me.cmdInsert.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdInsert, "cmdInsert")
        Me.cmdInsert.AutoExpandOnClick = True
        Me.cmdInsert.Name = "cmdInsert"
        Me.cmdInsert.SplitButton = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.cmdNew, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdUpdate, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdClose, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdInsert, 1, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'frmEmailTemplates
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.pnlBackground)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEmailTemplates"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.pnlBackground.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlBody.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tipMain As DevComponents.DotNetBar.SuperTooltip
    Friend WithEvents cmdContextMenuCut As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextMenuCopy As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextMenuPaste As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextMenuDelete As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextItalic As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextUnderline As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents lblTemplates As System.Windows.Forms.Label
    Friend WithEvents cboTemplates As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents cmdDelete As DevComponents.DotNetBar.ButtonX
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents txtSubject As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tabRTF As DevComponents.DotNetBar.TabItem
    Friend WithEvents pnlBackground As System.Windows.Forms.Panel
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
    Friend WithEvents rteBody As Zalbevio.Remark.Editors.RichText.RichTextEditor
    Friend WithEvents cmdContextInsertLink As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextBold As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdClose As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdUpdate As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdInsert As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdNew As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel

End Class
