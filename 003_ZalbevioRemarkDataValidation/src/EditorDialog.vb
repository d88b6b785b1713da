Imports System.IO
Imports Zalbevio.Remark.Data.Validation.Persistence

''' <summary>
''' The rule editor window that Editor shows: the profile's rules on the left, the chosen rule's
''' conditions and actions on the right, and a tool strip to open and save the profile, keep a
''' rule, remove it, group conditions and show the value tips or help.
''' </summary>
Friend Class EditorDialog
    Inherits Form

    ''' <summary>
    ''' The dialog passes itself as parent and leaves showing help entirely to whoever handles the
    ''' event.
    ''' </summary>
    Public Event ShowHelp(parent As Form)

    ''' <summary>
    ''' Whether the host lets the profile run when the editor closes; the check box is offered only
    ''' then.
    ''' </summary>
    Public Property IsAutoRunEnabled As Boolean = True

    ''' <summary>
    ''' The profile's name doubles as the file path: ButtonSave_Click writes to it and UpdateTitle
    ''' shows its file part. It is empty for a profile that has not been saved.
    ''' </summary>
    Public ReadOnly Property ActiveProfileName As String
        Get
            Return _Profile.Name
        End Get
    End Property

    ''' <summary>
    ''' Both conditions must hold. EditorDialog_Load also disables the check box when auto-run is
    ''' off, so a tick left from elsewhere cannot turn it on.
    ''' </summary>
    Public ReadOnly Property RunProfileOnExit As Boolean
        Get
            Return IsAutoRunEnabled AndAlso CheckRunOnExit.Checked
        End Get
    End Property

    ''' <summary>
    ''' Built once from the template and passed to every grid helper. Profiles opened later are read
    ''' and checked against this same template.
    ''' </summary>
    Private ReadOnly _TemplateRefs As TemplateReferences
    ''' <summary>
    ''' WithEvents makes assigning a new profile, as ButtonOpen_Click does, move the
    ''' DirtyStateChanged handler to it automatically.
    ''' </summary>
    Private WithEvents _Profile As Profile
    ''' <summary>
    ''' Created on first use and created again after the user closes it; see ButtonTips_Click.
    ''' </summary>
    Private _Tips As CriteriaTips

    Friend WithEvents ToolStripMain As ToolStrip
    Friend WithEvents ButtonOpen, ButtonSave, ButtonNewRule, ButtonKeepRule, ButtonRemoveRule, ButtonGroup, ButtonUngroup, ButtonResetGroups, ButtonTips, ButtonHelp As ToolStripButton
    Friend WithEvents ListRules As CustomListView
    Friend WithEvents GridConditions, GridActions As DataGridView
    Friend WithEvents CheckRunOnExit As CheckBox
    Friend WithEvents ButtonClose As Button
    Friend ProgressSave As ToolStripProgressBar
    Friend LabelProfile As ToolStripStatusLabel

    ''' <summary>
    ''' An existing profile file is opened; any other name starts an empty profile that is saved
    ''' under that name.
    ''' </summary>
    Public Sub New(template As Template, profile As String)
        InitializeComponent()
        ' _TemplateRefs has to exist before InitializeConditionsGrid, which receives it.
        _TemplateRefs = New TemplateReferences(template)
        TemplateReadType = template.Type
        InitializeConditionsGrid(GridConditions, _TemplateRefs)
        InitializeActionsGrid(GridActions)

        Dim compatibility As Validator.ProfileCompatibility
        ' Only an existing file is opened. If opening yields Nothing, the next line falls back to
        ' an empty profile.
        If File.Exists(profile) Then _Profile = OpenValidationProfile(profile, _TemplateRefs, compatibility)
        ' Example: "rules.json" not on disk gives a new profile named "rules.json", which Save
        ' writes without asking. An existing file that failed to open gives an empty name, so Save
        ' asks for a file. A Nothing argument also gives an empty name.
        If _Profile Is Nothing Then _Profile = New Profile(template) With {.Name = If(File.Exists(profile), String.Empty, If(profile, String.Empty))}
    End Sub

    Private Sub InitializeComponent()
        ButtonOpen = New ToolStripButton("Open")
        ButtonSave = New ToolStripButton("Save")
        ButtonNewRule = New ToolStripButton("New rule")
        ButtonKeepRule = New ToolStripButton("Keep rule")
        ButtonRemoveRule = New ToolStripButton("Remove rule")
        ButtonGroup = New ToolStripButton(My.Resources.GroupStatement)
        ButtonUngroup = New ToolStripButton(My.Resources.UngroupStatement)
        ButtonResetGroups = New ToolStripButton("Reset grouping")
        ButtonTips = New ToolStripButton("Value tips")
        ButtonHelp = New ToolStripButton("Help") With {.Alignment = ToolStripItemAlignment.Right}
        ToolStripMain = New ToolStrip()
        ToolStripMain.Items.AddRange(New ToolStripItem() {ButtonOpen, ButtonSave, New ToolStripSeparator(), ButtonNewRule, ButtonKeepRule, ButtonRemoveRule, New ToolStripSeparator(),
                                     ButtonGroup, ButtonUngroup, ButtonResetGroups, New ToolStripSeparator(), ButtonTips, ButtonHelp})
        ToolStripMain.Renderer = New CustomToolStripRenderer() With {.DangerButtons = New List(Of ToolStripButton) From {ButtonRemoveRule}}

        ProgressSave = New ToolStripProgressBar() With {.Visible = False}
        LabelProfile = New ToolStripStatusLabel()
        Dim statusStrip As New StatusStrip()
        statusStrip.Items.AddRange(New ToolStripItem() {ProgressSave, LabelProfile})

        ListRules = New CustomListView() With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False, .MultiSelect = False, .HeaderStyle = ColumnHeaderStyle.Nonclickable}
        ListRules.Columns.Add("Rules", 400)

        GridConditions = NewGrid(New DataGridViewComboBoxColumn() With {.HeaderText = "Question", .FillWeight = 30},
                                 New DataGridViewComboBoxColumn() With {.HeaderText = "Operator", .FillWeight = 25},
                                 New DataGridViewEditableComboBoxColumn() With {.HeaderText = "Value", .FillWeight = 30},
                                 New DataGridViewCheckBoxColumn() With {.HeaderText = My.Resources.ConjunctionAnd, .FillWeight = 8},
                                 New DataGridViewCheckBoxColumn() With {.HeaderText = My.Resources.ConjunctionOr, .FillWeight = 8},
                                 New DataGridViewTextBoxColumn() With {.Visible = False},
                                 New DataGridViewTextBoxColumn() With {.Visible = False})
        GridConditions.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        GridActions = NewGrid(New DataGridViewComboBoxColumn() With {.HeaderText = "Action", .FillWeight = 25},
                              New DataGridViewEditableMultiSelectComboBoxColumn() With {.HeaderText = "Questions", .FillWeight = 35},
                              New DataGridViewEditableMultiSelectComboBoxColumn() With {.HeaderText = "Value", .FillWeight = 35},
                              New DataGridViewCheckBoxColumn() With {.HeaderText = My.Resources.ConjunctionAnd, .FillWeight = 8})

        Dim splitGrids As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        splitGrids.Panel1.Controls.Add(GridConditions)
        splitGrids.Panel2.Controls.Add(GridActions)
        Dim splitMain As New SplitContainer() With {.Dock = DockStyle.Fill}
        splitMain.Panel1.Controls.Add(ListRules)
        splitMain.Panel2.Controls.Add(splitGrids)

        CheckRunOnExit = New CheckBox() With {.Text = "Run the profile when the editor closes", .AutoSize = True, .Location = New Point(12, 10)}
        ButtonClose = New Button() With {.Text = "Close", .Anchor = AnchorStyles.Top Or AnchorStyles.Right, .Location = New Point(800, 6), .Size = New Size(88, 26), .DialogResult = DialogResult.OK}
        Dim panelBottom As New Panel() With {.Dock = DockStyle.Bottom, .Size = New Size(900, 40)}
        panelBottom.Controls.AddRange(New Control() {CheckRunOnExit, ButtonClose})

        Name = "EditorDialog"
        ClientSize = New Size(900, 560)
        StartPosition = FormStartPosition.CenterScreen
        AcceptButton = ButtonClose
        Controls.AddRange(New Control() {splitMain, panelBottom, statusStrip, ToolStripMain})
        splitMain.SplitterDistance = 300
    End Sub

    ''' <summary>
    ''' Users cannot add or delete rows, so row counts change only through ClearRule, LoadRule and
    ''' the link-checkbox handlers.
    ''' </summary>
    Private Shared Function NewGrid(ParamArray columns As DataGridViewColumn()) As DataGridView
        Dim grid As New DataGridView() With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .RowHeadersWidth = 24}
        grid.Columns.AddRange(columns)
        Return grid
    End Function

    ''' <summary>
    ''' IsAutoRunEnabled is a public property the host can set after construction. It is therefore
    ''' read at Load rather than in the constructor.
    ''' </summary>
    Private Sub EditorDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        CheckRunOnExit.Enabled = IsAutoRunEnabled
        RefreshRules()
        UpdateTitle()
    End Sub

#Region " Rules "

    ''' <summary>
    ''' Lists every rule of the profile by its conditions, read back through the conditions grid.
    ''' </summary>
    Private Sub RefreshRules()
        ' Each rule is loaded into the conditions grid and read back by RuleText, so the list
        ' shows the same formatting the editor uses. This overwrites the grids, which is why
        ' ClearRule runs at the end.
        ListRules.Items.Clear()
        For Each r As Rule In _Profile.Rules
            LoadRule(r)
            ListRules.Items.Add(RuleText())
        Next
        ClearRule()
    End Sub

    ''' <summary>
    ''' Newlines are replaced by spaces so a multi-line condition text fits on a single list row.
    ''' </summary>
    Private Function RuleText() As String
        Return ConditionsToString(GridConditions, False, _TemplateRefs).Replace(Environment.NewLine, " ")
    End Function

    ''' <summary>
    ''' Leaves one empty row in each grid to type into. The group buttons are refreshed because
    ''' grouping has just been cleared.
    ''' </summary>
    Private Sub ClearRule()
        GridConditions.Rows.Clear()
        GridConditions.RowCount = 1
        ClearStatementGrouping(GridConditions)
        GridActions.Rows.Clear()
        GridActions.RowCount = 1
        UpdateGroupButtons()
    End Sub

    ''' <summary>
    ''' Writes a rule into the two grids, one row a condition and one row an action.
    ''' </summary>
    Private Sub LoadRule(rule As Rule)
        GridConditions.Rows.Clear()
        For Each c As Condition In rule.Conditions
            Dim cells As DataGridViewCellCollection = GridConditions.Rows(GridConditions.Rows.Add()).Cells
            ' An empty or missing question id becomes Nothing rather than an empty string, so the
            ' combo cell is left blank.
            cells(ConditionsColumn.Question).Value = If(String.IsNullOrEmpty(c.Question?.Id), Nothing, c.Question.Id)
            cells(ConditionsColumn.Operator).Value = c.Operator
            cells(ConditionsColumn.Value).Value = c.Value
            ' Both check boxes come from the single Link value, so at most one of And and Or is
            ' ticked.
            cells(ConditionsColumn.And).Value = (c.Link = Condition.StatementLink.And)
            cells(ConditionsColumn.Or).Value = (c.Link = Condition.StatementLink.Or)
            cells(ConditionsColumn.GroupStart).Value = c.GroupStart
            cells(ConditionsColumn.GroupEnd).Value = c.GroupEnd
        Next

        ' Built once per load and shared by every action row. Each item is keyed by kvp.Value.Key
        ' and labelled by kvp.Key from the ByName lookup.
        Dim questionItems As List(Of RuleComboListItem) = _TemplateRefs.Questions(TemplateReferences.SearchType.ByName).Select(Function(kvp) New RuleComboListItem(kvp.Value.Key, kvp.Key)).ToList()
        GridActions.Rows.Clear()
        For Each a As Action In rule.Actions
            Dim row As DataGridViewRow = GridActions.Rows(GridActions.Rows.Add())
            ' Stores the action as the text of its integer value.
            row.Cells(ActionColumn.Action).Value = CStr(CInt(a.Action))
            DirectCast(row.Cells(ActionColumn.Question), EditableMultiSelectComboBoxCell).ReloadCellState(row.Cells(ActionColumn.Question), questionItems, a.Questions.Select(Function(q) q.Id).ToList())
            ' SetData actions carry a free value. Every other action carries flags, offered as a
            ' multi-select list.
            If a.Action = ActionType.SetData Then
                row.Cells(ActionColumn.Value).Value = a.Value
            Else
                ' For SetFlags the None flag is left out of the choices, while other flag actions
                ' keep it. Each item is keyed by the flag's integer and labelled by
                ' FlagTypeAsString for the action.
                Dim flagItems As List(Of RuleComboListItem) = TemplateDataFlags().Where(Function(f) Not (a.Action = ActionType.SetFlags AndAlso f = FlagType.None)).Select(Function(f) New RuleComboListItem(CInt(f), FlagTypeAsString(f, a.Action))).ToList()
                DirectCast(row.Cells(ActionColumn.Value), EditableMultiSelectComboBoxCell).ReloadCellState(row.Cells(ActionColumn.Value), flagItems, a.Flags.Select(Function(f) CStr(CInt(f))).ToList())
            End If
            row.Cells(ActionColumn.And).Value = (a.Link = Action.ActionLink.And)
        Next
        ' A rule with no conditions or no actions still leaves one row to edit in each grid.
        If GridConditions.RowCount = 0 Then GridConditions.RowCount = 1
        If GridActions.RowCount = 0 Then GridActions.RowCount = 1
    End Sub

    Private Sub ListRules_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListRules.SelectedIndexChanged
        ' Relies on list items and _Profile.Rules sharing the same index order. RefreshRules, Keep
        ' and Remove all maintain that order.
        If ListRules.SelectedIndices.Count > 0 Then LoadRule(_Profile.Rules(ListRules.SelectedIndices(0)))
    End Sub

    Private Sub ButtonNewRule_Click(sender As Object, e As EventArgs) Handles ButtonNewRule.Click
        ListRules.SelectedItems.Clear()
        ClearRule()
    End Sub

    ''' <summary>
    ''' Keeps the grids' rule in the profile: in place of the chosen rule, else as a new one.
    ''' </summary>
    Private Sub ButtonKeepRule_Click(sender As Object, e As EventArgs) Handles ButtonKeepRule.Click
        ' Commits any cell still in edit. Without this, RuleEditorAsRule would miss the value
        ' being typed.
        GridConditions.EndEdit()
        GridActions.EndEdit()
        Dim rule As Rule = RuleEditorAsRule(GridConditions, GridActions, _TemplateRefs)
        rule.Profile = _Profile
        ' A rule that fails validation is dropped before anything in the profile or the list
        ' changes.
        If Not rule.Validate() Then Return

        ' Example: with the third rule selected, Keep replaces index 2 and its list text and
        ' leaves the grids as they are. With nothing selected, the rule is appended and the grids
        ' are cleared for the next one.
        If ListRules.SelectedIndices.Count > 0 Then
            Dim index As Integer = ListRules.SelectedIndices(0)
            _Profile.Rules(index) = rule
            ListRules.Items(index).Text = RuleText()
        Else
            _Profile.Rules.Add(rule)
            ListRules.Items.Add(RuleText())
            ClearRule()
        End If
        _Profile.IsDirty = True
    End Sub

    Private Sub ButtonRemoveRule_Click(sender As Object, e As EventArgs) Handles ButtonRemoveRule.Click
        If ListRules.SelectedIndices.Count = 0 Then Return
        Dim index As Integer = ListRules.SelectedIndices(0)
        ' Removing from the profile and the list at the same index keeps the two aligned.
        _Profile.Rules.RemoveAt(index)
        ListRules.Items.RemoveAt(index)
        ClearRule()
        _Profile.IsDirty = True
    End Sub

#End Region

#Region " Profile "

    Private Sub ButtonOpen_Click(sender As Object, e As EventArgs) Handles ButtonOpen.Click
        Using dialog As New OpenFileDialog() With {.Filter = "Validation profiles (*.json)|*.json|All files (*.*)|*.*"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Dim compatibility As Validator.ProfileCompatibility
                Dim loaded As Profile = OpenValidationProfile(dialog.FileName, _TemplateRefs, compatibility)
                ' A Nothing result leaves the current profile, list and title untouched.
                If loaded Is Nothing Then Return
                _Profile = loaded
                RefreshRules()
                UpdateTitle()
            Catch ex As Exception
                ShowException(ex, Me)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Saves under the profile's name, asking for one when it has none.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        ' Validation runs before any file dialog, so an invalid profile never prompts for a file
        ' name.
        If Not _Profile.Validate() Then Return
        Dim filename As String = _Profile.Name
        If String.IsNullOrEmpty(filename) Then
            Using dialog As New SaveFileDialog() With {.Filter = "Validation profiles (*.json)|*.json", .DefaultExt = "json"}
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                filename = dialog.FileName
            End Using
        End If
        Try
            ' IsDirty is cleared only when the save reports success. The Finally block hides the
            ' progress bar and refreshes the title even after an exception.
            If SaveValidationProfile(_Profile, filename, ProgressSave) Then _Profile.IsDirty = False
        Catch ex As Exception
            ShowException(ex, Me)
        Finally
            ProgressSave.Visible = False
            UpdateTitle()
        End Try
    End Sub

    Private Sub Profile_DirtyStateChanged() Handles _Profile.DirtyStateChanged
        UpdateTitle()
    End Sub

    Private Sub UpdateTitle()
        ' Example: a dirty profile named with a path ending in "rules.json" gives "Data validation
        ' - rules.json *". An empty name shows "(new profile)", and the status label shows the
        ' full name.
        Text = "Data validation - " & If(String.IsNullOrEmpty(_Profile.Name), "(new profile)", Path.GetFileName(_Profile.Name)) & If(_Profile.IsDirty, " *", String.Empty)
        LabelProfile.Text = _Profile.Name
    End Sub

#End Region

#Region " Grids "

    Private Sub GridConditions_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles GridConditions.EditingControlShowing
        ' Only the value column uses this editing control. Its list is refilled each time editing
        ' starts, so it reflects the row as it is at that moment.
        Dim valueControl As EditableComboBoxEditingControl = TryCast(e.Control, EditableComboBoxEditingControl)
        If valueControl Is Nothing Then Return
        valueControl.Items.Clear()
        valueControl.Items.AddRange(GetConditionValueList(GridConditions.CurrentRow, _TemplateRefs).ToArray())
    End Sub

    Private Sub GridActions_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles GridActions.EditingControlShowing
        ' The question column gets the ByName lookup and the value column the ById lookup. Other
        ' columns are left as the grid sets them up.
        Select Case GridActions.CurrentCell.ColumnIndex
            Case ActionColumn.Question : PopulateActionQuestionsList(GridActions, e.Control, _TemplateRefs.Questions(TemplateReferences.SearchType.ByName))
            Case ActionColumn.Value : InitializeActionValueCell(GridActions, e.Control, _TemplateRefs.Questions(TemplateReferences.SearchType.ById))
        End Select
    End Sub

    ''' <summary>
    ''' Ticking And or Or adds a row for the next condition; clearing both drops the rows after.
    ''' </summary>
    Private Sub GridConditions_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles GridConditions.CellContentClick
        ' Ignores header clicks (RowIndex -1) and every column other than And and Or.
        If e.RowIndex < 0 OrElse (e.ColumnIndex <> ConditionsColumn.And AndAlso e.ColumnIndex <> ConditionsColumn.Or) Then Return
        Dim row As DataGridViewRow = GridConditions.Rows(e.RowIndex)
        ' The link state is read before CommitEdit, because the check box's new value reaches the
        ' cell only on commit. ConditionLinkChanged compares the old state with the new one.
        Dim wasLinked As Boolean = IsConditionLinked(row)
        GridConditions.CommitEdit(DataGridViewDataErrorContexts.Commit)
        ConditionLinkChanged(row, wasLinked)
    End Sub

    Private Sub GridActions_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles GridActions.CellContentClick
        If e.RowIndex < 0 OrElse e.ColumnIndex <> ActionColumn.And Then Return
        Dim row As DataGridViewRow = GridActions.Rows(e.RowIndex)
        ' Same ordering as for conditions: the old state is read first, then committed.
        Dim wasLinked As Boolean = IsRowLinked(row)
        GridActions.CommitEdit(DataGridViewDataErrorContexts.Commit)
        ActionLinkChanged(row, wasLinked)
    End Sub

    Private Sub GridConditions_SelectionChanged(sender As Object, e As EventArgs) Handles GridConditions.SelectionChanged
        ' Runs before UpdateGroupButtons so the grouping state is read from the adjusted
        ' selection.
        AutoSelectRowsBasedOnCellSelection(GridConditions)
        UpdateGroupButtons()
    End Sub

    Private Sub UpdateGroupButtons()
        ' Both the text and the enabled state of the grouping buttons come from the current grid.
        Dim info As New StatementGroupingInfo(GridConditions)
        ButtonGroup.Text = info.GroupText
        ButtonGroup.Enabled = info.IsGroupEnabled
        ButtonUngroup.Text = info.UngroupText
        ButtonUngroup.Enabled = info.IsUngroupEnabled
        ButtonResetGroups.Enabled = info.IsResetGroupingEnabled
    End Sub

    Private Sub ButtonGroup_Click(sender As Object, e As EventArgs) Handles ButtonGroup.Click
        GroupStatements(GridConditions)
        UpdateGroupButtons()
    End Sub

    Private Sub ButtonUngroup_Click(sender As Object, e As EventArgs) Handles ButtonUngroup.Click
        UngroupStatements(GridConditions)
        UpdateGroupButtons()
    End Sub

    Private Sub ButtonResetGroups_Click(sender As Object, e As EventArgs) Handles ButtonResetGroups.Click
        ClearStatementGrouping(GridConditions)
        UpdateGroupButtons()
    End Sub

#End Region

    Private Sub ButtonTips_Click(sender As Object, e As EventArgs) Handles ButtonTips.Click
        ' A modeless form is disposed once the user closes it and cannot be shown again, hence the
        ' IsDisposed check.
        If _Tips Is Nothing OrElse _Tips.IsDisposed Then _Tips = New CriteriaTips()
        If Not _Tips.Visible Then _Tips.Show(Me)
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        RaiseEvent ShowHelp(Me)
    End Sub

End Class
