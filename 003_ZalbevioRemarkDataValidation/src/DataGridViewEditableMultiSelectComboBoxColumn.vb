' Provides a DataGridView column, its cell and its editing control for a multi-select combo box.
' The cell keeps the chosen RuleComboListItem objects in its Tag, exposed as SelectedValues, and
' the joined display text in Value. When editing starts, the control receives the current cell's
' text and Tag. Its SelectedValuesSaved event writes the list back to the current cell's Tag. Text
' changes mark the cell dirty, so the grid commits the control's text as the cell value while the
' selection list travels separately through Tag.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Zalbevio.Remark.Data.Validation.Persistence

Friend Class EditableMultiSelectComboBoxCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' Because the field is WithEvents, assigning it in InitializeEditingControl moves the Handles
    ''' wiring to the new control and detaches it from the old one.
    ''' </summary>
    Private WithEvents EditControl As EditableMultiSelectComboBoxEditingControl

#Region "CellTemplate"

    ''' <summary>
    ''' Tells the grid which control type to create and reuse when this cell is edited.
    ''' </summary>
    Private _EditType As Type = GetType(EditableMultiSelectComboBoxEditingControl)
    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return _EditType
        End Get
    End Property

    Private _ValueType As Type = GetType(String)
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return _ValueType
        End Get
    End Property

    ''' <summary>
    ''' New rows start with empty text, which matches the String value type.
    ''' </summary>
    Private _DefaultNewRowValue As Object = String.Empty
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return _DefaultNewRowValue
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when Tag is unset or holds any other type, so callers must check before
    ''' using it.
    ''' </summary>
    Public ReadOnly Property SelectedValues As List(Of RuleComboListItem)
        Get
            If Me.Tag Is Nothing OrElse Not TypeOf Me.Tag Is List(Of RuleComboListItem) Then
                Return Nothing
            End If

            Return DirectCast(Me.Tag, List(Of RuleComboListItem))
        End Get
    End Property

#End Region

#Region " Edit Control "

    ''' <summary>
    ''' Runs after the grid has created or reused its editing control. It copies the cell text and
    ''' the current cell's Tag into that control, so a saved selection is shown again.
    ''' </summary>
    Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        ' Set up the editing control
        EditControl = TryCast(DataGridView.EditingControl, EditableMultiSelectComboBoxEditingControl)

        ' Any non-string value, including Nothing, shows as empty text.
        If TypeOf (Me.Value) Is String Then
            EditControl.Text = CStr(Me.Value)
        Else
            EditControl.Text = String.Empty
        End If

        EditControl.Tag = DataGridView.CurrentCell.Tag
    End Sub


    ''' <summary>
    ''' Saves the control's chosen items on the cell being edited; nothing is stored when there is
    ''' no current cell.
    ''' </summary>
    Private Sub EditControl_SelectedValuesSaved(selectedValues As List(Of RuleComboListItem)) Handles EditControl.SelectedValuesSaved
        If DataGridView.CurrentCell IsNot Nothing Then
            DataGridView.CurrentCell.Tag = selectedValues
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a cell's Tag and text from the full item list and the Ids to select. For example,
    ''' with items A, B and C whose Ids are "1", "2" and "3" and keys {"1","3"}, Tag becomes [A, C].
    ''' The text comes from SelectedItemsToString with names [A, B, C] and indices [0, 2]. Keys that
    ''' match no item are dropped. selectedKeys must not be Nothing.
    ''' </summary>
    Friend Sub ReloadCellState(cell As DataGridViewCell, items As List(Of RuleComboListItem), selectedKeys As List(Of String))
        If cell Is Nothing Then
            Return
        End If

        If Not selectedKeys.Any() Then
            cell.Tag = New List(Of RuleComboListItem)()
            cell.Value = String.Empty
            Return
        End If

        Dim selectedItems As List(Of RuleComboListItem) = New List(Of RuleComboListItem)()
        Dim itemNames As List(Of String) = New List(Of String)()
        Dim selectedIndices As List(Of Integer) = New List(Of Integer)()

        ' Every name is collected, not just the selected ones, because the indices passed on point
        ' into the full list.
        For index As Integer = 0 To items.Count - 1
            Dim item As RuleComboListItem = items(index)
            itemNames.Add(item.Name)
            If selectedKeys.Contains(item.Id) Then
                selectedIndices.Add(index)
                selectedItems.Add(item)
            End If
        Next index

        cell.Tag = selectedItems
        cell.Value = DropdownListBox.SelectedItemsToString(itemNames, selectedIndices, ", ")
    End Sub

#End Region

End Class

Friend Class DataGridViewEditableMultiSelectComboBoxColumn
    Inherits DataGridViewColumn

    Public Sub New()
        ' Passing a new cell as the template makes each row added to this column use the
        ' multi-select cell.
        MyBase.New(New EditableMultiSelectComboBoxCell())
    End Sub

    ''' <summary>
    ''' Only stored here; the editing control writes it in PrepareEditingControlForEdit.
    ''' </summary>
    Private _DropDownStyle As ComboBoxStyle
    Public Property DropDownStyle() As ComboBoxStyle
        Get
            Return _DropDownStyle
        End Get
        Set(value As ComboBoxStyle)
            _DropDownStyle = value
        End Set
    End Property

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(value As DataGridViewCell)
            ' Ensure that the cell used for the template is an EditableMultiSelectComboBoxCell.
            If value IsNot Nothing AndAlso Not value.[GetType]().IsAssignableFrom(GetType(EditableMultiSelectComboBoxCell)) Then
                Throw New InvalidCastException("Must be a combox box cell.")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property


End Class

''' <summary>
''' The editing control hosts the combo box inside the grid. The grid sets its grid reference and
''' row index, and valueChanged records edits for the grid.
''' </summary>
Friend Class EditableMultiSelectComboBoxEditingControl
    Inherits MultiSelectComboBox
    Implements IDataGridViewEditingControl

    Private dataGridView As DataGridView
    Private valueChanged As [Boolean] = False
    Private rowIndex As Integer

    ''' <summary>
    ''' The formatted value is only the text, so the grid commits the display string and the
    ''' selection list stays in Tag.
    ''' </summary>
    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Me.Text
        End Get
        Set(value As [Object])
            Me.Text = CStr(value)
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndex
        End Get
        Set(value As Integer)
            rowIndex = value
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As [Object] Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Me.EditingControlFormattedValue
    End Function

    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' Do whatever styling on the control based on the dataGridViewCellStyle parameter - such as the backcolor, forecolor, font settings, etc.
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor
    End Sub

    ''' <summary>
    ''' Navigation keys always stay with the control, so Down moves through the list instead of to
    ''' the next row. Other keys go to the control only when the grid does not claim them; Tab with
    ''' dataGridViewWantsInputKey set returns False.
    ''' </summary>
    Public Function EditingControlWantsInputKey(key As Keys, dataGridViewWantsInputKey As [Boolean]) As [Boolean] Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        Select Case key And Keys.KeyCode
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.PageDown, Keys.PageUp, Keys.Home, Keys.[End]
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    ''' <summary>
    ''' Throws InvalidCastException unless the current cell's column is the multi-select column. It
    ''' then reloads Text and Tag from the current cell, so a reused control does not keep another
    ''' cell's state.
    ''' </summary>
    Public Sub PrepareEditingControlForEdit(selectAll As [Boolean]) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        Dim cellColumn As DataGridViewColumn = dataGridView.Columns(dataGridView.CurrentCell.ColumnIndex)
        If Not TypeOf (cellColumn) Is DataGridViewEditableMultiSelectComboBoxColumn Then
            Throw New InvalidCastException("Must be in a DataGridViewEditableMultiSelectComboBoxColumn")
        End If

        ' Another way of doing this would be to just do this once - the first time being
        ' called and not so robust.
        DirectCast(cellColumn, DataGridViewEditableMultiSelectComboBoxColumn).DropDownStyle = DropDownStyle

        Me.Text = CStr(dataGridView.CurrentCell.Value)
        Me.Tag = dataGridView.CurrentCell.Tag

        If selectAll Then
            Me.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' False because a value change never needs the grid to move or resize the control.
    ''' </summary>
    Public ReadOnly Property RepositionEditingControlOnValueChange() As [Boolean] Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridView
        End Get
        Set(value As DataGridView)
            dataGridView = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As [Boolean] Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueChanged
        End Get
        Set(value As [Boolean])
            valueChanged = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    ''' <summary>
    ''' Each text change, including the one made in PrepareEditingControlForEdit, sets valueChanged
    ''' and marks the cell dirty before TextChanged is raised.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal eventargs As EventArgs)
        ' Notify the DataGridView that the contents of the cell
        ' have changed.
        valueChanged = True
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnTextChanged(eventargs)
    End Sub

End Class
