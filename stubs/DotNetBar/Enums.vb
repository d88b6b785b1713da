' Stand-in for the enumerations of DevComponents DotNetBar (a commercial WinForms control suite
' that is not served): only the values the suite's dialogs name.
Namespace DevComponents.DotNetBar

    ''' <summary>Colour table a ButtonX is drawn with.</summary>
    Public Enum eButtonColor
        Blue
        BlueWithBackground
        Magenta
        MagentaWithBackground
        Office2007WithBackground
        Orange
        OrangeWithBackground
    End Enum

    ''' <summary>Overall look of a control.</summary>
    Public Enum eDotNetBarStyle
        OfficeXP
        Office2000
        Office2003
        Office2007
        Office2010
        Metro
    End Enum

    ''' <summary>Colour of a super tooltip.</summary>
    Public Enum eTooltipColor
        [Default]
    End Enum

    ''' <summary>Part of the colour scheme a style colour is taken from.</summary>
    Public Enum eColorSchemePart
        None
        PanelBackground
        PanelBackground2
        PanelBorder
        PanelText
    End Enum

    ''' <summary>Kind of border line on one side of a style.</summary>
    Public Enum eStyleBorderType
        None
        Solid
    End Enum

    ''' <summary>Text alignment in a style.</summary>
    Public Enum eStyleTextAlignment
        Near
        Center
    End Enum

    ''' <summary>Shape of the corners of a style (the plain painting draws square corners).</summary>
    Public Enum eCornerType
        Square
    End Enum

    ''' <summary>How two background colours blend.</summary>
    Public Enum eGradientType
        Linear
        Radial
    End Enum

End Namespace

' Enumerations of the toolbar, panel and tab stand-ins (027, 034).
Namespace DevComponents.DotNetBar

    Public Enum eBarType
        Toolbar
        StatusBar
        MenuBar
        DockWindow
    End Enum

    Public Enum eDockSide
        None
        Left
        Right
        Top
        Bottom
        Document
    End Enum

    Public Enum eButtonStyle
        [Default]
        TextOnlyAlways
        ImageAndText
    End Enum

    Public Enum eImagePosition
        Left
        Right
        Top
        Bottom
    End Enum

    <Flags()>
    Public Enum eBorderSide
        None = 0
        Left = 1
        Right = 2
        Top = 4
        Bottom = 8
        All = 15
    End Enum

    Public Enum eBorderType
        None
        SingleLine
    End Enum

    Public Enum eTabStripStyle
        Office2007Document
        SimulatedTheme
    End Enum

    Public Enum eTabLayoutType
        FitContainer
        FixedWithNavigationBox
    End Enum

    Public Enum eVerticalItemsAlignment
        Top
        Middle
        Bottom
    End Enum

    ''' <summary>Keyboard shortcut of a button: the Keys value it stands for.</summary>
    Public Enum eShortcut
        None = 0
        CtrlB = Keys.Control Or Keys.B
        CtrlI = Keys.Control Or Keys.I
        CtrlU = Keys.Control Or Keys.U
        F7 = Keys.F7
    End Enum

End Namespace

Namespace DevComponents.DotNetBar

    Public Enum ePersonalizedMenus
        Disabled
        DisplayOnClick
        DisplayOnHover
        Both
    End Enum

End Namespace
