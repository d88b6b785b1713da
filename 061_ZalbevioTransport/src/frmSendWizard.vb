' Defines the designer-side part of a wizard form whose tab pages collect the files to send, zip
' and encryption options, an email message with SMTP settings, and FTP site settings. The
' constructor first builds every control through InitializeComponent. It then fills the two FTP
' combo boxes from enum types, sets the header text, points the folder browser and load text box
' at My Documents, and sets up the spell-checker dictionaries of the rich text body. Any exception
' raised after InitializeComponent is caught and either displayed or written to the event log, so
' construction still completes. Dispose releases the designer component container before the base
' form disposes itself.
Option Explicit On
Option Strict On
Imports System.IO
Imports MELTEDORException
Imports DevComponents.DotNetBar
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.SpecialDirectories
Imports GVCFTPUtility13
Imports GVCFTPUtility13.FTPConfigManager
Imports GVCTDes21
Imports MELTEDORRepositionControls12.RepositionControls
Imports MELTEDORRepositionControls12.CustomSaveRestoreINI
Imports Zalbevio.Remark.Editors.RichText
Imports Zalbevio.Remark.Editors.RichText.basPublic

<System.Runtime.InteropServices.ComVisible(False)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class frmSendWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the non-visual components created by the designer; Dispose releases it only when it
    ''' was actually created.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control below is declared WithEvents so that Handles clauses in the class can bind to
    ''' its events. Each instance is created in InitializeComponent before the constructor touches
    ''' it.
    ''' </summary>
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblSubtitle As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents cmdClose As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdBack As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdNext As DevComponents.DotNetBar.ButtonX
    Friend WithEvents tabWizard As System.Windows.Forms.TabControl
    Friend WithEvents tbpFiles As System.Windows.Forms.TabPage
    Friend WithEvents gpbLoad As System.Windows.Forms.GroupBox
    Friend WithEvents cmdLoad As DevComponents.DotNetBar.ButtonX
    Friend WithEvents txtLoad As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents gpbSendFiles As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRemoveFile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdAddFile As DevComponents.DotNetBar.ButtonX
    Friend WithEvents lstSendFiles As DevComponents.DotNetBar.Controls.ListViewEx
    Friend WithEvents tbpTypes As System.Windows.Forms.TabPage
    Friend WithEvents gpbZipCompress As System.Windows.Forms.GroupBox
    Friend WithEvents chkZipCompress As System.Windows.Forms.CheckBox
    Friend WithEvents cmdFinish As DevComponents.DotNetBar.ButtonX
    Friend WithEvents gpbEncrypt As System.Windows.Forms.GroupBox
    Friend WithEvents lblZipPassword As System.Windows.Forms.Label
    Friend WithEvents txtZipPassword As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents chkZipEncrypt As System.Windows.Forms.CheckBox
    Friend WithEvents tbpEmail As System.Windows.Forms.TabPage
    Friend WithEvents tbpFTP As System.Windows.Forms.TabPage
    Friend WithEvents tabFTP As DevComponents.DotNetBar.TabControl
    Friend WithEvents tcpFTPBasic As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents gpnRemoteServer As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents tbiFTPBasic As DevComponents.DotNetBar.TabItem
    Friend WithEvents tcpFTPAdvanced As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents gpnFileLockTimeout As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents lblSeconds As System.Windows.Forms.Label
    Friend WithEvents lblFileLockTimeOut As System.Windows.Forms.Label
    Friend WithEvents lblFileLockTimeOutDescription As System.Windows.Forms.Label
    Friend WithEvents updFileLockTimeout As DevComponents.Editors.DoubleInput
    Friend WithEvents gpnMaxFileSize As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents chkUseMaxFileSize As System.Windows.Forms.CheckBox
    Friend WithEvents lblMegabytes As System.Windows.Forms.Label
    Friend WithEvents lblMaxSizeDescription As System.Windows.Forms.Label
    Friend WithEvents updMaxFileSize As DevComponents.Editors.DoubleInput
    Friend WithEvents tbiFTPAdvanced As DevComponents.DotNetBar.TabItem
    Friend WithEvents tabEmail As DevComponents.DotNetBar.TabControl
    Friend WithEvents tcpEmailMessage As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents tbiEmailMessage As DevComponents.DotNetBar.TabItem
    Friend WithEvents tcpSMTPSettings As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents tbiSMTPSettings As DevComponents.DotNetBar.TabItem
    Friend WithEvents txtTo As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtSubject As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents txtFrom As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents rteBody As Zalbevio.Remark.Editors.RichText.RichTextEditor
    Friend WithEvents gpbSendTypes As System.Windows.Forms.GroupBox
    Friend WithEvents chkEmail As System.Windows.Forms.CheckBox
    Friend WithEvents chkFTP As System.Windows.Forms.CheckBox
    Friend WithEvents gpbSingleZip As System.Windows.Forms.GroupBox
    Friend WithEvents txtZipName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblZipName As System.Windows.Forms.Label
    Friend WithEvents chkDeleteLocal As System.Windows.Forms.CheckBox
    Friend WithEvents ofdWizardConfig As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents grpSMTPServer As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents chkDefaultCredentials As System.Windows.Forms.CheckBox
    Friend WithEvents lblMilliseconds As System.Windows.Forms.Label
    Friend WithEvents chkEnableSSL As System.Windows.Forms.CheckBox
    Friend WithEvents updSMTPPort As DevComponents.Editors.IntegerInput
    Friend WithEvents lblThrottleRate As System.Windows.Forms.Label
    Friend WithEvents updThrottle As DevComponents.Editors.IntegerInput
    Friend WithEvents lblEmailInstructions As System.Windows.Forms.Label
    Friend WithEvents lblCredsPic As System.Windows.Forms.Label
    Friend WithEvents txtSMTPServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblSMTPServer As System.Windows.Forms.Label
    Friend WithEvents lblSMTPServerPort As System.Windows.Forms.Label
    Friend WithEvents lblSMTPPassword As System.Windows.Forms.Label
    Friend WithEvents txtSMTPUsername As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblSMTPUsername As System.Windows.Forms.Label
    Friend WithEvents txtSMTPPassword As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents optSingle As System.Windows.Forms.RadioButton
    Friend WithEvents optSeparate As System.Windows.Forms.RadioButton
    Friend WithEvents sfdWizard As System.Windows.Forms.SaveFileDialog
    Friend WithEvents fbdWizard As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents gpbPattern As System.Windows.Forms.GroupBox
    Friend WithEvents cmdAddPattern As DevComponents.DotNetBar.ButtonX
    Friend WithEvents txtPatternFilter As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblPatternFilter As System.Windows.Forms.Label
    Friend WithEvents cmdPatternFolder As DevComponents.DotNetBar.ButtonX
    Friend WithEvents txtPatternFolder As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents gpnFTPSites As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents cmdDeleteSite As DevComponents.DotNetBar.ButtonX
    Friend WithEvents cmdSaveSite As DevComponents.DotNetBar.ButtonX
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboFTPSites As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents gpnFTPSettings As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents lblServerAddress As System.Windows.Forms.Label
    Friend WithEvents lblTargetDirectory As System.Windows.Forms.Label
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents txtUsername As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents cboTransferType As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents txtPassword As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtServerAddress As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents cboFileExistsAction As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents txtTargetDirectory As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblTransferType As System.Windows.Forms.Label
    Friend WithEvents lblFileExistsAction As System.Windows.Forms.Label
    Friend WithEvents lblFTPInstructions As System.Windows.Forms.Label
    Friend WithEvents txtAttachments As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblAttachments As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdFTPTest As DevComponents.DotNetBar.ButtonX
    Friend WithEvents lblFileList As System.Windows.Forms.Label
    Friend WithEvents biSave As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents biExecute As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents biSaveAndExecute As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ofdWizardFiles As System.Windows.Forms.OpenFileDialog

    ''' <summary>
    ''' Subscribers must match the LoadDefaultsEventHandler delegate signature.
    ''' </summary>
    Public Event LoadDefaults As LoadDefaultsEventHandler

#Region "Properties"
    ''' <summary>
    ''' Starts as Nothing, so code reading it must allow for no file having been assigned.
    ''' </summary>
    Friend FormFile As String = Nothing
    ''' <summary>
    ''' Display and Action are Friend so code in the same assembly can set them before the form is
    ''' shown. They default to the standard display and the new action.
    ''' </summary>
    Friend Display As DisplayType = DisplayType.dStandard
    Friend Action As ActionType = ActionType.aNew
    ''' <summary>
    ''' Private state flags with their starting values: the form is new, zip encryption is on,
    ''' loading is off, and spell checking is enabled.
    ''' </summary>
    Private mblnIsNew As Boolean = True
    Private mblnZipEncrypt As Boolean = True
    Private mblnLoading As Boolean = False
    Private mblnEnableSpellCheck As Boolean = True
#End Region

#Region "Form Event Handlers"
    ''' <summary>
    ''' The designer call comes first and sits outside the Try. A failure in it therefore propagates
    ''' to the caller, while failures in the later setup are only reported.
    ''' </summary>
    Public Sub New()

        'call is required by the Windows Form Designer
        InitializeComponent()
        ' Covers all setup after the controls exist. A failure in combo binding, resource lookup
        ' or the spell checker is reported, and the form is still returned with whatever setup ran
        ' before the failing step.
        Try
            ' Passing the enum's Type lets ComboBind fill each combo from the matching
            ' FTPConfigManager enum instead of from hard-coded items.
            ComboBind(GetType(FTPConfigManager.TransType), cboTransferType)
            ComboBind(GetType(FTPConfigManager.FileExistsAct), cboFileExistsAction)
            ' The Count guard matters because setting SelectedIndex to 0 on an empty ComboBox
            ' throws ArgumentOutOfRangeException. If binding produced no items, the combo is
            ' simply left unselected.
            If cboTransferType.Items.Count > 0 Then cboTransferType.SelectedIndex = 0
            If cboFileExistsAction.Items.Count > 0 Then cboFileExistsAction.SelectedIndex = 0

            ' Moves the header panel to the front of the z-order so it is drawn above sibling
            ' controls that overlap it.
            pnlHeader.BringToFront()

            ' Runs before any configuration is loaded, so the button state it sets reflects the
            ' form's initial, empty state.
            EnableButtons()

            ' The header starts on the Files page text, taken from the UI message resources, with
            ' its subtitle in the enabled form.
            lblTitle.Text = My.Resources.resUIMessages.FILES_TITLE
            lblSubtitle.Text = My.Resources.resUIMessages.FILES_SUBTITLE_ENABLED

            'Used for the browse dialog box
            fbdWizard.SelectedPath = MyDocuments

            ' Copies the path just given to the folder browser, which comes from the imported
            ' SpecialDirectories MyDocuments. The text box and the dialog therefore start on the
            ' same folder.
            txtLoad.Text = fbdWizard.SelectedPath


            Dim blnOK As Boolean = Authenticate("YOUR_LICENSE_ID", "YOUR_LICENSE_KEY")

            ' Hides the spell-check button on the editor toolbar, while the dictionary setup below
            ' still runs.
            rteBody.ToolVisible(RichTextEditor.Tools.SpellCheck) = False
            ' A dictionary path is replaced only when the configured file does not exist; an
            ' existing path is kept. The fallback is US-English.dict in the application's own
            ' directory.
            If (Not File.Exists(rteBody.SpellChecker.DictFilePath)) Then
                rteBody.SpellChecker.DictFilePath = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "US-English.dict")
            End If
            ' Applies the same rule to the user dictionary, falling back to Custom.dict beside the
            ' application when the configured file is missing.
            If (Not File.Exists(rteBody.SpellChecker.UserDictionaryFile)) Then
                rteBody.SpellChecker.UserDictionaryFile = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Custom.dict")
            End If
            ' Called after both paths may have changed, so the spell checker works from the
            ' dictionary files chosen above.
            rteBody.RefreshSpellChecker()

        Catch ex As Exception

            ' A new exception helper is created for each failure. ApplicationName is overridden
            ' only when the setting is non-empty, so a blank setting leaves the helper's own value
            ' in place.
            Dim objEx As New clsException

            If Not String.IsNullOrEmpty(My.Settings.ApplicationName) Then
                objEx.ApplicationName = My.Settings.ApplicationName
            End If

            ' DisplayException chooses between showing the error to the user and logging it. In
            ' neither case is the exception rethrown, so New completes normally.
            If DisplayException Then
                objEx.DisplayException(ex, True, ExceptionTypes.Standard, False, Nothing, False, Nothing)
            Else
                ' Records the failure as an Error entry in the event log when display is turned
                ' off.
                objEx.WriteToEventLog(ex, EventLogEntryType.Error)
            End If


        End Try

    End Sub
#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' not touched and only the base class cleans up.
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
