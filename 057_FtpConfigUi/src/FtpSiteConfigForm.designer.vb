Partial Friend NotInheritable Class FtpSiteConfigForm
    Inherits DevComponents.DotNetBar.Office2007Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FtpSiteConfigForm))
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.pbxIcon1 = New System.Windows.Forms.PictureBox()
        Me.pbxIcon2 = New System.Windows.Forms.PictureBox()
        Me.lblSubHeader = New System.Windows.Forms.Label()
        Me.pbxIcon3 = New System.Windows.Forms.PictureBox()
        Me.ContextTooltip = New DevComponents.DotNetBar.SuperTooltip()
        Me.LocalSystemRadio = New System.Windows.Forms.RadioButton()
        Me.AccountNameBox = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.DescriptionTextBox = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.CustomAccountRadio = New System.Windows.Forms.RadioButton()
        Me.SiteListBox = New System.Windows.Forms.ListBox()
        Me.ListContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mniEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mniDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mniActivate = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mniTestConnectivity = New System.Windows.Forms.ToolStripMenuItem()
        Me.gpnConnections = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdAddFTPSite = New DevComponents.DotNetBar.ButtonX()
        Me.EditSiteButton = New DevComponents.DotNetBar.ButtonX()
        Me.DeleteSiteButton = New DevComponents.DotNetBar.ButtonX()
        Me.NewSiteButton = New DevComponents.DotNetBar.ButtonX()
        Me.ActivateButton = New DevComponents.DotNetBar.ButtonX()
        Me.gpnServiceControl = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.gpnStartupOptions = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.ApplyButton = New DevComponents.DotNetBar.ButtonX()
        Me.StartupComboBox = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.StartupLabel = New System.Windows.Forms.Label()
        Me.gpnLoggingOptions = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.EnableStartupCheck = New System.Windows.Forms.CheckBox()
        Me.AutoRestartCheck = New System.Windows.Forms.CheckBox()
        Me.LogMessagesCheckBox = New System.Windows.Forms.CheckBox()
        Me.OptionsGroup = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.MessageLabel = New System.Windows.Forms.Label()
        Me.ServiceToggleButton = New DevComponents.DotNetBar.ButtonX()
        Me.pnlBody = New System.Windows.Forms.Panel()
        Me.CloseButton = New DevComponents.DotNetBar.ButtonX()
        Me.ContextImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonTooltip = New DevComponents.DotNetBar.SuperTooltip()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.lblServiceStatusHeader = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ServiceStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.DropDownTooltip = New DevComponents.DotNetBar.SuperTooltip()
        Me.pnlHeader.SuspendLayout()
        CType(Me.pbxIcon1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxIcon2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxIcon3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ListContextMenu.SuspendLayout()
        Me.gpnConnections.SuspendLayout()
        Me.LayoutPanel.SuspendLayout()
        Me.gpnServiceControl.SuspendLayout()
        Me.gpnStartupOptions.SuspendLayout()
        Me.gpnLoggingOptions.SuspendLayout()
        Me.OptionsGroup.SuspendLayout()
        Me.pnlBody.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.SuspendLayout()
        'TitleLabel
        resources.ApplyResources(Me.TitleLabel, "lblHeader")
        Me.TitleLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(11, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.TitleLabel.Name = "lblHeader"
        'pnlHeader
        Me.pnlHeader.BackColor = System.Drawing.Color.White
        Me.pnlHeader.Controls.Add(Me.pbxIcon1)
        Me.pnlHeader.Controls.Add(Me.pbxIcon2)
        Me.pnlHeader.Controls.Add(Me.lblSubHeader)
        Me.pnlHeader.Controls.Add(Me.TitleLabel)
        Me.pnlHeader.Controls.Add(Me.pbxIcon3)
        resources.ApplyResources(Me.pnlHeader, "pnlHeader")
        Me.pnlHeader.Name = "pnlHeader"
        'pbxIcon1
        resources.ApplyResources(Me.pbxIcon1, "pbxIcon1")
        Me.pbxIcon1.Name = "pbxIcon1"
        Me.pbxIcon1.TabStop = False
        'pbxIcon2
        resources.ApplyResources(Me.pbxIcon2, "pbxIcon2")
        Me.pbxIcon2.Name = "pbxIcon2"
        Me.pbxIcon2.TabStop = False
        'lblSubHeader
        resources.ApplyResources(Me.lblSubHeader, "lblSubHeader")
        Me.lblSubHeader.Name = "lblSubHeader"
        'pbxIcon3
        resources.ApplyResources(Me.pbxIcon3, "pbxIcon3")
        Me.pbxIcon3.Name = "pbxIcon3"
        Me.pbxIcon3.TabStop = False
        'ContextTooltip
        Me.ContextTooltip.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ContextTooltip.TooltipDuration = 5
        'LocalSystemRadio
        Me.LocalSystemRadio.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.LocalSystemRadio, "optLocalSystemUser")
        Me.LocalSystemRadio.Name = "optLocalSystemUser"
        Me.ButtonTooltip.SetSuperTooltip(Me.LocalSystemRadio, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("optLocalSystemUser.SuperTooltip"), resources.GetString("optLocalSystemUser.SuperTooltip1"), resources.GetString("optLocalSystemUser.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("optLocalSystemUser.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        Me.LocalSystemRadio.TabStop = True
        Me.LocalSystemRadio.UseVisualStyleBackColor = False
        'AccountNameBox
        Me.AccountNameBox.Border.BorderBottomWidth = 1
        Me.AccountNameBox.Border.BorderLeftWidth = 1
        Me.AccountNameBox.Border.BorderRightWidth = 1
        Me.AccountNameBox.Border.BorderTopWidth = 1
        Me.AccountNameBox.Border.Class = "TextBoxBorder"
        resources.ApplyResources(Me.AccountNameBox, "txtServiceUsername")
        Me.AccountNameBox.Name = "txtServiceUsername"
        Me.ButtonTooltip.SetSuperTooltip(Me.AccountNameBox, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("txtServiceUsername.SuperTooltip"), resources.GetString("txtServiceUsername.SuperTooltip1"), resources.GetString("txtServiceUsername.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("txtServiceUsername.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        'DescriptionTextBox
        Me.DescriptionTextBox.Border.Class = "TextBoxBorder"
        resources.ApplyResources(Me.DescriptionTextBox, "txtServicePassword")
        Me.DescriptionTextBox.Name = "txtServicePassword"
        Me.ButtonTooltip.SetSuperTooltip(Me.DescriptionTextBox, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("txtServicePassword.SuperTooltip"), resources.GetString("txtServicePassword.SuperTooltip1"), resources.GetString("txtServicePassword.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("txtServicePassword.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        Me.DescriptionTextBox.UseSystemPasswordChar = True
        'CustomAccountRadio
        Me.CustomAccountRadio.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.CustomAccountRadio, "optSpecifiedUser")
        Me.CustomAccountRadio.Name = "optSpecifiedUser"
        Me.ButtonTooltip.SetSuperTooltip(Me.CustomAccountRadio, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("optSpecifiedUser.SuperTooltip"), resources.GetString("optSpecifiedUser.SuperTooltip1"), resources.GetString("optSpecifiedUser.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("optSpecifiedUser.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        Me.CustomAccountRadio.TabStop = True
        Me.CustomAccountRadio.UseVisualStyleBackColor = False
        'SiteListBox
        Me.SiteListBox.BackColor = System.Drawing.Color.WhiteSmoke
        Me.SiteListBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LayoutPanel.SetColumnSpan(Me.SiteListBox, 6)
        Me.SiteListBox.FormattingEnabled = True
        resources.ApplyResources(Me.SiteListBox, "lstFTPSites")
        Me.SiteListBox.Name = "lstFTPSites"
        'ListContextMenu
        Me.ListContextMenu.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ListContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mniEdit, Me.mniDelete, Me.MenuSeparator1, Me.mniActivate, Me.MenuSeparator2, Me.mniTestConnectivity})
        Me.ListContextMenu.Name = "ContextMenuStrip1"
        Me.ListContextMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        resources.ApplyResources(Me.ListContextMenu, "mnuSiteActivate")
        'mniEdit
        Me.mniEdit.Name = "mniEdit"
        resources.ApplyResources(Me.mniEdit, "mniEdit")
        'mniDelete
        Me.mniDelete.Name = "mniDelete"
        resources.ApplyResources(Me.mniDelete, "mniDelete")
        'MenuSeparator1
        Me.MenuSeparator1.Name = "mniSeparator1"
        resources.ApplyResources(Me.MenuSeparator1, "mniSeparator1")
        'mniActivate
        Me.mniActivate.Name = "mniActivate"
        resources.ApplyResources(Me.mniActivate, "mniActivate")
        'MenuSeparator2
        Me.MenuSeparator2.Name = "mniSeparator2"
        resources.ApplyResources(Me.MenuSeparator2, "mniSeparator2")
        'mniTestConnectivity
        Me.mniTestConnectivity.Name = "mniTestConnectivity"
        resources.ApplyResources(Me.mniTestConnectivity, "mniTestConnectivity")
        'gpnConnections
        Me.gpnConnections.BackColor = System.Drawing.Color.Transparent
        Me.gpnConnections.CanvasColor = System.Drawing.SystemColors.Control
        Me.gpnConnections.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnConnections.Controls.Add(Me.LayoutPanel)
        Me.gpnConnections.DrawTitleBox = False
        resources.ApplyResources(Me.gpnConnections, "gpnConnections")
        Me.gpnConnections.Name = "gpnConnections"
        Me.gpnConnections.Style.BackColor = System.Drawing.Color.WhiteSmoke
        Me.gpnConnections.Style.BackColor2 = System.Drawing.Color.WhiteSmoke
        Me.gpnConnections.Style.BackColorGradientAngle = 90
        Me.gpnConnections.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnConnections.Style.BorderBottomWidth = 1
        Me.gpnConnections.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnConnections.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnConnections.Style.BorderLeftWidth = 1
        Me.gpnConnections.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnConnections.Style.BorderRightWidth = 1
        Me.gpnConnections.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnConnections.Style.BorderTopWidth = 1
        Me.gpnConnections.Style.CornerDiameter = 4
        Me.gpnConnections.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnConnections.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        'LayoutPanel
        resources.ApplyResources(Me.LayoutPanel, "TableLayoutPanel1")
        Me.LayoutPanel.Controls.Add(Me.cmdAddFTPSite, 0, 1)
        Me.LayoutPanel.Controls.Add(Me.SiteListBox, 0, 0)
        Me.LayoutPanel.Controls.Add(Me.EditSiteButton, 1, 1)
        Me.LayoutPanel.Controls.Add(Me.DeleteSiteButton, 5, 1)
        Me.LayoutPanel.Controls.Add(Me.NewSiteButton, 2, 1)
        Me.LayoutPanel.Controls.Add(Me.ActivateButton, 4, 1)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
        'cmdAddFTPSite
        Me.cmdAddFTPSite.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.cmdAddFTPSite, "cmdAddFTPSite")
        Me.cmdAddFTPSite.ColorTable = DevComponents.DotNetBar.eButtonColor.MagentaWithBackground
        Me.cmdAddFTPSite.Name = "cmdAddFTPSite"
        Me.ButtonTooltip.SetSuperTooltip(Me.cmdAddFTPSite, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("cmdAddFTPSite.SuperTooltip"), resources.GetString("cmdAddFTPSite.SuperTooltip1"), resources.GetString("cmdAddFTPSite.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("cmdAddFTPSite.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        'EditSiteButton
        Me.EditSiteButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.EditSiteButton, "cmdEditProperties")
        Me.EditSiteButton.ColorTable = DevComponents.DotNetBar.eButtonColor.MagentaWithBackground
        Me.EditSiteButton.Name = "cmdEditProperties"
        Me.ButtonTooltip.SetSuperTooltip(Me.EditSiteButton, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("cmdEditProperties.SuperTooltip"), resources.GetString("cmdEditProperties.SuperTooltip1"), resources.GetString("cmdEditProperties.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("cmdEditProperties.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        'DeleteSiteButton
        Me.DeleteSiteButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.DeleteSiteButton, "cmdTestConnection")
        Me.DeleteSiteButton.ColorTable = DevComponents.DotNetBar.eButtonColor.MagentaWithBackground
        Me.DeleteSiteButton.Name = "cmdTestConnection"
        Me.ButtonTooltip.SetSuperTooltip(Me.DeleteSiteButton, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("cmdTestConnection.SuperTooltip"), resources.GetString("cmdTestConnection.SuperTooltip1"), resources.GetString("cmdTestConnection.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("cmdTestConnection.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        'NewSiteButton
        Me.NewSiteButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.NewSiteButton, "cmdDeleteFTPSite")
        Me.NewSiteButton.ColorTable = DevComponents.DotNetBar.eButtonColor.MagentaWithBackground
        Me.NewSiteButton.Name = "cmdDeleteFTPSite"
        Me.ButtonTooltip.SetSuperTooltip(Me.NewSiteButton, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("cmdDeleteFTPSite.SuperTooltip"), resources.GetString("cmdDeleteFTPSite.SuperTooltip1"), resources.GetString("cmdDeleteFTPSite.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("cmdDeleteFTPSite.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        'ActivateButton
        Me.ActivateButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        resources.ApplyResources(Me.ActivateButton, "cmdActivateConnection")
        Me.ActivateButton.ColorTable = DevComponents.DotNetBar.eButtonColor.MagentaWithBackground
        Me.ActivateButton.Name = "cmdActivateConnection"
        'gpnServiceControl
        Me.gpnServiceControl.BackColor = System.Drawing.Color.Transparent
        Me.gpnServiceControl.CanvasColor = System.Drawing.SystemColors.Control
        Me.gpnServiceControl.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnServiceControl.Controls.Add(Me.gpnStartupOptions)
        Me.gpnServiceControl.Controls.Add(Me.gpnLoggingOptions)
        Me.gpnServiceControl.Controls.Add(Me.OptionsGroup)
        Me.gpnServiceControl.Controls.Add(Me.MessageLabel)
        Me.gpnServiceControl.Controls.Add(Me.ServiceToggleButton)
        Me.gpnServiceControl.DrawTitleBox = False
        resources.ApplyResources(Me.gpnServiceControl, "gpnServiceControl")
        Me.gpnServiceControl.Name = "gpnServiceControl"
        Me.gpnServiceControl.Style.BackColor = System.Drawing.Color.WhiteSmoke
        Me.gpnServiceControl.Style.BackColor2 = System.Drawing.Color.WhiteSmoke
        Me.gpnServiceControl.Style.BackColorGradientAngle = 90
        Me.gpnServiceControl.Style.BackColorGradientType = DevComponents.DotNetBar.eGradientType.Radial
        Me.gpnServiceControl.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnServiceControl.Style.BorderBottomWidth = 1
        Me.gpnServiceControl.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnServiceControl.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnServiceControl.Style.BorderLeftWidth = 1
        Me.gpnServiceControl.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnServiceControl.Style.BorderRightWidth = 1
        Me.gpnServiceControl.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnServiceControl.Style.BorderTopWidth = 1
        Me.gpnServiceControl.Style.CornerDiameter = 4
        Me.gpnServiceControl.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnServiceControl.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        'gpnStartupOptions
        Me.gpnStartupOptions.CanvasColor = System.Drawing.SystemColors.Control
        Me.gpnStartupOptions.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnStartupOptions.Controls.Add(Me.ApplyButton)
        Me.gpnStartupOptions.Controls.Add(Me.StartupComboBox)
        Me.gpnStartupOptions.Controls.Add(Me.StartupLabel)
        Me.gpnStartupOptions.DrawTitleBox = False
        resources.ApplyResources(Me.gpnStartupOptions, "gpnStartupOptions")
        Me.gpnStartupOptions.Name = "gpnStartupOptions"
        Me.gpnStartupOptions.Style.BackColor = System.Drawing.Color.WhiteSmoke
        Me.gpnStartupOptions.Style.BackColor2 = System.Drawing.Color.WhiteSmoke
        Me.gpnStartupOptions.Style.BackColorGradientAngle = 90
        Me.gpnStartupOptions.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnStartupOptions.Style.BorderBottomWidth = 1
        Me.gpnStartupOptions.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnStartupOptions.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnStartupOptions.Style.BorderLeftWidth = 1
        Me.gpnStartupOptions.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnStartupOptions.Style.BorderRightWidth = 1
        Me.gpnStartupOptions.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnStartupOptions.Style.BorderTopWidth = 1
        Me.gpnStartupOptions.Style.CornerDiameter = 4
        Me.gpnStartupOptions.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnStartupOptions.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        'ApplyButton
        Me.ApplyButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ApplyButton.ColorTable = DevComponents.DotNetBar.eButtonColor.MagentaWithBackground
        resources.ApplyResources(Me.ApplyButton, "cmdApplyServiceStartup")
        Me.ApplyButton.Name = "cmdApplyServiceStartup"
        Me.ButtonTooltip.SetSuperTooltip(Me.ApplyButton, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("cmdApplyServiceStartup.SuperTooltip"), resources.GetString("cmdApplyServiceStartup.SuperTooltip1"), resources.GetString("cmdApplyServiceStartup.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("cmdApplyServiceStartup.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        'StartupComboBox
        Me.StartupComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.StartupComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartupComboBox.FormattingEnabled = True
        resources.ApplyResources(Me.StartupComboBox, "cboStartupType")
        Me.StartupComboBox.Name = "cboStartupType"
        Me.ButtonTooltip.SetSuperTooltip(Me.StartupComboBox, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("cboStartupType.SuperTooltip"), resources.GetString("cboStartupType.SuperTooltip1"), resources.GetString("cboStartupType.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("cboStartupType.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        'StartupLabel
        resources.ApplyResources(Me.StartupLabel, "lblStartupType")
        Me.StartupLabel.Name = "lblStartupType"
        'gpnLoggingOptions
        Me.gpnLoggingOptions.BackColor = System.Drawing.Color.Transparent
        Me.gpnLoggingOptions.CanvasColor = System.Drawing.SystemColors.Control
        Me.gpnLoggingOptions.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnLoggingOptions.Controls.Add(Me.EnableStartupCheck)
        Me.gpnLoggingOptions.Controls.Add(Me.AutoRestartCheck)
        Me.gpnLoggingOptions.Controls.Add(Me.LogMessagesCheckBox)
        Me.gpnLoggingOptions.DrawTitleBox = False
        resources.ApplyResources(Me.gpnLoggingOptions, "gpnLoggingOptions")
        Me.gpnLoggingOptions.Name = "gpnLoggingOptions"
        Me.gpnLoggingOptions.Style.BackColor = System.Drawing.Color.WhiteSmoke
        Me.gpnLoggingOptions.Style.BackColor2 = System.Drawing.Color.WhiteSmoke
        Me.gpnLoggingOptions.Style.BackColorGradientAngle = 90
        Me.gpnLoggingOptions.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnLoggingOptions.Style.BorderBottomWidth = 1
        Me.gpnLoggingOptions.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnLoggingOptions.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnLoggingOptions.Style.BorderLeftWidth = 1
        Me.gpnLoggingOptions.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnLoggingOptions.Style.BorderRightWidth = 1
        Me.gpnLoggingOptions.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnLoggingOptions.Style.BorderTopWidth = 1
        Me.gpnLoggingOptions.Style.CornerDiameter = 4
        Me.gpnLoggingOptions.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnLoggingOptions.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        'EnableStartupCheck
        Me.EnableStartupCheck.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.EnableStartupCheck, "chkLogServiceStatus")
        Me.EnableStartupCheck.Name = "chkLogServiceStatus"
        Me.ButtonTooltip.SetSuperTooltip(Me.EnableStartupCheck, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("chkLogServiceStatus.SuperTooltip"), resources.GetString("chkLogServiceStatus.SuperTooltip1"), resources.GetString("chkLogServiceStatus.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("chkLogServiceStatus.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        Me.EnableStartupCheck.UseVisualStyleBackColor = False
        'AutoRestartCheck
        Me.AutoRestartCheck.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.AutoRestartCheck, "chkLogErrors")
        Me.AutoRestartCheck.Name = "chkLogErrors"
        Me.ButtonTooltip.SetSuperTooltip(Me.AutoRestartCheck, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("chkLogErrors.SuperTooltip"), resources.GetString("chkLogErrors.SuperTooltip1"), resources.GetString("chkLogErrors.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("chkLogErrors.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        Me.AutoRestartCheck.UseVisualStyleBackColor = False
        'LogMessagesCheckBox
        Me.LogMessagesCheckBox.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.LogMessagesCheckBox, "chkLogMessages")
        Me.LogMessagesCheckBox.Name = "chkLogMessages"
        Me.ButtonTooltip.SetSuperTooltip(Me.LogMessagesCheckBox, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("chkLogMessages.SuperTooltip"), resources.GetString("chkLogMessages.SuperTooltip1"), resources.GetString("chkLogMessages.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("chkLogMessages.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        Me.LogMessagesCheckBox.UseVisualStyleBackColor = False
        'OptionsGroup
        Me.OptionsGroup.BackColor = System.Drawing.Color.Transparent
        Me.OptionsGroup.CanvasColor = System.Drawing.SystemColors.Control
        Me.OptionsGroup.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.OptionsGroup.Controls.Add(Me.DescriptionLabel)
        Me.OptionsGroup.Controls.Add(Me.NameLabel)
        Me.OptionsGroup.Controls.Add(Me.LocalSystemRadio)
        Me.OptionsGroup.Controls.Add(Me.CustomAccountRadio)
        Me.OptionsGroup.Controls.Add(Me.AccountNameBox)
        Me.OptionsGroup.Controls.Add(Me.DescriptionTextBox)
        Me.OptionsGroup.DrawTitleBox = False
        resources.ApplyResources(Me.OptionsGroup, "gpnAccountOptions")
        Me.OptionsGroup.Name = "gpnAccountOptions"
        Me.OptionsGroup.Style.BackColor = System.Drawing.Color.WhiteSmoke
        Me.OptionsGroup.Style.BackColor2 = System.Drawing.Color.WhiteSmoke
        Me.OptionsGroup.Style.BackColorGradientAngle = 90
        Me.OptionsGroup.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.OptionsGroup.Style.BorderBottomWidth = 1
        Me.OptionsGroup.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.OptionsGroup.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.OptionsGroup.Style.BorderLeftWidth = 1
        Me.OptionsGroup.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.OptionsGroup.Style.BorderRightWidth = 1
        Me.OptionsGroup.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.OptionsGroup.Style.BorderTopWidth = 1
        Me.OptionsGroup.Style.CornerDiameter = 4
        Me.OptionsGroup.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.OptionsGroup.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        'DescriptionLabel
        Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.DescriptionLabel, "lblServicePassword")
        Me.DescriptionLabel.Name = "lblServicePassword"
        'NameLabel
        Me.NameLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.NameLabel, "lblServiceUsername")
        Me.NameLabel.Name = "lblServiceUsername"
        'MessageLabel
        Me.MessageLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.MessageLabel, "lblConfigDirty")
        Me.MessageLabel.ForeColor = System.Drawing.Color.Red
        Me.MessageLabel.Name = "lblConfigDirty"
        'ServiceToggleButton
        Me.ServiceToggleButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ServiceToggleButton.ColorTable = DevComponents.DotNetBar.eButtonColor.MagentaWithBackground
        resources.ApplyResources(Me.ServiceToggleButton, "cmdStartService")
        Me.ServiceToggleButton.Name = "cmdStartService"
        'pnlBody
        Me.pnlBody.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlBody.Controls.Add(Me.CloseButton)
        Me.pnlBody.Controls.Add(Me.gpnServiceControl)
        Me.pnlBody.Controls.Add(Me.gpnConnections)
        resources.ApplyResources(Me.pnlBody, "pnlBody")
        Me.pnlBody.Name = "pnlBody"
        'CloseButton
        Me.CloseButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.CloseButton.ColorTable = DevComponents.DotNetBar.eButtonColor.MagentaWithBackground
        resources.ApplyResources(Me.CloseButton, "cmdClose")
        Me.CloseButton.Name = "cmdClose"
        Me.ButtonTooltip.SetSuperTooltip(Me.CloseButton, New DevComponents.DotNetBar.SuperTooltipInfo(resources.GetString("cmdClose.SuperTooltip"), resources.GetString("cmdClose.SuperTooltip1"), resources.GetString("cmdClose.SuperTooltip2"), Nothing, Nothing, CType(resources.GetObject("cmdClose.SuperTooltip3"), DevComponents.DotNetBar.eTooltipColor)))
        'ContextImages
        Me.ContextImages.ImageStream = CType(resources.GetObject("imlContextMenu.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ContextImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ContextImages.Images.SetKeyName(0, "Edit Pen.gif")
        Me.ContextImages.Images.SetKeyName(1, "Delete.gif")
        Me.ContextImages.Images.SetKeyName(2, "Navigation Media Play.gif")
        Me.ContextImages.Images.SetKeyName(3, "Symbol Stop.gif")
        Me.ContextImages.Images.SetKeyName(4, "TransferIn.gif")
        'ButtonTooltip
        Me.ButtonTooltip.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        'StatusBar
        Me.StatusBar.BackColor = System.Drawing.Color.Transparent
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblServiceStatusHeader, Me.ServiceStatusLabel})
        resources.ApplyResources(Me.StatusBar, "stbServiceStatus")
        Me.StatusBar.Name = "stbServiceStatus"
        Me.StatusBar.SizingGrip = False
        'lblServiceStatusHeader
        Me.lblServiceStatusHeader.Name = "lblServiceStatusHeader"
        resources.ApplyResources(Me.lblServiceStatusHeader, "lblServiceStatusHeader")
        'ServiceStatusLabel
        Me.ServiceStatusLabel.Name = "lblServiceStatus"
        resources.ApplyResources(Me.ServiceStatusLabel, "lblServiceStatus")
        'DropDownTooltip
        Me.DropDownTooltip.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        'FtpSiteConfigForm
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlHeader)
        Me.DoubleBuffered = True
        Me.FlattenMDIBorder = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFTPUtilityConfig"
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.pbxIcon1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxIcon2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxIcon3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ListContextMenu.ResumeLayout(False)
        Me.gpnConnections.ResumeLayout(False)
        Me.LayoutPanel.ResumeLayout(False)
        Me.gpnServiceControl.ResumeLayout(False)
        Me.gpnStartupOptions.ResumeLayout(False)
        Me.gpnLoggingOptions.ResumeLayout(False)
        Me.OptionsGroup.ResumeLayout(False)
        Me.pnlBody.ResumeLayout(False)
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
