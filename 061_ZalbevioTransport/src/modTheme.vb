' Recolours a form and every control under it. InheritTheme is the entry point and discards any
' exception. The form-level ApplyTheme visits each top-level control, passing the form's current
' BackColor as the "original" colour, and sets the form's own BackColor only after that loop. The
' control-level ApplyTheme recolours only backgrounds equal to that original colour, then styles
' group panels, a panel named pnlHeader, ButtonX buttons and tab pages, and recurses into
' children. If the form were recoloured before the loop, the comparison colour would already be
' the theme colour, and controls that shared the form's old colour would keep it.
Imports System.Drawing
Imports System.Windows.Forms
Imports DevComponents.DotNetBar

Friend Module modTheme

    ''' <summary>
    ''' Exceptions are swallowed here and at each level of ApplyTheme, so a failure partway leaves
    ''' the form partly themed with nothing reported.
    ''' </summary>
    Friend Sub InheritTheme(ByVal oForm As Form, ByVal oThemeBackcolor As Color, ByVal oThemeHeaderBackColor As Color, ByVal eButtonTheme As Sender.ButtonTheme)
        Try
            ApplyTheme(oForm, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)
        Catch
        End Try
    End Sub

    Private Sub ApplyTheme(ByVal oForm As Form, ByVal oThemeBackcolor As Color, ByVal oThemeHeaderBackColor As Color, ByVal eButtonTheme As Sender.ButtonTheme)
        Try
            If Not oForm Is Nothing Then

                Dim oControl As Control
                For Each oControl In oForm.Controls
                    ' oForm.BackColor is still the pre-theme colour on every pass, because the
                    ' form itself is recoloured only after this loop.
                    ApplyTheme(oControl, oForm.BackColor, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)
                Next

                oForm.BackColor = oThemeBackcolor
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' oOriginalBackcolor is passed down unchanged through every level of recursion, so a control
    ''' deep in the tree is recoloured only if its background equals the form's original colour. A
    ''' control with its own colour keeps it.
    ''' </summary>
    Private Sub ApplyTheme(ByVal oControl As Control, ByVal oOriginalBackcolor As Color, ByVal oThemeBackcolor As Color, ByVal oThemeHeaderBackColor As Color, ByVal eButtonTheme As Sender.ButtonTheme)
        Try
            If Not oControl Is Nothing Then
                ' Orange with the Office2007 style is the default. Blue changes only the colour
                ' table, Gray changes only the style to OfficeXP, and any other value keeps both
                ' defaults.
                Dim eButtonColor As eButtonColor = eButtonColor.OrangeWithBackground
                Dim eStyle As eDotNetBarStyle = eDotNetBarStyle.Office2007

                Dim oHeaderBackcolor As Color = Color.Transparent
                Dim oPreThemeBackcolor As Color = oControl.BackColor
                Select Case eButtonTheme
                    Case Sender.ButtonTheme.Blue
                        eButtonColor = eButtonColor.BlueWithBackground

                    Case Sender.ButtonTheme.Gray
                        eStyle = eDotNetBarStyle.OfficeXP
                    Case Sender.ButtonTheme.Orange
                        eButtonColor = eButtonColor.OrangeWithBackground
                    Case Else
                End Select


                ' A Transparent theme colour means backgrounds are left alone. For example, with a
                ' Control-grey form and a white theme, a grey panel turns white, while a red label
                ' stays red.
                If oThemeBackcolor <> Color.Transparent Then
                    If oControl.BackColor = oOriginalBackcolor Then
                        oControl.BackColor = oThemeBackcolor
                    End If
                End If

                ' Select Case True runs only the first branch whose TypeOf test holds, so
                ' GroupPanel is handled only through the Panel branch.
                Select Case True
                    Case TypeOf oControl Is Panel

                        If TypeOf (oControl) Is DevComponents.DotNetBar.Controls.GroupPanel Then
                            Dim oGroupPanel As DevComponents.DotNetBar.Controls.GroupPanel = oControl
                            If oGroupPanel.Style.BackColor = oOriginalBackcolor Then
                                oGroupPanel.Style.BackColor = oThemeBackcolor
                            End If
                            If oGroupPanel.Style.BackColor2 = oOriginalBackcolor Then
                                oGroupPanel.Style.BackColor2 = oThemeBackcolor
                            End If
                            ' Group panel text is set to black whatever theme is applied.
                            oGroupPanel.Style.TextColor = Color.Black
                        Else

                            If oThemeHeaderBackColor <> Color.Transparent Then
                                ' The third argument makes the name comparison case-insensitive,
                                ' so "PNLHEADER" also matches.
                                If String.Compare(oControl.Name, "pnlHeader", True) = 0 Then
                                    ' This uses the colour read before the general recolouring
                                    ' above, so a header records its own pre-theme colour here.
                                    If oHeaderBackcolor = Color.Transparent Then
                                        oHeaderBackcolor = oPreThemeBackcolor
                                    End If

                                    oControl.BackColor = oThemeHeaderBackColor
                                End If
                            End If
                        End If

                    Case TypeOf oControl Is ButtonX
                        Dim oButtonX As ButtonX = CType(oControl, ButtonX)
                        oButtonX.ColorTable = eButtonColor
                        oButtonX.Style = eStyle
                        ' ThemeAware is True only for the Gray theme, the only theme that selects
                        ' OfficeXP.
                        oButtonX.ThemeAware = (eStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP)

                    Case TypeOf oControl Is TabControl
                        If oThemeBackcolor <> Color.Transparent Then
                            ' Tab pages are compared against the same form-original colour; the
                            ' recursion below then visits them again as ordinary children.
                            For Each oTabPage As TabPage In CType(oControl, TabControl).TabPages
                                If oTabPage.BackColor = oOriginalBackcolor Then
                                    oTabPage.BackColor = oThemeBackcolor
                                End If
                            Next
                        End If
                    Case Else

                End Select

                If oControl.HasChildren Then
                    Dim oChildControl As Control
                    For Each oChildControl In oControl.Controls
                        ' The child's colour is read before recursing, because the recursive call
                        ' may already repaint it. If this control is pnlHeader, a child that
                        ' originally matched the header's pre-theme colour then gets the header
                        ' theme colour. For example, a label sharing pnlHeader's blue ends up with
                        ' oThemeHeaderBackColor rather than the general theme colour. Only direct
                        ' children of the header are handled this way.
                        Dim oOriginalChildBackColor As Color = oChildControl.BackColor
                        ApplyTheme(oChildControl, oOriginalBackcolor, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)

                        If oHeaderBackcolor <> Color.Transparent Then
                            If oThemeHeaderBackColor <> Color.Transparent Then
                                If oOriginalChildBackColor = oHeaderBackcolor Then
                                    oChildControl.BackColor = oThemeHeaderBackColor
                                End If
                            End If
                        End If

                    Next
                End If
            End If
        Catch
        End Try
    End Sub
End Module
