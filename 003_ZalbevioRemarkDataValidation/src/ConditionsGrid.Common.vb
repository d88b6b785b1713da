' Fills, edits and reads a DataGridView of conditions whose rows hold a question, an operator, a
' value, And/Or checkboxes and whole-number counts of opening and closing parentheses.
' InitializeConditionsGrid loads the question and operator combo columns and styles the headers.
' The grouping commands build a StatementGroupingInfo from the current selection and raise or
' lower the parenthesis counts on its first and last rows. ConditionLinkChanged adds or removes
' rows that follow a row when its link changes. ToConditions and ConditionsToString turn every row
' into persisted conditions or into coloured text, and all of these rely on the grid's columns
' sitting at the indexes given by ConditionsColumn. A ListView subclass at the end swallows mouse
' button messages that land outside any item.
Imports Zalbevio.Remark.Template
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' Common functions used to perform shared actions related the Conditions Grid control.
''' </summary>
''' <remarks></remarks>
Friend Module ConditionsGrid

    ''' <summary>
    ''' These codes are the Id values of the operator combo items, so they are what a cell holds and
    ''' what ToCondition copies into Condition.Operator. Changing one changes stored data and the
    ''' match in OperatorAsText.
    ''' </summary>
    Friend Const OperatorEqual As String = "="
    Friend Const OperatorNotEqual As String = "<>"
    Friend Const OperatorGreaterThan As String = ">"
    Friend Const OperatorLessThan As String = "<"
    Friend Const OperatorGreaterThanOrEqual As String = ">="
    Friend Const OperatorLessThanOrEqual As String = "<="
    Friend Const OperatorContains As String = "%x%"
    Friend Const OperatorBeginsWith As String = "x%"
    Friend Const OperatorEndsWith As String = "%x"
    Friend Const OperatorWildcard As String = "LIKE"

    ''' <summary>
    ''' Each value is a column index passed to grid.Columns and row.Cells, so the grid's design-time
    ''' column order must match this enum.
    ''' </summary>
    Friend Enum ConditionsColumn
        Question = 0
        [Operator] = 1
        Value = 2
        [And] = 3
        [Or] = 4
        GroupStart = 5
        GroupEnd = 6
    End Enum

    ''' <summary>
    ''' Utility class / structure that encapsulates current selected statement grouping information
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class StatementGroupingInfo

        ''' <summary>
        ''' StartRow and EndRow are the selected rows with the lowest and highest index; both stay
        ''' Nothing when nothing is selected.
        ''' </summary>
        Property StartRow As DataGridViewRow
        Property EndRow As DataGridViewRow

        ''' <summary>
        ''' Val reads the cell leniently, so a stored 2 or "2" gives 2 and non-numeric text gives 0;
        ''' EndGroupCount reads the closing count the same way.
        ''' </summary>
        ReadOnly Property StartGroupCount As Integer
            Get
                Return CInt(Val(StartRow?.Cells(ConditionsColumn.GroupStart).Value))
            End Get
        End Property

        ReadOnly Property EndGroupCount As Integer
            Get
                Return CInt(Val(EndRow?.Cells(ConditionsColumn.GroupEnd).Value))
            End Get
        End Property

        ''' <summary>
        ''' Grouping needs only some selection, so a single selected row can be wrapped in
        ''' parentheses on its own.
        ''' </summary>
        ReadOnly Property IsGroupEnabled As Boolean
            Get
                Return (StartRow IsNot Nothing AndAlso EndRow IsNot Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Only the counts are checked: any opening parenthesis on the first selected row plus any
        ''' closing one on the last row allows Ungroup, which keeps ToggleStatementGrouping from
        ''' going below zero.
        ''' </summary>
        ReadOnly Property IsUngroupEnabled As Boolean
            Get
                Return ((StartGroupCount > 0) AndAlso (EndGroupCount > 0))
            End Get
        End Property

        ''' <summary>
        ''' This has no getter body; the constructor sets it through its backing field, and it is
        ''' true whenever the grid has at least one row.
        ''' </summary>
        ReadOnly Property IsResetGroupingEnabled As Boolean

        ReadOnly Property GroupText As String
            Get
                ' An empty or single-row selection gets the fixed singular text, while a range of
                ' several rows gets the plural format string filled in by ConstructGroupText.
                If Not IsGroupEnabled OrElse StartRow.Equals(EndRow) Then
                    Return My.Resources.GroupStatement
                End If
                Return ConstructGroupText(My.Resources.GroupStatements)
            End Get
        End Property

        ReadOnly Property UngroupText As String
            Get
                ' This tests StartRow alone, but StartRow and EndRow are set together, so the
                ' result matches a test of both.
                If StartRow Is Nothing OrElse StartRow.Equals(EndRow) Then
                    Return My.Resources.UngroupStatement
                End If
                Return ConstructGroupText(My.Resources.UngroupStatements)
            End Get
        End Property

        ''' <summary>
        ''' Selected indexes go into a SortedList keyed by row index, so the range does not depend
        ''' on the order in which SelectedRows returns rows.
        ''' </summary>
        Friend Sub New(ByVal grid As DataGridView)
            _IsResetGroupingEnabled = (grid.RowCount > 0)

            Dim selectedRows As New SortedList

            For Each row As DataGridViewRow In grid.SelectedRows
                ' Each selected row has its own index, so Add never meets a duplicate key.
                selectedRows.Add(row.Index, row.Index)
            Next row

            ' The count is used as a Boolean, so any nonzero count means a selection exists; with
            ' none, both rows stay Nothing.
            If selectedRows.Count Then
                ' SortedList is ordered by key, not value. So our indices are ordered correctly.
                StartRow = grid.Rows(CInt(selectedRows.GetByIndex(0)))
                ' The rows between the ends need not be selected: selecting rows 2 and 5 gives the
                ' range 2 to 5.
                EndRow = grid.Rows(CInt(selectedRows.GetByIndex(selectedRows.Count - 1)))
            End If

        End Sub

        ''' <summary>
        ''' Builds the two range labels shown to the user with one-based row numbers. For example,
        ''' StartRow index 1 with count 2 gives "(( 2", and EndRow index 4 with count 0 gives "5 ",
        ''' which is trimmed to "5".
        ''' </summary>
        Private Function ConstructGroupText(ByVal actionMessage As String) As String

            Dim groupStart As String = String.Format("{0} {1}", New String("("c, StartGroupCount), StartRow.Index + 1)
            Dim groupEnd As String = String.Format("{0} {1}", EndRow.Index + 1, New String(")"c, EndGroupCount))

            ' The trims drop the stray space left when a count is zero, and actionMessage must
            ' contain the {0} and {1} placeholders.
            Return String.Format(actionMessage, groupStart.Trim, groupEnd.Trim)

        End Function

    End Class

    ''' <summary>
    ''' Initializes the Conditions Grid with the current template's questions and applicable operators.
    ''' </summary>
    ''' <param name="grid">The control to initialize.</param>
    Friend Sub InitializeConditionsGrid(ByVal grid As DataGridView, ByVal templateReferences As TemplateReferences)

        ' Both combo columns are filled before styling, and the casts assume the question column
        ' is a DataGridViewComboBoxColumn.
        PopulateTemplateQuestionsList(DirectCast(grid.Columns(ConditionsColumn.Question), DataGridViewComboBoxColumn), templateReferences)
        PopulateOperatorList(grid)
        ApplyGridStyle(grid)

    End Sub

    Private Sub PopulateTemplateQuestionsList(ByVal column As DataGridViewComboBoxColumn, ByVal templateReferences As TemplateReferences)

        ' Clearing first keeps items from doubling if the grid is initialized again; when
        ' templateReferences is Nothing the column stays empty and its member settings are left as
        ' they were.
        column.Items.Clear()

        If templateReferences IsNot Nothing Then

            For Each kvp As KeyValuePair(Of Question, String) In templateReferences.QuestionNamesByQuestion
                ' The item Id is the question's Key and the item Name is its display name, so a
                ' cell stores the Key, which FindQuestion later resolves back to the question.
                column.Items.Add(New Persistence.RuleComboListItem(kvp.Key.Key, kvp.Value))
            Next kvp

            column.DisplayMember = "Name"
            column.ValueMember = "Id"
            column.ValueType = GetType(String)

        End If

    End Sub

    Private Sub ApplyGridStyle(ByVal grid As DataGridView)

        ' Psst! We're cheating. We know the column order at design-time, and the column order never changes at runtime.
        Dim andColumn As DataGridViewCheckBoxColumn = DirectCast(grid.Columns(ConditionsColumn.And), DataGridViewCheckBoxColumn)
        ' DirectCast throws InvalidCastException if these indexes ever point at columns that are
        ' not checkbox columns.
        Dim orColumn As DataGridViewCheckBoxColumn = DirectCast(grid.Columns(ConditionsColumn.Or), DataGridViewCheckBoxColumn)

        andColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        orColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' Setting the selected header colour to the normal header colour means header cells do not
        ' visibly change when selected.
        grid.ColumnHeadersDefaultCellStyle.SelectionBackColor = grid.ColumnHeadersDefaultCellStyle.BackColor

    End Sub

    ''' <summary>
    ''' Converts the specified operator to its associated localized string resource value.
    ''' </summary>
    ''' <param name="operator">The operator to convert.</param>
    ''' <returns>The specified operator as a string.</returns>
    ''' <remarks>If no localized match was found, or the specified operator is NULL, an empty string is returned.</remarks>
    Friend Function OperatorAsText(ByVal [operator] As String) As String

        ' A value that matches no code, including Nothing, falls through the Select Case to the
        ' empty string below.
        Select Case [operator]

            Case OperatorEqual : Return My.Resources.OperatorEqual
            Case OperatorNotEqual : Return My.Resources.OperatorNotEqual
            Case OperatorGreaterThan : Return My.Resources.OperatorGreaterThan
            Case OperatorLessThan : Return My.Resources.OperatorLessThan
            Case OperatorGreaterThanOrEqual : Return My.Resources.OperatorGreaterThanOrEqual
            Case OperatorLessThanOrEqual : Return My.Resources.OperatorLessThanOrEqual
            Case OperatorContains : Return My.Resources.OperatorContains
            Case OperatorBeginsWith : Return My.Resources.OperatorBeginsWith
            Case OperatorEndsWith : Return My.Resources.OperatorEndsWith
            ' The stored code LIKE is shown using the custom wildcard resource text.
            Case OperatorWildcard : Return My.Resources.OperatorCustomWildcard

        End Select

        Return String.Empty

    End Function

    Private Sub PopulateOperatorList(ByVal grid As DataGridView)

        Dim operatorColumn As DataGridViewComboBoxColumn = DirectCast(grid.Columns(ConditionsColumn.Operator), DataGridViewComboBoxColumn)

        operatorColumn.Items.Clear()

        ' The order of these Add calls is the order of the dropdown list, and the labels come from
        ' OperatorAsText so they match what ConditionsToString shows.
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorEqual, OperatorAsText(OperatorEqual)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorNotEqual, OperatorAsText(OperatorNotEqual)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorGreaterThan, OperatorAsText(OperatorGreaterThan)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorLessThan, OperatorAsText(OperatorLessThan)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorGreaterThanOrEqual, OperatorAsText(OperatorGreaterThanOrEqual)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorLessThanOrEqual, OperatorAsText(OperatorLessThanOrEqual)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorContains, OperatorAsText(OperatorContains)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorBeginsWith, OperatorAsText(OperatorBeginsWith)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorEndsWith, OperatorAsText(OperatorEndsWith)))
        operatorColumn.Items.Add(New Persistence.RuleComboListItem(OperatorWildcard, OperatorAsText(OperatorWildcard)))

        operatorColumn.DisplayMember = "Name"
        operatorColumn.ValueMember = "Id"
        operatorColumn.ValueType = GetType(String)

    End Sub

    ''' <summary>
    ''' Groups the selected statements (wraps the start statement with "(" and the end statement with ")").
    ''' </summary>
    ''' <param name="grid">The grid to group statements in.</param>
    ''' <remarks>A valid group selection is a contiguous range of rows. This range is determined from the lowest and highest selected rows.</remarks>
    Friend Sub GroupStatements(ByVal grid As DataGridView)
        ' Both public commands share ToggleStatementGrouping, with True for grouping and False for
        ' ungrouping.
        ToggleStatementGrouping(grid, True)
    End Sub

    ''' <summary>
    ''' Ungroups the selected statements (removes the wraps around the start and end statements).
    ''' </summary>
    ''' <param name="grid">The grid to ungroup statements in.</param>
    ''' <remarks></remarks>
    Friend Sub UngroupStatements(ByVal grid As DataGridView)
        ToggleStatementGrouping(grid, False)
    End Sub

    Friend Sub ClearStatementGrouping(ByVal grid As DataGridView)
        ' Every row is reset to 0 in one pass, so all nesting levels are removed at once instead
        ' of one level at a time.
        For Each row As DataGridViewRow In grid.Rows
            ' Because of how we implement grouping, we do want the values set to 0 and not nothing
            row.Cells(ConditionsColumn.GroupStart).Value = 0
            row.Cells(ConditionsColumn.GroupEnd).Value = 0
        Next row
    End Sub

    ''' <summary>
    ''' A fresh StatementGroupingInfo is built on each call, so the selection at call time decides
    ''' the rows. The grouping branch uses StartRow and EndRow directly, so it needs a non-empty
    ''' selection, as reported by IsGroupEnabled.
    ''' </summary>
    Private Sub ToggleStatementGrouping(ByVal grid As DataGridView, ByVal isGrouped As Boolean)

        Dim info As New StatementGroupingInfo(grid)

        If isGrouped Then
            ' One level is added at each end; for example, a first row with count 1 becomes 2 and
            ' is shown as "((".
            info.StartRow.Cells(ConditionsColumn.GroupStart).Value = info.StartGroupCount + 1
            info.EndRow.Cells(ConditionsColumn.GroupEnd).Value = info.EndGroupCount + 1
        ElseIf info.IsUngroupEnabled Then
            ' Ungrouping runs only when IsUngroupEnabled is true, so neither count can drop below
            ' zero.
            info.StartRow.Cells(ConditionsColumn.GroupStart).Value = info.StartGroupCount - 1
            info.EndRow.Cells(ConditionsColumn.GroupEnd).Value = info.EndGroupCount - 1
        End If

    End Sub

    Private Function GetQuestionFromRow(ByVal row As DataGridViewRow, ByVal templateRefs As TemplateReferences) As Question

        If row Is Nothing Then
            Return Nothing
        End If

        ' The Question cell holds the question Key set up by PopulateTemplateQuestionsList, and
        ' that Key is what FindQuestion receives.
        Return templateRefs.FindQuestion(row.Cells(ConditionsColumn.Question).Value)

    End Function

    ''' <summary>
    ''' Builds suggestions for a row's value cell. It returns an empty list when the row is missing
    ''' or its question cannot be resolved; otherwise the question's possible answers come first
    ''' when a choice list applies, followed by every question name in brackets.
    ''' </summary>
    Friend Function GetConditionValueList(ByVal row As DataGridViewRow, ByVal templateRefs As TemplateReferences) As List(Of String)

        Dim result As New List(Of String)

        If row Is Nothing Then
            Return result
        End If

        Dim question As Question = GetQuestionFromRow(row, templateRefs)

        If question Is Nothing Then
            Return result
        End If

        ' First, look for the possible answers, if applicable.
        If Common.IsChoiceListVisible(question) Then
            Dim answers As Answers = question.GetAllAnswers

            If Not answers Is Nothing AndAlso answers.Any Then
                result.AddRange(answers.ValuesAsArray)
            End If

        End If

        ' Add question answers first, then other question names.
        For Each questionKvp As KeyValuePair(Of String, Question) In templateRefs.Questions(TemplateReferences.SearchType.ByName)
            ' The bracketed form lets a value refer to another question by name instead of holding
            ' a literal.
            result.Add("[" & questionKvp.Key & "]")
        Next questionKvp

        Return result

    End Function

    ''' <summary>
    ''' Called after a link checkbox changes, with the link state from before the change. A row that
    ''' stops being linked loses its following rows, and a row that becomes linked gets a new empty
    ''' row after it.
    ''' </summary>
    Friend Sub ConditionLinkChanged(ByVal row As DataGridViewRow, ByVal isRowPreviouslyLinked As Boolean)

        If row Is Nothing Then
            Exit Sub
        End If

        If isRowPreviouslyLinked Then

            ' Previously, this condition was linked.
            If Not IsConditionLinked(row) Then
                ' It isn't linked anymore.
                Common.RemoveSubsequentRows(row)
            End If

        Else

            ' Previously, this condition was not linked.
            If IsConditionLinked(row) Then
                ' Insert a new row after this row.
                Common.InsertNewRow(row)
            End If

        End If

    End Sub

    Friend Function IsConditionLinked(ByVal row As DataGridViewRow) As Boolean

        If row Is Nothing Then
            Return False
        End If

        Dim andChecked As Boolean = CBool(DirectCast(row.Cells(ConditionsColumn.And), DataGridViewCheckBoxCell).Value)
        Dim orChecked As Boolean = CBool(DirectCast(row.Cells(ConditionsColumn.Or), DataGridViewCheckBoxCell).Value)

        ' This is true when either box is checked; an unset cell value converts to False.
        Return If(andChecked, True, orChecked)

    End Function

    ''' <summary>
    ''' As an extension method it can be called as grid.ToConditions(refs); a Nothing grid returns
    ''' Nothing rather than an empty list, so callers must check.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Friend Function ToConditions(ByVal grid As DataGridView, ByVal templateRefs As TemplateReferences) As List(Of Persistence.Condition)

        If grid Is Nothing Then
            Return Nothing
        End If

        Dim conditions As New List(Of Persistence.Condition)

        For Each row As DataGridViewRow In grid.Rows
            Dim condition As Persistence.Condition = ToCondition(row, templateRefs)

            ' ToCondition returns Nothing only for a Nothing row, so rows are not filtered by
            ' whether they are filled in.
            If condition IsNot Nothing Then
                conditions.Add(condition)
            End If

        Next row

        Return conditions

    End Function

    Private Function ToCondition(ByVal row As DataGridViewRow, ByVal templateRefs As TemplateReferences) As Persistence.Condition

        If row Is Nothing Then
            Return Nothing
        End If

        ' The raw value text is run through keyword matching so that its EncodedValueMap is stored
        ' alongside the unchanged Value.
        Dim keywordInfo As DataTransform.KeywordMatchResults = DataTransform.ExecuteKeywordMatch(CStr(row.Cells(ConditionsColumn.Value).Value))

        ' Question is Nothing when the cell's key no longer resolves, and the group counts are
        ' read with Val, the same way StatementGroupingInfo reads them.
        Return New Persistence.Condition() With {.Question = ToProfileQuestion(row.Cells(ConditionsColumn.Question), templateRefs),
                          .Operator = CStr(row.Cells(ConditionsColumn.Operator).Value),
                          .Value = CStr(row.Cells(ConditionsColumn.Value).Value),
                          .EncodedValueMap = keywordInfo.EncodedValueMap,
                          .GroupStart = CInt(Val(row.Cells(ConditionsColumn.GroupStart).Value)),
                          .GroupEnd = CInt(Val(row.Cells(ConditionsColumn.GroupEnd).Value)),
                          .Link = ConditionLink(row)}

    End Function

    Private Function ToProfileQuestion(ByVal cell As DataGridViewCell, ByVal templateRefs As TemplateReferences) As Persistence.Profile.QuestionReference

        If cell Is Nothing Then
            Return Nothing
        End If

        Dim question As Question = templateRefs.FindQuestion(cell.Value)

        ' The question or template references might have been misaligned (i.e. question not in the template). Shouldn't happen, but never know.
        If question Is Nothing Then
            Return Nothing
        End If

        ' Only the question's Key is kept in the reference, and ConditionsToString later turns it
        ' back into a name through FindQuestionName.
        Return New Persistence.Profile.QuestionReference(question.Key)

    End Function

    Private Function ConditionLink(ByVal row As DataGridViewRow) As Persistence.Condition.StatementLink

        If row Is Nothing Then
            Return Persistence.Condition.StatementLink.None
        End If

        ' And is checked first, so And wins when both boxes are set; IsConditionLinked treats such
        ' a row as linked in the same way.
        If CBool(DirectCast(row.Cells(ConditionsColumn.And), DataGridViewCheckBoxCell).Value) Then Return Persistence.Condition.StatementLink.And
        If CBool(DirectCast(row.Cells(ConditionsColumn.Or), DataGridViewCheckBoxCell).Value) Then Return Persistence.Condition.StatementLink.Or

        Return Persistence.Condition.StatementLink.None

    End Function

    ''' <summary>
    ''' Builds the expression by appending coloured runs to an off-screen RichTextBox and returns
    ''' either its RTF or its plain text. Each linked row ends with its conjunction and a line
    ''' break, while an unlinked row adds nothing after its closing parentheses.
    ''' </summary>
    Friend Function ConditionsToString(ByVal grid As DataGridView, ByVal asRichText As Boolean, ByVal templateRefs As TemplateReferences) As String

        If grid Is Nothing Then
            Return String.Empty
        End If

        Dim text As New StringBuilder

        ' (                  - Color.Silver
        ' * Question Name    - Color.FromArgb(83, 169, 215)
        ' Operator           - Color.White
        ' () Question Value  - Color.FromArgb(213, 63, 66)
        ' ) (And | Or)       - Color.White
        Dim silver As Color = Color.Silver
        ' questionbg is used as the text colour of the question name and questionfg as the text
        ' colour of the operator.
        Dim questionbg As Color = Color.FromArgb(83, 169, 215)
        Dim questionfg As Color = Color.White
        Dim value As Color = Color.FromArgb(213, 63, 66)
        Dim conjunction As Color = Color.White

        Using rtb As New RichTextBox
            rtb.Font = New Font(rtb.Font.Name, 10, FontStyle.Bold)
            ' The font and background set here go into the RTF result; the plain-text result does
            ' not carry them.
            rtb.BackColor = Color.FromArgb(21, 25, 32)
            rtb.ForeColor = Color.White

            For Each row As DataGridViewRow In grid.Rows

                ' The counts become runs of parentheses; for example, a GroupStart of 2 becomes
                ' "((".
                Dim groupStart As String = New String("("c, CInt(Val(row.Cells(ConditionsColumn.GroupStart).Value)))
                Dim groupEnd As String = New String(")"c, CInt(Val(row.Cells(ConditionsColumn.GroupEnd).Value)))
                Dim question As Persistence.Profile.QuestionReference = ToProfileQuestion(row.Cells(ConditionsColumn.Question), templateRefs)
                ' When the question cannot be resolved, question?.Id passes Nothing to
                ' FindQuestionName.
                Dim questionName As String = templateRefs.FindQuestionName(question?.Id)
                Dim [operator] As String = If(row.Cells(ConditionsColumn.Operator).Value Is Nothing, String.Empty, CStr(row.Cells(ConditionsColumn.Operator).Value))
                Dim value_ As String = If(row.Cells(ConditionsColumn.Value).Value Is Nothing, String.Empty, CStr(row.Cells(ConditionsColumn.Value).Value))

                ' Parse keyword values to their associated tokens / names, if applicable
                Dim keywordInfo As DataTransform.KeywordMatchResults = DataTransform.ExecuteKeywordMatch(value_)

                ' The friendly display value replaces the keyword only in this text; ToCondition
                ' still stores the raw cell value.
                If keywordInfo.IsMatch Then
                    value_ = keywordInfo.DisplayValue
                End If

                Dim linkText As String

                Select Case ConditionLink(row)
                    Case Persistence.Condition.StatementLink.And : linkText = My.Resources.ConjunctionAnd
                    Case Persistence.Condition.StatementLink.Or : linkText = My.Resources.ConjunctionOr
                    Case Else : linkText = String.Empty
                End Select

                ' Each run sets SelectionColor first and then SelectedText, so the inserted text
                ' takes that colour at the caret; swapping the two lines would colour the wrong
                ' text.
                rtb.SelectionColor = silver
                rtb.SelectedText = groupStart

                rtb.SelectionColor = questionbg
                rtb.SelectedText = questionName
                rtb.SelectedText = Space(If(String.IsNullOrWhiteSpace(questionName), 0, 1))

                rtb.SelectionColor = questionfg
                rtb.SelectedText = [operator]
                rtb.SelectedText = Space(If(String.IsNullOrWhiteSpace([operator]), 0, 1))

                rtb.SelectionColor = value
                rtb.SelectedText = value_
                ' No space follows the value when it is empty, when there is no link, or when
                ' closing parentheses come next. For example, "(", Age, ">", "5", ")", AND becomes
                ' "(Age > 5) AND" followed by a line break.
                rtb.SelectedText = Space(If(String.IsNullOrWhiteSpace(value_) OrElse String.IsNullOrWhiteSpace(linkText) OrElse Not String.IsNullOrWhiteSpace(groupEnd), 0, 1))

                rtb.SelectionColor = silver
                rtb.SelectedText = groupEnd
                rtb.SelectedText = Space(If(String.IsNullOrWhiteSpace(groupEnd), 0, 1))

                rtb.SelectionColor = conjunction
                rtb.SelectedText = linkText
                rtb.SelectedText = If(String.IsNullOrWhiteSpace(linkText), String.Empty, Environment.NewLine)

            Next row

            ' The RichTextBox is disposed by Using after the return value has been read.
            Return If(asRichText, rtb.Rtf, rtb.Text)
        End Using

    End Function

End Module

''' <summary>
''' A ListView that ignores mouse clicks landing outside any item.
''' </summary>
Friend Class CustomListView
    Inherits ListView

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' 513 to 521 is the range of Windows mouse button messages, covering down, up and
        ' double-click for the left, right and middle buttons.
        If m.Msg >= 513 AndAlso m.Msg <= 521 Then
            ' LParam holds the client x in its low 16 bits and y in its high 16 bits, which is how
            ' Point(Int32) splits it.
            Dim pt As New Point(m.LParam.ToInt32())
            Select Case Me.HitTest(pt).Location
                Case ListViewHitTestLocations.None, ListViewHitTestLocations.BelowClientArea, ListViewHitTestLocations.RightOfClientArea, ListViewHitTestLocations.LeftOfClientArea, ListViewHitTestLocations.AboveClientArea
                    ' Returning before MyBase.WndProc means the ListView never handles clicks on
                    ' empty space or outside the client area.
                    Return
            End Select
        End If

        MyBase.WndProc(m)

    End Sub
End Class
