Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' This module contains dependencies and properties to setup and use a visual theme in the desired forms
''' </summary>
Public Module Themes

  ''' <summary>
  ''' Controls the visiual theme which will be applied to the forms.
  ''' </summary>
  Public Theme As VisualTheme = VisualTheme.Metro

  ''' <summary>
  ''' A set of enumerations to define the visual theme to use.
  ''' </summary>
  Public Enum VisualTheme As Integer
    ''' <summary>
    ''' Metro is 0, so a VisualTheme left at its default value is Metro, matching the Theme field's
    ''' initial value.
    ''' </summary>
    Metro
    Windows10
    Windows10Purple
    Windows10NightVision
  End Enum

  ''' <summary>
  ''' The parameter hides the module's Theme field, so the caller's value decides, not the current
  ''' Theme. A value outside the enum falls to Windows10 here, whereas ApplyTheme falls to Metro.
  ''' </summary>
  Friend Function GetProgressIndicatorColor(theme As VisualTheme) As Color
    Dim themeItems As ThemeElements
    Select Case theme
      Case VisualTheme.Metro
        themeItems = New ThemeMetro()
      Case VisualTheme.Windows10Purple
        themeItems = New ThemeWindows10Purple()
      Case VisualTheme.Windows10NightVision
        themeItems = New ThemeWindows10NightVision()
      Case Else
        themeItems = New ThemeWindows10()
    End Select
    ' The progress colour is the theme's title bar colour.
    Return themeItems.TitleBarColor
  End Function

  ''' <summary>
  ''' Gets the text color for the disabled button based on the provided theme
  ''' </summary>
  Friend Function GetDisabledButtonTextColor(theme As VisualTheme) As Color
    ' Uses the same selection and Windows10 fallback as GetProgressIndicatorColor.
    Dim themeItems As ThemeElements
    Select Case theme
      Case VisualTheme.Metro
        themeItems = New ThemeMetro()
      Case VisualTheme.Windows10Purple
        themeItems = New ThemeWindows10Purple()
      Case VisualTheme.Windows10NightVision
        themeItems = New ThemeWindows10NightVision()
      Case Else
        themeItems = New ThemeWindows10()
    End Select
    Return themeItems.DisabledButtonTextColor
  End Function

  ''' <summary>
  ''' Applies the selected theme to the provided form object
  ''' </summary>
  ''' <param name="f">The form which will have the theme applied</param>
  Friend Sub ApplyTheme(f As Form)
    ' Each Nothing argument is skipped by the full overload.
    ApplyTheme(f, Nothing, Nothing, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Applies the selected theme to the provided form object
  ''' </summary>
  ''' <param name="f">The form which will have the theme applied</param>
  ''' <param name="titleBar">The label control which represents the top area of the form.
  ''' The top area will be the same color as the selected color of the theme.  This will 
  ''' typically served as the ... top bar of the window.</param>
  ''' <param name="title">The title label in the form window.</param>
  Friend Sub ApplyTheme(f As Form, titleBar As Label, title As Label)
    ApplyTheme(f, titleBar, title, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Applies the selected theme to the provided form object
  ''' </summary>
  ''' <param name="f">The form which will have the theme applied</param>
  ''' <param name="titleBar">The label control which represents the top area of the form.
  ''' The top area will be the same color as the selected color of the theme.  This will 
  ''' typically served as the ... top bar of the window.</param>
  ''' <param name="title">The title label in the form window.</param>
  ''' <param name="subtitle">The label which represents the subtitle in the form window.</param>
  Friend Sub ApplyTheme(f As Form, titleBar As Label, title As Label, subtitle As Label)
    ApplyTheme(f, titleBar, title, subtitle, Nothing)
  End Sub

  ''' <summary>
  ''' Applies the selected theme to the provided form object
  ''' </summary>
  ''' <param name="f">The form which will have the theme applied</param>
  ''' <param name="titleBar">The label control which represents the top area of the form.
  ''' The top area will be the same color as the selected color of the theme.  This will 
  ''' typically served as the ... top bar of the window.</param>
  ''' <param name="title">The title label in the form window.</param>
  ''' <param name="subtitle">The label which represents the subtitle in the form window.</param>
  ''' <param name="licenseMetaDataControls">A list of labels which represent the license metadata.</param>
  Friend Sub ApplyTheme(f As Form, titleBar As Label, title As Label, subtitle As Label, licenseMetaDataControls As List(Of Label))
    ' Any exception ends theming silently; controls already coloured keep their new colours and
    ' the rest keep their old ones.
    Try

      ' With no form nothing is changed, not even the named labels.
      If f Is Nothing Then
        Exit Sub
      End If

      Dim themeItems As ThemeElements
      ' Reads the module-wide Theme field, unlike the two getters, which take a theme argument.
      Select Case Theme
        Case VisualTheme.Windows10
          themeItems = New ThemeWindows10()
        Case VisualTheme.Windows10Purple
          themeItems = New ThemeWindows10Purple()
        Case VisualTheme.Windows10NightVision
          themeItems = New ThemeWindows10NightVision()
        Case Else
          themeItems = New ThemeMetro()
      End Select

      f.BackColor = themeItems.PrimaryBackground
      f.ForeColor = themeItems.PrimaryTextColor

      If titleBar IsNot Nothing Then
        Select Case True
          Case True
            titleBar.BackColor = themeItems.TitleBarColor
        End Select
      End If

      If title IsNot Nothing Then
        title.ForeColor = themeItems.TitleColor
      End If

      If subtitle IsNot Nothing Then
        subtitle.ForeColor = themeItems.SubtitleColor
      End If

      If licenseMetaDataControls IsNot Nothing Then
        ' A Nothing entry in the list throws, which ends all remaining theming.
        For Each itm As Label In licenseMetaDataControls
          itm.ForeColor = themeItems.LicenseMetaDataColor
        Next
      End If

      ApplyThemToChildControls(f, themeItems)
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Recurses only into controls matching none of the types below, such as panels. Those containers
  ''' get no colour themselves, and text boxes or other unmatched controls are only searched for
  ''' children.
  ''' </summary>
  Private Sub ApplyThemToChildControls(parent As Control, theme As ThemeElements)

    ' A failure on one child abandons the remaining siblings at this level and never reaches
    ' ApplyTheme's handler.
    Try
      For Each ctrl As Control In parent.Controls
        ' LinkLabel derives from Label, so this test must stay ahead of the Label branch, or links
        ' would be handled as plain labels.
        If TypeOf ctrl Is LinkLabel Then
          Select Case True
            Case TypeOf ctrl Is LinkLabel
              ' Passing ctrl, typed as Control, relies on implicit narrowing, which compiles only
              ' with Option Strict Off; the same holds for ApplyButtonTheme.
              ApplyLinkTheme(ctrl, theme.LinkColor)
          End Select
        ElseIf TypeOf ctrl Is Button Then
          ApplyButtonTheme(ctrl, theme)
        ElseIf TypeOf ctrl Is Label Then
          Dim lbl = CType(ctrl, Label)
          lbl.ForeColor = theme.PrimaryTextColor
        ElseIf TypeOf ctrl Is CheckBox Then
          Dim chk = CType(ctrl, CheckBox)
          chk.ForeColor = theme.CheckboxColor
        Else
          ApplyThemToChildControls(ctrl, theme)
        End If
      Next
    Catch

    End Try

  End Sub

  Private Sub ApplyLinkTheme(link As LinkLabel, color As Color)
    If link IsNot Nothing Then
      link.LinkColor = color
      ' All three states share one colour, so visited or pressed links look the same as new ones.
      link.VisitedLinkColor = color
      link.ActiveLinkColor = color
    End If
  End Sub

  Private Sub ApplyButtonTheme(button As Button, theme As ThemeElements)
    Try
      If button Is Nothing Then
        Exit Sub
      End If
      button.BackColor = theme.ButtonBackColor
      button.ForeColor = theme.ButtonTextColor
      ' FlatAppearance colours show only when the button's FlatStyle is Flat, which is not set
      ' here.
      button.FlatAppearance.MouseOverBackColor = theme.ButtonMouseOverBackColor

      ' Color.Empty means not set and falls back to ButtonBackColor, so the pressed state and the
      ' border blend into the button. The test is against Empty itself; a transparent colour made
      ' with FromArgb is not treated as unset.
      button.FlatAppearance.MouseDownBackColor = If(theme.ButtonMouseDownBackColor <> Color.Empty, theme.ButtonMouseDownBackColor, theme.ButtonBackColor)
      button.FlatAppearance.BorderColor = If(theme.ButtonBorderColor <> Color.Empty, theme.ButtonBorderColor, theme.ButtonBackColor)

      ' Families with no bold face are skipped. Or keeps the existing style, so repeated calls
      ' stay bold without adding other styles.
      If button.Font.FontFamily.IsStyleAvailable(FontStyle.Bold) Then
        button.Font = New Font(button.Font, button.Font.Style Or FontStyle.Bold)
      End If

    Catch
    End Try
  End Sub

  Private Interface ThemeElements
    ReadOnly Property TitleBarColor() As Color
    ReadOnly Property PrimaryBackground() As Color
    ReadOnly Property TitleColor() As Color
    ReadOnly Property SubtitleColor() As Color
    ReadOnly Property PrimaryTextColor() As Color
    ReadOnly Property LicenseMetaDataColor() As Color
    ReadOnly Property LinkColor() As Color
    ReadOnly Property ButtonBackColor() As Color
    ReadOnly Property ButtonTextColor() As Color
    ReadOnly Property DisabledButtonTextColor() As Color
    ReadOnly Property ButtonMouseOverBackColor() As Color
    ReadOnly Property ButtonMouseDownBackColor() As Color
    ReadOnly Property ButtonBorderColor() As Color
    ReadOnly Property CheckboxColor() As Color
  End Interface

  ''' <summary>
  ''' Light theme, chosen by ApplyTheme for Metro and for any value outside the enum.
  ''' </summary>
  Public Class ThemeMetro
    Implements ThemeElements

    Public Overridable ReadOnly Property TitleBarColor() As Color Implements ThemeElements.TitleBarColor
      Get
        Return Color.DarkOrange
      End Get
    End Property

    Public Overridable ReadOnly Property PrimaryBackground() As Color Implements ThemeElements.PrimaryBackground
      Get
        Return Color.White
      End Get
    End Property

    Public ReadOnly Property TitleColor() As Color Implements ThemeElements.TitleColor
      Get
        Return Color.DarkOrange
      End Get
    End Property

    Public ReadOnly Property SubtitleColor() As Color Implements ThemeElements.SubtitleColor
      Get
        Return Color.FromArgb(86, 86, 86)
      End Get
    End Property

    Public ReadOnly Property LicenseMetaDataColor() As Color Implements ThemeElements.LicenseMetaDataColor
      Get
        Return Color.DarkGray
      End Get
    End Property

    Public ReadOnly Property PrimaryTextColor() As Color Implements ThemeElements.PrimaryTextColor
      Get
        Return Color.FromArgb(78, 78, 78)
      End Get
    End Property

    Public Overridable ReadOnly Property LinkColor() As Color Implements ThemeElements.LinkColor
      Get
        Return Color.FromArgb(77, 125, 189)
      End Get
    End Property

    Public Overridable ReadOnly Property ButtonBackColor() As Color Implements ThemeElements.ButtonBackColor
      Get
        Return Color.White
      End Get
    End Property

    Public ReadOnly Property ButtonTextColor() As Color Implements ThemeElements.ButtonTextColor
      Get
        Return Color.FromArgb(31, 31, 31)
      End Get
    End Property

    Public Overridable ReadOnly Property ButtonMouseOverBackColor() As Color Implements ThemeElements.ButtonMouseOverBackColor
      Get
        Return Color.WhiteSmoke
      End Get
    End Property

    Public Overridable ReadOnly Property ButtonMouseDownBackColor() As Color Implements ThemeElements.ButtonMouseDownBackColor
      Get
        Return Color.White
      End Get
    End Property

    Public ReadOnly Property ButtonBorderColor() As Color Implements ThemeElements.ButtonBorderColor
      Get
        Return Color.Silver
      End Get
    End Property


    Public ReadOnly Property CheckboxColor() As Color Implements ThemeElements.CheckboxColor
      Get
        Return Color.Black
      End Get
    End Property


    ''' <summary>
    ''' ApplyTheme never applies this colour; it is read only through GetDisabledButtonTextColor.
    ''' </summary>
    Public Overridable ReadOnly Property DisabledButtonTextColor() As Color Implements ThemeElements.DisabledButtonTextColor
      Get
        Return Color.Gray
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Dark base theme. Purple and NightVision override only Overridable members, so they inherit its
  ''' title, subtitle, text, button text, border and checkbox colours.
  ''' </summary>
  Public Class ThemeWindows10
    Implements ThemeElements

    Public Overridable ReadOnly Property PrimaryBackground() As Color Implements ThemeElements.PrimaryBackground
      Get
        Return Color.FromArgb(31, 31, 31)
      End Get
    End Property

    Public ReadOnly Property TitleColor() As Color Implements ThemeElements.TitleColor
      Get
        Return Color.White
      End Get
    End Property

    Public ReadOnly Property SubtitleColor() As Color Implements ThemeElements.SubtitleColor
      Get
        Return Color.Silver
      End Get
    End Property

    Public ReadOnly Property LicenseMetaDataColor() As Color Implements ThemeElements.LicenseMetaDataColor
      Get
        Return Color.Gray
      End Get
    End Property

    Public ReadOnly Property PrimaryTextColor() As Color Implements ThemeElements.PrimaryTextColor
      Get
        Return Color.LightGray
      End Get
    End Property


    Public Overridable ReadOnly Property LinkColor() As Color Implements ThemeElements.LinkColor
      Get
        Return Color.FromArgb(1, 98, 175)
      End Get
    End Property

    Public Overridable ReadOnly Property ButtonBackColor() As Color Implements ThemeElements.ButtonBackColor
      Get
        Return Color.FromArgb(77, 77, 78)
      End Get
    End Property

    Public ReadOnly Property ButtonTextColor() As Color Implements ThemeElements.ButtonTextColor
      Get
        Return Color.White
      End Get
    End Property

    Public Overridable ReadOnly Property TitleBarColor() As Color Implements ThemeElements.TitleBarColor
      Get
        Return Color.FromArgb(1, 88, 158)
      End Get
    End Property

    Public Overridable ReadOnly Property ButtonMouseOverBackColor() As Color Implements ThemeElements.ButtonMouseOverBackColor
      Get
        Return Color.FromArgb(89, 90, 90)
      End Get
    End Property

    Public Overridable ReadOnly Property ButtonMouseDownBackColor() As Color Implements ThemeElements.ButtonMouseDownBackColor
      Get
        ' Empty makes ApplyButtonTheme use ButtonBackColor instead, here (77, 77, 78).
        Return Color.Empty
      End Get
    End Property

    Public ReadOnly Property ButtonBorderColor() As Color Implements ThemeElements.ButtonBorderColor
      Get
        ' The same Empty fallback applies, so the border also takes ButtonBackColor.
        Return Color.Empty
      End Get
    End Property

    Public ReadOnly Property CheckboxColor() As Color Implements ThemeElements.CheckboxColor
      Get
        Return Color.White
      End Get
    End Property


    Public Overridable ReadOnly Property DisabledButtonTextColor() As Color Implements ThemeElements.DisabledButtonTextColor
      Get
        Return Color.DarkGray
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Differs from Windows10 only in link and title bar colours; the title bar colour also serves as
  ''' its progress colour.
  ''' </summary>
  Public Class ThemeWindows10Purple
    Inherits ThemeWindows10

    Public Overrides ReadOnly Property LinkColor() As Color
      Get
        Return Color.MediumOrchid
      End Get
    End Property

    Public Overrides ReadOnly Property TitleBarColor() As Color
      Get
        Return Color.DarkOrchid
      End Get
    End Property
  End Class

  Public Class ThemeWindows10NightVision
    Inherits ThemeWindows10

    Public Overrides ReadOnly Property PrimaryBackground() As Color
      Get
        Return Color.FromArgb(25, 25, 25)
      End Get
    End Property

    Public Overrides ReadOnly Property LinkColor() As Color
      Get
        Return Color.FromArgb(62, 101, 255)
      End Get
    End Property

    Public Overrides ReadOnly Property ButtonBackColor() As Color
      Get
        Return Color.FromArgb(62, 101, 255)
      End Get
    End Property

    Public Overrides ReadOnly Property TitleBarColor() As Color
      Get
        Return Color.FromArgb(58, 94, 238)
      End Get
    End Property

    Public Overrides ReadOnly Property ButtonMouseOverBackColor() As Color
      Get
        Return Color.FromArgb(58, 94, 238)
      End Get
    End Property

    ''' <summary>
    ''' Same as the base value, but because ButtonBackColor is overridden, the fallback gives (62,
    ''' 101, 255) rather than the base (77, 77, 78).
    ''' </summary>
    Public Overrides ReadOnly Property ButtonMouseDownBackColor() As Color
      Get
        Return Color.Empty
      End Get
    End Property

    Public Overrides ReadOnly Property DisabledButtonTextColor() As Color
      Get
        Return Color.DarkGray
      End Get
    End Property

  End Class

End Module
