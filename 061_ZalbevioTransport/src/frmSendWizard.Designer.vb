Partial Class frmSendWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSendWizard))
        Me.pnlHeader = New System.Windows.Forms.Panel
        Me.lblSubtitle = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.cmdClose = New DevComponents.DotNetBar.ButtonX
        Me.cmdBack = New DevComponents.DotNetBar.ButtonX
        Me.cmdNext = New DevComponents.DotNetBar.ButtonX
        Me.tabWizard = New System.Windows.Forms.TabControl
        Me.tbpFiles = New System.Windows.Forms.TabPage
        Me.gpbLoad = New System.Windows.Forms.GroupBox
        Me.cmdLoad = New DevComponents.DotNetBar.ButtonX
        Me.txtLoad = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.gpbSendFiles = New System.Windows.Forms.GroupBox
        Me.lstSendFiles = New DevComponents.DotNetBar.Controls.ListViewEx
        Me.lblFileList = New System.Windows.Forms.Label
        Me.gpbPattern = New System.Windows.Forms.GroupBox
        Me.cmdAddPattern = New DevComponents.DotNetBar.ButtonX
        Me.txtPatternFilter = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.lblPatternFilter = New System.Windows.Forms.Label
        Me.cmdPatternFolder = New DevComponents.DotNetBar.ButtonX
        Me.txtPatternFolder = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.cmdRemoveFile = New DevComponents.DotNetBar.ButtonX
        Me.cmdAddFile = New DevComponents.DotNetBar.ButtonX
        Me.tbpTypes = New System.Windows.Forms.TabPage
        Me.chkDeleteLocal = New System.Windows.Forms.CheckBox
        Me.gpbSendTypes = New System.Windows.Forms.GroupBox
        Me.chkEmail = New System.Windows.Forms.CheckBox
        Me.chkFTP = New System.Windows.Forms.CheckBox
        Me.gpbZipCompress = New System.Windows.Forms.GroupBox
        Me.optSingle = New System.Windows.Forms.RadioButton
        Me.optSeparate = New System.Windows.Forms.RadioButton
        Me.gpbEncrypt = New System.Windows.Forms.GroupBox
        Me.lblZipPassword = New System.Windows.Forms.Label
        Me.txtZipPassword = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.chkZipEncrypt = New System.Windows.Forms.CheckBox
        Me.gpbSingleZip = New System.Windows.Forms.GroupBox
        Me.txtZipName = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.lblZipName = New System.Windows.Forms.Label
        Me.chkZipCompress = New System.Windows.Forms.CheckBox
        Me.tbpFTP = New System.Windows.Forms.TabPage
        Me.tabFTP = New DevComponents.DotNetBar.TabControl
        Me.tcpFTPBasic = New DevComponents.DotNetBar.TabControlPanel
        Me.gpnRemoteServer = New DevComponents.DotNetBar.Controls.GroupPanel
        Me.gpnFTPSettings = New DevComponents.DotNetBar.Controls.GroupPanel
        Me.cmdFTPTest = New DevComponents.DotNetBar.ButtonX
        Me.lblServerAddress = New System.Windows.Forms.Label
        Me.lblTargetDirectory = New System.Windows.Forms.Label
        Me.lblUsername = New System.Windows.Forms.Label
        Me.txtUsername = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.cboTransferType = New DevComponents.DotNetBar.Controls.ComboBoxEx
        Me.txtPassword = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtServerAddress = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.cboFileExistsAction = New DevComponents.DotNetBar.Controls.ComboBoxEx
        Me.txtTargetDirectory = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.lblTransferType = New System.Windows.Forms.Label
        Me.lblFileExistsAction = New System.Windows.Forms.Label
        Me.lblFTPInstructions = New System.Windows.Forms.Label
        Me.gpnFTPSites = New DevComponents.DotNetBar.Controls.GroupPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboFTPSites = New DevComponents.DotNetBar.Controls.ComboBoxEx
        Me.cmdDeleteSite = New DevComponents.DotNetBar.ButtonX
        Me.cmdSaveSite = New DevComponents.DotNetBar.ButtonX
        Me.tbiFTPBasic = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.tcpFTPAdvanced = New DevComponents.DotNetBar.TabControlPanel
        Me.gpnFileLockTimeout = New DevComponents.DotNetBar.Controls.GroupPanel
        Me.lblSeconds = New System.Windows.Forms.Label
        Me.lblFileLockTimeOut = New System.Windows.Forms.Label
        Me.lblFileLockTimeOutDescription = New System.Windows.Forms.Label
        Me.updFileLockTimeout = New DevComponents.Editors.DoubleInput
        Me.gpnMaxFileSize = New DevComponents.DotNetBar.Controls.GroupPanel
        Me.chkUseMaxFileSize = New System.Windows.Forms.CheckBox
        Me.lblMegabytes = New System.Windows.Forms.Label
        Me.lblMaxSizeDescription = New System.Windows.Forms.Label
        Me.updMaxFileSize = New DevComponents.Editors.DoubleInput
        Me.tbiFTPAdvanced = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.tbpEmail = New System.Windows.Forms.TabPage
        Me.tabEmail = New DevComponents.DotNetBar.TabControl
        Me.tcpEmailMessage = New DevComponents.DotNetBar.TabControlPanel
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.lblTo = New System.Windows.Forms.Label
        Me.rteBody = New Zalbevio.Remark.Editors.RichText.RichTextEditor
        Me.txtAttachments = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.txtTo = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.lblAttachments = New System.Windows.Forms.Label
        Me.lblFrom = New System.Windows.Forms.Label
        Me.txtSubject = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.txtFrom = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.lblSubject = New System.Windows.Forms.Label
        Me.tbiEmailMessage = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.tcpSMTPSettings = New DevComponents.DotNetBar.TabControlPanel
        Me.grpSMTPServer = New DevComponents.DotNetBar.Controls.GroupPanel
        Me.chkDefaultCredentials = New System.Windows.Forms.CheckBox
        Me.lblMilliseconds = New System.Windows.Forms.Label
        Me.chkEnableSSL = New System.Windows.Forms.CheckBox
        Me.updSMTPPort = New DevComponents.Editors.IntegerInput
        Me.lblThrottleRate = New System.Windows.Forms.Label
        Me.updThrottle = New DevComponents.Editors.IntegerInput
        Me.lblEmailInstructions = New System.Windows.Forms.Label
        Me.lblCredsPic = New System.Windows.Forms.Label
        Me.txtSMTPServer = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.lblSMTPServer = New System.Windows.Forms.Label
        Me.lblSMTPServerPort = New System.Windows.Forms.Label
        Me.lblSMTPPassword = New System.Windows.Forms.Label
        Me.txtSMTPUsername = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.lblSMTPUsername = New System.Windows.Forms.Label
        Me.txtSMTPPassword = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.tbiSMTPSettings = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.cmdFinish = New DevComponents.DotNetBar.ButtonX
        Me.biSave = New DevComponents.DotNetBar.ButtonItem
        Me.biExecute = New DevComponents.DotNetBar.ButtonItem
        Me.biSaveAndExecute = New DevComponents.DotNetBar.ButtonItem
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog
        Me.pnlHeader.SuspendLayout()
        Me.tabWizard.SuspendLayout()
        Me.tbpFiles.SuspendLayout()
        Me.gpbLoad.SuspendLayout()
        Me.gpbSendFiles.SuspendLayout()
        Me.gpbPattern.SuspendLayout()
        Me.tbpTypes.SuspendLayout()
        Me.gpbSendTypes.SuspendLayout()
        Me.gpbZipCompress.SuspendLayout()
        Me.gpbEncrypt.SuspendLayout()
        Me.gpbSingleZip.SuspendLayout()
        Me.tbpFTP.SuspendLayout()
        CType(Me.tabFTP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabFTP.SuspendLayout()
        Me.tcpFTPBasic.SuspendLayout()
        Me.gpnRemoteServer.SuspendLayout()
        Me.gpnFTPSettings.SuspendLayout()
        Me.gpnFTPSites.SuspendLayout()
        Me.tcpFTPAdvanced.SuspendLayout()
        Me.gpnFileLockTimeout.SuspendLayout()
        CType(Me.updFileLockTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpnMaxFileSize.SuspendLayout()
        CType(Me.updMaxFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpEmail.SuspendLayout()
        CType(Me.tabEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabEmail.SuspendLayout()
        Me.tcpEmailMessage.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tcpSMTPSettings.SuspendLayout()
        Me.grpSMTPServer.SuspendLayout()
        CType(Me.updSMTPPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updThrottle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.White
        Me.pnlHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlHeader.Controls.Add(Me.lblSubtitle)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        resources.ApplyResources(Me.pnlHeader, "pnlHeader")
        Me.pnlHeader.Name = "pnlHeader"
        '
        'lblSubtitle
        '
        Me.lblSubtitle.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.lblSubtitle, "lblSubtitle")
        Me.lblSubtitle.Name = "lblSubtitle"
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.BackColor = System.Drawing.Color.White
        Me.lblTitle.Name = "lblTitle"
        '
        'cmdClose
        '
        Me.cmdClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdClose.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.ThemeAware = True
        '
        'cmdBack
        '
        Me.cmdBack.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdBack.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdBack, "cmdBack")
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.ThemeAware = True
        '
        'cmdNext
        '
        Me.cmdNext.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdNext.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdNext, "cmdNext")
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.ThemeAware = True
        '
        'tabWizard
        '
        Me.tabWizard.Controls.Add(Me.tbpFiles)
        Me.tabWizard.Controls.Add(Me.tbpTypes)
        Me.tabWizard.Controls.Add(Me.tbpFTP)
        Me.tabWizard.Controls.Add(Me.tbpEmail)
        resources.ApplyResources(Me.tabWizard, "tabWizard")
        Me.tabWizard.Name = "tabWizard"
        Me.tabWizard.SelectedIndex = 0
        '
        'tbpFiles
        '
        Me.tbpFiles.BackColor = System.Drawing.SystemColors.Control
        Me.tbpFiles.Controls.Add(Me.gpbLoad)
        Me.tbpFiles.Controls.Add(Me.gpbSendFiles)
        resources.ApplyResources(Me.tbpFiles, "tbpFiles")
        Me.tbpFiles.Name = "tbpFiles"
        '
        'gpbLoad
        '
        Me.gpbLoad.Controls.Add(Me.cmdLoad)
        Me.gpbLoad.Controls.Add(Me.txtLoad)
        resources.ApplyResources(Me.gpbLoad, "gpbLoad")
        Me.gpbLoad.Name = "gpbLoad"
        Me.gpbLoad.TabStop = False
        '
        'cmdLoad
        '
        Me.cmdLoad.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdLoad.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdLoad, "cmdLoad")
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.ThemeAware = True
        '
        'txtLoad
        '
        Me.txtLoad.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtLoad.Border.Class = "TextBoxBorder"
        Me.txtLoad.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtLoad, "txtLoad")
        Me.txtLoad.Name = "txtLoad"
        Me.txtLoad.ReadOnly = True
        Me.txtLoad.TabStop = False
        '
        'gpbSendFiles
        '
        Me.gpbSendFiles.Controls.Add(Me.lstSendFiles)
        Me.gpbSendFiles.Controls.Add(Me.lblFileList)
        Me.gpbSendFiles.Controls.Add(Me.gpbPattern)
        Me.gpbSendFiles.Controls.Add(Me.cmdRemoveFile)
        Me.gpbSendFiles.Controls.Add(Me.cmdAddFile)
        resources.ApplyResources(Me.gpbSendFiles, "gpbSendFiles")
        Me.gpbSendFiles.Name = "gpbSendFiles"
        Me.gpbSendFiles.TabStop = False
        '
        'lstSendFiles
        '
        Me.lstSendFiles.Border.Class = "ListViewBorder"
        Me.lstSendFiles.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lstSendFiles.FullRowSelect = True
        resources.ApplyResources(Me.lstSendFiles, "lstSendFiles")
        Me.lstSendFiles.Name = "lstSendFiles"
        Me.lstSendFiles.ShowItemToolTips = True
        Me.lstSendFiles.UseCompatibleStateImageBehavior = False
        Me.lstSendFiles.View = System.Windows.Forms.View.List
        '
        'lblFileList
        '
        resources.ApplyResources(Me.lblFileList, "lblFileList")
        Me.lblFileList.BackColor = System.Drawing.Color.Transparent
        Me.lblFileList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFileList.Name = "lblFileList"
        '
        'gpbPattern
        '
        Me.gpbPattern.Controls.Add(Me.cmdAddPattern)
        Me.gpbPattern.Controls.Add(Me.txtPatternFilter)
        Me.gpbPattern.Controls.Add(Me.lblPatternFilter)
        Me.gpbPattern.Controls.Add(Me.cmdPatternFolder)
        Me.gpbPattern.Controls.Add(Me.txtPatternFolder)
        resources.ApplyResources(Me.gpbPattern, "gpbPattern")
        Me.gpbPattern.Name = "gpbPattern"
        Me.gpbPattern.TabStop = False
        '
        'cmdAddPattern
        '
        Me.cmdAddPattern.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdAddPattern.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdAddPattern, "cmdAddPattern")
        Me.cmdAddPattern.Name = "cmdAddPattern"
        Me.cmdAddPattern.ThemeAware = True
        '
        'txtPatternFilter
        '
        Me.txtPatternFilter.Border.Class = "TextBoxBorder"
        Me.txtPatternFilter.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtPatternFilter, "txtPatternFilter")
        Me.txtPatternFilter.Name = "txtPatternFilter"
        '
        'lblPatternFilter
        '
        resources.ApplyResources(Me.lblPatternFilter, "lblPatternFilter")
        Me.lblPatternFilter.BackColor = System.Drawing.Color.Transparent
        Me.lblPatternFilter.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblPatternFilter.Name = "lblPatternFilter"
        '
        'cmdPatternFolder
        '
        Me.cmdPatternFolder.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdPatternFolder.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdPatternFolder, "cmdPatternFolder")
        Me.cmdPatternFolder.Name = "cmdPatternFolder"
        Me.cmdPatternFolder.ThemeAware = True
        '
        'txtPatternFolder
        '
        Me.txtPatternFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPatternFolder.Border.Class = "TextBoxBorder"
        Me.txtPatternFolder.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtPatternFolder, "txtPatternFolder")
        Me.txtPatternFolder.Name = "txtPatternFolder"
        Me.txtPatternFolder.ReadOnly = True
        Me.txtPatternFolder.TabStop = False
        '
        'cmdRemoveFile
        '
        Me.cmdRemoveFile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdRemoveFile.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdRemoveFile, "cmdRemoveFile")
        Me.cmdRemoveFile.Name = "cmdRemoveFile"
        Me.cmdRemoveFile.ThemeAware = True
        '
        'cmdAddFile
        '
        Me.cmdAddFile.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdAddFile.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdAddFile, "cmdAddFile")
        Me.cmdAddFile.Name = "cmdAddFile"
        Me.cmdAddFile.ThemeAware = True
        '
        'tbpTypes
        '
        Me.tbpTypes.BackColor = System.Drawing.SystemColors.Control
        Me.tbpTypes.Controls.Add(Me.chkDeleteLocal)
        Me.tbpTypes.Controls.Add(Me.gpbSendTypes)
        Me.tbpTypes.Controls.Add(Me.gpbZipCompress)
        resources.ApplyResources(Me.tbpTypes, "tbpTypes")
        Me.tbpTypes.Name = "tbpTypes"
        '
        'chkDeleteLocal
        '
        resources.ApplyResources(Me.chkDeleteLocal, "chkDeleteLocal")
        Me.chkDeleteLocal.BackColor = System.Drawing.Color.Transparent
        Me.chkDeleteLocal.Name = "chkDeleteLocal"
        Me.chkDeleteLocal.UseVisualStyleBackColor = False
        '
        'gpbSendTypes
        '
        Me.gpbSendTypes.Controls.Add(Me.chkEmail)
        Me.gpbSendTypes.Controls.Add(Me.chkFTP)
        resources.ApplyResources(Me.gpbSendTypes, "gpbSendTypes")
        Me.gpbSendTypes.Name = "gpbSendTypes"
        Me.gpbSendTypes.TabStop = False
        '
        'chkEmail
        '
        resources.ApplyResources(Me.chkEmail, "chkEmail")
        Me.chkEmail.BackColor = System.Drawing.Color.Transparent
        Me.chkEmail.Name = "chkEmail"
        Me.chkEmail.UseVisualStyleBackColor = False
        '
        'chkFTP
        '
        resources.ApplyResources(Me.chkFTP, "chkFTP")
        Me.chkFTP.BackColor = System.Drawing.Color.Transparent
        Me.chkFTP.Name = "chkFTP"
        Me.chkFTP.UseVisualStyleBackColor = False
        '
        'gpbZipCompress
        '
        Me.gpbZipCompress.Controls.Add(Me.optSingle)
        Me.gpbZipCompress.Controls.Add(Me.optSeparate)
        Me.gpbZipCompress.Controls.Add(Me.gpbEncrypt)
        Me.gpbZipCompress.Controls.Add(Me.gpbSingleZip)
        Me.gpbZipCompress.Controls.Add(Me.chkZipCompress)
        resources.ApplyResources(Me.gpbZipCompress, "gpbZipCompress")
        Me.gpbZipCompress.Name = "gpbZipCompress"
        Me.gpbZipCompress.TabStop = False
        Me.gpbZipCompress.Tag = "                                                                                           "
        '
        'optSingle
        '
        resources.ApplyResources(Me.optSingle, "optSingle")
        Me.optSingle.ForeColor = System.Drawing.Color.Black
        Me.optSingle.Name = "optSingle"
        Me.optSingle.UseVisualStyleBackColor = True
        '
        'optSeparate
        '
        resources.ApplyResources(Me.optSeparate, "optSeparate")
        Me.optSeparate.Checked = True
        Me.optSeparate.Name = "optSeparate"
        Me.optSeparate.TabStop = True
        Me.optSeparate.UseVisualStyleBackColor = True
        '
        'gpbEncrypt
        '
        Me.gpbEncrypt.Controls.Add(Me.lblZipPassword)
        Me.gpbEncrypt.Controls.Add(Me.txtZipPassword)
        Me.gpbEncrypt.Controls.Add(Me.chkZipEncrypt)
        resources.ApplyResources(Me.gpbEncrypt, "gpbEncrypt")
        Me.gpbEncrypt.Name = "gpbEncrypt"
        Me.gpbEncrypt.TabStop = False
        '
        'lblZipPassword
        '
        resources.ApplyResources(Me.lblZipPassword, "lblZipPassword")
        Me.lblZipPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblZipPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblZipPassword.Name = "lblZipPassword"
        '
        'txtZipPassword
        '
        Me.txtZipPassword.Border.Class = "TextBoxBorder"
        Me.txtZipPassword.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtZipPassword, "txtZipPassword")
        Me.txtZipPassword.Name = "txtZipPassword"
        Me.txtZipPassword.UseSystemPasswordChar = True
        '
        'chkZipEncrypt
        '
        resources.ApplyResources(Me.chkZipEncrypt, "chkZipEncrypt")
        Me.chkZipEncrypt.ForeColor = System.Drawing.Color.Black
        Me.chkZipEncrypt.Name = "chkZipEncrypt"
        Me.chkZipEncrypt.UseVisualStyleBackColor = True
        '
        'gpbSingleZip
        '
        Me.gpbSingleZip.Controls.Add(Me.txtZipName)
        Me.gpbSingleZip.Controls.Add(Me.lblZipName)
        resources.ApplyResources(Me.gpbSingleZip, "gpbSingleZip")
        Me.gpbSingleZip.Name = "gpbSingleZip"
        Me.gpbSingleZip.TabStop = False
        '
        'txtZipName
        '
        Me.txtZipName.Border.Class = "TextBoxBorder"
        Me.txtZipName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtZipName, "txtZipName")
        Me.txtZipName.Name = "txtZipName"
        '
        'lblZipName
        '
        resources.ApplyResources(Me.lblZipName, "lblZipName")
        Me.lblZipName.BackColor = System.Drawing.Color.Transparent
        Me.lblZipName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblZipName.Name = "lblZipName"
        '
        'chkZipCompress
        '
        resources.ApplyResources(Me.chkZipCompress, "chkZipCompress")
        Me.chkZipCompress.BackColor = System.Drawing.SystemColors.Control
        Me.chkZipCompress.ForeColor = System.Drawing.Color.Black
        Me.chkZipCompress.Name = "chkZipCompress"
        Me.chkZipCompress.UseVisualStyleBackColor = False
        '
        'tbpFTP
        '
        Me.tbpFTP.BackColor = System.Drawing.SystemColors.Control
        Me.tbpFTP.Controls.Add(Me.tabFTP)
        resources.ApplyResources(Me.tbpFTP, "tbpFTP")
        Me.tbpFTP.Name = "tbpFTP"
        '
        'tabFTP
        '
        Me.tabFTP.CanReorderTabs = False
        Me.tabFTP.ColorScheme.TabBackground = System.Drawing.Color.Transparent
        Me.tabFTP.ColorScheme.TabBackground2 = System.Drawing.Color.Transparent
        Me.tabFTP.Controls.Add(Me.tcpFTPBasic)
        Me.tabFTP.Controls.Add(Me.tcpFTPAdvanced)
        resources.ApplyResources(Me.tabFTP, "tabFTP")
        Me.tabFTP.Name = "tabFTP"
        Me.tabFTP.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tabFTP.SelectedTabIndex = 0
        Me.tabFTP.Style = DevComponents.DotNetBar.eTabStripStyle.Flat
        Me.tabFTP.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox
        Me.tabFTP.Tabs.Add(Me.tbiFTPBasic)
        Me.tabFTP.Tabs.Add(Me.tbiFTPAdvanced)
        Me.tabFTP.ThemeAware = True
        '
        'tcpFTPBasic
        '
        Me.tcpFTPBasic.CanvasColor = System.Drawing.Color.Transparent
        Me.tcpFTPBasic.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.tcpFTPBasic.Controls.Add(Me.gpnRemoteServer)
        resources.ApplyResources(Me.tcpFTPBasic, "tcpFTPBasic")
        Me.tcpFTPBasic.Name = "tcpFTPBasic"
        Me.tcpFTPBasic.Style.BackColor1.Color = System.Drawing.SystemColors.Control
        Me.tcpFTPBasic.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.tcpFTPBasic.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.tcpFTPBasic.Style.GradientAngle = 90
        Me.tcpFTPBasic.TabItem = Me.tbiFTPBasic
        Me.tcpFTPBasic.ThemeAware = True
        '
        'gpnRemoteServer
        '
        Me.gpnRemoteServer.BackColor = System.Drawing.Color.White
        Me.gpnRemoteServer.CanvasColor = System.Drawing.SystemColors.Control
        Me.gpnRemoteServer.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnRemoteServer.Controls.Add(Me.gpnFTPSettings)
        Me.gpnRemoteServer.Controls.Add(Me.gpnFTPSites)
        Me.gpnRemoteServer.DrawTitleBox = False
        resources.ApplyResources(Me.gpnRemoteServer, "gpnRemoteServer")
        Me.gpnRemoteServer.Name = "gpnRemoteServer"
        Me.gpnRemoteServer.Style.BackColor = System.Drawing.Color.White
        Me.gpnRemoteServer.Style.BackColor2 = System.Drawing.Color.White
        Me.gpnRemoteServer.Style.BackColorGradientAngle = 90
        Me.gpnRemoteServer.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnRemoteServer.Style.BorderBottomWidth = 1
        Me.gpnRemoteServer.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnRemoteServer.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnRemoteServer.Style.BorderLeftWidth = 1
        Me.gpnRemoteServer.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnRemoteServer.Style.BorderRightWidth = 1
        Me.gpnRemoteServer.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnRemoteServer.Style.BorderTopWidth = 1
        Me.gpnRemoteServer.Style.Class = ""
        Me.gpnRemoteServer.Style.CornerDiameter = 4
        Me.gpnRemoteServer.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnRemoteServer.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnRemoteServer.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        Me.gpnRemoteServer.StyleMouseDown.Class = ""
        Me.gpnRemoteServer.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnRemoteServer.StyleMouseOver.Class = ""
        Me.gpnRemoteServer.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'gpnFTPSettings
        '
        Me.gpnFTPSettings.BackColor = System.Drawing.Color.White
        Me.gpnFTPSettings.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnFTPSettings.Controls.Add(Me.cmdFTPTest)
        Me.gpnFTPSettings.Controls.Add(Me.lblServerAddress)
        Me.gpnFTPSettings.Controls.Add(Me.lblTargetDirectory)
        Me.gpnFTPSettings.Controls.Add(Me.lblUsername)
        Me.gpnFTPSettings.Controls.Add(Me.txtUsername)
        Me.gpnFTPSettings.Controls.Add(Me.cboTransferType)
        Me.gpnFTPSettings.Controls.Add(Me.txtPassword)
        Me.gpnFTPSettings.Controls.Add(Me.lblPassword)
        Me.gpnFTPSettings.Controls.Add(Me.txtServerAddress)
        Me.gpnFTPSettings.Controls.Add(Me.cboFileExistsAction)
        Me.gpnFTPSettings.Controls.Add(Me.txtTargetDirectory)
        Me.gpnFTPSettings.Controls.Add(Me.lblTransferType)
        Me.gpnFTPSettings.Controls.Add(Me.lblFileExistsAction)
        Me.gpnFTPSettings.Controls.Add(Me.lblFTPInstructions)
        Me.gpnFTPSettings.DrawTitleBox = False
        resources.ApplyResources(Me.gpnFTPSettings, "gpnFTPSettings")
        Me.gpnFTPSettings.Name = "gpnFTPSettings"
        Me.gpnFTPSettings.Style.BackColor = System.Drawing.Color.White
        Me.gpnFTPSettings.Style.BackColor2 = System.Drawing.Color.White
        Me.gpnFTPSettings.Style.BackColorGradientAngle = 90
        Me.gpnFTPSettings.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnFTPSettings.Style.Class = ""
        Me.gpnFTPSettings.Style.CornerDiameter = 0
        Me.gpnFTPSettings.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnFTPSettings.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnFTPSettings.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        Me.gpnFTPSettings.StyleMouseDown.Class = ""
        Me.gpnFTPSettings.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnFTPSettings.StyleMouseOver.Class = ""
        Me.gpnFTPSettings.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'cmdFTPTest
        '
        Me.cmdFTPTest.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdFTPTest.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdFTPTest, "cmdFTPTest")
        Me.cmdFTPTest.Name = "cmdFTPTest"
        Me.cmdFTPTest.ThemeAware = True
        '
        'lblServerAddress
        '
        resources.ApplyResources(Me.lblServerAddress, "lblServerAddress")
        Me.lblServerAddress.BackColor = System.Drawing.Color.Transparent
        Me.lblServerAddress.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblServerAddress.Name = "lblServerAddress"
        '
        'lblTargetDirectory
        '
        resources.ApplyResources(Me.lblTargetDirectory, "lblTargetDirectory")
        Me.lblTargetDirectory.BackColor = System.Drawing.Color.Transparent
        Me.lblTargetDirectory.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblTargetDirectory.Name = "lblTargetDirectory"
        '
        'lblUsername
        '
        resources.ApplyResources(Me.lblUsername, "lblUsername")
        Me.lblUsername.BackColor = System.Drawing.Color.Transparent
        Me.lblUsername.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblUsername.Name = "lblUsername"
        '
        'txtUsername
        '
        Me.txtUsername.Border.Class = "TextBoxBorder"
        Me.txtUsername.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtUsername, "txtUsername")
        Me.txtUsername.Name = "txtUsername"
        '
        'cboTransferType
        '
        Me.cboTransferType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboTransferType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTransferType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboTransferType.FormattingEnabled = True
        resources.ApplyResources(Me.cboTransferType, "cboTransferType")
        Me.cboTransferType.Name = "cboTransferType"
        '
        'txtPassword
        '
        Me.txtPassword.Border.Class = "TextBoxBorder"
        Me.txtPassword.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblPassword.Name = "lblPassword"
        '
        'txtServerAddress
        '
        Me.txtServerAddress.Border.Class = "TextBoxBorder"
        Me.txtServerAddress.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtServerAddress, "txtServerAddress")
        Me.txtServerAddress.Name = "txtServerAddress"
        '
        'cboFileExistsAction
        '
        Me.cboFileExistsAction.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboFileExistsAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cboFileExistsAction, "cboFileExistsAction")
        Me.cboFileExistsAction.Name = "cboFileExistsAction"
        '
        'txtTargetDirectory
        '
        Me.txtTargetDirectory.Border.Class = "TextBoxBorder"
        Me.txtTargetDirectory.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtTargetDirectory, "txtTargetDirectory")
        Me.txtTargetDirectory.Name = "txtTargetDirectory"
        '
        'lblTransferType
        '
        resources.ApplyResources(Me.lblTransferType, "lblTransferType")
        Me.lblTransferType.BackColor = System.Drawing.Color.Transparent
        Me.lblTransferType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblTransferType.Name = "lblTransferType"
        '
        'lblFileExistsAction
        '
        resources.ApplyResources(Me.lblFileExistsAction, "lblFileExistsAction")
        Me.lblFileExistsAction.BackColor = System.Drawing.Color.Transparent
        Me.lblFileExistsAction.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFileExistsAction.Name = "lblFileExistsAction"
        '
        'lblFTPInstructions
        '
        Me.lblFTPInstructions.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblFTPInstructions, "lblFTPInstructions")
        Me.lblFTPInstructions.Name = "lblFTPInstructions"
        '
        'gpnFTPSites
        '
        Me.gpnFTPSites.BackColor = System.Drawing.Color.White
        Me.gpnFTPSites.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnFTPSites.Controls.Add(Me.Label1)
        Me.gpnFTPSites.Controls.Add(Me.cboFTPSites)
        Me.gpnFTPSites.Controls.Add(Me.cmdDeleteSite)
        Me.gpnFTPSites.Controls.Add(Me.cmdSaveSite)
        Me.gpnFTPSites.DrawTitleBox = False
        resources.ApplyResources(Me.gpnFTPSites, "gpnFTPSites")
        Me.gpnFTPSites.Name = "gpnFTPSites"
        Me.gpnFTPSites.Style.BackColor = System.Drawing.Color.White
        Me.gpnFTPSites.Style.BackColor2 = System.Drawing.Color.White
        Me.gpnFTPSites.Style.BackColorGradientAngle = 90
        Me.gpnFTPSites.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnFTPSites.Style.BorderBottomWidth = 1
        Me.gpnFTPSites.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnFTPSites.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnFTPSites.Style.BorderLeftWidth = 1
        Me.gpnFTPSites.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnFTPSites.Style.BorderRightWidth = 1
        Me.gpnFTPSites.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnFTPSites.Style.BorderTopWidth = 1
        Me.gpnFTPSites.Style.Class = ""
        Me.gpnFTPSites.Style.CornerDiameter = 4
        Me.gpnFTPSites.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnFTPSites.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnFTPSites.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        Me.gpnFTPSites.StyleMouseDown.Class = ""
        Me.gpnFTPSites.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnFTPSites.StyleMouseOver.Class = ""
        Me.gpnFTPSites.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Name = "Label1"
        '
        'cboFTPSites
        '
        Me.cboFTPSites.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboFTPSites.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cboFTPSites, "cboFTPSites")
        Me.cboFTPSites.Name = "cboFTPSites"
        '
        'cmdDeleteSite
        '
        Me.cmdDeleteSite.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdDeleteSite.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdDeleteSite, "cmdDeleteSite")
        Me.cmdDeleteSite.Name = "cmdDeleteSite"
        Me.cmdDeleteSite.ThemeAware = True
        '
        'cmdSaveSite
        '
        Me.cmdSaveSite.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdSaveSite.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdSaveSite, "cmdSaveSite")
        Me.cmdSaveSite.Name = "cmdSaveSite"
        Me.cmdSaveSite.ThemeAware = True
        '
        'tbiFTPBasic
        '
        Me.tbiFTPBasic.AttachedControl = Me.tcpFTPBasic
        Me.tbiFTPBasic.Name = "tbiFTPBasic"
        resources.ApplyResources(Me.tbiFTPBasic, "tbiFTPBasic")
        '
        'tcpFTPAdvanced
        '
        Me.tcpFTPAdvanced.Controls.Add(Me.gpnFileLockTimeout)
        Me.tcpFTPAdvanced.Controls.Add(Me.gpnMaxFileSize)
        resources.ApplyResources(Me.tcpFTPAdvanced, "tcpFTPAdvanced")
        Me.tcpFTPAdvanced.Name = "tcpFTPAdvanced"
        Me.tcpFTPAdvanced.Style.BackColor1.Color = System.Drawing.SystemColors.Control
        Me.tcpFTPAdvanced.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.tcpFTPAdvanced.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.tcpFTPAdvanced.Style.GradientAngle = 90
        Me.tcpFTPAdvanced.TabItem = Me.tbiFTPAdvanced
        Me.tcpFTPAdvanced.ThemeAware = True
        '
        'gpnFileLockTimeout
        '
        Me.gpnFileLockTimeout.BackColor = System.Drawing.Color.Transparent
        Me.gpnFileLockTimeout.CanvasColor = System.Drawing.SystemColors.Control
        Me.gpnFileLockTimeout.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnFileLockTimeout.Controls.Add(Me.lblSeconds)
        Me.gpnFileLockTimeout.Controls.Add(Me.lblFileLockTimeOut)
        Me.gpnFileLockTimeout.Controls.Add(Me.lblFileLockTimeOutDescription)
        Me.gpnFileLockTimeout.Controls.Add(Me.updFileLockTimeout)
        Me.gpnFileLockTimeout.DrawTitleBox = False
        resources.ApplyResources(Me.gpnFileLockTimeout, "gpnFileLockTimeout")
        Me.gpnFileLockTimeout.Name = "gpnFileLockTimeout"
        Me.gpnFileLockTimeout.Style.BackColor = System.Drawing.Color.White
        Me.gpnFileLockTimeout.Style.BackColor2 = System.Drawing.Color.White
        Me.gpnFileLockTimeout.Style.BackColorGradientAngle = 90
        Me.gpnFileLockTimeout.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnFileLockTimeout.Style.BorderBottomWidth = 1
        Me.gpnFileLockTimeout.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnFileLockTimeout.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnFileLockTimeout.Style.BorderLeftWidth = 1
        Me.gpnFileLockTimeout.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnFileLockTimeout.Style.BorderRightWidth = 1
        Me.gpnFileLockTimeout.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnFileLockTimeout.Style.BorderTopWidth = 1
        Me.gpnFileLockTimeout.Style.Class = ""
        Me.gpnFileLockTimeout.Style.CornerDiameter = 4
        Me.gpnFileLockTimeout.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnFileLockTimeout.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnFileLockTimeout.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        Me.gpnFileLockTimeout.StyleMouseDown.Class = ""
        Me.gpnFileLockTimeout.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnFileLockTimeout.StyleMouseOver.Class = ""
        Me.gpnFileLockTimeout.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'lblSeconds
        '
        resources.ApplyResources(Me.lblSeconds, "lblSeconds")
        Me.lblSeconds.BackColor = System.Drawing.Color.Transparent
        Me.lblSeconds.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblSeconds.Name = "lblSeconds"
        '
        'lblFileLockTimeOut
        '
        resources.ApplyResources(Me.lblFileLockTimeOut, "lblFileLockTimeOut")
        Me.lblFileLockTimeOut.BackColor = System.Drawing.Color.Transparent
        Me.lblFileLockTimeOut.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFileLockTimeOut.Name = "lblFileLockTimeOut"
        '
        'lblFileLockTimeOutDescription
        '
        Me.lblFileLockTimeOutDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblFileLockTimeOutDescription.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.lblFileLockTimeOutDescription, "lblFileLockTimeOutDescription")
        Me.lblFileLockTimeOutDescription.Name = "lblFileLockTimeOutDescription"
        '
        'updFileLockTimeout
        '
        Me.updFileLockTimeout.AllowEmptyState = False
        Me.updFileLockTimeout.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.updFileLockTimeout.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.updFileLockTimeout.DisplayFormat = "###"
        Me.updFileLockTimeout.Increment = 1.0R
        resources.ApplyResources(Me.updFileLockTimeout, "updFileLockTimeout")
        Me.updFileLockTimeout.MaxValue = 600.0R
        Me.updFileLockTimeout.MinValue = 1.0R
        Me.updFileLockTimeout.Name = "updFileLockTimeout"
        Me.updFileLockTimeout.ShowUpDown = True
        Me.updFileLockTimeout.Value = 30
        '
        'gpnMaxFileSize
        '
        Me.gpnMaxFileSize.BackColor = System.Drawing.Color.Transparent
        Me.gpnMaxFileSize.CanvasColor = System.Drawing.SystemColors.Control
        Me.gpnMaxFileSize.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.gpnMaxFileSize.Controls.Add(Me.chkUseMaxFileSize)
        Me.gpnMaxFileSize.Controls.Add(Me.lblMegabytes)
        Me.gpnMaxFileSize.Controls.Add(Me.lblMaxSizeDescription)
        Me.gpnMaxFileSize.Controls.Add(Me.updMaxFileSize)
        Me.gpnMaxFileSize.DrawTitleBox = False
        resources.ApplyResources(Me.gpnMaxFileSize, "gpnMaxFileSize")
        Me.gpnMaxFileSize.Name = "gpnMaxFileSize"
        Me.gpnMaxFileSize.Style.BackColor = System.Drawing.Color.White
        Me.gpnMaxFileSize.Style.BackColor2 = System.Drawing.Color.White
        Me.gpnMaxFileSize.Style.BackColorGradientAngle = 90
        Me.gpnMaxFileSize.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnMaxFileSize.Style.BorderBottomWidth = 1
        Me.gpnMaxFileSize.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.gpnMaxFileSize.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnMaxFileSize.Style.BorderLeftWidth = 1
        Me.gpnMaxFileSize.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnMaxFileSize.Style.BorderRightWidth = 1
        Me.gpnMaxFileSize.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.gpnMaxFileSize.Style.BorderTopWidth = 1
        Me.gpnMaxFileSize.Style.Class = ""
        Me.gpnMaxFileSize.Style.CornerDiameter = 4
        Me.gpnMaxFileSize.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnMaxFileSize.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.gpnMaxFileSize.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        Me.gpnMaxFileSize.StyleMouseDown.Class = ""
        Me.gpnMaxFileSize.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.gpnMaxFileSize.StyleMouseOver.Class = ""
        Me.gpnMaxFileSize.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'chkUseMaxFileSize
        '
        resources.ApplyResources(Me.chkUseMaxFileSize, "chkUseMaxFileSize")
        Me.chkUseMaxFileSize.BackColor = System.Drawing.Color.Transparent
        Me.chkUseMaxFileSize.Name = "chkUseMaxFileSize"
        Me.chkUseMaxFileSize.UseVisualStyleBackColor = False
        '
        'lblMegabytes
        '
        resources.ApplyResources(Me.lblMegabytes, "lblMegabytes")
        Me.lblMegabytes.BackColor = System.Drawing.Color.Transparent
        Me.lblMegabytes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblMegabytes.Name = "lblMegabytes"
        '
        'lblMaxSizeDescription
        '
        Me.lblMaxSizeDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblMaxSizeDescription.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.lblMaxSizeDescription, "lblMaxSizeDescription")
        Me.lblMaxSizeDescription.Name = "lblMaxSizeDescription"
        '
        'updMaxFileSize
        '
        Me.updMaxFileSize.AllowEmptyState = False
        Me.updMaxFileSize.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.updMaxFileSize.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.updMaxFileSize.DisplayFormat = "####"
        resources.ApplyResources(Me.updMaxFileSize, "updMaxFileSize")
        Me.updMaxFileSize.Increment = 1.0R
        Me.updMaxFileSize.MaxValue = 9999.0R
        Me.updMaxFileSize.MinValue = 1.0R
        Me.updMaxFileSize.Name = "updMaxFileSize"
        Me.updMaxFileSize.ShowUpDown = True
        Me.updMaxFileSize.Value = 50
        '
        'tbiFTPAdvanced
        '
        Me.tbiFTPAdvanced.AttachedControl = Me.tcpFTPAdvanced
        Me.tbiFTPAdvanced.Name = "tbiFTPAdvanced"
        resources.ApplyResources(Me.tbiFTPAdvanced, "tbiFTPAdvanced")
        '
        'tbpEmail
        '
        Me.tbpEmail.BackColor = System.Drawing.SystemColors.Control
        Me.tbpEmail.Controls.Add(Me.tabEmail)
        resources.ApplyResources(Me.tbpEmail, "tbpEmail")
        Me.tbpEmail.Name = "tbpEmail"
        '
        'tabEmail
        '
        Me.tabEmail.CanReorderTabs = False
        Me.tabEmail.ColorScheme.TabBackground = System.Drawing.Color.Transparent
        Me.tabEmail.ColorScheme.TabBackground2 = System.Drawing.Color.Transparent
        Me.tabEmail.Controls.Add(Me.tcpEmailMessage)
        Me.tabEmail.Controls.Add(Me.tcpSMTPSettings)
        resources.ApplyResources(Me.tabEmail, "tabEmail")
        Me.tabEmail.Name = "tabEmail"
        Me.tabEmail.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tabEmail.SelectedTabIndex = 0
        Me.tabEmail.Style = DevComponents.DotNetBar.eTabStripStyle.Flat
        Me.tabEmail.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox
        Me.tabEmail.Tabs.Add(Me.tbiEmailMessage)
        Me.tabEmail.Tabs.Add(Me.tbiSMTPSettings)
        Me.tabEmail.ThemeAware = True
        '
        'tcpEmailMessage
        '
        Me.tcpEmailMessage.CanvasColor = System.Drawing.Color.Transparent
        Me.tcpEmailMessage.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.tcpEmailMessage.Controls.Add(Me.TableLayoutPanel1)
        resources.ApplyResources(Me.tcpEmailMessage, "tcpEmailMessage")
        Me.tcpEmailMessage.Name = "tcpEmailMessage"
        Me.tcpEmailMessage.Style.BackColor1.Color = System.Drawing.SystemColors.Control
        Me.tcpEmailMessage.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.tcpEmailMessage.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.tcpEmailMessage.Style.GradientAngle = 90
        Me.tcpEmailMessage.TabItem = Me.tbiEmailMessage
        Me.tcpEmailMessage.ThemeAware = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.lblTo, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.rteBody, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtTo, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblAttachments, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblFrom, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSubject, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtFrom, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSubject, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtAttachments, 1, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'lblTo
        '
        resources.ApplyResources(Me.lblTo, "lblTo")
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Name = "lblTo"
        '
        'rteBody
        '
        Me.rteBody.Borders = DevComponents.DotNetBar.eBorderSide.Left
        Me.TableLayoutPanel1.SetColumnSpan(Me.rteBody, 2)
        Me.rteBody.Cursor = System.Windows.Forms.Cursors.Default
        Me.rteBody.DefaultRTFFont = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rteBody.DetectUrls = True
        resources.ApplyResources(Me.rteBody, "rteBody")
        Me.rteBody.EnableRichTextToolbar = True
        Me.rteBody.HeaderFont = Nothing
        Me.rteBody.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.rteBody.HeaderText = "Message Text Editor"
        Me.rteBody.HeaderTextAlignment = System.Drawing.StringAlignment.Near
        Me.rteBody.HeaderVisible = False
        Me.rteBody.InnerBorder = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.rteBody.Multiline = True
        Me.rteBody.Name = "rteBody"
        Me.rteBody.ReadOnly = False
        Me.rteBody.TopBorderVisible = True
        Me.rteBody.TransparentColor = System.Drawing.Color.Empty
        Me.rteBody.WatermarkFont = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rteBody.WatermarkText = "Enter your message text here."
        Me.rteBody.WatermarkVisible = True
        Me.rteBody.WrappableToolbar = True
        '
        'txtAttachments
        '
        resources.ApplyResources(Me.txtAttachments, "txtAttachments")
        Me.txtAttachments.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtAttachments.Border.Class = "TextBoxBorder"
        Me.txtAttachments.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtAttachments.Name = "txtAttachments"
        Me.txtAttachments.ReadOnly = True
        '
        'txtTo
        '
        resources.ApplyResources(Me.txtTo, "txtTo")
        Me.txtTo.Border.Class = "TextBoxBorder"
        Me.txtTo.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtTo.Name = "txtTo"
        '
        'lblAttachments
        '
        resources.ApplyResources(Me.lblAttachments, "lblAttachments")
        Me.lblAttachments.BackColor = System.Drawing.Color.Transparent
        Me.lblAttachments.Name = "lblAttachments"
        '
        'lblFrom
        '
        resources.ApplyResources(Me.lblFrom, "lblFrom")
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Name = "lblFrom"
        '
        'txtSubject
        '
        resources.ApplyResources(Me.txtSubject, "txtSubject")
        Me.txtSubject.Border.Class = "TextBoxBorder"
        Me.txtSubject.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtSubject.Name = "txtSubject"
        '
        'txtFrom
        '
        resources.ApplyResources(Me.txtFrom, "txtFrom")
        Me.txtFrom.Border.Class = "TextBoxBorder"
        Me.txtFrom.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtFrom.Name = "txtFrom"
        '
        'lblSubject
        '
        resources.ApplyResources(Me.lblSubject, "lblSubject")
        Me.lblSubject.BackColor = System.Drawing.Color.Transparent
        Me.lblSubject.Name = "lblSubject"
        '
        'tbiEmailMessage
        '
        Me.tbiEmailMessage.AttachedControl = Me.tcpEmailMessage
        Me.tbiEmailMessage.Name = "tbiEmailMessage"
        resources.ApplyResources(Me.tbiEmailMessage, "tbiEmailMessage")
        '
        'tcpSMTPSettings
        '
        Me.tcpSMTPSettings.Controls.Add(Me.grpSMTPServer)
        resources.ApplyResources(Me.tcpSMTPSettings, "tcpSMTPSettings")
        Me.tcpSMTPSettings.Name = "tcpSMTPSettings"
        Me.tcpSMTPSettings.Style.BackColor1.Color = System.Drawing.SystemColors.Control
        Me.tcpSMTPSettings.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.tcpSMTPSettings.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.tcpSMTPSettings.Style.GradientAngle = 90
        Me.tcpSMTPSettings.TabItem = Me.tbiSMTPSettings
        Me.tcpSMTPSettings.ThemeAware = True
        '
        'grpSMTPServer
        '
        Me.grpSMTPServer.BackColor = System.Drawing.Color.White
        Me.grpSMTPServer.CanvasColor = System.Drawing.SystemColors.Control
        Me.grpSMTPServer.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.grpSMTPServer.Controls.Add(Me.chkDefaultCredentials)
        Me.grpSMTPServer.Controls.Add(Me.lblMilliseconds)
        Me.grpSMTPServer.Controls.Add(Me.chkEnableSSL)
        Me.grpSMTPServer.Controls.Add(Me.updSMTPPort)
        Me.grpSMTPServer.Controls.Add(Me.lblThrottleRate)
        Me.grpSMTPServer.Controls.Add(Me.updThrottle)
        Me.grpSMTPServer.Controls.Add(Me.lblEmailInstructions)
        Me.grpSMTPServer.Controls.Add(Me.lblCredsPic)
        Me.grpSMTPServer.Controls.Add(Me.txtSMTPServer)
        Me.grpSMTPServer.Controls.Add(Me.lblSMTPServer)
        Me.grpSMTPServer.Controls.Add(Me.lblSMTPServerPort)
        Me.grpSMTPServer.Controls.Add(Me.lblSMTPPassword)
        Me.grpSMTPServer.Controls.Add(Me.txtSMTPUsername)
        Me.grpSMTPServer.Controls.Add(Me.lblSMTPUsername)
        Me.grpSMTPServer.Controls.Add(Me.txtSMTPPassword)
        Me.grpSMTPServer.DrawTitleBox = False
        resources.ApplyResources(Me.grpSMTPServer, "grpSMTPServer")
        Me.grpSMTPServer.Name = "grpSMTPServer"
        Me.grpSMTPServer.Style.BackColor = System.Drawing.Color.White
        Me.grpSMTPServer.Style.BackColor2 = System.Drawing.Color.White
        Me.grpSMTPServer.Style.BackColorGradientAngle = 90
        Me.grpSMTPServer.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.grpSMTPServer.Style.BorderBottomWidth = 1
        Me.grpSMTPServer.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.grpSMTPServer.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.grpSMTPServer.Style.BorderLeftWidth = 1
        Me.grpSMTPServer.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.grpSMTPServer.Style.BorderRightWidth = 1
        Me.grpSMTPServer.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.grpSMTPServer.Style.BorderTopWidth = 1
        Me.grpSMTPServer.Style.Class = ""
        Me.grpSMTPServer.Style.CornerDiameter = 4
        Me.grpSMTPServer.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.grpSMTPServer.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.grpSMTPServer.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        Me.grpSMTPServer.StyleMouseDown.Class = ""
        Me.grpSMTPServer.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.grpSMTPServer.StyleMouseOver.Class = ""
        Me.grpSMTPServer.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'chkDefaultCredentials
        '
        resources.ApplyResources(Me.chkDefaultCredentials, "chkDefaultCredentials")
        Me.chkDefaultCredentials.BackColor = System.Drawing.Color.Transparent
        Me.chkDefaultCredentials.Name = "chkDefaultCredentials"
        Me.chkDefaultCredentials.UseVisualStyleBackColor = False
        '
        'lblMilliseconds
        '
        resources.ApplyResources(Me.lblMilliseconds, "lblMilliseconds")
        Me.lblMilliseconds.BackColor = System.Drawing.Color.Transparent
        Me.lblMilliseconds.Name = "lblMilliseconds"
        '
        'chkEnableSSL
        '
        resources.ApplyResources(Me.chkEnableSSL, "chkEnableSSL")
        Me.chkEnableSSL.BackColor = System.Drawing.Color.Transparent
        Me.chkEnableSSL.Name = "chkEnableSSL"
        Me.chkEnableSSL.UseVisualStyleBackColor = False
        '
        'updSMTPPort
        '
        Me.updSMTPPort.AllowEmptyState = False
        Me.updSMTPPort.AutoOverwrite = True
        Me.updSMTPPort.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.updSMTPPort.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.updSMTPPort.InputHorizontalAlignment = DevComponents.Editors.eHorizontalAlignment.Near
        resources.ApplyResources(Me.updSMTPPort, "updSMTPPort")
        Me.updSMTPPort.MaxValue = 999999
        Me.updSMTPPort.MinValue = 1
        Me.updSMTPPort.Name = "updSMTPPort"
        Me.updSMTPPort.ShowUpDown = True
        Me.updSMTPPort.Value = 25
        '
        'lblThrottleRate
        '
        resources.ApplyResources(Me.lblThrottleRate, "lblThrottleRate")
        Me.lblThrottleRate.BackColor = System.Drawing.Color.Transparent
        Me.lblThrottleRate.Name = "lblThrottleRate"
        '
        'updThrottle
        '
        Me.updThrottle.AllowEmptyState = False
        Me.updThrottle.AutoOverwrite = True
        Me.updThrottle.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.updThrottle.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.updThrottle.InputHorizontalAlignment = DevComponents.Editors.eHorizontalAlignment.Near
        resources.ApplyResources(Me.updThrottle, "updThrottle")
        Me.updThrottle.MaxValue = 3600000
        Me.updThrottle.MinValue = 0
        Me.updThrottle.Name = "updThrottle"
        Me.updThrottle.ShowUpDown = True
        Me.updThrottle.Value = 500
        '
        'lblEmailInstructions
        '
        resources.ApplyResources(Me.lblEmailInstructions, "lblEmailInstructions")
        Me.lblEmailInstructions.BackColor = System.Drawing.Color.Transparent
        Me.lblEmailInstructions.Name = "lblEmailInstructions"
        '
        'lblCredsPic
        '
        Me.lblCredsPic.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblCredsPic, "lblCredsPic")
        Me.lblCredsPic.Name = "lblCredsPic"
        '
        'txtSMTPServer
        '
        Me.txtSMTPServer.Border.Class = "TextBoxBorder"
        Me.txtSMTPServer.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtSMTPServer, "txtSMTPServer")
        Me.txtSMTPServer.Name = "txtSMTPServer"
        Me.txtSMTPServer.WatermarkFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblSMTPServer
        '
        resources.ApplyResources(Me.lblSMTPServer, "lblSMTPServer")
        Me.lblSMTPServer.BackColor = System.Drawing.Color.Transparent
        Me.lblSMTPServer.Name = "lblSMTPServer"
        '
        'lblSMTPServerPort
        '
        resources.ApplyResources(Me.lblSMTPServerPort, "lblSMTPServerPort")
        Me.lblSMTPServerPort.BackColor = System.Drawing.Color.Transparent
        Me.lblSMTPServerPort.Name = "lblSMTPServerPort"
        '
        'lblSMTPPassword
        '
        resources.ApplyResources(Me.lblSMTPPassword, "lblSMTPPassword")
        Me.lblSMTPPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblSMTPPassword.Name = "lblSMTPPassword"
        '
        'txtSMTPUsername
        '
        Me.txtSMTPUsername.Border.Class = "TextBoxBorder"
        Me.txtSMTPUsername.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtSMTPUsername, "txtSMTPUsername")
        Me.txtSMTPUsername.Name = "txtSMTPUsername"
        '
        'lblSMTPUsername
        '
        resources.ApplyResources(Me.lblSMTPUsername, "lblSMTPUsername")
        Me.lblSMTPUsername.BackColor = System.Drawing.Color.Transparent
        Me.lblSMTPUsername.Name = "lblSMTPUsername"
        '
        'txtSMTPPassword
        '
        Me.txtSMTPPassword.Border.Class = "TextBoxBorder"
        Me.txtSMTPPassword.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        resources.ApplyResources(Me.txtSMTPPassword, "txtSMTPPassword")
        Me.txtSMTPPassword.Name = "txtSMTPPassword"
        Me.txtSMTPPassword.UseSystemPasswordChar = True
        '
        'tbiSMTPSettings
        '
        Me.tbiSMTPSettings.AttachedControl = Me.tcpSMTPSettings
        Me.tbiSMTPSettings.Name = "tbiSMTPSettings"
        resources.ApplyResources(Me.tbiSMTPSettings, "tbiSMTPSettings")
        '
        'cmdFinish
        '
        Me.cmdFinish.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.cmdFinish.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        resources.ApplyResources(Me.cmdFinish, "cmdFinish")
        Me.cmdFinish.Name = "cmdFinish"
        Me.cmdFinish.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.biSave, Me.biExecute, Me.biSaveAndExecute})
        Me.cmdFinish.ThemeAware = True
        '
        'biSave
        '
        Me.biSave.Name = "biSave"
        resources.ApplyResources(Me.biSave, "biSave")
        Me.biSave.ThemeAware = True
        '
        'biExecute
        '
        Me.biExecute.Name = "biExecute"
        resources.ApplyResources(Me.biExecute, "biExecute")
        Me.biExecute.ThemeAware = True
        '
        'biSaveAndExecute
        '
        Me.biSaveAndExecute.Name = "biSaveAndExecute"
        resources.ApplyResources(Me.biSaveAndExecute, "biSaveAndExecute")
        Me.biSaveAndExecute.ThemeAware = True
        '
        'frmSendWizard
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabWizard)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdFinish)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSendWizard"
        Me.ShowInTaskbar = False
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.tabWizard.ResumeLayout(False)
        Me.tbpFiles.ResumeLayout(False)
        Me.gpbLoad.ResumeLayout(False)
        Me.gpbSendFiles.ResumeLayout(False)
        Me.gpbSendFiles.PerformLayout()
        Me.gpbPattern.ResumeLayout(False)
        Me.gpbPattern.PerformLayout()
        Me.tbpTypes.ResumeLayout(False)
        Me.tbpTypes.PerformLayout()
        Me.gpbSendTypes.ResumeLayout(False)
        Me.gpbSendTypes.PerformLayout()
        Me.gpbZipCompress.ResumeLayout(False)
        Me.gpbZipCompress.PerformLayout()
        Me.gpbEncrypt.ResumeLayout(False)
        Me.gpbEncrypt.PerformLayout()
        Me.gpbSingleZip.ResumeLayout(False)
        Me.gpbSingleZip.PerformLayout()
        Me.tbpFTP.ResumeLayout(False)
        CType(Me.tabFTP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabFTP.ResumeLayout(False)
        Me.tcpFTPBasic.ResumeLayout(False)
        Me.gpnRemoteServer.ResumeLayout(False)
        Me.gpnFTPSettings.ResumeLayout(False)
        Me.gpnFTPSettings.PerformLayout()
        Me.gpnFTPSites.ResumeLayout(False)
        Me.gpnFTPSites.PerformLayout()
        Me.tcpFTPAdvanced.ResumeLayout(False)
        Me.gpnFileLockTimeout.ResumeLayout(False)
        Me.gpnFileLockTimeout.PerformLayout()
        CType(Me.updFileLockTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpnMaxFileSize.ResumeLayout(False)
        Me.gpnMaxFileSize.PerformLayout()
        CType(Me.updMaxFileSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpEmail.ResumeLayout(False)
        CType(Me.tabEmail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabEmail.ResumeLayout(False)
        Me.tcpEmailMessage.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.tcpSMTPSettings.ResumeLayout(False)
        Me.grpSMTPServer.ResumeLayout(False)
        Me.grpSMTPServer.PerformLayout()
        CType(Me.updSMTPPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updThrottle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
