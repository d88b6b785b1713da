' A user control that wraps a ListBox, a title label and Cancel, Clear and Save buttons for use as
' dropdown content. The selection mode decides the layout: single mode shows only the list and
' commits on one click, while multi mode adds the title and buttons. A commit first raises
' SelectedValuesSaved with the selected items and then CloseDropdown(True). Cancel raises only
' CloseDropdown(False). A shared helper also condenses a selection into a range summary string.
Imports System.Text
Imports Zalbevio.Remark.Data.Validation.Persistence

Friend Class DropdownListBox

  ''' <summary>
  ''' Passed as the width of the hosting form's minimum size in multi-select mode.
  ''' </summary>
  Friend Const MultiSelectListMinHeight As Integer = 280

  Public Event CloseDropdown(ByVal saveChanges As Boolean)
  Public Event SelectedValuesSaved(ByVal selectedItems As List(Of RuleComboListItem))

  Private Sub DropdownListBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    Me.LabelTitle.Font = New Font(LabelTitle.Font, FontStyle.Bold)

    RefreshTitle()
  End Sub

  Public Property SelectionMode As System.Windows.Forms.SelectionMode
    Get
      Return ListItems.SelectionMode
    End Get
    Set(value As System.Windows.Forms.SelectionMode)
      ' Restyling runs only on a real change, so setting the current mode again leaves the layout
      ' and the form's minimum size untouched.
      If ListItems.SelectionMode <> value Then
        ListItems.SelectionMode = value
        ApplySelectionModeStyle()
      End If
    End Set
  End Property

  Private Sub ApplySelectionModeStyle()
    Dim multiSelectMode As Boolean = Me.SelectionMode <> System.Windows.Forms.SelectionMode.One
    Dim listMargin = If(Me.SelectionMode = System.Windows.Forms.SelectionMode.One, 0, 3)

    Me.LabelTitle.Visible = multiSelectMode
    Me.ButtonCancel.Visible = multiSelectMode
    Me.ButtonClear.Visible = multiSelectMode
    Me.ButtonSave.Visible = multiSelectMode

    ' In single mode the list spans every table row, covering the title and button rows. The
    ' form's minimum size is also reset so the dropdown can shrink freely.
    If Me.SelectionMode = System.Windows.Forms.SelectionMode.One Then
      TableLayoutPanelMain.SetRow(Me.ListItems, 0)
      TableLayoutPanelMain.SetRowSpan(Me.ListItems, Me.TableLayoutPanelMain.RowCount)

      Dim form As Form = TableLayoutPanelMain.FindForm()
      If form IsNot Nothing Then
        form.MinimumSize = New Size(0, 0)
      End If
    Else
      TableLayoutPanelMain.SetRow(Me.ListItems, 1)
      TableLayoutPanelMain.SetRowSpan(Me.ListItems, 1)

      Dim form As Form = TableLayoutPanelMain.FindForm()
      If form IsNot Nothing Then
        ' The minimum height stays 0 and only the width is constrained.
        form.MinimumSize = New Size(MultiSelectListMinHeight, 0)
      End If
    End If

    Me.ListItems.Margin = New Padding(listMargin)
  End Sub

  Public Property DisplayMember As String
    Get
      Dim value = ListItems.DisplayMember
      Return value
    End Get
    Set(value As String)
      ListItems.DisplayMember = value
    End Set
  End Property

  Public Property ValueMember As String
    Get
      Dim value = ListItems.ValueMember
      Return value
    End Get
    Set(value As String)
      ListItems.ValueMember = value
    End Set
  End Property

  Public Property ItemHeight As Integer
    Get
      Return ListItems.ItemHeight
    End Get
    Set(value As Integer)
      ListItems.ItemHeight = value
    End Set
  End Property

  Public Sub SetSelected(index As Integer, value As Boolean)
    ListItems.SetSelected(index, value)
  End Sub

  Public ReadOnly Property MinimumRenderHeight As Integer
    Get
      Dim value As Integer
      ' Single mode has no chrome, so it reports 0. Otherwise the value is one list row plus the
      ' heights of the first and third row styles.
      If Me.SelectionMode = System.Windows.Forms.SelectionMode.One Then
        value = 0
      Else
        value = Me.ListItems.ItemHeight + If(Me.TableLayoutPanelMain.RowCount > 0, CInt(Me.TableLayoutPanelMain.RowStyles(0).Height + Me.TableLayoutPanelMain.RowStyles(2).Height), 0)
      End If
      Return value
    End Get
  End Property

  Public ReadOnly Property Items As ListBox.ObjectCollection
    Get
      Return Me.ListItems.Items
    End Get
  End Property

  Public ReadOnly Property SelectedItems As ListBox.SelectedObjectCollection
    Get
      Return Me.ListItems.SelectedItems
    End Get
  End Property

  Public ReadOnly Property SelectedIndices As ListBox.SelectedIndexCollection
    Get
      Return Me.ListItems.SelectedIndices
    End Get
  End Property

  Private Function ItemsAsFlatList() As List(Of String)
    Dim allItems As New List(Of String)

    ' GetItemText applies DisplayMember, so the strings match what the list shows.
    For Each item In ListItems.Items
      allItems.Add(ListItems.GetItemText(item))
    Next

    Return allItems
  End Function

  Public Function SelectedItemsToString(delimiter As String) As String
    Return SelectedItemsToString(ItemsAsFlatList(), Me.ListItems.SelectedIndices.Cast(Of Integer).ToList(), delimiter)
  End Function

  ''' <summary>
  ''' Joins runs of consecutive indices into "first : last" and separates runs with the delimiter.
  ''' With items A–E, indices 0,1,2,4 and ", ", the result is "A : C, E". Indices must be in
  ''' ascending order for runs to be found. An empty selection returns an empty string.
  ''' </summary>
  Public Shared Function SelectedItemsToString(items As List(Of String), selectedIndices As List(Of Integer), delimiter As String) As String
    Dim fullOutput As New StringBuilder()

    Dim i As Integer = 0
    Dim subRangeItems As New List(Of String)

    For Each index In selectedIndices
      Dim previousIndex = If(i > 0, selectedIndices(i - 1), -1)
      ' A new run starts on the first index or whenever this index does not directly follow the
      ' previous one.
      Dim isNextSubrange = Not subRangeItems.Any() OrElse index <> previousIndex + 1

      Dim displayText = items(index)
      If isNextSubrange Then
        ' Closes the previous run: a single item just gets a line break, and a longer run gets its
        ' last item appended before the break.
        Select Case subRangeItems.Count
          Case 1
            fullOutput.AppendLine()
          Case Is > 1
            fullOutput.AppendLine($" : {subRangeItems.Last()}")
        End Select
        fullOutput.Append(displayText)
        subRangeItems.Clear()
      End If
      subRangeItems.Add(displayText)

      i += 1
    Next

    ' The final run has no following index to close it, so its end is appended here without a
    ' trailing break.
    If subRangeItems.Count > 1 Then
      fullOutput.Append($" : {subRangeItems.Last()}")
    End If

    ' Line breaks were only used as run separators, so replacing CRLF turns them into the caller's
    ' delimiter.
    Return fullOutput.
      ToString().
      Replace(vbCrLf, delimiter)
  End Function

  Private Sub ButtonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSave.Click
    CommitSelections()
  End Sub

  Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
    RaiseEvent CloseDropdown(False)
  End Sub

  Private Sub ListItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListItems.SelectedIndexChanged
    RefreshTitle()
  End Sub

  Private Sub ButtonClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClear.Click
    ListItems.ClearSelected()
    RefreshTitle()
  End Sub

  Private Sub RefreshTitle()
    ' Passes the selected count, then the total count, as the format arguments, so the title
    ' tracks selection changes and clears.
    LabelTitle.Text = String.Format(My.Resources.Resources.MultiSelectComboTitle, CStr(ListItems.SelectedIndices.Count), CStr(ListItems.Items.Count))
  End Sub

  Private Sub ListItems_KeyDown(sender As Object, e As KeyEventArgs) Handles ListItems.KeyDown
    If e.KeyCode = Keys.A AndAlso e.Control Then
      ' Layout is suspended while each item is selected one by one. SetSelected on every index
      ' throws in single mode, which has only one selectable item.
      ListItems.SuspendLayout()
      For i As Integer = 0 To ListItems.Items.Count - 1
        ListItems.SetSelected(i, True)
      Next
      ListItems.ResumeLayout()
    End If
  End Sub

  Private Sub ListItems_Click(sender As Object, e As EventArgs) Handles ListItems.Click
    ' In single mode one click is a complete choice. In multi mode a click only toggles selection,
    ' and committing needs Save or a double-click.
    If Me.SelectionMode = System.Windows.Forms.SelectionMode.One Then
      CommitSelections()
    End If
  End Sub

  Private Sub ListItems_DoubleClick(sender As Object, e As EventArgs) Handles ListItems.DoubleClick
    CommitSelections()
  End Sub

  Private Sub CommitSelections()
    ' Every selected item must be a RuleComboListItem or the cast throws. Values are raised before
    ' closing so listeners have them before the dropdown closes.
    RaiseEvent SelectedValuesSaved(Me.ListItems.SelectedItems.Cast(Of RuleComboListItem).ToList())
    RaiseEvent CloseDropdown(True)
  End Sub

End Class
