' Stand-in for DevComponents DotNetBar's bar items (BaseItem, ButtonItem, LabelItem, ComboBoxItem,
' ColorPickerDropDown, ItemContainer): each item keeps its settings and shows itself as a plain
' WinForms ToolStrip item in the Bar it is added to. Click, popup, colour and selection events are
' raised when the user does the thing on that ToolStrip item.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    ''' <summary>The sub-items of an item or the items of a bar; its owner shows what is added.</summary>
    Public Class SubItemsCollection
        Inherits Collection(Of BaseItem)

        Private ReadOnly m_Owner As Action

        Friend Sub New(ByVal changed As Action)
            m_Owner = changed
        End Sub

        Public Overloads Function Contains(ByVal name As String) As Boolean
            Return Items.Any(Function(i) i.Name = name)
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As BaseItem
            Get
                Return Items.First(Function(i) i.Name = name)
            End Get
        End Property

        ''' <summary>Inserts the item at the index.</summary>
        Public Overloads Sub Add(ByVal item As BaseItem, ByVal index As Integer)
            Insert(Math.Max(0, Math.Min(index, Count)), item)
        End Sub

        Public Sub AddRange(ByVal items As BaseItem())
            For Each item As BaseItem In items
                Add(item)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As BaseItem)
            MyBase.InsertItem(index, item)
            m_Owner()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            m_Owner()
        End Sub
    End Class

    Public Class BaseItem
        Inherits Component

        Private m_Strip As ToolStripItem
        Private ReadOnly m_SubItems As SubItemsCollection

        Public Event Click As EventHandler

        Public Sub New()
            m_SubItems = New SubItemsCollection(AddressOf OnSubItemsChanged)
        End Sub

        ''' <summary>The ToolStrip item that shows this item; made on first use.</summary>
        Friend ReadOnly Property StripItem As ToolStripItem
            Get
                If m_Strip Is Nothing Then
                    m_Strip = CreateStripItem()
                    AddHandler m_Strip.Click, Sub(s, e) OnClick(e)
                    OnSubItemsChanged()
                End If
                Return m_Strip
            End Get
        End Property

        Protected Overridable Function CreateStripItem() As ToolStripItem
            Return New ToolStripMenuItem()
        End Function

        ''' <summary>The ToolStrip items this item adds to its bar (an ItemContainer adds its sub-items).</summary>
        Friend Overridable Function BarItems() As IEnumerable(Of ToolStripItem)
            Return New ToolStripItem() {StripItem}
        End Function

        Protected Overridable Sub OnSubItemsChanged()
            Dim menu As ToolStripMenuItem = TryCast(m_Strip, ToolStripMenuItem)
            If menu Is Nothing Then Return
            menu.DropDownItems.Clear()
            For Each item As BaseItem In m_SubItems
                If item.BeginGroup AndAlso menu.DropDownItems.Count > 0 Then menu.DropDownItems.Add(New ToolStripSeparator())
                menu.DropDownItems.AddRange(item.BarItems().ToArray())
            Next
        End Sub

        Protected Overridable Sub OnClick(ByVal e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Public ReadOnly Property SubItems As SubItemsCollection
            Get
                Return m_SubItems
            End Get
        End Property

        Public Property Name As String = ""

        Public Property Text As String
            Get
                Return StripItem.Text
            End Get
            Set(ByVal value As String)
                StripItem.Text = value
            End Set
        End Property

        Public Property Tooltip As String
            Get
                Return StripItem.ToolTipText
            End Get
            Set(ByVal value As String)
                StripItem.ToolTipText = value
            End Set
        End Property

        Public Overridable Property Visible As Boolean
            Get
                Return StripItem.Available
            End Get
            Set(ByVal value As Boolean)
                StripItem.Available = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return StripItem.Enabled
            End Get
            Set(ByVal value As Boolean)
                StripItem.Enabled = value
            End Set
        End Property

        Public Property Image As Image
            Get
                Return StripItem.Image
            End Get
            Set(ByVal value As Image)
                StripItem.Image = value
            End Set
        End Property

        Public Property Tag As Object
        ''' <summary>A separator is drawn before the item.</summary>
        Public Property BeginGroup As Boolean
        Public Property CanCustomize As Boolean = True
        ''' <summary>
        ''' Only kept: no key tips are shown, unlike a DotNetBar ribbon, which shows these letters
        ''' when Alt is pressed.
        ''' </summary>
        Public Property KeyTips As String = ""
        Public Property Stretch As Boolean
        Public Property ThemeAware As Boolean
        Public Property AutoCollapseOnClick As Boolean = True
    End Class

    Public Class PopupOpenEventArgs
        Inherits EventArgs

        Public Property Cancel As Boolean
    End Class

    Public Delegate Sub DotNetBarPopupEventHandler(ByVal sender As Object, ByVal e As PopupOpenEventArgs)

    Public Class ButtonItem
        Inherits BaseItem

        Private ReadOnly m_Shortcuts As New List(Of eShortcut)

        Public Event PopupOpen As DotNetBarPopupEventHandler
        Public Event PopupClose As EventHandler

        Public Sub New()
            Dim menu As ToolStripMenuItem = CType(StripItem, ToolStripMenuItem)
            AddHandler menu.DropDownOpening, Sub(s, e) RaiseEvent PopupOpen(Me, New PopupOpenEventArgs())
            AddHandler menu.DropDownClosed, Sub(s, e) RaiseEvent PopupClose(Me, EventArgs.Empty)
        End Sub

        Public Sub New(ByVal name As String, ByVal text As String)
            Me.New()
            Me.Name = name
            Me.Text = text
        End Sub

        ''' <summary>Shows the sub-items as a pop-up menu at a screen point, raising PopupOpen.</summary>
        Public Sub Popup(ByVal location As Point)
            Dim menu As ToolStripMenuItem = CType(StripItem, ToolStripMenuItem)
            RaiseEvent PopupOpen(Me, New PopupOpenEventArgs())
            menu.DropDown.Show(location)
        End Sub

        Public Property Checked As Boolean
            Get
                Return CType(StripItem, ToolStripMenuItem).Checked
            End Get
            Set(ByVal value As Boolean)
                CType(StripItem, ToolStripMenuItem).Checked = value
            End Set
        End Property

        ''' <summary>
        ''' Only kept: the menu item shows Image and never this Icon.
        ''' </summary>
        Public Property Icon As Icon
        Public Property ButtonStyle As eButtonStyle = eButtonStyle.Default
        Public Property AutoExpandOnClick As Boolean
        Public Property ImagePaddingVertical As Integer
        ''' <summary>Buttons of one group are checked one at a time by the caller.</summary>
        Public Property OptionGroup As String = ""

        ''' <summary>The first shortcut becomes the menu item's shortcut keys.</summary>
        Public ReadOnly Property Shortcuts As List(Of eShortcut)
            Get
                Return m_Shortcuts
            End Get
        End Property
    End Class

    Public Class LabelItem
        Inherits BaseItem

        Protected Overrides Function CreateStripItem() As ToolStripItem
            Return New ToolStripLabel()
        End Function

        Public Property BackColor As Color
            Get
                Return StripItem.BackColor
            End Get
            Set(ByVal value As Color)
                StripItem.BackColor = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return StripItem.ForeColor
            End Get
            Set(ByVal value As Color)
                StripItem.ForeColor = value
            End Set
        End Property

        Public Property Font As Font
            Get
                Return StripItem.Font
            End Get
            Set(ByVal value As Font)
                StripItem.Font = value
            End Set
        End Property

        Public Property Height As Integer
        Public Property BorderSide As eBorderSide
        Public Property ImagePosition As eImagePosition = eImagePosition.Left
        Public Property TextAlignment As StringAlignment = StringAlignment.Near
    End Class

    ''' <summary>A combo box on a bar; ComboBoxEx is the control itself.</summary>
    Public Class ComboBoxItem
        Inherits BaseItem

        Public Event SelectedIndexChanged As EventHandler

        Protected Overrides Function CreateStripItem() As ToolStripItem
            Dim combo As New Controls.ComboBoxEx()
            AddHandler combo.SelectedIndexChanged, Sub(s, e) RaiseEvent SelectedIndexChanged(Me, e)
            AddHandler combo.SelectionChangeCommitted, Sub(s, e) OnClick(e)
            Return New ToolStripControlHost(combo)
        End Function

        Public ReadOnly Property ComboBoxEx As Controls.ComboBoxEx
            Get
                Return CType(CType(StripItem, ToolStripControlHost).Control, Controls.ComboBoxEx)
            End Get
        End Property

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return ComboBoxEx.Items
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return ComboBoxEx.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                ComboBoxEx.SelectedIndex = value
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Return ComboBoxEx.SelectedItem
            End Get
            Set(ByVal value As Object)
                ComboBoxEx.SelectedItem = value
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return ComboBoxEx.DisplayMember
            End Get
            Set(ByVal value As String)
                ComboBoxEx.DisplayMember = value
            End Set
        End Property

        Public Property DropDownStyle As ComboBoxStyle
            Get
                Return ComboBoxEx.DropDownStyle
            End Get
            Set(ByVal value As ComboBoxStyle)
                ComboBoxEx.DropDownStyle = value
            End Set
        End Property

        Public Property ComboWidth As Integer
            Get
                Return StripItem.Width
            End Get
            Set(ByVal value As Integer)
                StripItem.AutoSize = False
                StripItem.Width = value
            End Set
        End Property

        Public Property DropDownHeight As Integer
            Get
                Return ComboBoxEx.DropDownHeight
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then ComboBoxEx.DropDownHeight = value
            End Set
        End Property

        Public Property DropDownWidth As Integer
            Get
                Return ComboBoxEx.DropDownWidth
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then ComboBoxEx.DropDownWidth = value
            End Set
        End Property

        Public Property ItemHeight As Integer
            Get
                Return ComboBoxEx.ItemHeight
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then ComboBoxEx.ItemHeight = value
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return ComboBoxEx.DroppedDown
            End Get
            Set(ByVal value As Boolean)
                ComboBoxEx.DroppedDown = value
            End Set
        End Property

        ''' <summary>Fills the list with the installed font names when set.</summary>
        Public Property FontCombo As Boolean
            Get
                Return m_FontCombo
            End Get
            Set(ByVal value As Boolean)
                m_FontCombo = value
                If value AndAlso Items.Count = 0 Then
                    For Each family As FontFamily In FontFamily.Families
                        Items.Add(family.Name)
                    Next
                End If
            End Set
        End Property
        Private m_FontCombo As Boolean

        Public Property Caption As String = ""
        Public Property WatermarkText As String = ""
    End Class

    Public Class ColorPreviewEventArgs
        Inherits EventArgs

        Public Sub New(ByVal color As Color)
            Me.Color = color
        End Sub

        Public ReadOnly Property Color As Color
    End Class

    Public Delegate Sub ColorPreviewEventHandler(ByVal sender As Object, ByVal e As ColorPreviewEventArgs)

    ''' <summary>
    ''' A colour button: a click opens its drop-down (PopupOpen, ExpandChange) with a colours entry,
    ''' followed by the sub-items the caller adds. The colours entry lets the user pick a colour in the
    ''' colour dialog (ColorPreview, then SelectedColorChanged); closing the drop-down raises
    ''' ExpandChange again.
    ''' </summary>
    Public Class ColorPickerDropDown
        Inherits ButtonItem

        Private m_SelectedColor As Color = Color.Empty
        Private m_Expanded As Boolean
        Private m_ColorsEntry As ToolStripMenuItem

        Public Event SelectedColorChanged As EventHandler
        Public Event ColorPreview As ColorPreviewEventHandler
        Public Event ExpandChange As EventHandler

        Public Sub New()
            Dim menu As ToolStripMenuItem = CType(StripItem, ToolStripMenuItem)
            AddHandler menu.DropDownOpened, Sub(s, e) Expanded = True
            AddHandler menu.DropDownClosed, Sub(s, e) Expanded = False
            OnSubItemsChanged()
        End Sub

        Protected Overrides Sub OnSubItemsChanged()
            MyBase.OnSubItemsChanged()
            If m_ColorsEntry Is Nothing Then
                m_ColorsEntry = New ToolStripMenuItem("More Colors...")
                AddHandler m_ColorsEntry.Click, AddressOf PickColor
            End If
            Dim menu As ToolStripMenuItem = TryCast(StripItem, ToolStripMenuItem)
            If menu IsNot Nothing Then menu.DropDownItems.Insert(0, m_ColorsEntry)
        End Sub

        ''' <summary>
        ''' The drop-down offers only this dialog entry, whereas the DotNetBar picker shows a grid
        ''' of colours and raises ColorPreview as the mouse moves over them. Here ColorPreview is
        ''' raised once, just before SelectedColor changes.
        ''' </summary>
        Private Sub PickColor(ByVal sender As Object, ByVal e As EventArgs)
            Using dialog As New ColorDialog With {.Color = If(m_SelectedColor.IsEmpty, Color.Black, m_SelectedColor), .FullOpen = True}
                If dialog.ShowDialog() = DialogResult.OK Then
                    RaiseEvent ColorPreview(Me, New ColorPreviewEventArgs(dialog.Color))
                    SelectedColor = dialog.Color
                End If
            End Using
        End Sub

        Public Property SelectedColor As Color
            Get
                Return m_SelectedColor
            End Get
            Set(ByVal value As Color)
                If value = m_SelectedColor Then Return
                m_SelectedColor = value
                RaiseEvent SelectedColorChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return m_Expanded
            End Get
            Set(ByVal value As Boolean)
                If value = m_Expanded Then Return
                m_Expanded = value
                RaiseEvent ExpandChange(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property SelectedColorImageRectangle As Rectangle
        Public Property PersonalizedMenus As ePersonalizedMenus
        Public Property FontBold As Boolean

        ''' <summary>Paints the selected colour into SelectedColorImageRectangle of the button image.</summary>
        Public Sub UpdateSelectedColorImage()
            If Image Is Nothing OrElse SelectedColorImageRectangle.IsEmpty Then Return
            Dim painted As New Bitmap(Image)
            Using g As Graphics = Graphics.FromImage(painted), b As New SolidBrush(If(m_SelectedColor.IsEmpty, Color.Transparent, m_SelectedColor))
                g.FillRectangle(b, SelectedColorImageRectangle)
            End Using
            Image = painted
        End Sub
    End Class

    ''' <summary>Groups items; on a bar its sub-items stand in its place.</summary>
    Public Class ItemContainer
        Inherits BaseItem

        Friend Event ItemsChanged As Action

        Friend Overrides Function BarItems() As IEnumerable(Of ToolStripItem)
            Return SubItems.SelectMany(Function(i) i.BarItems())
        End Function

        Protected Overrides Sub OnSubItemsChanged()
            RaiseEvent ItemsChanged()
        End Sub

        Public Overrides Property Visible As Boolean
            Get
                Return SubItems.Any(Function(i) i.Visible)
            End Get
            Set(ByVal value As Boolean)
                For Each item As BaseItem In SubItems
                    item.Visible = value
                Next
            End Set
        End Property

        Public ReadOnly Property BackgroundStyle As New ElementStyle()
        Public ReadOnly Property TitleStyle As New ElementStyle()
        Public Property ItemSpacing As Integer
        Public Property VerticalItemAlignment As eVerticalItemsAlignment = eVerticalItemsAlignment.Top
    End Class

End Namespace
