''' <summary>
''' Custom combobox cell derived from DataGridViewTextBoxCell (similar in style to how Microsoft
''' derived DataGridViewComboBoxCell from DataGridViewTextBoxCell)
''' </summary>
''' <remarks></remarks>
Friend Class EditableComboBoxCell
    Inherits DataGridViewTextBoxCell

    Private _EditType As Type = GetType(EditableComboBoxEditingControl)
    Private _ValueType As Type = GetType(String)
    ''' <summary>
    ''' New rows start with an empty string rather than Nothing.
    ''' </summary>
    Private _DefaultNewRowValue As Object = String.Empty

    ''' <summary>
    ''' Specify which editing control should be used for this CustomTextBoxComboBoxCell
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' The grid reads this type to decide which editing control to create when the cell
            ' enters edit mode.
            Return _EditType
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return _ValueType
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return _DefaultNewRowValue
        End Get
    End Property

    ''' <summary>
    ''' Initializes the editing control
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="initialFormattedValue"></param>
    ''' <param name="dataGridViewCellStyle"></param>
    ''' <remarks>This method is called before the editing control appears.</remarks>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)

        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        ' The grid creates the editing control from EditType, so here it is an
        ' EditableComboBoxEditingControl.
        Dim editingControl As EditableComboBoxEditingControl = TryCast(DataGridView.EditingControl, EditableComboBoxEditingControl)

        ' Any non-string value, including Nothing, shows as empty text in the editor.
        If TypeOf Me.Value Is String Then
            editingControl.Text = CStr(Me.Value)
        Else
            editingControl.Text = String.Empty
        End If

    End Sub

End Class

''' <summary>
''' Custom datagridviewcolumn derived from DataGridViewColumn (similar in style to how Microsoft
''' derived the DataGridViewComboBoxColumn column from a base column)
''' </summary>
''' <remarks></remarks>
Friend Class DataGridViewEditableComboBoxColumn
    Inherits DataGridViewColumn

    Private _DropDownStyle As ComboBoxStyle

    Public Sub New()
        ' This cell is the template the grid clones for every cell in the column.
        MyBase.New(New EditableComboBoxCell())
    End Sub

    Public Property DropDownStyle() As ComboBoxStyle
        Get
            Return Me._DropDownStyle
        End Get
        Set(ByVal value As ComboBoxStyle)
            ' The style is only stored here; no code in this class applies it.
            Me._DropDownStyle = value
        End Set
    End Property

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' The test accepts Nothing and any cell type that EditableComboBoxCell is
            ' assignable to, meaning that type or one of its base types. Anything else throws.
            If value IsNot Nothing AndAlso Not value.[GetType]().IsAssignableFrom(GetType(EditableComboBoxCell)) Then
                Throw New InvalidCastException("Must be a combox box cell.")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property

End Class
