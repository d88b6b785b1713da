' Stand-in for DevComponents DotNetBar's Bar and ContextMenuBar: a control that shows its items on a
' plain WinForms ToolStrip; a context menu bar shows an item's sub-items as the pop-up menu of the
' controls it is set on.
Namespace DevComponents.DotNetBar

    Public Class Bar
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly m_Strip As New ToolStrip() With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden, .CanOverflow = True}
        Private ReadOnly m_Items As SubItemsCollection

        Public Sub New()
            m_Items = New SubItemsCollection(AddressOf RecalcLayout)
            Controls.Add(m_Strip)
        End Sub

        Public ReadOnly Property Items As SubItemsCollection
            Get
                Return m_Items
            End Get
        End Property

        ''' <summary>Shows the items again on the ToolStrip.</summary>
        Public Sub RecalcLayout()
            m_Strip.SuspendLayout()
            m_Strip.Items.Clear()
            For Each item As BaseItem In m_Items
                Dim container As ItemContainer = TryCast(item, ItemContainer)
                If container IsNot Nothing Then
                    RemoveHandler container.ItemsChanged, AddressOf RecalcLayout
                    AddHandler container.ItemsChanged, AddressOf RecalcLayout
                End If
                If item.BeginGroup AndAlso m_Strip.Items.Count > 0 Then m_Strip.Items.Add(New ToolStripSeparator())
                m_Strip.Items.AddRange(item.BarItems().ToArray())
            Next
            m_Strip.ResumeLayout()
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public Property BarType As eBarType = eBarType.Toolbar
        Public Property DockSide As eDockSide = eDockSide.None
        Public Property Style As eDotNetBarStyle = eDotNetBarStyle.Office2007
        Public Property CanUndock As Boolean
        Public Property DisplayMoreItemsOnMenu As Boolean
        Public Property PaddingBottom As Integer
        Public Property PaddingTop As Integer
        Public Property RoundCorners As Boolean
        Public Property Stretch As Boolean
        Public Property WrapItemsDock As Boolean
    End Class

    Public Class ContextMenuBar
        Inherits Bar

        Public Sub New()
            Visible = False
        End Sub

        ''' <summary>A right click on the control pops up the item's sub-items; Nothing takes them away.</summary>
        Public Sub SetContextMenuEx(ByVal control As System.Windows.Forms.Control, ByVal item As BaseItem)
            Dim button As ButtonItem = TryCast(item, ButtonItem)
            If control Is Nothing OrElse button Is Nothing Then Return
            AddHandler control.MouseUp, Sub(s, e)
                                            If e.Button = MouseButtons.Right Then button.Popup(control.PointToScreen(e.Location))
                                        End Sub
        End Sub
    End Class

End Namespace
