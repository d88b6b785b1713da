' Wraps a RichTextBox in a user control with a DotNetBar formatting toolbar, a header label, a
' watermark overlay, a spell checker and a context menu, and exposes their settings as properties
' and their actions as events. Each formatting change (style toggle, font family, size or color)
' copies rtbMain.Rtf into a hidden RichTextBox, edits it there, writes the RTF back and restores
' the selection, wrapped in BeforeFormatChange and FormatChanged. SyncToolbarWithSelection goes
' the other way, reading the selection's font, colors, alignment and bullets into the toolbar
' after mouse and key events. Two flags stop these paths from triggering each other:
' bPerformingStyleToggle suppresses syncing during an edit, and bSynchingToolbar stops the font
' combos from applying changes while sync sets them. Color pickers preview live from an RTF
' snapshot taken when their popup opens, and that snapshot is restored if no color is picked.
Option Explicit On
Option Infer Off
Option Strict On

Imports DevComponents.DotNetBar
Imports Zalbevio.Remark.Security.Manager
Imports System.IO
Imports System.Windows.Forms

Public Partial Class RichTextEditor

#Region " Class Member Declarations "
    ''' <summary>
    ''' Master switch for the formatting toolbar. It is combined with ReadOnly and Enabled whenever
    ''' the toolbar's enabled state is recomputed, and RefreshSpellChecker checks it too.
    ''' </summary>
    Private bEnableRichTextToolbar As Boolean = True
    ''' <summary>
    ''' True while ToggleFontStyle, ChangeFontFamily or ChangeFontSize is rewriting the RTF.
    ''' SyncToolbarWithSelection does nothing while it is set, so the toolbar is not overwritten by
    ''' intermediate states.
    ''' </summary>
    Private bPerformingStyleToggle As Boolean = False
    ''' <summary>
    ''' True only while SyncToolbarWithSelection writes into the toolbar. The font name and size
    ''' click handlers check it so that programmatic index changes are not applied back to the text.
    ''' </summary>
    Private bSynchingToolbar As Boolean
    ''' <summary>
    ''' Reset when a color popup opens and set by SelectedColorChanged. When the popup closes and it
    ''' is still False, the previewed colors are discarded by restoring sOriginalRTF.
    ''' </summary>
    Private bNewColorSelected As Boolean = False
    ''' <summary>
    ''' Selection start saved when a color popup opens. Preview passes rewrite rtbMain.Rtf, so this
    ''' saved value, not the live selection, marks the range being colored.
    ''' </summary>
    Private iSelStartBeforePreview As Integer
    Private iSelLengthBeforePreview As Integer
    ''' <summary>
    ''' RTF snapshot taken when a color popup opens. It is restored on close if no color was
    ''' actually chosen.
    ''' </summary>
    Private sOriginalRTF As String = String.Empty
    ''' <summary>
    ''' Set when the transparent-color picker's color changes while its popup is open. The next
    ''' Click on that picker is then ignored once, so a color picked from the popup is not
    ''' immediately replaced.
    ''' </summary>
    Private bNewTransparentColorSelected As Boolean = False
    ''' <summary>
    ''' Requested watermark state. The label is shown only when this is True and the box is empty
    ''' and unfocused, and every path that updates lblWatermark.Visible reads it.
    ''' </summary>
    Private bIsWatermarkVisible As Boolean
    Private bIsToolbarVisible As Boolean = True

    Const FONT_COLOR_TAG_START As String = "<font color="
    Const FONT_TAG_END As String = "</font>"
    Const TAG_END As String = ">"

    Const FONT_COLOR_BUTTON_TEXT As String = "A"
    Const BACK_COLOR_BUTTON_TEXT As String = "B"

    Private Enum ColorTypes
        ForeColor
        BackColor
    End Enum

    ''' <summary>
    ''' Raised from the context menu's Insert Hyperlink item. The control inserts nothing itself;
    ''' the host does the work.
    ''' </summary>
    Public Delegate Sub ContextMenuInsertHyperlinkClickEventHandler()
    Public Event ContextMenuInsertHyperlinkClick As ContextMenuInsertHyperlinkClickEventHandler

    Public Delegate Sub CustomContextMenuOption1ClickEventHandler()
    Public Event CustomContextMenuOption1Click As CustomContextMenuOption1ClickEventHandler

    Public Delegate Sub CustomContextMenuOption2ClickEventHandler()
    Public Event CustomContextMenuOption2Click As CustomContextMenuOption2ClickEventHandler

    ''' <summary>
    ''' Raised with the context menu just before it opens, after the built-in enable and visibility
    ''' rules have been applied, so a handler can override them.
    ''' </summary>
    Public Delegate Sub ContextMenuOpenEventHandler(oContextMenu As ButtonItem)
    Public Event ContextMenuOpen As ContextMenuOpenEventHandler

    Public Delegate Sub ContextMenuClosingEventHandler(oContextMenu As ButtonItem)
    Public Event ContextMenuClosing As ContextMenuClosingEventHandler

#Region "Event Handlers"

    ''' <summary>
    ''' Raised before any formatting edit and paired with FormatChanged afterwards. For color
    ''' pickers the pair is raised once per popup session rather than per preview.
    ''' </summary>
    Public Delegate Sub BeforeFormatChangeEventHandler()
    Public Event BeforeFormatChange As BeforeFormatChangeEventHandler

    Public Delegate Sub FormatChangedEventHandler()
    Public Event FormatChanged As FormatChangedEventHandler

    Public Delegate Sub TransparentColorChangedEventHandler()
    Public Event TransparentColorChanged As TransparentColorChangedEventHandler

    ''' <summary>
    ''' Raised before protected text is deleted through the context menu. A handler sets bCancel to
    ''' True to keep the text; otherwise the selection is unprotected and deleted.
    ''' </summary>
    Public Delegate Sub BeforeDeleteProtectedSelectionEventHandler(ByRef bCancel As Boolean)
    Public Event BeforeDeleteProtectedSelection As BeforeDeleteProtectedSelectionEventHandler

    Public Event LanguageChanged(ByVal iSelectedIndex As Integer)
    Public Event LanguageActionClick()

    Public Enum Tools
        TransparentColor
        FontColor
        BackColor
        SpellChecker
        InsertImage
        LeftAlign
        CenterAlign
        RightAlign
        Bullets
        Bold
        Italic
        Underline
        Strikeout
        Languages
        LanguageAction
        Email
    End Enum
#End Region ' Event Handlers

#End Region ' Class Member Declarations 

#Region "Public Properties"

    ''' <summary>
    ''' Maps each Tools member to its toolbar item. Members without a case, such as Email, read as
    ''' False, and setting them only recalculates the layout.
    ''' </summary>
    Default Public Property ToolVisible(ByVal eTool As Tools) As Boolean
        Get
            Select Case eTool
                Case Tools.BackColor : Return cboBackColor.Visible
                Case Tools.FontColor : Return cboFontColor.Visible
                Case Tools.SpellChecker : Return cmdSpellCheck.Visible
                Case Tools.TransparentColor : Return cboTransparentColor.Visible
                Case Tools.InsertImage : Return cmdImage.Visible
                Case Tools.LeftAlign : Return cmdTextLeft.Visible
                Case Tools.CenterAlign : Return cmdTextCenter.Visible
                Case Tools.RightAlign : Return cmdTextRight.Visible
                Case Tools.Bullets : Return cmdBullets.Visible
                Case Tools.Bold : Return cmdBold.Visible
                Case Tools.Italic : Return cmdItalics.Visible
                Case Tools.Underline : Return cmdUnderline.Visible
                Case Tools.Strikeout : Return cmdStrikeout.Visible
                Case Tools.Languages : Return itcLanguage.Visible
                Case Tools.LanguageAction : Return cmdLanguageAction.Visible
            End Select
        End Get
        Set(ByVal value As Boolean)
            Select Case eTool
                Case Tools.BackColor : cboBackColor.Visible = value
                Case Tools.FontColor : cboFontColor.Visible = value
                Case Tools.SpellChecker : cmdSpellCheck.Visible = value
                Case Tools.TransparentColor : cboTransparentColor.Visible = value
                Case Tools.InsertImage : cmdImage.Visible = value
                Case Tools.LeftAlign : cmdTextLeft.Visible = value
                Case Tools.CenterAlign : cmdTextCenter.Visible = value
                Case Tools.RightAlign : cmdTextRight.Visible = value
                Case Tools.Bullets : cmdBullets.Visible = value
                Case Tools.Bold : cmdBold.Visible = value
                Case Tools.Italic : cmdItalics.Visible = value
                Case Tools.Underline : cmdUnderline.Visible = value
                Case Tools.Strikeout : cmdStrikeout.Visible = value
                Case Tools.Languages : itcLanguage.Visible = value
                Case Tools.LanguageAction : cmdLanguageAction.Visible = value
            End Select
            ' Recalculates the bar layout after a visibility change so the remaining items close
            ' up.
            barTools.RecalcLayout()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True)>
    Public Property ToolbarVisible() As Boolean
        Get
            Return bIsToolbarVisible
        End Get
        Set(ByVal value As Boolean)
            ' The field is kept separately from barTools.Visible, so the getter returns the
            ' requested value even when the bar reports itself hidden because a parent is not
            ' visible.
            barTools.Visible = value
            bIsToolbarVisible = value
        End Set
    End Property

    Public ReadOnly Property CustomContextMenuOption1() As ButtonItem
        Get
            Return cmdCustomContextMenuOption1
        End Get
    End Property

    Public ReadOnly Property CustomContextMenuOption2() As ButtonItem
        Get
            Return cmdCustomContextMenuOption2
        End Get
    End Property

    Public ReadOnly Property ContextMenuInsertHyperlink() As ButtonItem
        Get
            Return cmdContextInsertHyperlink
        End Get
    End Property

    ''' <summary>
    ''' Only stored here. cmdContextMenu_PopupOpen copies it onto the menu item each time the menu
    ''' opens, so a change takes effect at the next opening.
    ''' </summary>
    Private _IsCustomContextMenuOption1Visible As Boolean
    Public Property IsCustomContextMenuOption1Visible() As Boolean
        Get
            Return _IsCustomContextMenuOption1Visible
        End Get
        Set(ByVal value As Boolean)
            _IsCustomContextMenuOption1Visible = value
        End Set
    End Property

    Private _IsCustomContextMenuOption2Visible As Boolean
    Public Property IsCustomContextMenuOption2Visible() As Boolean
        Get
            Return _IsCustomContextMenuOption2Visible
        End Get
        Set(ByVal value As Boolean)
            _IsCustomContextMenuOption2Visible = value
        End Set
    End Property

    Private _IsInsertHyperlinkContextMenuOptionVisible As Boolean
    Public Property IsInsertHyperlinkContextMenuOptionVisible() As Boolean
        Get
            Return _IsInsertHyperlinkContextMenuOptionVisible
        End Get
        Set(ByVal value As Boolean)
            _IsInsertHyperlinkContextMenuOptionVisible = value
        End Set
    End Property

    Public Property DetectUrls() As Boolean
        Get
            Return rtbMain.DetectUrls
        End Get
        Set(ByVal Value As Boolean)
            rtbMain.DetectUrls = Value
        End Set
    End Property

    Public ReadOnly Property LanguageCombo() As ComboBoxItem
        Get
            Return cboLanguage
        End Get
    End Property

    Public ReadOnly Property LanguageActionButton() As ButtonItem
        Get
            Return cmdLanguageAction
        End Get
    End Property

    ' Proxy RichTextBox.Multiline property
    Public Property Multiline() As Boolean
        Get
            Return rtbMain.Multiline
        End Get
        Set(ByVal value As Boolean)
            rtbMain.Multiline = value
        End Set
    End Property

    Public Property TopBorderVisible() As Boolean
        Get
            ' A StatusBar-type header draws the top border and a DockWindow-type header does not,
            ' so the bar type doubles as the border flag.
            Return barHeader.BarType = eBarType.StatusBar
        End Get
        Set(ByVal value As Boolean)
            If (value) Then
                barHeader.BarType = eBarType.StatusBar
            Else
                barHeader.BarType = eBarType.DockWindow
            End If
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True)>
    Public Property HeaderVisible() As Boolean
        Get
            Return lblTitle.Visible
        End Get
        Set(ByVal value As Boolean)
            lblTitle.Visible = value
            barHeader.RecalcLayout()
        End Set
    End Property

    Public Property HeaderText() As String
        Get
            Return lblTitle.Text
        End Get
        Set(ByVal value As String)
            lblTitle.Text = value
        End Set
    End Property

    Public Property HeaderForeColor() As Color
        Get
            Return lblTitle.ForeColor
        End Get
        Set(ByVal value As Color)
            lblTitle.ForeColor = value
        End Set
    End Property

    Public Property HeaderTextAlignment() As StringAlignment
        Get
            Return lblTitle.TextAlignment
        End Get
        Set(ByVal value As StringAlignment)
            lblTitle.TextAlignment = value
        End Set
    End Property

    Public Property HeaderFont() As Font
        Get
            Return lblTitle.Font
        End Get
        Set(ByVal value As Font)
            lblTitle.Font = value
        End Set
    End Property

    Public Property DefaultRTFFont() As Font
        Get
            Return rtbMain.Font
        End Get
        Set(ByVal value As Font)
            ' Setting a default font also locks the size combo to list-only.
            ' RichTextEditor_VisibleChanged switches it back to an editable DropDown.
            cboFontSize.DropDownStyle = ComboBoxStyle.DropDownList
            rtbMain.Font = value
        End Set
    End Property

    Public Property WatermarkVisible() As Boolean
        Get
            Return bIsWatermarkVisible
        End Get
        Set(ByVal value As Boolean)
            bIsWatermarkVisible = value
            ' Shows the watermark only if the box is enabled, not focused and empty. This is the
            ' same condition rtbMain_EnabledChanged uses.
            lblWatermark.Visible = (rtbMain.Enabled AndAlso value AndAlso Not rtbMain.Focused AndAlso String.IsNullOrEmpty(rtbMain.Text))
        End Set
    End Property

    Public Property WatermarkText() As String
        Get
            Return lblWatermark.Text
        End Get
        Set(ByVal value As String)
            lblWatermark.Text = value
        End Set
    End Property

    Public Property WatermarkFont() As Font
        Get
            Return lblWatermark.Font
        End Get
        Set(ByVal value As Font)
            lblWatermark.Font = value
        End Set
    End Property

    Public Property Borders() As eBorderSide
        Get
            Return pnlRTBContainer.Style.BorderSide
        End Get
        Set(ByVal value As eBorderSide)
            pnlRTBContainer.Style.BorderSide = value
        End Set
    End Property

    Public Property TransparentColor() As Color
        Get
            Return cboTransparentColor.SelectedColor
        End Get
        Set(ByVal value As Color)
            cboTransparentColor.SelectedColor = value
            ' The picker is checked only for a real color. Color.Transparent or an empty Color
            ' leaves it unchecked, which cboTransparentColor_SelectedColorChanged also enforces.
            cboTransparentColor.Checked = (value <> Color.Transparent AndAlso Not value.IsEmpty)
        End Set
    End Property

    Public ReadOnly Property SpellChecker() As Keyoti.RapidSpell.RapidSpellDialog
        Get
            Return speMain
        End Get
    End Property

    Public ReadOnly Property RichTextBox() As RichTextBox
        Get
            Return rtbMain
        End Get
    End Property

    Public Property InnerBorder() As eBorderType
        Get
            Return pnlBackground.Style.Border
        End Get
        Set(ByVal value As eBorderType)
            pnlBackground.Style.Border = value
        End Set
    End Property

    Public Property WrappableToolbar() As Boolean
        Get
            Return barTools.WrapItemsDock
        End Get
        Set(ByVal value As Boolean)
            barTools.WrapItemsDock = value
        End Set
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return rtbMain.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            rtbMain.ReadOnly = value
            ' The toolbar is usable only when the text is editable, the box is enabled and the
            ' rich text toolbar is switched on.
            EnableToolbar(Not value AndAlso rtbMain.Enabled AndAlso bEnableRichTextToolbar)
            ' The constructor moved the title image into lblTitle.Tag, so it is shown only in
            ' read-only mode. If Tag does not hold an Image, the cast fails and the image is
            ' cleared instead.
            Try
                If (value) Then
                    lblTitle.Image = DirectCast(lblTitle.Tag, System.Drawing.Image)
                Else
                    lblTitle.Image = Nothing
                End If
            Catch ex As Exception
                lblTitle.Image = Nothing
            Finally
                ' Runs whatever the outcome so the image position is always set to Right.
                lblTitle.ImagePosition = DevComponents.DotNetBar.eImagePosition.Right
            End Try
        End Set
    End Property
    Public Property EnableRichTextToolbar() As Boolean
        Get
            Return bEnableRichTextToolbar
        End Get
        Set(ByVal value As Boolean)
            bEnableRichTextToolbar = value
            ' Unlike the ReadOnly setter, this recomputation does not include rtbMain.Enabled.
            EnableToolbar(value AndAlso Not rtbMain.ReadOnly)
        End Set
    End Property

    Public Sub RefreshSpellChecker()
        ' Requires both the toolbar switch and an existing dictionary file. It does not consult
        ' ReadOnly.
        cmdSpellCheck.Enabled = (bEnableRichTextToolbar AndAlso File.Exists(speMain.DictFilePath))
    End Sub

#End Region ' Class Properties

#Region "Command Button Events"
    Private Sub cmdBold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBold.Click
        ' The button's checked state is flipped first, and ToggleFontStyle reads the new state of
        ' all four style buttons when it has to build a font from scratch.
        cmdBold.Checked = Not cmdBold.Checked
        ToggleFontStyle(FontStyle.Bold, cmdBold.Checked)
    End Sub

    Private Sub cmdItalics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItalics.Click
        cmdItalics.Checked = Not cmdItalics.Checked
        ToggleFontStyle(FontStyle.Italic, cmdItalics.Checked)
    End Sub

    Private Sub cmdUnderline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUnderline.Click
        cmdUnderline.Checked = Not cmdUnderline.Checked
        ToggleFontStyle(FontStyle.Underline, cmdUnderline.Checked)
    End Sub

    Private Sub cmdStrikeout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStrikeout.Click
        cmdStrikeout.Checked = Not cmdStrikeout.Checked
        ToggleFontStyle(FontStyle.Strikeout, cmdStrikeout.Checked)
    End Sub

#End Region ' Command Button Events 

#Region "RichTextBox Events"

    ''' <summary>
    ''' Keeps the watermark label's background in step with the box. If the label's text color now
    ''' matches the new background and would vanish, it takes the box's text color; otherwise it
    ''' falls back to DimGray.
    ''' </summary>
    Private Sub rtbMain_BackColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbMain.BackColorChanged
        lblWatermark.BackColor = rtbMain.BackColor
        If (lblWatermark.ForeColor = lblWatermark.BackColor) Then
            lblWatermark.ForeColor = rtbMain.ForeColor
        Else
            lblWatermark.ForeColor = Color.DimGray
        End If
    End Sub

    Private Sub rtbMain_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbMain.EnabledChanged
        lblWatermark.Visible = rtbMain.Enabled AndAlso bIsWatermarkVisible AndAlso Not rtbMain.Focused AndAlso String.IsNullOrEmpty(rtbMain.Text)
    End Sub

    Public Event RichTextBoxEnter()
    Private Sub rtbMain_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbMain.Enter
        lblWatermark.Visible = False
        RaiseEvent RichTextBoxEnter()
    End Sub

    Public Event RichTextBoxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Private Sub rtbMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbMain.KeyDown
        RaiseEvent RichTextBoxKeyDown(sender, e)

        ' Ctrl+V is always marked handled, so the box's own paste never runs. Text is pasted only
        ' when the clipboard has no image, file list or audio, which keeps those kinds of content
        ' out of the box.
        If e.Control AndAlso e.KeyCode = Keys.V Then
            If (Not My.Computer.Clipboard.ContainsImage AndAlso Not My.Computer.Clipboard.ContainsFileDropList AndAlso Not My.Computer.Clipboard.ContainsAudio) Then
                rtbMain.Paste()
            End If

            e.Handled = True
        End If
    End Sub

    Private Sub rtbMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbMain.KeyUp
        ' Toolbar sync is skipped while the Shift modifier is reported, so it does not run on
        ' every key of a Shift-extended selection.
        If Not e.Shift Then SyncToolbarWithSelection()
    End Sub

    Public Event RichTextBoxLeave()
    Private Sub rtbMain_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbMain.Leave
        ' Unlike WatermarkVisible and EnabledChanged, this check does not include rtbMain.Enabled.
        lblWatermark.Visible = bIsWatermarkVisible AndAlso String.IsNullOrEmpty(rtbMain.Text)
        RaiseEvent RichTextBoxLeave()
    End Sub

    Public Event RichTextBoxMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Private Sub rtbMain_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtbMain.MouseUp
        RaiseEvent RichTextBoxMouseUp(sender, e)
        SyncToolbarWithSelection()
    End Sub

    ''' <summary>
    ''' Reads the current selection's formatting into the toolbar. It is called after mouse-up,
    ''' key-up, toolbar enabling and edits that failed to apply a style, and does nothing while an
    ''' edit in progress has bPerformingStyleToggle set.
    ''' </summary>
    Public Sub SyncToolbarWithSelection()
        Dim oSelectedFont As Font
        Dim oAlignment As HorizontalAlignment
        Try
            oAlignment = rtbMain.SelectionAlignment

            If Not bPerformingStyleToggle Then
                ' Set before any combo index is written so that cboFontName_Click and
                ' cboFontSize_Click ignore the changes. The Finally clears it on every path.
                bSynchingToolbar = True
                ' SelectionFont is Nothing when the selection mixes fonts, and the Else branch
                ' below then blanks the font combos and style buttons.
                oSelectedFont = rtbMain.SelectionFont
                cboFontColor.SelectedColor = rtbMain.SelectionColor
                cboBackColor.SelectedColor = rtbMain.SelectionBackColor

                ' HorizontalAlignment has Left = 0, Right = 1 and Center = 2. Left is tested by
                ' equality because (x And 0) = 0 is true for any x; Center and Right are tested by
                ' their bits, so Center (2) And 2 = 2 checks Center only.
                cmdTextLeft.Checked = (oAlignment = HorizontalAlignment.Left)
                cmdTextCenter.Checked = CBool((oAlignment And HorizontalAlignment.Center) = HorizontalAlignment.Center)
                cmdTextRight.Checked = CBool((oAlignment And HorizontalAlignment.Right) = HorizontalAlignment.Right)
                cmdBullets.Checked = rtbMain.SelectionBullet

                If Not oSelectedFont Is Nothing Then
                    cboFontName.SelectedIndex = DirectCast(cboFontName.ComboBoxEx, ComboBox).FindStringExact(oSelectedFont.FontFamily.Name)
                    ' The size is matched as text, so 10.5 becomes "10.5" using the current
                    ' culture's formatting. If it is not in the list, the value is written into
                    ' the combo's edit box so that sizes not in the list still show.
                    cboFontSize.SelectedIndex = DirectCast(cboFontSize.ComboBoxEx, ComboBox).FindStringExact(CStr(oSelectedFont.Size))
                    If (cboFontSize.SelectedIndex = -1) Then DirectCast(cboFontSize.ComboBoxEx, ComboBox).Text = oSelectedFont.Size.ToString()
                    cmdBold.Checked = (oSelectedFont.Style And FontStyle.Bold) = FontStyle.Bold
                    cmdItalics.Checked = (oSelectedFont.Style And FontStyle.Italic) = FontStyle.Italic
                    cmdUnderline.Checked = (oSelectedFont.Style And FontStyle.Underline) = FontStyle.Underline
                    cmdStrikeout.Checked = (oSelectedFont.Style And FontStyle.Strikeout) = FontStyle.Strikeout
                Else
                    cboFontName.SelectedIndex = -1
                    cboFontSize.SelectedIndex = -1
                    cmdBold.Checked = False
                    cmdItalics.Checked = False
                    cmdUnderline.Checked = False
                    cmdStrikeout.Checked = False
                End If

                ' If focus sits on the user control itself rather than the text box, it is handed
                ' back to the box.
                If Me.Focused AndAlso Not rtbMain.Focused Then rtbMain.Focus()

                ' SelectionFont is not disposed here: under Mono it is the font the text itself uses.

            End If
        Finally
            bSynchingToolbar = False
        End Try
    End Sub

#End Region ' RichtTextBox Events

#Region "Toolbar Events"

    Private Sub cmdTextLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTextLeft.Click
        rtbMain.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Left
    End Sub

    Private Sub cmdTextRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTextRight.Click
        rtbMain.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Right
    End Sub

    Private Sub cmdBullets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBullets.Click
        cmdBullets.Checked = Not cmdBullets.Checked
        rtbMain.SelectionBullet = cmdBullets.Checked
    End Sub

    ''' <summary>
    ''' Applies the family shown in the combo's text to the selection unless the change came from
    ''' SyncToolbarWithSelection.
    ''' </summary>
    Private Sub cboFontName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFontName.Click
        If Not bSynchingToolbar Then
            ChangeFontFamily(DirectCast(cboFontName.ComboBoxEx, ComboBox).Text)
        End If
    End Sub

    Private Sub cboFontSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFontSize.Click
        If Not bSynchingToolbar Then
            ' Passes the selected list entry as text. ChangeFontSize parses it with Val.
            ChangeFontSize(cboFontSize.SelectedItem.ToString())
        End If
    End Sub

#End Region ' Toolbar Events

#Region "Private Methods"

    ''' <summary>
    ''' Adds or removes oStyle on each character separately rather than on the whole selection. A
    ''' mixed selection has no single SelectionFont, and New Font(font, style) keeps each
    ''' character's own family and size. The work is done in a hidden copy of the RTF, so only the
    ''' final result is assigned back to rtbMain.
    ''' </summary>
    Private Sub ToggleFontStyle(ByVal oStyle As FontStyle, ByVal bApplyStyle As Boolean)
        Dim bUpdatedToolbar As Boolean = False

        Try
            Dim oTempRTB As New RichTextBox
            Using oTempRTB
                RaiseEvent BeforeFormatChange()

                Dim iInitialStart As Integer = rtbMain.SelectionStart
                Dim iStart As Integer = iInitialStart
                Dim iLength As Integer = rtbMain.SelectionLength
                ' For a selection starting at 5 with length 3, iEnd is 7 and the loops cover
                ' characters 5, 6 and 7. A zero-length selection gives iEnd = iStart - 1, so the
                ' loops skip unless iEnd is adjusted below.
                Dim iEnd As Integer = iStart + iLength - 1
                ' Nothing converts to FontStyle.Regular (0), so OR-ing in flags below starts from
                ' no style.
                Dim oNewStyle As FontStyle = Nothing
                Me.Cursor = Cursors.WaitCursor

                oTempRTB.Rtf = rtbMain.Rtf
                oTempRTB.Select(iStart, iLength)
                ' Set after the temporary box is prepared and cleared in the Finally, so any sync
                ' triggered while the RTF is rewritten leaves the toolbar alone.
                bPerformingStyleToggle = True

                If bApplyStyle Then

                    If iLength = 0 Then
                        ' Our selection length is zero. We need to find the word that is currently
                        ' selected so that we can determine if the style should be applied to all
                        ' letters in the word, or not. The default RichTextBox behavior would be to
                        ' apply the style only to the next letter which isn't practical. What we will
                        ' do is select the current word, if our selection is within it. The only
                        ' exception will be if we are at the beginning or end of the word.
                        SelectActiveWord(oTempRTB)
                        iStart = oTempRTB.SelectionStart
                        iEnd = iStart + oTempRTB.SelectionLength - 1

                        ' This is true when no word was found and the caret is at the end of the
                        ' text, or when the text is empty (iStart 0, iEnd -1, length 0). It is
                        ' also true when one word spans the whole text.
                        If (iStart = 0 AndAlso iEnd + 1 = oTempRTB.TextLength) OrElse (iStart = oTempRTB.TextLength) Then
                            ' We are at the beginning of the text or the end of the text so toggle the
                            ' the style change on the font as a whole.
                            If (oTempRTB.TextLength = 0 OrElse oTempRTB.SelectionLength = 0) Then
                                ' We still don't have any text in our selection at this point
                                ' so create a new font.
                                If cmdBold.Checked Then oNewStyle = oNewStyle Or FontStyle.Bold
                                If cmdItalics.Checked Then oNewStyle = oNewStyle Or FontStyle.Italic
                                If cmdUnderline.Checked Then oNewStyle = oNewStyle Or FontStyle.Underline
                                If cmdStrikeout.Checked Then oNewStyle = oNewStyle Or FontStyle.Strikeout
                                ' With nothing to select, a font is built at the caret from all
                                ' four button states (the clicked one already flipped), so text
                                ' typed next picks up the combined style.
                                oTempRTB.SelectionFont = New Font(oTempRTB.SelectionFont, oNewStyle)
                            Else
                                If oTempRTB.SelectionFont IsNot Nothing Then oTempRTB.SelectionFont = New Font(oTempRTB.SelectionFont, oTempRTB.SelectionFont.Style Or oStyle)
                            End If
                        ElseIf iEnd < iStart Then
                            iEnd = iStart
                        End If
                    End If

                    For i As Integer = iStart To iEnd
                        oTempRTB.SelectionStart = i
                        oTempRTB.SelectionLength = 1
                        ' Styles are flags, so Italic (2) Or Bold (1) gives 3 and keeps the
                        ' existing italic.
                        oNewStyle = oTempRTB.SelectionFont.Style Or oStyle
                        If oTempRTB.SelectionFont.FontFamily.IsStyleAvailable(oNewStyle) Then
                            oTempRTB.SelectionFont = New Font(oTempRTB.SelectionFont, oNewStyle)
                        Else
                            ' The family cannot take the combined style, so the character is left
                            ' as it was and the toolbar is resynced in the Finally to show the
                            ' real state.
                            bUpdatedToolbar = True
                        End If
                    Next i
                Else
                    If iLength = 0 Then
                        ' Our selection length is zero. We need to find the word that is currently
                        ' selected so that we can determine if the style should be applied to all
                        ' letters in the word, or not. The default RichTextBox behavior would be to
                        ' apply the style only to the next letter which isn't practical. What we will
                        ' do is select the current word, if our selection is within it. The only
                        ' exception will be if we are at the beginning or end of the word.
                        SelectActiveWord(oTempRTB)
                        iStart = oTempRTB.SelectionStart
                        iEnd = iStart + oTempRTB.SelectionLength - 1

                        If iEnd < iStart Then iEnd = iStart
                    End If

                    ' For a non-empty original selection SelectionLength is still above zero here,
                    ' so this branch is reached only from a caret with no surrounding word, or
                    ' from empty text.
                    If (oTempRTB.TextLength = 0 OrElse oTempRTB.SelectionLength = 0) Then
                        ' We still don't have any text in our selection, or we are selecting the entire document so create 
                        ' a new font so we toggle the selected tool bar value.
                        If cmdBold.Checked Then oNewStyle = oNewStyle Or FontStyle.Bold
                        If cmdItalics.Checked Then oNewStyle = oNewStyle Or FontStyle.Italic
                        If cmdUnderline.Checked Then oNewStyle = oNewStyle Or FontStyle.Underline
                        If cmdStrikeout.Checked Then oNewStyle = oNewStyle Or FontStyle.Strikeout

                        For i As Integer = iStart To iEnd
                            oTempRTB.SelectionStart = i
                            oTempRTB.SelectionLength = 1

                            If oTempRTB.SelectionFont.FontFamily.IsStyleAvailable(oNewStyle) Then
                                oTempRTB.SelectionFont = New Font(oTempRTB.SelectionFont, oNewStyle)
                            Else
                                bUpdatedToolbar = True
                            End If
                        Next i
                    Else
                        For i As Integer = iStart To iEnd
                            oTempRTB.SelectionStart = i
                            oTempRTB.SelectionLength = 1
                            ' Clears just the one flag: Bold Or Italic (3) And Not Bold (1) leaves
                            ' Italic (2).
                            oNewStyle = DirectCast(oTempRTB.SelectionFont.Style And Not oStyle, System.Drawing.FontStyle)
                            If oTempRTB.SelectionFont.FontFamily.IsStyleAvailable(oNewStyle) Then
                                oTempRTB.SelectionFont = New Font(oTempRTB.SelectionFont, oNewStyle)
                            Else
                                bUpdatedToolbar = True
                            End If
                        Next i
                    End If
                End If

                ' The edited RTF replaces the box's content in one assignment, and the caret or
                ' selection is then put back at its original start.
                rtbMain.Rtf = oTempRTB.Rtf
                rtbMain.SelectionStart = iInitialStart
                If iLength > 0 Then
                    ' When the original length was above zero, iStart and iEnd were not changed,
                    ' so this gives back the original length.
                    rtbMain.SelectionLength = iEnd - iStart + 1
                Else
                    rtbMain.SelectionLength = 0
                    ' The loop leaves the hidden box selecting its last processed character, and
                    ' that font is copied to the caret so typing continues in the new style.
                    rtbMain.SelectionFont = oTempRTB.SelectionFont
                End If
            End Using
        Finally
            bPerformingStyleToggle = False
            If bUpdatedToolbar Then SyncToolbarWithSelection()
            Me.Cursor = Cursors.Default
            RaiseEvent FormatChanged()
        End Try
    End Sub

    ''' <summary>
    ''' Applies sFontName to every character in range, keeping each character's size and passing its
    ''' style through GetSafeFontStyle so the new family is given a style it supports. Range, caret
    ''' and write-back handling follow the same path as ToggleFontStyle.
    ''' </summary>
    Private Sub ChangeFontFamily(ByVal sFontName As String)
        If (Not rtbMain.IsDisposed) Then

            RaiseEvent BeforeFormatChange()

            Dim oTempRTB As RichTextBox = Nothing
            Dim oNewStyle As FontStyle = FontStyle.Regular

            Try
                Dim iInitialStart As Integer = rtbMain.SelectionStart
                Dim iStart As Integer = iInitialStart
                Dim iLength As Integer = rtbMain.SelectionLength
                Dim iEnd As Integer = iStart + iLength - 1
                Me.Cursor = Cursors.WaitCursor

                bPerformingStyleToggle = True

                oTempRTB = New RichTextBox
                oTempRTB.Rtf = rtbMain.Rtf
                oTempRTB.Select(iStart, iLength)

                If iLength = 0 Then
                    ' Our selection length is zero. We need to find the word that is currently
                    ' selected so that we can determine if the style should be applied to all
                    ' letters in the word, or not. The default RichTextBox behavior would be to
                    ' apply the style only to the next letter which isn't practical. What we will
                    ' do is select the current word, if our selection is within it. The only
                    ' exception will be if we are at the beginning or end of the word.
                    SelectActiveWord(oTempRTB)
                    iStart = oTempRTB.SelectionStart
                    iEnd = iStart + oTempRTB.SelectionLength - 1

                    ' The caret is at the end or in empty text with no word around it, so the font
                    ' at the caret is changed and the loop below does not run, because iEnd is
                    ' still iStart - 1.
                    If (iStart = 0 AndAlso iEnd + 1 = oTempRTB.TextLength) OrElse (iStart = oTempRTB.TextLength) Then
                        ' We are at the beginning of the text or the end of the text so change the
                        ' the font as a whole.
                        oNewStyle = GetSafeFontStyle(sFontName, oTempRTB.SelectionFont.Style)
                        If oTempRTB.TextLength = 0 Then
                            ' Must use the Font property when the control is empty.
                            oTempRTB.Font = New Font(sFontName, oTempRTB.SelectionFont.Size, oNewStyle)
                        Else
                            oTempRTB.SelectionFont = New Font(sFontName, oTempRTB.SelectionFont.Size, oNewStyle)
                        End If
                    ElseIf iEnd < iStart Then
                        iEnd = iStart
                    End If
                End If

                For i As Integer = iStart To iEnd
                    oTempRTB.SelectionStart = i
                    oTempRTB.SelectionLength = 1

                    oNewStyle = GetSafeFontStyle(sFontName, oTempRTB.SelectionFont.Style)
                    oTempRTB.SelectionFont = New Font(sFontName, oTempRTB.SelectionFont.Size, oNewStyle)
                Next i

                rtbMain.Rtf = oTempRTB.Rtf
                rtbMain.SelectionStart = iInitialStart
                If iLength > 0 Then
                    rtbMain.SelectionLength = iEnd - iStart + 1
                Else
                    rtbMain.SelectionLength = 0
                    rtbMain.SelectionFont = oTempRTB.SelectionFont
                End If

            Finally
                bPerformingStyleToggle = False
                ' The toolbar is not resynced while the font list is still dropped down, so the
                ' combo's entry is left as the user has it.
                If (Not cboFontName.Expanded) Then SyncToolbarWithSelection()
                If (oTempRTB IsNot Nothing) Then oTempRTB.Dispose()
                Me.Cursor = Cursors.Default
                RaiseEvent FormatChanged()
            End Try
        End If
    End Sub

#End Region ' Private Methods

#Region "Event Handlers"
    Private Sub RichTextEditor_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        rtbMain.Focus()
    End Sub

    Private Sub RichTextEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        speMain.ModalOwner = Me
        cboTransparentColor.UpdateSelectedColorImage()
        lblWatermark.Location = New Point(1, 1)
        lblWatermark.Size = New Size(rtbMain.Width - 1, rtbMain.Height - 1)
    End Sub

    Private Sub cboFontColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cboFontColor.Click
        Try
            ' A click from inside the open popup finds Expanded True, and the event pair is then
            ' left to ColorExpandChange, which raises it once for the whole popup session.
            If (Not cboFontColor.Expanded) Then RaiseEvent BeforeFormatChange()
            ChangeColorFormat(ColorTypes.ForeColor, cboFontColor.SelectedColor)
        Finally
            If (Not cboFontColor.Expanded) Then RaiseEvent FormatChanged()
        End Try
    End Sub

    Private Sub cboBackColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cboBackColor.Click
        Try
            If (Not cboBackColor.Expanded) Then RaiseEvent BeforeFormatChange()
            ChangeColorFormat(ColorTypes.BackColor, cboBackColor.SelectedColor)
        Finally
            If (Not cboBackColor.Expanded) Then RaiseEvent FormatChanged()
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both color pickers. Any actual color selection marks the popup session as
    ''' committed so ColorExpandChange keeps the result.
    ''' </summary>
    Private Sub SelectedColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFontColor.SelectedColorChanged, cboBackColor.SelectedColorChanged
        bNewColorSelected = True
    End Sub

    ''' <summary>
    ''' When a color popup opens, this raises BeforeFormatChange and snapshots the RTF and selection
    ''' for the preview passes. When it closes, the snapshot is restored if no color was selected,
    ''' the original selection is reselected and FormatChanged is raised.
    ''' </summary>
    Private Sub ColorExpandChange(ByVal sender As Object, ByVal e As EventArgs) Handles cboFontColor.ExpandChange, cboBackColor.ExpandChange

        Dim oTempRTB As RichTextBox = Nothing
        ' IIf evaluates both arguments, but both are plain property reads, so only the sender's
        ' own Expanded value decides the branch.
        If CBool(IIf(sender.Equals(cboFontColor), cboFontColor.Expanded, cboBackColor.Expanded)) Then
            RaiseEvent BeforeFormatChange()
            bNewColorSelected = False
            sOriginalRTF = rtbMain.Rtf
            iSelStartBeforePreview = rtbMain.SelectionStart
            iSelLengthBeforePreview = rtbMain.SelectionLength
        Else
            If (Not bNewColorSelected) Then
                oTempRTB = New RichTextBox
                oTempRTB.Rtf = sOriginalRTF
                oTempRTB.Select(iSelStartBeforePreview, iSelLengthBeforePreview)
                ' SelectActiveWord is applied to the snapshot copy before it is written back. The
                ' final Select below then returns rtbMain to the saved range.
                If (iSelLengthBeforePreview = 0) Then
                    SelectActiveWord(oTempRTB)
                End If
                rtbMain.Rtf = oTempRTB.Rtf
                oTempRTB.Dispose()
            End If
            rtbMain.Select(iSelStartBeforePreview, iSelLengthBeforePreview)
            RaiseEvent FormatChanged()
        End If
    End Sub
    ''' <summary>
    ''' Fires as the pointer moves over colors in an open picker. Each pass recolors the saved range
    ''' in a copy of the current RTF and writes it back, and the snapshot restores the original if
    ''' the popup closes without a choice.
    ''' </summary>
    Private Sub ColorPreview(ByVal sender As Object, ByVal e As ColorPreviewEventArgs) Handles cboFontColor.ColorPreview, cboBackColor.ColorPreview
        If sender.Equals(cboFontColor) Then
            ChangeColorFormat(ColorTypes.ForeColor, e.Color, True)
        Else
            ChangeColorFormat(ColorTypes.BackColor, e.Color, True)
        End If
    End Sub

    ''' <summary>
    ''' Sets fore or back color on the selection, or on the word around a caret. In preview mode it
    ''' uses the range saved when the popup opened, because earlier preview passes have rewritten
    ''' the RTF and moved the live selection.
    ''' </summary>
    Private Sub ChangeColorFormat(ByVal eType As ColorTypes, ByVal oColor As Color, Optional ByVal bPreview As Boolean = False)
        If (Not rtbMain.IsDisposed) Then
            Try
                Dim iStart As Integer = rtbMain.SelectionStart
                Dim iLength As Integer
                ' Derived from the saved range: start 4 with length 3 gives 6, so the preview
                ' loops color characters 4 to 6.
                Dim iEnd As Integer = (iSelStartBeforePreview + iSelLengthBeforePreview - 1)

                Me.Cursor = Cursors.WaitCursor

                Using oTempRTB As New RichTextBox
                    oTempRTB.Rtf = rtbMain.Rtf

                    If bPreview Then
                        If iSelLengthBeforePreview = 0 Then
                            oTempRTB.SelectionStart = iSelStartBeforePreview
                            SelectActiveWord(oTempRTB)

                            If eType = ColorTypes.ForeColor Then
                                oTempRTB.SelectionColor = oColor
                            Else
                                oTempRTB.SelectionBackColor = oColor
                            End If
                        Else
                            If eType = ColorTypes.ForeColor Then
                                ' Color is applied one character at a time over the saved range,
                                ' in the same loop style as the font edits.
                                For i As Integer = iSelStartBeforePreview To iEnd
                                    oTempRTB.SelectionStart = i
                                    oTempRTB.SelectionLength = 1
                                    oTempRTB.SelectionColor = oColor
                                Next i
                            Else
                                For i As Integer = iSelStartBeforePreview To iEnd
                                    oTempRTB.SelectionStart = i
                                    oTempRTB.SelectionLength = 1
                                    oTempRTB.SelectionBackColor = oColor
                                Next i
                            End If
                        End If

                        rtbMain.Rtf = oTempRTB.Rtf
                        rtbMain.SelectionStart = iSelStartBeforePreview
                    Else
                        ' While either popup is open the saved length is used, because the preview
                        ' passes have rewritten the RTF and the live selection no longer matches
                        ' the user's range.
                        iLength = CInt(IIf(cboFontColor.Expanded OrElse cboBackColor.Expanded, iSelLengthBeforePreview, rtbMain.SelectionLength))
                        oTempRTB.Select(rtbMain.SelectionStart, iLength)
                        If (iLength = 0) Then
                            SelectActiveWord(oTempRTB)
                        End If

                        If eType = ColorTypes.ForeColor Then
                            oTempRTB.SelectionColor = oColor
                        Else
                            oTempRTB.SelectionBackColor = oColor
                        End If
                        rtbMain.Rtf = oTempRTB.Rtf
                        ' The color is also set on rtbMain's own selection. With a caret this
                        ' makes the next typed text use the chosen color.
                        rtbMain.Select(iStart, iLength)

                        If eType = ColorTypes.ForeColor Then
                            rtbMain.SelectionColor = oTempRTB.SelectionColor
                        Else
                            rtbMain.SelectionBackColor = oTempRTB.SelectionBackColor
                        End If
                    End If
                End Using

            Finally
                Me.Cursor = Cursors.Default
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Applies one size to every character in range while keeping each character's own family and
    ''' style. Range, caret and write-back handling follow ToggleFontStyle.
    ''' </summary>
    Private Sub ChangeFontSize(ByVal sFontSize As String)
        If (Not rtbMain.IsDisposed) Then
            RaiseEvent BeforeFormatChange()

            Dim oTempRTB As RichTextBox = Nothing

            Try
                Dim iInitialStart As Integer = rtbMain.SelectionStart
                Dim iStart As Integer = iInitialStart
                Dim iLength As Integer = rtbMain.SelectionLength
                Dim iEnd As Integer = iStart + iLength - 1
                ' Val reads the leading number with a period as the decimal separator, so "10.5"
                ' gives 10.5 and "12 pt" gives 12.
                Dim fFontSize As Single = CSng(Val(sFontSize))
                Me.Cursor = Cursors.WaitCursor

                bPerformingStyleToggle = True
                oTempRTB = New RichTextBox
                oTempRTB.Rtf = rtbMain.Rtf
                oTempRTB.Select(iStart, iLength)

                If iLength = 0 Then
                    ' Our selection length is zero. We need to find the word that is currently
                    ' selected so that we can determine if the style should be applied to all
                    ' letters in the word, or not. The default RichTextBox behavior would be to
                    ' apply the style only to the next letter which isn't practical. What we will
                    ' do is select the current word, if our selection is within it. The only
                    ' exception will be if we are at the beginning or end of the word.
                    SelectActiveWord(oTempRTB)
                    iStart = oTempRTB.SelectionStart
                    iEnd = iStart + oTempRTB.SelectionLength - 1

                    ' The caret is at the end or in empty text with no word around it, so the font
                    ' at the caret is resized. The loop below then does not run because iEnd is
                    ' still iStart - 1.
                    If (iStart = 0 AndAlso iEnd + 1 = oTempRTB.TextLength) OrElse (iStart = oTempRTB.TextLength) Then
                        ' We are at the beginning of the text or the end of the text so change the
                        ' the font as a whole.
                        If oTempRTB.TextLength = 0 Then
                            ' Must use the Font property when the control is empty.
                            oTempRTB.Font = New Font(oTempRTB.SelectionFont.Name, fFontSize, oTempRTB.SelectionFont.Style)
                        Else
                            oTempRTB.SelectionFont = New Font(oTempRTB.SelectionFont.Name, fFontSize, oTempRTB.SelectionFont.Style)
                        End If
                    Else
                        If iEnd < iStart Then
                            iEnd = iStart
                        End If
                    End If
                End If

                For i As Integer = iStart To iEnd
                    oTempRTB.SelectionStart = i
                    oTempRTB.SelectionLength = 1
                    oTempRTB.SelectionFont = New Font(oTempRTB.SelectionFont.Name, fFontSize, oTempRTB.SelectionFont.Style)
                Next i


                rtbMain.Rtf = oTempRTB.Rtf
                rtbMain.SelectionStart = iInitialStart
                If iLength > 0 Then
                    rtbMain.SelectionLength = iEnd - iStart + 1
                Else
                    rtbMain.SelectionLength = 0
                    rtbMain.SelectionFont = oTempRTB.SelectionFont
                End If

            Finally
                bPerformingStyleToggle = False
                If (oTempRTB IsNot Nothing) Then oTempRTB.Dispose()

                Me.Cursor = Cursors.Default
                RaiseEvent FormatChanged()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Tests each selected character in a copy of the RTF, so the user's selection is not moved and
    ''' one protected character anywhere is enough. An empty selection, or none protected, returns
    ''' the Boolean default False.
    ''' </summary>
    Public Function SelectionContainsProtectedText() As Boolean
        If (rtbMain.SelectionLength > 0) Then
            Using oTempRTB As New RichTextBox
                oTempRTB.Rtf = rtbMain.Rtf
                For i As Integer = rtbMain.SelectionStart To rtbMain.SelectionStart + rtbMain.SelectionLength - 1
                    oTempRTB.Select(i, 1)
                    If (oTempRTB.SelectionProtected) Then
                        Return True
                    End If
                Next i
            End Using
        End If
    End Function

    ''' <summary>
    ''' Reports whether the character just before the caret or selection is protected. At position 0
    ''' there is none, and the function returns False.
    ''' </summary>
    Public Function IsPreviousCharacterProtected() As Boolean
        Dim iSelStart As Integer = rtbMain.SelectionStart
        If iSelStart > 0 Then
            Using oTempRTB As New RichTextBox
                oTempRTB.Rtf = rtbMain.Rtf
                oTempRTB.Select(iSelStart - 1, 1)
                Return oTempRTB.SelectionProtected
            End Using
        End If
    End Function

    ''' <summary>
    ''' Widens a zero-length selection to the run of letters and digits around the caret, but only
    ''' when the caret is strictly inside such a word. In "ab cd", a caret at 4 scans back to 3 and
    ''' forward to 4 and selects "cd"; a caret at 3 (word start), at 5 (text end) or at 0 leaves the
    ''' selection unchanged.
    ''' </summary>
    Private Sub SelectActiveWord(ByVal oRichTextBox As RichTextBox)
        Dim sChar As Char = CChar(String.Empty)
        Dim iSelStart As Integer
        Dim iWordStart As Integer = oRichTextBox.SelectionStart
        Dim iWordEnd As Integer
        Dim iRTBLastChar As Integer = oRichTextBox.TextLength - 1
        iSelStart = iWordStart
        ' A caret at position 0 or at TextLength is ignored, and so is any existing selection, so
        ' the callers' range logic handles those cases.
        If (oRichTextBox.SelectionLength = 0 AndAlso iWordStart > 0 AndAlso iWordStart <= iRTBLastChar) Then
            ' Walks left until the first character that is neither letter nor digit. iWordStart
            ' ends at the word's first character.
            For i As Integer = iSelStart - 1 To 0 Step -1
                sChar = CChar(oRichTextBox.Text.Substring(i, 1))
                If Not Char.IsNumber(sChar) AndAlso Not Char.IsLetter(sChar) Then
                    Exit For
                End If

                iWordStart = i
            Next i

            ' iWordStart is below iSelStart only if the character before the caret belongs to a
            ' word. Otherwise the caret is at a word start and nothing is selected.
            If (iWordStart < iSelStart) Then
                For i As Integer = iSelStart To iRTBLastChar
                    sChar = CChar(oRichTextBox.Text.Substring(i, 1))
                    If Not Char.IsNumber(sChar) AndAlso Not Char.IsLetter(sChar) Then
                        Exit For
                    End If

                    iWordEnd = i
                Next i

                If iWordEnd >= iSelStart Then
                    Dim iSelLength As Integer = iWordEnd - iWordStart + 1
                    If (iSelLength > 1) Then
                        oRichTextBox.Select(iWordStart, iSelLength)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the closest style that the named family supports. It keeps the current style if it
    ''' is available, otherwise it takes the first available of Regular, Bold, Italic, Underline and
    ''' Strikeout, then adds back each original flag the family still supports. If none is
    ''' available, Regular is returned.
    ''' </summary>
    Private Function GetSafeFontStyle(ByVal sFontName As String, Optional ByVal oCurrentStyle As FontStyle = FontStyle.Regular) As FontStyle
        ' New FontFamily throws for a name that is not installed, so an unknown name surfaces as
        ' an exception rather than as Regular.
        Dim oFontFamily As New FontFamily(sFontName)
        Dim oReturnStyle As FontStyle = FontStyle.Regular
        Dim bCurrentStyleBold As Boolean
        Dim bCurrentStyleItalic As Boolean
        Dim bCurrentStyleUnderline As Boolean
        Dim bCurrentStyleStrikeout As Boolean
        If Not oFontFamily Is Nothing Then
            If (oCurrentStyle <> FontStyle.Regular) Then
                bCurrentStyleBold = CBool(oCurrentStyle And FontStyle.Bold) = True
                bCurrentStyleItalic = CBool(oCurrentStyle And FontStyle.Italic) = True
                bCurrentStyleUnderline = CBool(oCurrentStyle And FontStyle.Underline) = True
                bCurrentStyleStrikeout = CBool(oCurrentStyle And FontStyle.Strikeout) = True
            End If

            Dim bAvailable As Boolean = True
            ' bAvailable is always True, so each test reads "if this style is available". A
            ' Regular current style never takes the first branch and lands on Regular if the
            ' family offers it.
            If bAvailable = (oCurrentStyle <> FontStyle.Regular AndAlso oFontFamily.IsStyleAvailable(oCurrentStyle)) Then
                ' Retain current style because font family is compatible
                oReturnStyle = oCurrentStyle
            ElseIf bAvailable = oFontFamily.IsStyleAvailable(FontStyle.Regular) Then
                ' Use regular style because font family is incompatible with current style 
                ' but regular style is compatilbe.
                oReturnStyle = FontStyle.Regular
            ElseIf bAvailable = oFontFamily.IsStyleAvailable(FontStyle.Bold) Then
                oReturnStyle = FontStyle.Bold
            ElseIf bAvailable = oFontFamily.IsStyleAvailable(FontStyle.Italic) Then
                oReturnStyle = FontStyle.Italic
            ElseIf bAvailable = oFontFamily.IsStyleAvailable(FontStyle.Underline) Then
                oReturnStyle = FontStyle.Underline
            ElseIf bAvailable = oFontFamily.IsStyleAvailable(FontStyle.Strikeout) Then
                oReturnStyle = FontStyle.Strikeout
            End If

            ' Example: the current style is Bold Or Italic (3) and the family lacks that pairing
            ' but has Regular and Bold. The cascade picks Regular, Bold is then added because Bold
            ' is available, and Italic is not, because Bold Or Italic is not, so Bold is returned.
            If (oCurrentStyle <> oReturnStyle) Then
                If bCurrentStyleBold AndAlso oFontFamily.IsStyleAvailable(oReturnStyle Or FontStyle.Bold) Then
                    ' Retain the current Bold style by adding it to our return value
                    oReturnStyle = oReturnStyle Or FontStyle.Bold
                End If

                If bCurrentStyleItalic AndAlso oFontFamily.IsStyleAvailable(oReturnStyle Or FontStyle.Italic) Then
                    ' Retain the current Italic style by adding it to our return value
                    oReturnStyle = oReturnStyle Or FontStyle.Italic
                End If

                If bCurrentStyleUnderline AndAlso oFontFamily.IsStyleAvailable(oReturnStyle Or FontStyle.Underline) Then
                    ' Retain the current Underline style by adding it to our return value
                    oReturnStyle = oReturnStyle Or FontStyle.Underline
                End If

                If bCurrentStyleStrikeout AndAlso oFontFamily.IsStyleAvailable(oReturnStyle Or FontStyle.Strikeout) Then
                    'Retain the current Strikeout style by adding it to our return value
                    oReturnStyle = oReturnStyle Or FontStyle.Strikeout
                End If
            End If
        End If

        oFontFamily.Dispose()
        Return oReturnStyle
    End Function

    Private Sub rtbMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rtbMain.Resize
        Try
            If (rtbMain.Width > 0 AndAlso rtbMain.Height > 0) Then
                ' The watermark label covers the box minus one pixel on each axis, matching the
                ' (1, 1) offset set on Load.
                lblWatermark.Size = New Size(rtbMain.Width - 1, rtbMain.Height - 1)
            End If
        Catch ex As Exception
            Debugger.Break()
        End Try
    End Sub

    Private Sub rtbMain_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rtbMain.TextChanged
        lblWatermark.Visible = bIsWatermarkVisible AndAlso Not rtbMain.Focused AndAlso String.IsNullOrEmpty(rtbMain.Text)
        If Not Me.Visible Then
            ' This code is to address the scenario where rich text is set
            ' and the control is not visible. The toolbar will not be
            ' synchronized with the selection font in this state.
            SyncToolbarWithSelection()
        End If
    End Sub

    Private Sub cmdSpellCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpellCheck.Click
        If (File.Exists(speMain.DictFilePath)) Then
            speMain.Check()
        Else
            MessageBox.Show("The dictionary file could not be located.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            cmdSpellCheck.Enabled = False
        End If
    End Sub

    Private Sub cmdTextCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTextCenter.Click
        rtbMain.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Center
    End Sub

    Private Sub cboTransparentColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cboTransparentColor.Click
        ' A click that follows picking a color in the popup only clears the flag. Otherwise a
        ' checked picker is turned off (Transparent), and an unchecked one takes the selection's
        ' background color if it has one.
        If Not bNewTransparentColorSelected Then
            If (cboTransparentColor.Checked) Then
                cboTransparentColor.SelectedColor = Color.Transparent
            ElseIf (Not rtbMain.SelectionBackColor.IsEmpty) Then
                cboTransparentColor.SelectedColor = rtbMain.SelectionBackColor
            End If
        Else
            bNewTransparentColorSelected = False
        End If
    End Sub

    Private Sub cboTransparentColor_PopupOpen(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.PopupOpenEventArgs) Handles cboTransparentColor.PopupOpen

        ' The Automatic and Reset items are created on the first opening only, so their click
        ' handlers are attached only once. Each is inserted just before the picker's last sub
        ' item.
        If (Not cboTransparentColor.SubItems.Contains("cmdAutoSelectColor")) Then
            Dim oTransparentColor As New ButtonItem()
            oTransparentColor.Name = "cmdAutoSelectColor"
            oTransparentColor.Text = "Automatic"
            oTransparentColor.Image = imlMain.Images("PICKER")
            oTransparentColor.BeginGroup = True
            oTransparentColor.Tooltip = "Automatically Set Transparent Color Based on Selection Background Color"
            cboTransparentColor.SubItems.Add(oTransparentColor, cboTransparentColor.SubItems.Count - 1)
            AddHandler oTransparentColor.Click, AddressOf AutoColorSelected
        End If

        ' Automatic is offered only when the selection has a real background color to copy.
        cboTransparentColor.SubItems("cmdAutoSelectColor").Enabled = (rtbMain.SelectionBackColor <> Color.Transparent AndAlso Not rtbMain.SelectionBackColor.IsEmpty)

        If (Not cboTransparentColor.SubItems.Contains("cmdResetTransparentColor")) Then
            Dim oTransparentColor As New ButtonItem()
            oTransparentColor.Name = "cmdResetTransparentColor"
            oTransparentColor.Text = "Reset Transparent Color"
            oTransparentColor.BeginGroup = True
            oTransparentColor.Tooltip = "Reset Transparent Color (No Color Will Be Rendered Transparent)"
            cboTransparentColor.SubItems.Add(oTransparentColor, cboTransparentColor.SubItems.Count - 1)
            AddHandler oTransparentColor.Click, AddressOf ResetTransparentColor
        End If

        ' Reset is offered only when a real transparent color is set.
        cboTransparentColor.SubItems("cmdResetTransparentColor").Enabled = (cboTransparentColor.SelectedColor <> Color.Transparent AndAlso Not cboTransparentColor.SelectedColor.IsEmpty)

    End Sub

    Private Sub AutoColorSelected(ByVal sender As Object, ByVal e As EventArgs)
        If (Not rtbMain.SelectionBackColor.IsEmpty) Then cboTransparentColor.SelectedColor = rtbMain.SelectionBackColor
    End Sub

    Private Sub ResetTransparentColor(ByVal sender As Object, ByVal e As EventArgs)
        cboTransparentColor.SelectedColor = Color.Transparent
    End Sub

    Private Sub cboTransparentColor_SelectedColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboTransparentColor.SelectedColorChanged
        ' Flags that the change came from the open popup so the Click that follows is skipped
        ' once. The checked state is then recomputed from the color for every change, including
        ' changes made in code.
        If (cboTransparentColor.Expanded) Then bNewTransparentColorSelected = True
        cboTransparentColor.Checked = (
            cboTransparentColor.SelectedColor <> Color.Transparent _
            AndAlso Not cboTransparentColor.SelectedColor.IsEmpty
        )
        RaiseEvent TransparentColorChanged()
    End Sub

    Private Sub cmdImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImage.Click
        ' In read-only mode the file dialog is not shown and the system beep sounds instead.
        If Not rtbMain.ReadOnly Then
            Using oImageDialog As New OpenFileDialog()
                oImageDialog.Filter = "All Image Files|*.bmp;*.ico;*.gif;*.jpeg;*.jpg;*.png;*.tif;*.tiff|Windows Bitmap(*.bmp)|*.bmp|Windows Icon(*.ico)|*.ico|Graphics Interchange Format (*.gif)|(*.gif)|JPEG File Interchange Format (*.jpg)|*.jpg;*.jpeg|Portable Network Graphics (*.png)|*.png|Tag Image File Format (*.tif)|*.tif;*.tiff"
                oImageDialog.FileName = String.Empty
                oImageDialog.CheckFileExists = True
                oImageDialog.CheckPathExists = True
                oImageDialog.Multiselect = False
                If oImageDialog.ShowDialog() = DialogResult.OK Then
                    Dim oInsertImage As New clsInsertImage
                    ' The chosen path and rtbMain are passed to clsInsertImage.InsertImage, which
                    ' performs the insertion.
                    oInsertImage.InsertImage(rtbMain, oImageDialog.FileName)
                End If
            End Using
        Else
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' The watermark label sits over the text box and would otherwise take the click, so the click
    ''' focuses the box, and the box's Enter handler then hides the label.
    ''' </summary>
    Private Sub lblWatermark_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblWatermark.MouseDown
        rtbMain.Focus()
    End Sub

    Private Sub RichTextEditor_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
        ' Makes the size combo editable, undoing the list-only style set by DefaultRTFFont.
        cboFontSize.DropDownStyle = ComboBoxStyle.DropDown
    End Sub

    Private Sub cmdContextInsertHyperlink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContextInsertHyperlink.Click
        RaiseEvent ContextMenuInsertHyperlinkClick()
    End Sub

    Private Sub cmdCustomContextMenuOption2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCustomContextMenuOption1.Click
        RaiseEvent CustomContextMenuOption1Click()
    End Sub

    Private Sub cmdCustomContextMenuOption3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCustomContextMenuOption2.Click
        RaiseEvent CustomContextMenuOption2Click()
    End Sub

    Private Sub cmdContextMenuCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContextMenuCopy.Click
        rtbMain.Copy()
    End Sub

    Private Sub cmdContextMenuCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContextMenuCut.Click
        rtbMain.Cut()
    End Sub

    Private Sub cmdContextMenuDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContextMenuDelete.Click
        Dim bCancelSelectionDelete As Boolean

        ' The delete goes through BeforeDeleteProtectedSelection when the selection is protected
        ' as a whole or contains any protected character. A listener can cancel it through the
        ' ByRef flag.
        If (rtbMain.SelectionProtected OrElse SelectionContainsProtectedText()) Then
            RaiseEvent BeforeDeleteProtectedSelection(bCancelSelectionDelete)
        End If

        If Not bCancelSelectionDelete Then
            ' Protection is cleared first because protected text cannot be replaced. Without this
            ' the empty-string assignment would not remove it.
            rtbMain.SelectionProtected = False
            rtbMain.SelectedText = String.Empty
        End If
    End Sub

    Private Sub cmdContextMenuPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContextMenuPaste.Click
        If (Not My.Computer.Clipboard.ContainsImage AndAlso Not My.Computer.Clipboard.ContainsFileDropList AndAlso Not My.Computer.Clipboard.ContainsAudio) Then
            rtbMain.Paste()
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables every top-level toolbar item and the items one level inside any
    ''' ItemContainer. Spell check additionally needs the dictionary file, and the toolbar is
    ''' resynced afterwards.
    ''' </summary>
    Private Sub EnableToolbar(ByVal bEnable As Boolean)
        For Each oTool As BaseItem In barTools.Items
            If TypeOf oTool Is ItemContainer Then
                For Each oSubTool As BaseItem In oTool.SubItems
                    oSubTool.Enabled = bEnable
                Next
            End If
            oTool.Enabled = bEnable
        Next
        cmdSpellCheck.Enabled = (bEnable AndAlso File.Exists(speMain.DictFilePath))

        SyncToolbarWithSelection()
    End Sub

    Private Sub cmdContextMenu_PopupOpen(ByVal sender As Object, ByVal e As PopupOpenEventArgs) Handles cmdContextMenu.PopupOpen
        Dim bSelectionProtected As Boolean = rtbMain.SelectionProtected
        Dim iSelLength As Integer = rtbMain.SelectionLength

        ' Copy, Cut, Paste and Insert Hyperlink are all blocked on protected selections. Delete is
        ' not, because it is routed through BeforeDeleteProtectedSelection instead.
        cmdContextMenuCopy.Enabled = Not bSelectionProtected AndAlso rtbMain.Enabled AndAlso iSelLength > 0
        cmdContextMenuCut.Enabled = Not bSelectionProtected AndAlso Not rtbMain.ReadOnly AndAlso rtbMain.Enabled AndAlso iSelLength > 0
        cmdContextMenuPaste.Enabled = Not bSelectionProtected AndAlso Not rtbMain.ReadOnly AndAlso rtbMain.Enabled
        cmdContextInsertHyperlink.Enabled = Not bSelectionProtected AndAlso Not rtbMain.ReadOnly AndAlso rtbMain.Enabled
        cmdContextMenuDelete.Enabled = Not rtbMain.ReadOnly AndAlso rtbMain.Enabled AndAlso iSelLength > 0

        ' The visibility flags set through the public properties are applied here, so they take
        ' effect on the next opening. ContextMenuOpen is raised afterwards so the host has the
        ' last word.
        cmdContextInsertHyperlink.Visible = _IsInsertHyperlinkContextMenuOptionVisible
        cmdCustomContextMenuOption1.Visible = _IsCustomContextMenuOption1Visible
        cmdCustomContextMenuOption2.Visible = _IsCustomContextMenuOption2Visible
        RaiseEvent ContextMenuOpen(cmdContextMenu)
    End Sub

    Private Sub cmdContextMenu_PopupClose(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContextMenu.PopupClose
        RaiseEvent ContextMenuClosing(cmdContextMenu)
    End Sub
#End Region ' Event Handlers

    Public Sub SetHighlightColor(ByVal eHighlightColor As DevComponents.DotNetBar.Validator.eHighlightColor)
        hltRequired.SetHighlightColor(pnlRTBContainer, eHighlightColor)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Dim oComClientStartup As New Keyoti.RapidSpell.ComClientInteropSupport()
        oComClientStartup.Key = "YOUR-RAPIDSPELL-KEY"
        ' The designer-assigned title image is moved into Tag and hidden. The ReadOnly setter
        ' shows it again only in read-only mode.
        lblTitle.Tag = lblTitle.Image
        lblTitle.Image = Nothing
    End Sub

    Private Sub cboLanguage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboLanguage.SelectedIndexChanged
        RaiseEvent LanguageChanged(cboLanguage.SelectedIndex)
    End Sub

    Private Sub cmdLanguageAction_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLanguageAction.Click
        RaiseEvent LanguageActionClick()
    End Sub
End Class
