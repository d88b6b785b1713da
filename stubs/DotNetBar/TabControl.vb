' Stand-in for DevComponents DotNetBar's TabControl, TabControlPanel and TabItem: a plain WinForms
' TabControl whose pages are the panels; a tab item names its panel's page. With TabsVisible off the
' tab headers are hidden and the caller moves between pages with SelectedTabIndex.
Namespace DevComponents.DotNetBar

    Public Class TabColorScheme
        Public Property TabBackground As Color = Color.Empty
        Public Property TabBackground2 As Color = Color.Empty
    End Class

    Public Class TabItem
        Inherits System.ComponentModel.Component

        Private m_Panel As TabControlPanel

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>A hidden tab item takes its page off the tab control; shown again, the page goes back.</summary>
        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                If m_Panel Is Nothing Then Return
                If value Then
                    If m_Owner IsNot Nothing AndAlso Not m_Owner.TabPages.Contains(m_Panel) Then m_Owner.TabPages.Insert(Math.Min(m_Index, m_Owner.TabPages.Count), m_Panel)
                ElseIf TypeOf m_Panel.Parent Is TabControl Then
                    m_Owner = CType(m_Panel.Parent, TabControl)
                    m_Index = m_Owner.TabPages.IndexOf(m_Panel)
                    m_Owner.TabPages.Remove(m_Panel)
                End If
            End Set
        End Property
        Private m_Visible As Boolean = True
        Private m_Owner As TabControl
        Private m_Index As Integer

        Public Property AttachedControl As System.Windows.Forms.Control
            Get
                Return m_Panel
            End Get
            Set(ByVal value As System.Windows.Forms.Control)
                m_Panel = TryCast(value, TabControlPanel)
                If m_Panel IsNot Nothing Then m_Panel.Text = Text
            End Set
        End Property

        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
                If m_Panel IsNot Nothing Then m_Panel.Text = value
            End Set
        End Property
        Private m_Text As String = ""

        Public Property Name As String = ""
        Public Property Image As Image
        Public Property BorderColor As Color = Color.Empty
        Public Property Tooltip As String = ""
    End Class

    Public Class TabControlPanel
        Inherits System.Windows.Forms.TabPage

        ''' <summary>
        ''' The style is kept but never painted, so each page shows the plain TabPage background
        ''' rather than the colours DotNetBar's TabControlPanel draws from it.
        ''' </summary>
        Public ReadOnly Property Style As New ItemStyle()
        Public Property TabItem As TabItem
        Public Property CanvasColor As Color = SystemColors.Control
        Public Property ColorSchemeStyle As eDotNetBarStyle = eDotNetBarStyle.Office2007
        Public Property ThemeAware As Boolean
    End Class

    Public Class TabControl
        Inherits System.Windows.Forms.TabControl
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ''' <summary>
        ''' Tabs is a plain list not linked to TabPages. Adding or removing an item here changes no
        ''' page, whereas in DotNetBar adding a TabItem to Tabs shows its tab.
        ''' </summary>
        Private ReadOnly m_Tabs As New List(Of TabItem)
        Private m_TabsVisible As Boolean = True

        ''' <summary>The tab items, in page order.</summary>
        Public ReadOnly Property Tabs As List(Of TabItem)
            Get
                Return m_Tabs
            End Get
        End Property

        Public Property SelectedTabIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(ByVal value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Public Property TabsVisible As Boolean
            Get
                Return m_TabsVisible
            End Get
            Set(ByVal value As Boolean)
                m_TabsVisible = value
                If value Then
                    Appearance = TabAppearance.Normal
                    SizeMode = TabSizeMode.Normal
                Else
                    Appearance = TabAppearance.FlatButtons
                    ItemSize = New Size(0, 1)
                    SizeMode = TabSizeMode.Fixed
                End If
            End Set
        End Property

        ''' <summary>
        ''' ColorScheme, Style, TabLayoutType, CanReorderTabs and SelectedTabFont are stored but
        ''' never read. The tabs keep the plain WinForms look and cannot be dragged into a new
        ''' order, unlike DotNetBar, which draws and arranges its tab strip from these settings.
        ''' </summary>
        Public ReadOnly Property ColorScheme As New TabColorScheme()
        Public Property Style As eTabStripStyle = eTabStripStyle.Office2007Document
        Public Property TabLayoutType As eTabLayoutType = eTabLayoutType.FitContainer
        Public Property CanReorderTabs As Boolean
        Public Property SelectedTabFont As Font
        Public Property ThemeAware As Boolean
    End Class

End Namespace
