' Builds and reads back a DataGridView of validation actions whose columns are reached through
' ActionColumn. The columns are an Action combo box, a multi-select Question column, a Value
' column whose editor changes with the chosen action, and an And checkbox. InitializeActionsGrid
' fills the action list and styles the header. The Questions and Value routines take the grid's
' active editing control and read the current row's cells, so the Action and Question cells must
' already hold their choices before the Value editor is set up. Saved selections are read through
' SelectedListItems from the cell's SelectedValues list, not its shown text. ToActions turns each
' row into a Persistence.Action, and ActionLinkChanged adds or removes rows when the And checkbox
' flips.
Imports System.Windows.Forms
Imports Zalbevio.Remark.Data.Validation.Persistence
Imports Template = Zalbevio.Remark.Template

Friend Module ActionsGrid

    ''' <summary>
    ''' Both steps look up columns with DirectCast, so an InvalidCastException follows if the Action
    ''' or And column is of another type.
    ''' </summary>
    Friend Sub InitializeActionsGrid(grid As DataGridView)
        PopulateActionList(grid)
        ApplyGridStyle(grid)
    End Sub

    ''' <summary>
    ''' Center the checkbox column header and keep the header selection colors unchanged
    ''' </summary>
    Private Sub ApplyGridStyle(grid As DataGridView)
        Dim checkboxColumn As DataGridViewCheckBoxColumn = DirectCast(grid.Columns(ActionColumn.And), DataGridViewCheckBoxColumn)
        checkboxColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' Override the selection colors so the selected header always looks unclicked
        grid.ColumnHeadersDefaultCellStyle.SelectionBackColor = grid.ColumnHeadersDefaultCellStyle.BackColor
    End Sub

#Region " Actions Column "
    ''' <summary>
    ''' Convert the ActionType enumeration to readable text
    ''' </summary>
    Friend Function ActionTypeAsText(action As ActionType) As String
        ' Any value other than the three listed, including None, maps to an empty string; the
        ' texts come from the project resources.
        Select Case action
            Case ActionType.SetData
                Return My.Resources.ActionSetData
            Case ActionType.SetFlags
                Return My.Resources.ActionSetFlags
            Case ActionType.ClearFlags
                Return My.Resources.ActionClearFlags
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' The dropdown shows the items in SetFlags, ClearFlags, SetData order. Each item carries the
    ''' enum value as its Id and the resource text as its Name, so the cell displays the text but
    ''' stores the Id. GetActionTypeFromCell later reads that stored value back as text through
    ''' Enum.TryParse, which accepts either the enum's name or its numeric form.
    ''' </summary>
    Private Sub PopulateActionList(grid As DataGridView)
        Dim actionColumn As DataGridViewComboBoxColumn = DirectCast(grid.Columns(Zalbevio.Remark.Data.Validation.ActionColumn.Action), DataGridViewComboBoxColumn)
        ' Clearing first keeps a repeated initialisation from doubling the entries.
        actionColumn.Items.Clear()
        actionColumn.Items.Add(New RuleComboListItem(ActionType.SetFlags, ActionTypeAsText(ActionType.SetFlags)))
        actionColumn.Items.Add(New RuleComboListItem(ActionType.ClearFlags, ActionTypeAsText(ActionType.ClearFlags)))
        actionColumn.Items.Add(New RuleComboListItem(ActionType.SetData, ActionTypeAsText(ActionType.SetData)))
        actionColumn.DisplayMember = "Name"
        actionColumn.ValueMember = "Id"
        actionColumn.ValueType = GetType(String)
    End Sub

#End Region

#Region " Questions Column "

    ''' <summary>
    ''' Refills the Question editor with one item per dictionary entry. Each item pairs question.Key
    ''' with the dictionary key. An item is pre-selected when question.Key is among the keys already
    ''' stored in the current row's Question cell.
    ''' </summary>
    Friend Sub PopulateActionQuestionsList(grid As DataGridView, editControl As Control, questions As Dictionary(Of String, Question))
        ' Returns without change when another kind of editor is active.
        If grid Is Nothing OrElse editControl Is Nothing OrElse Not TypeOf (editControl) Is EditableMultiSelectComboBoxEditingControl Then
            Return
        End If

        Dim comboBoxControl As EditableMultiSelectComboBoxEditingControl = DirectCast(editControl, EditableMultiSelectComboBoxEditingControl)
        Try
            comboBoxControl.SuspendLayout()
            comboBoxControl.Items.Clear()
            ' The text is read-only, so the value can only come from list picks; MultiExtended
            ' lets several questions be chosen at once.
            comboBoxControl.IsTextReadonly = True

            comboBoxControl.SelectionMode = SelectionMode.MultiExtended

            ' A Nothing dictionary leaves the list empty; the Return still runs the Finally block,
            ' so ResumeLayout stays paired with SuspendLayout.
            If questions Is Nothing Then
                Return
            End If

            ' Needs grid.CurrentRow, so this must run while a cell is being edited.
            Dim selectedQuestions As List(Of String) = Zalbevio.Remark.Data.Validation.ActionsGrid.SelectedListItems(Of String)(grid.CurrentRow.Cells(ActionColumn.Question))
            For Each kvp As KeyValuePair(Of String, Question) In questions
                Dim key As String = kvp.Key
                Dim question As Question = kvp.Value
                Dim index As Integer = comboBoxControl.Items.Add(New RuleComboListItem(question.Key, key))
                ' List.Find returns Nothing when no stored key matches, which leaves the item
                ' unselected.
                comboBoxControl.SetSelected(index, selectedQuestions.Find(Function(item) item.Equals(question.Key)) IsNot Nothing)
            Next

            comboBoxControl.DisplayMember = "Name"
            comboBoxControl.ValueMember = "Id"
            comboBoxControl.AutoCompleteSource = AutoCompleteSource.ListItems
            comboBoxControl.AutoCompleteMode = AutoCompleteMode.Suggest

            ' An empty list gets the Simple style, so no dropdown button is shown for it.
            comboBoxControl.DropDownStyle = If(comboBoxControl.Items.Count > 0, ComboBoxStyle.DropDown, ComboBoxStyle.Simple)
        Finally
            comboBoxControl.ResumeLayout()
        End Try
    End Sub

#End Region


#Region " Value Column "

    ''' <summary>
    ''' The same flag can read differently by context. None shows the FlagAll text when clearing
    ''' flags and FlagNone otherwise. Image shows FlagInput only when the template's read type is
    ''' Interactive at call time. Unlisted values give an empty string.
    ''' </summary>
    Friend Function FlagTypeAsString(flag As FlagType, actionKind As ActionType) As String
        Select Case flag
            Case FlagType.None
                If actionKind = ActionType.ClearFlags Then
                    Return My.Resources.FlagAll
                Else
                    Return My.Resources.FlagNone
                End If
            Case FlagType.Barcode
                Return My.Resources.FlagBarcode
            Case FlagType.Blank
                Return My.Resources.FlagBlank
            Case FlagType.DatabaseVerification
                Return My.Resources.FlagDatabase
            Case FlagType.Duplicate
                Return My.Resources.FlagDuplicate
            Case FlagType.Error
                Return My.Resources.FlagError
            Case FlagType.Icr
                Return My.Resources.FlagIcr
            Case FlagType.Image
                If Common.TemplateReadType() = Zalbevio.Remark.Template.ReadType.Interactive Then
                    Return My.Resources.FlagInput
                Else
                    Return My.Resources.FlagImage
                End If
            Case FlagType.Mult
                Return My.Resources.FlagMult
            Case FlagType.Ocr
                Return My.Resources.FlagOcr
            Case FlagType.DataValidation
                Return My.Resources.FlagDataValidation
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Chooses the Value editor from the row's Action cell. For example, SetData with exactly one
    ''' selected question that has a visible, non-empty choice list gets a single-pick answer list.
    ''' SetData with zero or two questions gets an editable text box. SetFlags and ClearFlags get
    ''' the flags list. None or an unparsable action gets a read-only text box.
    ''' </summary>
    Friend Sub InitializeActionValueCell(grid As DataGridView, editControl As Control, questions As Dictionary(Of String, Question))
        Dim actionKind As ActionType = GetActionTypeFromCell(grid.CurrentRow.Cells(ActionColumn.Action))
        Dim selectedItems As List(Of String) = SelectedListItems(Of String)(grid.CurrentRow.Cells(ActionColumn.Question))

        Select Case actionKind
            Case ActionType.None
                SetValueCellToTextbox(editControl, isReadOnly:=True)
            Case ActionType.SetData
                Dim isCellSetup As Boolean = False
                ' Only a single selected question can supply the answer choices; any other count
                ' falls back to free text.
                If selectedItems.Count = 1 Then
                    Dim question As String = selectedItems.First()
                    ' ContainsKey skips a stored question key that is no longer in the dictionary.
                    ' A False result from the populate call also leads to the text box.
                    If questions.ContainsKey(question) AndAlso PopulateActionAnswerChoiceList(grid, editControl, questions(question)) Then
                        ' If we successfully setup the cell as a AnswerChoiceList, our work is done, else we fall through to set the cell to a textbox
                        isCellSetup = True
                    End If
                End If

                If Not isCellSetup Then
                    SetValueCellToTextbox(editControl, isReadOnly:=False)
                End If
            Case ActionType.SetFlags, ActionType.ClearFlags
                PopulateActionFlagsList(grid, editControl, actionKind)
            Case Else
                SetValueCellToTextbox(editControl, isReadOnly:=True)
        End Select
    End Sub

    ''' <summary>
    ''' Clearing the items and using the Simple style make the combo act as a plain text box.
    ''' isReadOnly decides whether the user may type in it.
    ''' </summary>
    Private Sub SetValueCellToTextbox(editControl As Control, isReadOnly As Boolean)
        If editControl Is Nothing OrElse Not TypeOf (editControl) Is EditableMultiSelectComboBoxEditingControl Then
            Return
        End If

        Dim valueControl As EditableMultiSelectComboBoxEditingControl = DirectCast(editControl, EditableMultiSelectComboBoxEditingControl)
        valueControl.Items.Clear()
        valueControl.IsTextReadonly = isReadOnly

        valueControl.DropDownStyle = ComboBoxStyle.Simple
    End Sub

    ''' <summary>
    ''' Returns False without touching the control when there is no usable editor, no visible choice
    ''' list, or no answers, so the caller can fall back to a text box. It returns True once the
    ''' list is filled. SelectionMode.One permits a single answer.
    ''' </summary>
    Private Function PopulateActionAnswerChoiceList(grid As DataGridView, editControl As Control, question As Question) As Boolean
        If grid Is Nothing OrElse editControl Is Nothing OrElse Not TypeOf (editControl) Is EditableMultiSelectComboBoxEditingControl OrElse Not Common.IsChoiceListVisible(question) Then
            Return False
        End If

        Dim answerChoices As Answers = question.GetAllAnswers()
        If answerChoices Is Nothing OrElse Not answerChoices.Any() Then
            Return False
        End If

        Dim valueControl As EditableMultiSelectComboBoxEditingControl = DirectCast(editControl, EditableMultiSelectComboBoxEditingControl)
        Dim selectedItems As List(Of String) = SelectedListItems(Of String)(grid.CurrentRow.Cells(ActionColumn.Value))
        Try
            valueControl.SuspendLayout()
            valueControl.Items.Clear()
            valueControl.IsTextReadonly = False

            valueControl.SelectionMode = SelectionMode.One

            valueControl.DisplayMember = "Name"
            valueControl.ValueMember = "Id"

            valueControl.AutoCompleteSource = AutoCompleteSource.ListItems
            valueControl.AutoCompleteMode = AutoCompleteMode.Suggest

            valueControl.DropDownStyle = ComboBoxStyle.DropDown

            For Each answer As String In answerChoices.ValuesAsArray()
                ' Id and Name are both the answer text, so the answers already chosen in the Value
                ' cell are matched by that text.
                Dim index As Integer = valueControl.Items.Add(New RuleComboListItem(answer, answer))
                If selectedItems.Contains(answer) Then
                    valueControl.SetSelected(index, True)
                End If
            Next

        Finally
            valueControl.ResumeLayout()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Lists each flag from Common.TemplateDataFlags. None is left out for SetFlags but kept for
    ''' ClearFlags, where FlagTypeAsString labels it with the FlagAll text. Each item's Id is the
    ''' flag's integer value. SelectedListItems(Of FlagType) turns that number back into the enum
    ''' with Enum.Parse, which accepts numeric text.
    ''' </summary>
    Private Sub PopulateActionFlagsList(grid As DataGridView, editControl As Control, actionKind As ActionType)
        If grid Is Nothing OrElse editControl Is Nothing OrElse Not TypeOf (editControl) Is EditableMultiSelectComboBoxEditingControl Then
            Return
        End If

        Dim comboBoxControl As EditableMultiSelectComboBoxEditingControl = DirectCast(editControl, EditableMultiSelectComboBoxEditingControl)
        Try
            comboBoxControl.SuspendLayout()
            comboBoxControl.Items.Clear()
            comboBoxControl.IsTextReadonly = True

            comboBoxControl.SelectionMode = SelectionMode.MultiExtended

            Dim selectedFlags As List(Of FlagType) = SelectedListItems(Of FlagType)(grid.CurrentRow.Cells(ActionColumn.Value))
            For Each flag As FlagType In Common.TemplateDataFlags()
                If actionKind = ActionType.SetFlags AndAlso flag = FlagType.None Then
                    Continue For
                End If

                Dim index As Integer = comboBoxControl.Items.Add(New RuleComboListItem(CInt(flag), FlagTypeAsString(flag, actionKind)))
                ' An item starts selected when the row's Value cell already holds that flag.
                comboBoxControl.SetSelected(index, selectedFlags.Contains(flag))
            Next

            comboBoxControl.DisplayMember = "Name"
            comboBoxControl.ValueMember = "Id"
            comboBoxControl.AutoCompleteSource = AutoCompleteSource.ListItems
            comboBoxControl.AutoCompleteMode = AutoCompleteMode.Suggest

            comboBoxControl.DropDownStyle = If(comboBoxControl.Items.Count > 0, ComboBoxStyle.DropDown, ComboBoxStyle.Simple)

        Finally
            comboBoxControl.ResumeLayout()
        End Try
    End Sub

#End Region

#Region " Shared "
    ''' <summary>
    ''' Gives None for a missing cell or for a value that Enum.TryParse cannot read as an ActionType
    ''' name or number.
    ''' </summary>
    Friend Function GetActionTypeFromCell(cell As DataGridViewCell) As ActionType
        If cell Is Nothing Then
            Return ActionType.None
        End If

        Dim result As ActionType = ActionType.None
        If Not [Enum].TryParse(CStr(cell.Value), result) Then
            Return ActionType.None
        End If

        Return result
    End Function
#End Region

#Region " Linkage "

    ''' <summary>
    ''' Compares the And state from before the edit with the current one. A change from checked to
    ''' unchecked calls Common.RemoveSubsequentRows, and unchecked to checked calls
    ''' Common.InsertNewRow. An unchanged state does nothing, so the caller must pass the earlier
    ''' value.
    ''' </summary>
    Friend Sub ActionLinkChanged(row As DataGridViewRow, isRowPreviouslyLinked As Boolean)
        If row Is Nothing Then
            Return
        End If

        If isRowPreviouslyLinked Then
            If Not IsRowLinked(row) Then
                Common.RemoveSubsequentRows(row)
            End If
        ElseIf IsRowLinked(row) Then
            Common.InsertNewRow(row)
        End If
    End Sub

    Friend Function IsRowLinked(row As DataGridViewRow) As Boolean
        If row Is Nothing Then
            Return False
        End If

        ' CBool turns an unset (Nothing) checkbox value into False, so a fresh row counts as
        ' unlinked.
        Return CBool(DirectCast(row.Cells(ActionColumn.And), DataGridViewCheckBoxCell).Value)
    End Function

#End Region

    ''' <summary>
    ''' Reads the cell's saved selection list rather than its displayed text. It returns an empty
    ''' list when the cell is not a multi-select cell or has no saved list. For an enum T each Id is
    ''' run through Enum.Parse, which throws on text it cannot parse. Any other T receives the Id
    ''' cast directly, so T must match the Id's type.
    ''' </summary>
    Friend Function SelectedListItems(Of T)(cell As DataGridViewCell) As List(Of T)
        Dim items As New List(Of T)

        If cell Is Nothing OrElse Not TypeOf (cell) Is EditableMultiSelectComboBoxCell Then
            Return items
        End If

        Dim selectedItems As List(Of RuleComboListItem) = (DirectCast(cell, EditableMultiSelectComboBoxCell)).SelectedValues
        If selectedItems Is Nothing Then
            Return items
        End If

        For Each selectedItem As RuleComboListItem In selectedItems
            ' CObj gives both branches of If the common type Object before the final CType to T.
            items.Add(CType(If(GetType(T).IsEnum, [Enum].Parse(GetType(T), selectedItem.Id), CObj(selectedItem.Id)), T))
        Next selectedItem

        Return items
    End Function

#Region " Convert Grid To Data "

    ''' <summary>
    ''' Extension method: returns Nothing for a Nothing grid. ToAction returns Nothing only for a
    ''' Nothing row, so each row in grid.Rows yields an Action, including the new-row placeholder
    ''' when the grid shows one.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Friend Function ToActions(grid As DataGridView) As List(Of Persistence.Action)
        If grid Is Nothing Then
            Return Nothing
        End If

        Dim actions As List(Of Persistence.Action) = New List(Of Persistence.Action)
        For Each row As DataGridViewRow In grid.Rows
            Dim action As Persistence.Action = ToAction(row)
            If action IsNot Nothing Then
                actions.Add(action)
            End If
        Next row

        Return actions
    End Function

    ''' <summary>
    ''' The Value cell is read twice. Flags holds the typed selection, filled only for flag actions,
    ''' and Value keeps the cell's raw text for every action. Link mirrors the And checkbox.
    ''' </summary>
    Private Function ToAction(row As DataGridViewRow) As Persistence.Action
        If row Is Nothing Then
            Return Nothing
        End If

        Dim action As New Persistence.Action()
        action.Questions = GetProfileQuestionsFromCell(row.Cells(ActionColumn.Question))
        action.Action = GetActionTypeFromCell(row.Cells(ActionColumn.Action))
        action.Flags = GetFlagsFromCell(row.Cells(ActionColumn.Value))
        action.Value = CStr(row.Cells(ActionColumn.Value).Value)
        action.Link = ActionLink(row)

        Return action
    End Function

#Region " Cells "

    ''' <summary>
    ''' Returns one QuestionReference per selected key, in the order SelectedListItems yields them;
    ''' it never returns Nothing.
    ''' </summary>
    Private Function GetProfileQuestionsFromCell(cell As DataGridViewCell) As List(Of Persistence.Profile.QuestionReference)
        Dim questions As New List(Of Persistence.Profile.QuestionReference)
        If cell Is Nothing Then
            Return questions
        End If

        Dim selectedItems As List(Of String) = ActionsGrid.SelectedListItems(Of String)(cell)
        If Not selectedItems.Any() Then
            Return questions
        End If

        For Each key As String In selectedItems
            questions.Add(New Persistence.Profile.QuestionReference(key))
        Next key

        Return questions
    End Function

#Region " Cell Flags "

    ''' <summary>
    ''' Finds the same row's Action cell through cell.DataGridView and RowIndex, so the cell must
    ''' belong to a grid. Flag choices left in a SetData row's Value cell are ignored because only
    ''' SetFlags and ClearFlags read them.
    ''' </summary>
    Private Function GetFlagsFromCell(cell As DataGridViewCell) As List(Of FlagType)
        Dim flags As New List(Of FlagType)()
        If cell Is Nothing Then
            Return flags
        End If

        Dim actionKind As ActionType = GetActionTypeFromCell(cell.DataGridView.Rows(cell.RowIndex).Cells(ActionColumn.Action))
        If actionKind <> ActionType.ClearFlags AndAlso actionKind <> ActionType.SetFlags Then
            Return flags
        End If

        Return ActionsGrid.SelectedListItems(Of FlagType)(cell)
    End Function

#End Region

#End Region

#Region " Link "

    ''' <summary>
    ''' Uses the same checkbox test as IsRowLinked: a checked And cell maps to ActionLink.And and
    ''' anything else maps to None.
    ''' </summary>
    Private Function ActionLink(row As DataGridViewRow) As Persistence.Action.ActionLink
        If row Is Nothing Then
            Return Persistence.Action.ActionLink.None
        End If

        Dim cell As DataGridViewCheckBoxCell = DirectCast(row.Cells(ActionColumn.And), DataGridViewCheckBoxCell)
        If CBool(cell.Value) Then
            Return Persistence.Action.ActionLink.And
        Else
            Return Persistence.Action.ActionLink.None
        End If
    End Function

#End Region

#End Region

End Module
