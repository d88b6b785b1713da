' Recolors a form and its nested controls to a theme. Only controls still showing the form's
' original background take the theme color. A panel named pnlHeader and its direct children take
' the header color, and DotNetBar buttons get a color table and style chosen from the button
' theme. InheritTheme is the entry point and swallows any error; the form overload walks the
' top-level controls, and the control overload recurses through each child. Passing
' Color.Transparent as a theme color leaves that color unchanged.
Option Strict On
Option Explicit On

Imports DevComponents.DotNetBar
Imports DevComponents.Editors


Module modTheme
#Region "Module level constants"

    Friend oFont As Font ' Needed at module level.

#End Region

    '---------------------------------------------------------------------------------------
    ' Procedure: InheritTheme
    ' Date: Jun-10-2008
    ' Description: Main method to inherit the theme that specified when building windows child forms.
    '   Initial version added beta 2 ver 11.
    '---------------------------------------------------------------------------------------
    Friend Sub InheritTheme(ByVal oForm As Form, ByVal oThemeBackcolor As Color, ByVal oThemeHeaderBackColor As Color, ByVal eButtonTheme As clsPublic.ButtonTheme)
        ' Any exception from theming is discarded, so a failure leaves the form partly themed
        ' rather than stopping the caller.
        Try
            ApplyTheme(oForm, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)
        Catch
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure: ApplyTheme
    ' Date: Jun-10-2008
    ' Description: Initial version added beta 2 ver 11.
    '---------------------------------------------------------------------------------------
    Private Sub ApplyTheme(ByVal oForm As Form, ByVal oThemeBackcolor As Color, ByVal oThemeHeaderBackColor As Color, ByVal eButtonTheme As clsPublic.ButtonTheme)
        Try
            ' Check whether the object is not nothing.
            If Not oForm Is Nothing Then
                ' Iterate all the controls
                For Each oControl As Control In oForm.Controls()
                    ' Children are themed before the form's own color changes, and the form's
                    ' current BackColor is passed as the original; if the form were recolored
                    ' first, children inheriting its color would no longer match and would be
                    ' skipped.
                    ApplyTheme(oControl, oForm.BackColor, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)
                Next

                ' Set backcolor for the form
                oForm.BackColor = oThemeBackcolor


            End If
        Catch
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure: ApplyTheme
    ' Date: Jun-10-2008
    ' Description: Initial version added beta 2 ver 11.
    '---------------------------------------------------------------------------------------
    Private Sub ApplyTheme(ByVal oControl As Control, ByVal oOriginalBackcolor As Color, ByVal oThemeBackcolor As Color, ByVal oThemeHeaderBackColor As Color, ByVal eButtonTheme As clsPublic.ButtonTheme)
        Dim oGroupPanel As DevComponents.DotNetBar.Controls.GroupPanel
        ' These defaults give Orange buttons in Office2007 style. Default matches no case below
        ' and keeps them, while Gray keeps the Orange table but switches to OfficeXP.
        Dim eButtonColor As DevComponents.DotNetBar.eButtonColor = DevComponents.DotNetBar.eButtonColor.Orange
        Dim eDotnetbarstyle As DevComponents.DotNetBar.eDotNetBarStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Dim iBackColor As Color = Color.Transparent
        Try
            If Not oControl Is Nothing Then
                ' Set the theme for the buttons.
                Select Case eButtonTheme
                    Case clsPublic.ButtonTheme.Blue
                        eButtonColor = DevComponents.DotNetBar.eButtonColor.Blue
                    Case clsPublic.ButtonTheme.Gray
                        eDotnetbarstyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
                    Case clsPublic.ButtonTheme.Orange
                        eButtonColor = DevComponents.DotNetBar.eButtonColor.Orange
                End Select

                ' Set backcolor
                Dim oPreviousBackcolor As Color = oControl.BackColor
                ' A control is recolored only if its background still equals the original, so
                ' controls given their own color keep it.
                If Not oThemeBackcolor = Color.Transparent AndAlso oControl.BackColor = oOriginalBackcolor Then oControl.BackColor = oThemeBackcolor

                ' Set the theme for the particular control.
                Select Case True
                    Case TypeOf oControl Is System.Windows.Forms.Panel
                        If TypeOf oControl Is DevComponents.DotNetBar.Controls.GroupPanel Then
                            oGroupPanel = CType(oControl, DevComponents.DotNetBar.Controls.GroupPanel)
                            If oGroupPanel.Style.BackColor = oOriginalBackcolor Then
                                oGroupPanel.Style.BackColor = oThemeBackcolor
                            End If
                            If oGroupPanel.Style.BackColor2 = oOriginalBackcolor Then
                                oGroupPanel.Style.BackColor2 = oThemeBackcolor
                            End If
                            oGroupPanel.Style.TextColor = Color.Black
                        Else
                            ' The name test ignores case. The header's pre-theme color is kept in
                            ' iBackColor so that direct children sharing it can take the header
                            ' color after their own theming.
                            If Not oThemeHeaderBackColor = Color.Transparent AndAlso String.Compare(oControl.Name, "pnlHeader", True) = 0 Then
                                If iBackColor = Color.Transparent Then
                                    iBackColor = oPreviousBackcolor
                                End If
                                oControl.BackColor = oThemeHeaderBackColor
                            End If
                        End If
                    Case TypeOf oControl Is DevComponents.DotNetBar.ButtonX
                        With CType(oControl, DevComponents.DotNetBar.ButtonX)
                            .ColorTable = eButtonColor
                            .Style = eDotnetbarstyle
                            ' ThemeAware is true only for the OfficeXP style chosen by the Gray
                            ' theme.
                            .ThemeAware = eDotnetbarstyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
                        End With
                    Case TypeOf oControl Is System.Windows.Forms.TabControl
                        If Not oThemeBackcolor = Color.Transparent Then
                            ' Tab pages are compared with the form's original color, not the tab
                            ' control's.
                            For Each mTabPage As TabPage In CType(oControl, TabControl).TabPages
                                If mTabPage.BackColor = oOriginalBackcolor Then
                                    mTabPage.BackColor = oThemeBackcolor
                                End If
                            Next
                        End If

                End Select

                ' Iterate every control i.e. child controls of this panel.
                If oControl.HasChildren Then
                    For Each oSubControl As Control In oControl.Controls()
                        ' The child's color is read before recursion, which may already replace it
                        ' with the theme color. Example: with form color Control, theme White and
                        ' header Blue, a label in pnlHeader colored Control becomes White in the
                        ' recursive call, then Blue here because its earlier color matched the
                        ' header's old Control.
                        Dim iSubControlBackcolor As Color = oSubControl.BackColor
                        ApplyTheme(oSubControl, oOriginalBackcolor, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)
                        ' iBackColor is local to this call and set only for pnlHeader, so only the
                        ' header's immediate children are affected; deeper descendants get just
                        ' the theme color.
                        If Not iBackColor = Color.Transparent AndAlso Not oThemeHeaderBackColor = Color.Transparent AndAlso iSubControlBackcolor = iBackColor Then
                            oSubControl.BackColor = oThemeHeaderBackColor
                        End If
                    Next
                End If
            End If
        Catch
        End Try
    End Sub
End Module
