<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RichTextEditor
    Inherits System.Windows.Forms.UserControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RichTextEditor))
        Me.pnlBackground = New DevComponents.DotNetBar.PanelEx()
        Me.pnlRTBContainer = New DevComponents.DotNetBar.PanelEx()
        Me.mnuContextBar = New DevComponents.DotNetBar.ContextMenuBar()
        Me.cmdContextMenu = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdContextMenuCut = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdContextMenuCopy = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdContextMenuPaste = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdContextMenuDelete = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdContextInsertHyperlink = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdCustomContextMenuOption1 = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdCustomContextMenuOption2 = New DevComponents.DotNetBar.ButtonItem()
        Me.rtbMain = New System.Windows.Forms.RichTextBox()
        Me.lblWatermark = New System.Windows.Forms.Label()
        Me.barTools = New DevComponents.DotNetBar.Bar()
        Me.conFont = New DevComponents.DotNetBar.ItemContainer()
        Me.cboFontName = New DevComponents.DotNetBar.ComboBoxItem()
        Me.cboFontSize = New DevComponents.DotNetBar.ComboBoxItem()
        Me.cboFontSize8 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize9 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize10 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize11 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize12 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize14 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize16 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize18 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize20 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize22 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize24 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize26 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize28 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize36 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize48 = New DevComponents.Editors.ComboItem()
        Me.cboFontSize72 = New DevComponents.Editors.ComboItem()
        Me.cmdBold = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdItalics = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdUnderline = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdStrikeout = New DevComponents.DotNetBar.ButtonItem()
        Me.cboFontColor = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.cboBackColor = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.cboTransparentColor = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.cmdTextLeft = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdTextCenter = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdTextRight = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdBullets = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdImage = New DevComponents.DotNetBar.ButtonItem()
        Me.cmdSpellCheck = New DevComponents.DotNetBar.ButtonItem()
        Me.itcLanguage = New DevComponents.DotNetBar.ItemContainer()
        Me.cboLanguage = New DevComponents.DotNetBar.ComboBoxItem()
        Me.cmdLanguageAction = New DevComponents.DotNetBar.ButtonItem()
        Me.barHeader = New DevComponents.DotNetBar.Bar()
        Me.lblTitle = New DevComponents.DotNetBar.LabelItem()
        Me.speMain = New Keyoti.RapidSpell.RapidSpellDialog(Me.components)
        Me.imlMain = New System.Windows.Forms.ImageList(Me.components)
        Me.hltRequired = New DevComponents.DotNetBar.Validator.Highlighter()
        Me.pnlBackground.SuspendLayout()
        Me.pnlRTBContainer.SuspendLayout()
        CType(Me.mnuContextBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barTools, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.barHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBackground
        '
        Me.pnlBackground.CanvasColor = System.Drawing.SystemColors.Control
        Me.pnlBackground.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.pnlBackground.Controls.Add(Me.pnlRTBContainer)
        Me.pnlBackground.Controls.Add(Me.barTools)
        Me.pnlBackground.Controls.Add(Me.barHeader)
        Me.pnlBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBackground.Location = New System.Drawing.Point(0, 0)
        Me.pnlBackground.Name = "pnlBackground"
        Me.pnlBackground.Size = New System.Drawing.Size(537, 122)
        Me.pnlBackground.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.pnlBackground.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.pnlBackground.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.pnlBackground.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.pnlBackground.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.pnlBackground.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.pnlBackground.Style.GradientAngle = 90
        Me.pnlBackground.TabIndex = 0
        '
        'pnlRTBContainer
        '
        Me.pnlRTBContainer.CanvasColor = System.Drawing.SystemColors.Control
        Me.pnlRTBContainer.Controls.Add(Me.mnuContextBar)
        Me.pnlRTBContainer.Controls.Add(Me.lblWatermark)
        Me.pnlRTBContainer.Controls.Add(Me.rtbMain)
        Me.pnlRTBContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRTBContainer.Location = New System.Drawing.Point(0, 73)
        Me.pnlRTBContainer.Name = "pnlRTBContainer"
        Me.pnlRTBContainer.Size = New System.Drawing.Size(537, 49)
        Me.pnlRTBContainer.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.pnlRTBContainer.Style.BackColor1.Color = System.Drawing.Color.White
        Me.pnlRTBContainer.Style.BackColor2.Color = System.Drawing.Color.White
        Me.pnlRTBContainer.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.pnlRTBContainer.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(157, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.pnlRTBContainer.Style.BorderSide = CType((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.pnlRTBContainer.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.pnlRTBContainer.Style.GradientAngle = 90
        Me.pnlRTBContainer.TabIndex = 2
        Me.pnlRTBContainer.Text = "PanelEx1"
        '
        'mnuContextBar
        '
        Me.mnuContextBar.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.mnuContextBar.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuContextBar.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmdContextMenu})
        Me.mnuContextBar.Location = New System.Drawing.Point(230, 26)
        Me.mnuContextBar.Name = "mnuContextBar"
        Me.mnuContextBar.Size = New System.Drawing.Size(76, 25)
        Me.mnuContextBar.Stretch = True
        Me.mnuContextBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003
        Me.mnuContextBar.TabIndex = 11
        Me.mnuContextBar.TabStop = False
        Me.mnuContextBar.Text = "ContextMenuBar1"
        '
        'cmdContextMenu
        '
        Me.cmdContextMenu.AutoExpandOnClick = True
        Me.cmdContextMenu.CanCustomize = False
        Me.cmdContextMenu.Name = "cmdContextMenu"
        Me.cmdContextMenu.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmdContextMenuCut, Me.cmdContextMenuCopy, Me.cmdContextMenuPaste, Me.cmdContextMenuDelete, Me.cmdContextInsertHyperlink, Me.cmdCustomContextMenuOption1, Me.cmdCustomContextMenuOption2})
        Me.cmdContextMenu.Text = "Clipboard"
        '
        'cmdContextMenuCut
        '
        Me.cmdContextMenuCut.Icon = CType(resources.GetObject("cmdContextMenuCut.Icon"), System.Drawing.Icon)
        Me.cmdContextMenuCut.Name = "cmdContextMenuCut"
        Me.cmdContextMenuCut.Text = "Cut"
        '
        'cmdContextMenuCopy
        '
        Me.cmdContextMenuCopy.Icon = CType(resources.GetObject("cmdContextMenuCopy.Icon"), System.Drawing.Icon)
        Me.cmdContextMenuCopy.Name = "cmdContextMenuCopy"
        Me.cmdContextMenuCopy.Text = "Copy"
        '
        'cmdContextMenuPaste
        '
        Me.cmdContextMenuPaste.Icon = CType(resources.GetObject("cmdContextMenuPaste.Icon"), System.Drawing.Icon)
        Me.cmdContextMenuPaste.Name = "cmdContextMenuPaste"
        Me.cmdContextMenuPaste.Text = "Paste"
        '
        'cmdContextMenuDelete
        '
        Me.cmdContextMenuDelete.BeginGroup = True
        Me.cmdContextMenuDelete.Icon = CType(resources.GetObject("cmdContextMenuDelete.Icon"), System.Drawing.Icon)
        Me.cmdContextMenuDelete.Name = "cmdContextMenuDelete"
        Me.cmdContextMenuDelete.Text = "Delete"
        '
        'cmdContextInsertHyperlink
        '
        Me.cmdContextInsertHyperlink.BeginGroup = True
        Me.cmdContextInsertHyperlink.Name = "cmdContextInsertHyperlink"
        Me.cmdContextInsertHyperlink.Text = "Insert Hyperlink..."
        Me.cmdContextInsertHyperlink.Tooltip = "Hyperlinks are Disabled When Rich Text is Enabled"
        Me.cmdContextInsertHyperlink.Visible = False
        '
        'cmdCustomContextMenuOption1
        '
        Me.cmdCustomContextMenuOption1.BeginGroup = True
        Me.cmdCustomContextMenuOption1.Name = "cmdCustomContextMenuOption1"
        Me.cmdCustomContextMenuOption1.Text = "Custom Action"
        Me.cmdCustomContextMenuOption1.Visible = False
        '
        'cmdCustomContextMenuOption2
        '
        Me.cmdCustomContextMenuOption2.BeginGroup = True
        Me.cmdCustomContextMenuOption2.Name = "cmdCustomContextMenuOption2"
        Me.cmdCustomContextMenuOption2.Text = "Custom Action"
        Me.cmdCustomContextMenuOption2.Visible = False
        '
        'rtbMain
        '
        Me.rtbMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbMain.BackColor = System.Drawing.Color.White
        Me.rtbMain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.mnuContextBar.SetContextMenuEx(Me.rtbMain, Me.cmdContextMenu)
        Me.rtbMain.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbMain.Location = New System.Drawing.Point(1, 1)
        Me.rtbMain.Name = "rtbMain"
        Me.rtbMain.Size = New System.Drawing.Size(535, 47)
        Me.rtbMain.TabIndex = 0
        Me.rtbMain.Text = ""
        '
        'lblWatermark
        '
        Me.lblWatermark.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.lblWatermark.ForeColor = System.Drawing.Color.DimGray
        Me.lblWatermark.Location = New System.Drawing.Point(3, 0)
        Me.lblWatermark.Name = "lblWatermark"
        Me.lblWatermark.Size = New System.Drawing.Size(531, 41)
        Me.lblWatermark.TabIndex = 0
        Me.lblWatermark.Text = "[Watermark]"
        '
        'barTools
        '
        Me.barTools.CanUndock = False
        Me.barTools.DisplayMoreItemsOnMenu = True
        Me.barTools.Dock = System.Windows.Forms.DockStyle.Top
        Me.barTools.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.barTools.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.barTools.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.conFont, Me.cmdBold, Me.cmdItalics, Me.cmdUnderline, Me.cmdStrikeout, Me.cboFontColor, Me.cboBackColor, Me.cboTransparentColor, Me.cmdTextLeft, Me.cmdTextCenter, Me.cmdTextRight, Me.cmdBullets, Me.cmdImage, Me.cmdSpellCheck, Me.itcLanguage})
        Me.barTools.Location = New System.Drawing.Point(0, 22)
        Me.barTools.Name = "barTools"
        Me.barTools.PaddingBottom = 0
        Me.barTools.PaddingTop = 0
        Me.barTools.RoundCorners = False
        Me.barTools.Size = New System.Drawing.Size(537, 51)
        Me.barTools.Stretch = True
        Me.barTools.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.barTools.TabIndex = 1
        Me.barTools.TabStop = False
        Me.barTools.Text = "Rich Textbox Tools"
        Me.barTools.WrapItemsDock = True
        '
        'conFont
        '
        Me.conFont.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.conFont.ItemSpacing = 0
        Me.conFont.Name = "conFont"
        Me.conFont.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cboFontName, Me.cboFontSize})
        Me.conFont.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.conFont.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
        '
        'cboFontName
        '
        Me.cboFontName.ComboWidth = 110
        Me.cboFontName.DropDownHeight = 106
        Me.cboFontName.DropDownWidth = 242
        Me.cboFontName.FontCombo = True
        Me.cboFontName.ItemHeight = 17
        Me.cboFontName.Name = "cboFontName"
        '
        'cboFontSize
        '
        Me.cboFontSize.ComboWidth = 44
        Me.cboFontSize.DisplayMember = "Text"
        Me.cboFontSize.DropDownHeight = 106
        Me.cboFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cboFontSize.DropDownWidth = 43
        Me.cboFontSize.ItemHeight = 17
        Me.cboFontSize.Items.AddRange(New Object() {Me.cboFontSize8, Me.cboFontSize9, Me.cboFontSize10, Me.cboFontSize11, Me.cboFontSize12, Me.cboFontSize14, Me.cboFontSize16, Me.cboFontSize18, Me.cboFontSize20, Me.cboFontSize22, Me.cboFontSize24, Me.cboFontSize26, Me.cboFontSize28, Me.cboFontSize36, Me.cboFontSize48, Me.cboFontSize72})
        Me.cboFontSize.Name = "cboFontSize"
        '
        'cboFontSize8
        '
        Me.cboFontSize8.Text = "8"
        '
        'cboFontSize9
        '
        Me.cboFontSize9.Text = "9"
        '
        'cboFontSize10
        '
        Me.cboFontSize10.Text = "10"
        '
        'cboFontSize11
        '
        Me.cboFontSize11.Text = "11"
        '
        'cboFontSize12
        '
        Me.cboFontSize12.Text = "12"
        '
        'cboFontSize14
        '
        Me.cboFontSize14.Text = "14"
        '
        'cboFontSize16
        '
        Me.cboFontSize16.Text = "16"
        '
        'cboFontSize18
        '
        Me.cboFontSize18.Text = "18"
        '
        'cboFontSize20
        '
        Me.cboFontSize20.Text = "20"
        '
        'cboFontSize22
        '
        Me.cboFontSize22.Text = "22"
        '
        'cboFontSize24
        '
        Me.cboFontSize24.Text = "24"
        '
        'cboFontSize26
        '
        Me.cboFontSize26.Text = "26"
        '
        'cboFontSize28
        '
        Me.cboFontSize28.Text = "28"
        '
        'cboFontSize36
        '
        Me.cboFontSize36.Text = "36"
        '
        'cboFontSize48
        '
        Me.cboFontSize48.Text = "48"
        '
        'cboFontSize72
        '
        Me.cboFontSize72.Text = "72"
        '
        'cmdBold
        '
        Me.cmdBold.Image = CType(resources.GetObject("cmdBold.Image"), System.Drawing.Image)
        Me.cmdBold.KeyTips = "B"
        Me.cmdBold.Name = "cmdBold"
        Me.cmdBold.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlB)
        Me.cmdBold.Text = "Bold"
        Me.cmdBold.Tooltip = "Bold Selected Text"
        '
        'cmdItalics
        '
        Me.cmdItalics.Image = CType(resources.GetObject("cmdItalics.Image"), System.Drawing.Image)
        Me.cmdItalics.KeyTips = "I"
        Me.cmdItalics.Name = "cmdItalics"
        Me.cmdItalics.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlI)
        Me.cmdItalics.Text = "Italic"
        Me.cmdItalics.Tooltip = "Italicize Selected Text"
        '
        'cmdUnderline
        '
        Me.cmdUnderline.Image = CType(resources.GetObject("cmdUnderline.Image"), System.Drawing.Image)
        Me.cmdUnderline.KeyTips = "U"
        Me.cmdUnderline.Name = "cmdUnderline"
        Me.cmdUnderline.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlU)
        Me.cmdUnderline.Text = "Underline"
        Me.cmdUnderline.Tooltip = "Underline Selected Text"
        '
        'cmdStrikeout
        '
        Me.cmdStrikeout.Image = CType(resources.GetObject("cmdStrikeout.Image"), System.Drawing.Image)
        Me.cmdStrikeout.KeyTips = "S"
        Me.cmdStrikeout.Name = "cmdStrikeout"
        Me.cmdStrikeout.Text = "Strike"
        Me.cmdStrikeout.Tooltip = "Strikeout Selected Text"
        '
        'cboFontColor
        '
        Me.cboFontColor.BeginGroup = True
        Me.cboFontColor.Image = CType(resources.GetObject("cboFontColor.Image"), System.Drawing.Image)
        Me.cboFontColor.KeyTips = "F"
        Me.cboFontColor.Name = "cboFontColor"
        Me.cboFontColor.SelectedColorImageRectangle = New System.Drawing.Rectangle(0, 13, 16, 3)
        Me.cboFontColor.Text = "Text Color"
        Me.cboFontColor.Tooltip = "Selected Text Foreground Color"
        '
        'cboBackColor
        '
        Me.cboBackColor.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.cboBackColor.FontBold = True
        Me.cboBackColor.Image = CType(resources.GetObject("cboBackColor.Image"), System.Drawing.Image)
        Me.cboBackColor.KeyTips = "BA"
        Me.cboBackColor.Name = "cboBackColor"
        Me.cboBackColor.SelectedColorImageRectangle = New System.Drawing.Rectangle(0, 13, 16, 3)
        Me.cboBackColor.Tooltip = "Selected Text Background Color"
        '
        'cboTransparentColor
        '
        Me.cboTransparentColor.Image = CType(resources.GetObject("cboTransparentColor.Image"), System.Drawing.Image)
        Me.cboTransparentColor.KeyTips = "TC"
        Me.cboTransparentColor.Name = "cboTransparentColor"
        Me.cboTransparentColor.PersonalizedMenus = DevComponents.DotNetBar.ePersonalizedMenus.Both
        Me.cboTransparentColor.SelectedColorImageRectangle = New System.Drawing.Rectangle(0, 13, 16, 3)
        Me.cboTransparentColor.Text = "Transparent Color"
        Me.cboTransparentColor.Tooltip = "Color to Render as Transparent"
        Me.cboTransparentColor.Visible = False
        '
        'cmdTextLeft
        '
        Me.cmdTextLeft.BeginGroup = True
        Me.cmdTextLeft.Icon = CType(resources.GetObject("cmdTextLeft.Icon"), System.Drawing.Icon)
        Me.cmdTextLeft.Image = CType(resources.GetObject("cmdTextLeft.Image"), System.Drawing.Image)
        Me.cmdTextLeft.KeyTips = "L"
        Me.cmdTextLeft.Name = "cmdTextLeft"
        Me.cmdTextLeft.OptionGroup = "Align"
        Me.cmdTextLeft.Text = "ButtonItem1"
        Me.cmdTextLeft.Tooltip = "Align Left"
        '
        'cmdTextCenter
        '
        Me.cmdTextCenter.Icon = CType(resources.GetObject("cmdTextCenter.Icon"), System.Drawing.Icon)
        Me.cmdTextCenter.Image = CType(resources.GetObject("cmdTextCenter.Image"), System.Drawing.Image)
        Me.cmdTextCenter.KeyTips = "C"
        Me.cmdTextCenter.Name = "cmdTextCenter"
        Me.cmdTextCenter.OptionGroup = "Align"
        Me.cmdTextCenter.Text = "ButtonItem2"
        Me.cmdTextCenter.Tooltip = "Align Center"
        '
        'cmdTextRight
        '
        Me.cmdTextRight.Icon = CType(resources.GetObject("cmdTextRight.Icon"), System.Drawing.Icon)
        Me.cmdTextRight.Image = CType(resources.GetObject("cmdTextRight.Image"), System.Drawing.Image)
        Me.cmdTextRight.KeyTips = "R"
        Me.cmdTextRight.Name = "cmdTextRight"
        Me.cmdTextRight.OptionGroup = "Align"
        Me.cmdTextRight.Text = "ButtonItem3"
        Me.cmdTextRight.Tooltip = "Align Right"
        '
        'cmdBullets
        '
        Me.cmdBullets.BeginGroup = True
        Me.cmdBullets.Image = CType(resources.GetObject("cmdBullets.Image"), System.Drawing.Image)
        Me.cmdBullets.ImagePaddingVertical = 8
        Me.cmdBullets.KeyTips = "BU"
        Me.cmdBullets.Name = "cmdBullets"
        Me.cmdBullets.Text = "ButtonItem1"
        Me.cmdBullets.Tooltip = "Insert Bullet"
        '
        'cmdImage
        '
        Me.cmdImage.BeginGroup = True
        Me.cmdImage.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.cmdImage.Image = CType(resources.GetObject("cmdImage.Image"), System.Drawing.Image)
        Me.cmdImage.KeyTips = "G"
        Me.cmdImage.Name = "cmdImage"
        Me.cmdImage.Tooltip = "Insert Image"
        '
        'cmdSpellCheck
        '
        Me.cmdSpellCheck.BeginGroup = True
        Me.cmdSpellCheck.Enabled = False
        Me.cmdSpellCheck.Image = CType(resources.GetObject("cmdSpellCheck.Image"), System.Drawing.Image)
        Me.cmdSpellCheck.ImagePaddingVertical = 8
        Me.cmdSpellCheck.KeyTips = "SP"
        Me.cmdSpellCheck.Name = "cmdSpellCheck"
        Me.cmdSpellCheck.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F7)
        Me.cmdSpellCheck.Text = "Spell Check"
        Me.cmdSpellCheck.Tooltip = "Spell Check"
        '
        'itcLanguage
        '
        Me.itcLanguage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.itcLanguage.ItemSpacing = -4
        Me.itcLanguage.Name = "itcLanguage"
        Me.itcLanguage.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cboLanguage, Me.cmdLanguageAction})
        Me.itcLanguage.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.itcLanguage.Visible = False
        '
        'cboLanguage
        '
        Me.cboLanguage.BeginGroup = True
        Me.cboLanguage.CanCustomize = False
        Me.cboLanguage.Caption = "Language:"
        Me.cboLanguage.ComboWidth = 158
        Me.cboLanguage.DisplayMember = "Text"
        Me.cboLanguage.DropDownHeight = 106
        Me.cboLanguage.DropDownWidth = 120
        Me.cboLanguage.ItemHeight = 17
        Me.cboLanguage.Name = "cboLanguage"
        Me.cboLanguage.Tooltip = "Specify the language in which to display the rich text."
        Me.cboLanguage.WatermarkText = "Language"
        '
        'cmdLanguageAction
        '
        Me.cmdLanguageAction.Image = CType(resources.GetObject("cmdLanguageAction.Image"), System.Drawing.Image)
        Me.cmdLanguageAction.Name = "cmdLanguageAction"
        Me.cmdLanguageAction.Text = "Action"
        Me.cmdLanguageAction.Visible = False
        '
        'barHeader
        '
        Me.barHeader.AccessibleDescription = "DotNetBar Bar (barHeader)"
        Me.barHeader.AccessibleName = "DotNetBar Bar"
        Me.barHeader.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        Me.barHeader.BarType = DevComponents.DotNetBar.eBarType.StatusBar
        Me.barHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.barHeader.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.barHeader.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.barHeader.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.lblTitle})
        Me.barHeader.Location = New System.Drawing.Point(0, 0)
        Me.barHeader.Name = "barHeader"
        Me.barHeader.RoundCorners = False
        Me.barHeader.Size = New System.Drawing.Size(537, 22)
        Me.barHeader.Stretch = True
        Me.barHeader.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.barHeader.TabIndex = 2
        Me.barHeader.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoCollapseOnClick = False
        Me.lblTitle.BorderSide = CType((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right), DevComponents.DotNetBar.eBorderSide)
        Me.lblTitle.CanCustomize = False
        Me.lblTitle.Height = 16
        Me.lblTitle.Image = CType(resources.GetObject("lblTitle.Image"), System.Drawing.Image)
        Me.lblTitle.ImagePosition = DevComponents.DotNetBar.eImagePosition.Right
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Stretch = True
        Me.lblTitle.Text = "Rich Text Editor"
        '
        'speMain
        '
        Me.speMain.AllOperationScope = Keyoti.RapidSpell.OperationScope.BestGuess
        Me.speMain.AllowAnyCase = False
        Me.speMain.AllowMixedCase = False
        Me.speMain.AlwaysShowDialog = False
        Me.speMain.BackColor = System.Drawing.Color.Empty
        Me.speMain.CheckCompoundWords = False
        Me.speMain.ConsiderationRange = 500
        Me.speMain.ControlBox = True
        Me.speMain.DictFilePath = Nothing
        Me.speMain.FindCapitalizedSuggestions = False
        Me.speMain.ForeColor = System.Drawing.Color.Empty
        Me.speMain.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.speMain.GUILanguage = Keyoti.RapidSpell.LanguageType.English
        Me.speMain.Icon = CType(resources.GetObject("speMain.Icon"), System.Drawing.Icon)
        Me.speMain.IgnoreCapitalizedWords = False
        Me.speMain.IgnoreURLsAndEmailAddresses = True
        Me.speMain.IgnoreWordsWithDigits = True
        Me.speMain.IgnoreXML = False
        Me.speMain.IncludeUserDictionaryInSuggestions = True
        Me.speMain.LanguageParser = Keyoti.RapidSpell.LanguageType.English
        Me.speMain.Location = New System.Drawing.Point(300, 200)
        Me.speMain.LookIntoHyphenatedText = True
        Me.speMain.MdiParent = Nothing
        Me.speMain.MinimizeBox = True
        Me.speMain.Modal = False
        Me.speMain.ModalAutoDispose = True
        Me.speMain.ModalOwner = Me
        Me.speMain.QueryTextBoxMultiline = True
        Me.speMain.SeparateHyphenWords = False
        Me.speMain.ShowFinishedBoxAtEnd = True
        Me.speMain.ShowInTaskbar = False
        Me.speMain.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Auto
        Me.speMain.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.speMain.SuggestionsMethod = Keyoti.RapidSpell.SuggestionsMethodType.HashingSuggestions
        Me.speMain.SuggestSplitWords = True
        Me.speMain.TextBoxBaseToCheck = Me.rtbMain
        Me.speMain.Texts.AddButtonText = "A&dd"
        Me.speMain.Texts.CancelButtonText = "Canc&el"
        Me.speMain.Texts.ChangeAllButtonText = "Chan&ge All"
        Me.speMain.Texts.ChangeButtonText = "&Change"
        Me.speMain.Texts.CheckCompletePopUpText = "The spelling check is complete."
        Me.speMain.Texts.CheckCompletePopUpTitle = "Spelling"
        Me.speMain.Texts.CheckingSpellingText = "Checking Document..."
        Me.speMain.Texts.DialogTitleText = "Spelling"
        Me.speMain.Texts.FindingSuggestionsLabelText = "Finding Suggestions..."
        Me.speMain.Texts.FindSuggestionsLabelText = "Display suggestions"
        Me.speMain.Texts.FinishedCheckingSelectionPopUpText = "Finished checking selection, would you like to check the rest of the text?"
        Me.speMain.Texts.FinishedCheckingSelectionPopUpTitle = "Finished Checking Selection"
        Me.speMain.Texts.IgnoreAllButtonText = "Ignore &All"
        Me.speMain.Texts.IgnoreButtonText = "&Ignore"
        Me.speMain.Texts.InDictionaryLabelText = "In Dictionary:"
        Me.speMain.Texts.NoSuggestionsText = "No Suggestions."
        Me.speMain.Texts.NotInDictionaryLabelText = "Not In Dictionary:"
        Me.speMain.Texts.RemoveDuplicateWordText = "Remove duplicate word"
        Me.speMain.Texts.ResumeButtonText = "&Resume"
        Me.speMain.Texts.SuggestionsLabelText = "Suggestions:"
        Me.speMain.ThirdPartyTextComponentToCheck = Nothing
        Me.speMain.TopLevel = True
        Me.speMain.TopMost = False
        Me.speMain.UserDictionaryFile = Nothing
        Me.speMain.V2Parser = True
        Me.speMain.WarnDuplicates = True
        '
        'imlMain
        '
        Me.imlMain.ImageStream = CType(resources.GetObject("imlMain.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlMain.TransparentColor = System.Drawing.Color.Transparent
        Me.imlMain.Images.SetKeyName(0, "PICKER")
        '
        'hltRequired
        '
        Me.hltRequired.ContainerControl = Me
        Me.hltRequired.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY"
        '
        'RichTextEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlBackground)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "RichTextEditor"
        Me.Size = New System.Drawing.Size(537, 122)
        Me.pnlBackground.ResumeLayout(False)
        Me.pnlRTBContainer.ResumeLayout(False)
        CType(Me.mnuContextBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barTools, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.barHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBackground As DevComponents.DotNetBar.PanelEx
    Friend WithEvents rtbMain As System.Windows.Forms.RichTextBox
    Friend WithEvents speMain As Keyoti.RapidSpell.RapidSpellDialog
    Friend WithEvents imlMain As System.Windows.Forms.ImageList
    Friend WithEvents barTools As DevComponents.DotNetBar.Bar
    Friend WithEvents cmdBold As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdItalics As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdUnderline As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdStrikeout As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cboFontColor As DevComponents.DotNetBar.ColorPickerDropDown
    Friend WithEvents cboBackColor As DevComponents.DotNetBar.ColorPickerDropDown
    Friend WithEvents cboTransparentColor As DevComponents.DotNetBar.ColorPickerDropDown
    Friend WithEvents cmdTextLeft As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdTextCenter As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdTextRight As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents conFont As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents cboFontName As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents cboFontSize As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents cboFontSize8 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize9 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize10 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize11 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize12 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize14 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize16 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize18 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize20 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize22 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize24 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize26 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize28 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize36 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize48 As DevComponents.Editors.ComboItem
    Friend WithEvents cboFontSize72 As DevComponents.Editors.ComboItem
    Friend WithEvents cmdBullets As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdImage As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdSpellCheck As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents pnlRTBContainer As DevComponents.DotNetBar.PanelEx
    Friend WithEvents lblWatermark As System.Windows.Forms.Label
    Friend WithEvents barHeader As DevComponents.DotNetBar.Bar
    Friend WithEvents lblTitle As DevComponents.DotNetBar.LabelItem
    Friend WithEvents mnuContextBar As DevComponents.DotNetBar.ContextMenuBar
    Friend WithEvents cmdContextMenu As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextMenuCut As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextMenuCopy As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextMenuPaste As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdContextMenuDelete As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents hltRequired As DevComponents.DotNetBar.Validator.Highlighter
    Friend WithEvents cboLanguage As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents cmdLanguageAction As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents itcLanguage As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents cmdContextInsertHyperlink As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdCustomContextMenuOption1 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents cmdCustomContextMenuOption2 As DevComponents.DotNetBar.ButtonItem

End Class
