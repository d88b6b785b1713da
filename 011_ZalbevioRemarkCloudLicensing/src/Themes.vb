''' <summary>
''' Holds colour palettes and applies them to Windows Forms controls. Each palette is a class
''' implementing the private ThemeElements interface; the two Windows 10 variants inherit
''' ThemeWindows10 and override a few colours. ApplyTheme picks a palette from the module-wide Theme
''' field, colours the form and any title labels passed in, then walks the form's controls
''' recursively and colours each by its type. The two Get functions instead take the theme as a
''' parameter and return a single colour, without touching any control. Every theming step swallows
''' its exceptions, so a failure leaves a form partly themed rather than raising.
''' </summary>
Public Module Themes

    Public Enum VisualTheme
        Metro
        Windows10
        Windows10Purple
        Windows10NightVision
    End Enum

    ''' <summary>
    ''' This global setting is read only by ApplyTheme, so it must be set before a form is themed;
    ''' changing it later does not recolour forms that are already themed.
    ''' </summary>
    Public Theme As VisualTheme = VisualTheme.Metro

    ''' <summary>
    ''' The interface is private, so callers outside the module never see a palette object, only the
    ''' colours these functions return or apply.
    ''' </summary>
    Private Interface ThemeElements
        ReadOnly Property TitleBarColor As Color
        ReadOnly Property PrimaryBackground As Color
        ReadOnly Property TitleColor As Color
        ReadOnly Property SubtitleColor As Color
        ReadOnly Property PrimaryTextColor As Color
        ReadOnly Property LicenseMetaDataColor As Color
        ReadOnly Property LinkColor As Color
        ReadOnly Property ButtonBackColor As Color
        ReadOnly Property ButtonTextColor As Color
        ReadOnly Property DisabledButtonTextColor As Color
        ReadOnly Property ButtonMouseOverBackColor As Color
        ReadOnly Property ButtonMouseDownBackColor As Color
        ReadOnly Property ButtonBorderColor As Color
        ReadOnly Property CheckboxColor As Color
    End Interface

    Public Class ThemeMetro
        Implements ThemeElements

        Public Overridable ReadOnly Property PrimaryBackground As Color Implements ThemeElements.PrimaryBackground
            Get
                Return Color.White
            End Get
        End Property
        Public ReadOnly Property TitleColor As Color Implements ThemeElements.TitleColor
            Get
                Return Color.DarkOrange
            End Get
        End Property
        Public ReadOnly Property SubtitleColor As Color Implements ThemeElements.SubtitleColor
            Get
                Return Color.FromArgb(86, 86, 86)
            End Get
        End Property
        Public ReadOnly Property LicenseMetaDataColor As Color Implements ThemeElements.LicenseMetaDataColor
            Get
                Return Color.DarkGray
            End Get
        End Property
        Public ReadOnly Property PrimaryTextColor As Color Implements ThemeElements.PrimaryTextColor
            Get
                Return Color.FromArgb(78, 78, 78)
            End Get
        End Property
        Public Overridable ReadOnly Property LinkColor As Color Implements ThemeElements.LinkColor
            Get
                Return Color.FromArgb(77, 125, 189)
            End Get
        End Property
        Public Overridable ReadOnly Property ButtonBackColor As Color Implements ThemeElements.ButtonBackColor
            Get
                Return Color.White
            End Get
        End Property
        Public ReadOnly Property ButtonTextColor As Color Implements ThemeElements.ButtonTextColor
            Get
                Return Color.FromArgb(31, 31, 31)
            End Get
        End Property
        Public Overridable ReadOnly Property TitleBarColor As Color Implements ThemeElements.TitleBarColor
            Get
                Return Color.DarkOrange
            End Get
        End Property
        Public Overridable ReadOnly Property ButtonMouseOverBackColor As Color Implements ThemeElements.ButtonMouseOverBackColor
            Get
                Return Color.WhiteSmoke
            End Get
        End Property
        Public Overridable ReadOnly Property ButtonMouseDownBackColor As Color Implements ThemeElements.ButtonMouseDownBackColor
            Get
                Return Color.White
            End Get
        End Property
        Public ReadOnly Property ButtonBorderColor As Color Implements ThemeElements.ButtonBorderColor
            Get
                Return Color.Silver
            End Get
        End Property
        Public ReadOnly Property CheckboxColor As Color Implements ThemeElements.CheckboxColor
            Get
                Return Color.Black
            End Get
        End Property
        Public Overridable ReadOnly Property DisabledButtonTextColor As Color Implements ThemeElements.DisabledButtonTextColor
            Get
                Return Color.Gray
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Color.Empty for ButtonMouseDownBackColor and ButtonBorderColor is not drawn as is.
    ''' ApplyButtonTheme treats it as a signal to reuse ButtonBackColor, so here both become (77,
    ''' 77, 78).
    ''' </summary>
    Public Class ThemeWindows10
        Implements ThemeElements

        Public Overridable ReadOnly Property PrimaryBackground As Color Implements ThemeElements.PrimaryBackground
            Get
                Return Color.FromArgb(31, 31, 31)
            End Get
        End Property
        Public ReadOnly Property TitleColor As Color Implements ThemeElements.TitleColor
            Get
                Return Color.White
            End Get
        End Property
        Public ReadOnly Property SubtitleColor As Color Implements ThemeElements.SubtitleColor
            Get
                Return Color.Silver
            End Get
        End Property
        Public ReadOnly Property LicenseMetaDataColor As Color Implements ThemeElements.LicenseMetaDataColor
            Get
                Return Color.Gray
            End Get
        End Property
        Public ReadOnly Property PrimaryTextColor As Color Implements ThemeElements.PrimaryTextColor
            Get
                Return Color.LightGray
            End Get
        End Property
        Public Overridable ReadOnly Property LinkColor As Color Implements ThemeElements.LinkColor
            Get
                Return Color.FromArgb(1, 98, 175)
            End Get
        End Property
        Public Overridable ReadOnly Property ButtonBackColor As Color Implements ThemeElements.ButtonBackColor
            Get
                Return Color.FromArgb(77, 77, 78)
            End Get
        End Property
        Public ReadOnly Property ButtonTextColor As Color Implements ThemeElements.ButtonTextColor
            Get
                Return Color.White
            End Get
        End Property
        Public Overridable ReadOnly Property TitleBarColor As Color Implements ThemeElements.TitleBarColor
            Get
                Return Color.FromArgb(1, 88, 158)
            End Get
        End Property
        Public Overridable ReadOnly Property ButtonMouseOverBackColor As Color Implements ThemeElements.ButtonMouseOverBackColor
            Get
                Return Color.FromArgb(89, 90, 90)
            End Get
        End Property
        Public Overridable ReadOnly Property ButtonMouseDownBackColor As Color Implements ThemeElements.ButtonMouseDownBackColor
            Get
                Return Color.Empty
            End Get
        End Property
        Public ReadOnly Property ButtonBorderColor As Color Implements ThemeElements.ButtonBorderColor
            Get
                Return Color.Empty
            End Get
        End Property
        Public ReadOnly Property CheckboxColor As Color Implements ThemeElements.CheckboxColor
            Get
                Return Color.White
            End Get
        End Property
        Public Overridable ReadOnly Property DisabledButtonTextColor As Color Implements ThemeElements.DisabledButtonTextColor
            Get
                Return Color.DarkGray
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Only the link and title bar colours differ; everything else, including the Empty fallbacks,
    ''' comes from ThemeWindows10.
    ''' </summary>
    Public Class ThemeWindows10Purple
        Inherits ThemeWindows10
        Public Overrides ReadOnly Property LinkColor As Color
            Get
                Return Color.MediumOrchid
            End Get
        End Property
        Public Overrides ReadOnly Property TitleBarColor As Color
            Get
                Return Color.DarkOrchid
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This variant overrides the background, link, button and title bar colours. The remaining
    ''' text, checkbox and border colours come from ThemeWindows10.
    ''' </summary>
    Public Class ThemeWindows10NightVision
        Inherits ThemeWindows10
        Public Overrides ReadOnly Property PrimaryBackground As Color
            Get
                Return Color.FromArgb(25, 25, 25)
            End Get
        End Property
        Public Overrides ReadOnly Property LinkColor As Color
            Get
                Return Color.FromArgb(62, 101, 255)
            End Get
        End Property
        Public Overrides ReadOnly Property ButtonBackColor As Color
            Get
                Return Color.FromArgb(62, 101, 255)
            End Get
        End Property
        Public Overrides ReadOnly Property TitleBarColor As Color
            Get
                Return Color.FromArgb(58, 94, 238)
            End Get
        End Property
        Public Overrides ReadOnly Property ButtonMouseOverBackColor As Color
            Get
                Return Color.FromArgb(58, 94, 238)
            End Get
        End Property
        Public Overrides ReadOnly Property ButtonMouseDownBackColor As Color
            Get
                Return Color.Empty
            End Get
        End Property
        Public Overrides ReadOnly Property DisabledButtonTextColor As Color
            Get
                Return Color.DarkGray
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This returns the title bar colour of the palette. An enum value not listed here falls to
    ''' ThemeWindows10, whereas ApplyTheme sends unlisted values to ThemeMetro. For example,
    ''' Windows10Purple yields DarkOrchid.
    ''' </summary>
    Friend Function GetProgressIndicatorColor(selectedTheme As VisualTheme) As Color
        Dim elements As ThemeElements
        Select Case selectedTheme
            Case VisualTheme.Metro
                elements = New ThemeMetro
            Case VisualTheme.Windows10Purple
                elements = New ThemeWindows10Purple
            Case VisualTheme.Windows10NightVision
                elements = New ThemeWindows10NightVision
            Case Else
                elements = New ThemeWindows10
        End Select
        Return elements.TitleBarColor
    End Function

    ''' <summary>
    ''' This uses the same theme-to-palette mapping as GetProgressIndicatorColor, so Metro gives
    ''' Gray and the three Windows 10 palettes give DarkGray.
    ''' </summary>
    Friend Function GetDisabledButtonTextColor(selectedTheme As VisualTheme) As Color
        Dim elements As ThemeElements
        Select Case selectedTheme
            Case VisualTheme.Metro
                elements = New ThemeMetro
            Case VisualTheme.Windows10Purple
                elements = New ThemeWindows10Purple
            Case VisualTheme.Windows10NightVision
                elements = New ThemeWindows10NightVision
            Case Else
                elements = New ThemeWindows10
        End Select
        Return elements.DisabledButtonTextColor
    End Function

    ''' <summary>
    ''' The shorter overloads pass Nothing for the labels they omit, and the five-argument version
    ''' skips any label that is Nothing.
    ''' </summary>
    Friend Sub ApplyTheme(f As Form)
        ApplyTheme(f, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Friend Sub ApplyTheme(f As Form, titleBar As Label, title As Label)
        ApplyTheme(f, titleBar, title, Nothing, Nothing)
    End Sub

    Friend Sub ApplyTheme(f As Form, titleBar As Label, title As Label, subtitle As Label)
        ApplyTheme(f, titleBar, title, subtitle, Nothing)
    End Sub

    Friend Sub ApplyTheme(f As Form, titleBar As Label, title As Label, subtitle As Label, licenseMetaDataControls As List(Of Label))
        Try
            If f Is Nothing Then
                Return
            End If
            Dim elements As ThemeElements
            ' The palette comes from the global Theme, not from a parameter; Metro also covers any
            ' unlisted value.
            Select Case Theme
                Case VisualTheme.Windows10
                    elements = New ThemeWindows10
                Case VisualTheme.Windows10Purple
                    elements = New ThemeWindows10Purple
                Case VisualTheme.Windows10NightVision
                    elements = New ThemeWindows10NightVision
                Case Else
                    elements = New ThemeMetro
            End Select
            ' Form colours are set before the child walk; child controls that keep default colours
            ' typically inherit them.
            f.BackColor = elements.PrimaryBackground
            f.ForeColor = elements.PrimaryTextColor
            If titleBar IsNot Nothing Then titleBar.BackColor = elements.TitleBarColor
            If title IsNot Nothing Then title.ForeColor = elements.TitleColor
            If subtitle IsNot Nothing Then subtitle.ForeColor = elements.SubtitleColor
            If licenseMetaDataControls IsNot Nothing Then
                For Each metaDataLabel In licenseMetaDataControls
                    metaDataLabel.ForeColor = elements.LicenseMetaDataColor
                Next
            End If
            ' The labels given above are coloured before this walk, which then colours each Label,
            ' LinkLabel, Button and CheckBox it reaches by type.
            ApplyThemToChildControls(f, elements)
        Catch
        End Try
    End Sub

    Private Sub ApplyThemToChildControls(parent As Control, elements As ThemeElements)
        Try
            For Each ctrl As Control In parent.Controls
                ' LinkLabel inherits from Label, so it must be tested before Label; otherwise
                ' links would get the plain text colour and keep their default link colours.
                If TypeOf ctrl Is LinkLabel Then
                    ApplyLinkTheme(ctrl, elements.LinkColor)
                ElseIf TypeOf ctrl Is Button Then
                    ApplyButtonTheme(ctrl, elements)
                ElseIf TypeOf ctrl Is Label Then
                    ctrl.ForeColor = elements.PrimaryTextColor
                ElseIf TypeOf ctrl Is CheckBox Then
                    ctrl.ForeColor = elements.CheckboxColor
                Else
                    ' Only controls that match none of the four types are descended into, such as
                    ' panels and group boxes, so controls nested inside a matched control are not
                    ' visited.
                    ApplyThemToChildControls(ctrl, elements)
                End If
            Next
        Catch
        End Try
    End Sub

    Private Sub ApplyLinkTheme(link As LinkLabel, linkColor As Color)
        If link IsNot Nothing Then
            ' Link, visited and active colours are all set to the same value, so a link keeps its
            ' colour after it is clicked or visited.
            link.LinkColor = linkColor
            link.VisitedLinkColor = linkColor
            link.ActiveLinkColor = linkColor
        End If
    End Sub

    Private Sub ApplyButtonTheme(targetButton As Button, elements As ThemeElements)
        Try
            If targetButton Is Nothing Then
                Return
            End If
            targetButton.BackColor = elements.ButtonBackColor
            targetButton.ForeColor = elements.ButtonTextColor
            ' FlatAppearance colours only show when the button's FlatStyle is Flat; the form must
            ' set that itself, as it is not set here.
            targetButton.FlatAppearance.MouseOverBackColor = elements.ButtonMouseOverBackColor
            ' Comparing with Nothing tests for Color.Empty, the default Color value. An Empty
            ' palette entry falls back to the button's back colour, which makes the pressed state
            ' and border blend into the button.
            targetButton.FlatAppearance.MouseDownBackColor = If(elements.ButtonMouseDownBackColor <> Nothing, elements.ButtonMouseDownBackColor, elements.ButtonBackColor)
            targetButton.FlatAppearance.BorderColor = If(elements.ButtonBorderColor <> Nothing, elements.ButtonBorderColor, elements.ButtonBackColor)
            ' The current font is replaced with a bold copy of itself, keeping any other styles.
            ' Calling this again is harmless, since OR-ing Bold in a second time changes nothing.
            ' Fonts whose family lacks a bold face are left as they are.
            If targetButton.Font.FontFamily.IsStyleAvailable(FontStyle.Bold) Then
                targetButton.Font = New Font(targetButton.Font, targetButton.Font.Style Or FontStyle.Bold)
            End If
        Catch
        End Try
    End Sub

End Module
