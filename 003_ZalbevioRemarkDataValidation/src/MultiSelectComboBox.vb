' Turns a ComboBox into a multi-select picker by hiding the native list and showing a separate
' borderless form that hosts a list box. The shadowed properties forward items, selection and
' display settings to that list box. Opening the dropdown sizes the form, places it under the
' combo and shows it. Activating the form snapshots the current selection. Deactivating it, or a
' close request from the list box, either writes the joined selection into the combo's Text or
' restores the snapshot. Save notifications are relayed from the list box through the form to this
' combo.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Zalbevio.Remark.Data.Persistence

Partial Friend Class MultiSelectComboBox : Inherits ComboBox

    ''' <summary>
    ''' Raised when the dropdown form relays a save from its list box, carrying that list box's
    ''' selected items.
    ''' </summary>
    Public Event SelectedValuesSaved(ByVal selectedValues As List(Of RuleComboListItem))

    Public Sub SetSelected(index As Integer, [value] As Boolean)
        MultiSelectComboDropdownContainer.DropdownListBox.SetSelected(index, [value])
    End Sub

    ''' <summary>
    ''' Joins the selected items into Text when the dropdown closes with changes applied; the
    ''' constructor sets it to ", ".
    ''' </summary>
    Public Property CellTextDelimiter As String
    ''' <summary>
    ''' When True, key handling, typed characters and the mouse cursor are all suppressed. When
    ''' False and the list is in single-select mode, opening the dropdown reselects the item whose
    ''' Name matches the typed Text.
    ''' </summary>
    Public Property IsTextReadonly As Boolean = True

    Public Sub New()
        DrawMode = DrawMode.OwnerDrawVariable
        CellTextDelimiter = ", "
        ' Keeps the native list to a single pixel, so only the replacement form is visible.
        DropDownHeight = 1
        DropDownStyle = ComboBoxStyle.DropDown
        ' Must be created before anything reads the shadowed properties below, since they all
        ' dereference this container.
        MultiSelectComboDropdownContainer = New DropdownListBoxContainer(Me)
        Me.MaxDropDownItems = 12
    End Sub

#Region "Overridden methods"
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Collapses any native list the click opened; the replacement form appears through
        ' OnDropDown instead.
        DroppedDown = False
    End Sub

    Protected Overrides Sub OnDropDown(e As EventArgs)
        MyBase.OnDropDown(e)
        DoDropDown()
    End Sub

    Private Sub DoDropDown()
        ' Keeps a second open request from moving or resizing a form that is already showing.
        If Not MultiSelectComboDropdownContainer.Visible Then
            Dim ItemCount As Integer = MultiSelectComboDropdownContainer.DropdownListBox.Items.Count
            ' Clamps the visible row count: 20 items with MaxDropDownItems 12 give 12 rows, and 0
            ' items give 1 row so the form still has height.
            If ItemCount > MaxDropDownItems Then
                ItemCount = MaxDropDownItems
            ElseIf ItemCount = 0 Then
                ItemCount = 1
            End If

            EnsureSelectedItems()
            ' Extra height the list box reports beyond its rows, added to the row total to get the
            ' form's client height.
            Dim threeDItemHeight As Integer = MultiSelectComboDropdownContainer.DropdownListBox.MinimumRenderHeight
            Dim totalListHeight As Integer = MultiSelectComboDropdownContainer.DropdownListBox.ItemHeight * ItemCount

            Dim location As Rectangle = RectangleToScreen(ClientRectangle)
            With MultiSelectComboDropdownContainer
                ' Converts the client area to screen coordinates and overlaps the combo by 4
                ' pixels: a combo at screen Y 100 with height 21 puts the form at Y 117.
                .Location = New Point(location.X, location.Y + Size.Height - 4)
                .ClientSize = New Size(Size.Width, totalListHeight + threeDItemHeight)

                .DropdownListBox.DisplayMember = DisplayMember
                .DropdownListBox.ValueMember = ValueMember
            End With

            ' Passing the combo as owner and showing the form activates it, which triggers the
            ' selection snapshot in OnActivated.
            MultiSelectComboDropdownContainer.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' Runs only for editable text in single-select mode. Non-RuleComboListItem entries are skipped
    ''' but still counted so indices stay aligned. For items A, B, C and Text "B", the map becomes
    ''' {0: False, 1: True} and B ends up selected.
    ''' </summary>
    Private Sub EnsureSelectedItems()
        If Not IsTextReadonly AndAlso MultiSelectComboDropdownContainer.DropdownListBox.SelectionMode = SelectionMode.One Then
            Dim indexMap As New Dictionary(Of Integer, Boolean)()
            MultiSelectComboDropdownContainer.DropdownListBox.SelectedItems.Clear()

            Dim i As Integer
            Dim obj As Object
            For Each obj In MultiSelectComboDropdownContainer.DropdownListBox.Items
                If TypeOf obj IsNot RuleComboListItem Then
                    i += 1
                Else
                    Dim matchesText As Boolean = Text.Equals((DirectCast(obj, RuleComboListItem)).Name)
                    indexMap(i) = matchesText
                    ' SelectionMode here is the shadowed list box mode, so within this guarded
                    ' branch the loop stops at the first match.
                    If matchesText AndAlso SelectionMode = Windows.Forms.SelectionMode.One Then
                        Exit For
                    End If
                    i += 1
                End If
            Next
            For Each kvp As KeyValuePair(Of Int32, Boolean) In indexMap
                MultiSelectComboDropdownContainer.DropdownListBox.SetSelected(kvp.Key, kvp.Value)
            Next
        End If
    End Sub

    Protected Overrides Sub OnDropDownClosed(e As EventArgs)
        ' Forwards only the close notice built by the container's CloseDropdown, so the native
        ' list's own close is swallowed.
        If TypeOf e Is DropdownListBoxContainer.MultiSelectComboBoxEventArgs Then
            MyBase.OnDropDownClosed(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Items is the list box collection, so Down opens the replacement form only when it has
        ' entries.
        If e.KeyCode = Keys.Down AndAlso Items.Count > 0 Then
            OnDropDown(Nothing)
        End If

        If IsTextReadonly Then
            ' In read-only mode every key is consumed except Alt combinations, Tab, Left, Right,
            ' Home and End.
            e.Handled = Not e.Alt AndAlso e.KeyCode <> Keys.Tab AndAlso
                        e.KeyCode <> Keys.Left AndAlso e.KeyCode <> Keys.Right AndAlso
                         e.KeyCode <> Keys.Home AndAlso e.KeyCode <> Keys.End
        End If

        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        If IsTextReadonly Then
            ' Blocks typed characters so Text changes only through the dropdown.
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Private Sub MultiSelectComboDropdownContainer_SelectedValuesSaved(selectedValues As List(Of RuleComboListItem)) Handles MultiSelectComboDropdownContainer.SelectedValuesSaved
        RaiseEvent SelectedValuesSaved(selectedValues)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_SETCURSOR As Int32 = &H20 ' 32
        ' Returning 1 for WM_SETCURSOR tells Windows the cursor is already set, so the text I-beam
        ' never appears over a read-only combo.
        If m.Msg = WM_SETCURSOR AndAlso IsTextReadonly Then
            Windows.Forms.Cursor.Current = Cursors.Arrow
            m.Result = New IntPtr(&H1)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

#End Region

#Region "third party code"

''' <summary>
''' Tool window that hosts the list box, tracks whether it is open and keeps a per-index selection
''' snapshot for cancelling.
''' </summary>
Friend Class DropdownListBoxContainer : Inherits Form

    Public Event SelectedValuesSaved(selectedValues As List(Of RuleComboListItem))

    Private Property ParentComboBox As MultiSelectComboBox
    Private Property IsDropdownOpen As Boolean
    ''' <summary>
    ''' Holds one selected flag per item index, captured on each activation.
    ''' </summary>
    Private Property ItemSelectionState As New List(Of Boolean)

    ''' <summary>
    ''' WithEvents lets the handlers below receive the list box's save and close requests.
    ''' </summary>
    Public WithEvents DropdownListBox As DropdownListBox

    Public Sub New(parent As MultiSelectComboBox)
        ParentComboBox = parent
        InitializeComponent()
    End Sub

#Region "Event Handlers"
    Private Sub DropdownListBoxContainer_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Me.DropdownListBox.SelectionMode = SelectionMode.One Then
            ' give minimum size to the combobox dropdown avoiding buttons and header rows
            MinimumSize = New Size(0, 0)
        Else
            ' In multi-select mode the form can't be narrower than the three buttons plus the
            ' third layout column.
            Dim minWidth As Int32 = Me.DropdownListBox.ButtonSave.Width + Me.DropdownListBox.ButtonCancel.Width + Me.DropdownListBox.ButtonClear.Width + CInt(Me.DropdownListBox.TableLayoutPanelMain.ColumnStyles(2).Width)
            MinimumSize = New Size(minWidth, 0)
        End If
    End Sub

#End Region

#Region "Methods"

    Private Sub InitializeComponent()
        Me.DropdownListBox = New DropdownListBox()
        Me.SuspendLayout()
        '
        'Me.DropdownListBox
        '
        Me.DropdownListBox.BorderStyle = BorderStyle.None
        Me.DropdownListBox.Location = New Point(0, 0)
        Me.DropdownListBox.Dock = DockStyle.Fill
        Me.DropdownListBox.Name = "ListItems"
        Me.DropdownListBox.Size = New Size(47, 15)
        Me.DropdownListBox.TabIndex = 0
        '
        'DropdownListBoxContainer
        '
        Me.AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.BackColor = Color.WhiteSmoke
        Me.ClientSize = New Size(47, 16)
        Me.ControlBox = False
        Me.Controls.Add(Me.DropdownListBox)
        Me.ForeColor = SystemColors.ControlText
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.MinimizeBox = False
        Me.Name = "DropdownListBoxContainer"
        Me.StartPosition = FormStartPosition.Manual
        Me.ResumeLayout(False)

        Me.ShowInTaskbar = False
        Me.Location = New Point(0, 0)
        Me.MinimumSize = New Size(280, 0)
        Me.Size = New Size(0, 0)
    End Sub

    ''' <summary>
    ''' The IsDropdownOpen guard makes repeated calls do nothing, for example when a save-close is
    ''' followed by a deactivation.
    ''' </summary>
    Public Sub CloseDropdown(applyChanges As Boolean)
        If IsDropdownOpen Then
            If applyChanges Then
                ' Clears the native selection first, then sets Text to the selected items joined
                ' with the combo's delimiter.
                ParentComboBox.SelectedIndex = -1
                ParentComboBox.Text = DropdownListBox.SelectedItemsToString(ParentComboBox.CellTextDelimiter)
            Else
                RestorePreviousSelection()
            End If

            IsDropdownOpen = False
            Hide()
            ' Custom event args mark this as a real close, so the combo's OnDropDownClosed
            ' override passes it on.
            ParentComboBox.OnDropDownClosed(New MultiSelectComboBoxEventArgs(Nothing, False))
            If (ParentComboBox.TopLevelControl IsNot Nothing) Then
                ParentComboBox.TopLevelControl.BringToFront()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the snapshot from scratch, one entry per current item.
    ''' </summary>
    Private Sub StoreSelections()
        ItemSelectionState.Clear()
        For i As Int32 = 0 To Me.DropdownListBox.Items.Count - 1
            ItemSelectionState.Add(Me.DropdownListBox.ListItems.GetSelected(i))
        Next
    End Sub

    Private Sub RestorePreviousSelection()
        For i As Int32 = 0 To Me.DropdownListBox.Items.Count - 1
            ' Indices past the snapshot length are left alone, covering items added after the form
            ' was opened.
            If i < ItemSelectionState.Count Then Me.DropdownListBox.ListItems.SetSelected(i, ItemSelectionState(i))
        Next
    End Sub

    Protected Overloads Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        IsDropdownOpen = True
        StoreSelections()
    End Sub

    Protected Overrides Sub OnDeactivate(e As EventArgs)
        MyBase.OnDeactivate(e)
        ' Clicking away from the form cancels, restoring the snapshot.
        CloseDropdown(False)
    End Sub

#End Region

    Private Sub DropdownListBox_SelectedValuesSaved(selectedValues As List(Of RuleComboListItem)) Handles DropdownListBox.SelectedValuesSaved
        RaiseEvent SelectedValuesSaved(selectedValues)
    End Sub

    ''' <summary>
    ''' The list box's flag decides between applying and discarding the changes.
    ''' </summary>
    Private Sub DropdownListBox_CloseDropdown(saveChanges As Boolean) Handles DropdownListBox.CloseDropdown
        CloseDropdown(saveChanges)
    End Sub

    ''' <summary>
    ''' Marker type; only its type is checked by the combo, not its properties.
    ''' </summary>
    Friend Class MultiSelectComboBoxEventArgs : Inherits EventArgs
        Public Sub New(e As EventArgs, assignValues As Boolean)
            Me.EventArgs = e
            Me.AssignValues = assignValues
        End Sub

        Public Property AssignValues As Boolean
        Public Property EventArgs As EventArgs
    End Class
End Class

#End Region

#Region "Properties"

    Private WithEvents MultiSelectComboDropdownContainer As DropdownListBoxContainer

    ''' <summary>
    ''' Shadowed members read and write the hosted list box, not the base ComboBox, so its native
    ''' item list and members stay unused.
    ''' </summary>
    Public Shadows Property DisplayMember As String
        Get
            Return MultiSelectComboDropdownContainer.DropdownListBox.DisplayMember
        End Get
        Set
            MultiSelectComboDropdownContainer.DropdownListBox.DisplayMember = Value
        End Set
    End Property

    Public Shadows Property ValueMember As String
        Get
            Return MultiSelectComboDropdownContainer.DropdownListBox.ValueMember
        End Get
        Set
            MultiSelectComboDropdownContainer.DropdownListBox.ValueMember = Value
        End Set
    End Property

    Public Shadows Property SelectionMode As SelectionMode
        Get
            Return MultiSelectComboDropdownContainer.DropdownListBox.SelectionMode
        End Get
        Set(ByVal value As SelectionMode)
            MultiSelectComboDropdownContainer.DropdownListBox.SelectionMode = Value
        End Set
    End Property

    Public Shadows ReadOnly Property Items As ListBox.ObjectCollection
        Get
            Return MultiSelectComboDropdownContainer.DropdownListBox.Items
        End Get
    End Property

    Public Shadows ReadOnly Property SelectedItems As ListBox.SelectedObjectCollection
        Get
            Return MultiSelectComboDropdownContainer.DropdownListBox.SelectedItems
        End Get
    End Property

    Public Shadows ReadOnly Property SelectedIndices As ListBox.SelectedIndexCollection
        Get
            Return MultiSelectComboDropdownContainer.DropdownListBox.SelectedIndices
        End Get
    End Property
#End Region

End Class
