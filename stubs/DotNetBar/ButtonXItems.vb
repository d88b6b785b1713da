' Stand-in for the sub-items of DevComponents DotNetBar's ButtonX: a button may carry items that a
' click on it (when AutoExpandOnClick or SplitButton is set and ShowSubItems is on) or Popup shows as
' a plain WinForms pop-up menu; picking one raises that item's Click.
Namespace DevComponents.DotNetBar

    Partial Public Class ButtonX

        Private m_SubItems As SubItemsCollection
        Private ReadOnly m_Menu As New ContextMenuStrip()

        Public ReadOnly Property SubItems As SubItemsCollection
            Get
                If m_SubItems Is Nothing Then m_SubItems = New SubItemsCollection(AddressOf FillMenu)
                Return m_SubItems
            End Get
        End Property

        Public Property ShowSubItems As Boolean = True
        Public Property AutoExpandOnClick As Boolean
        Public Property SplitButton As Boolean

        Private Sub FillMenu()
            m_Menu.Items.Clear()
            For Each item As BaseItem In SubItems
                If item.BeginGroup AndAlso m_Menu.Items.Count > 0 Then m_Menu.Items.Add(New ToolStripSeparator())
                m_Menu.Items.AddRange(item.BarItems().ToArray())
            Next
        End Sub

        ''' <summary>Shows the sub-items at a screen point.</summary>
        Public Sub Popup(ByVal location As Point)
            If ShowSubItems AndAlso SubItems.Count > 0 Then m_Menu.Show(location)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            If (AutoExpandOnClick OrElse SplitButton) AndAlso ShowSubItems AndAlso SubItems.Count > 0 Then
                Popup(PointToScreen(New Point(0, Height)))
            End If
            MyBase.OnClick(e)
        End Sub
    End Class

End Namespace
