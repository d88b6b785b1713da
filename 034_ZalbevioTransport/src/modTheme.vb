' Recolours a form and its whole control tree to a theme. InheritTheme is the entry point and
' swallows any error. The form-level ApplyTheme passes the form's current back colour to each
' top-level control as the original colour and only then sets the form's own colour. The
' control-level overload calls itself for every child. A control is recoloured only if its colour
' still equals that original, so colours chosen explicitly at design time survive. It also
' restyles DotNetBar buttons, group panels, tab pages and a panel named pnlHeader.
Option Strict On
Option Explicit On

Imports Zalbevio.Remark.Exceptions.Handler

Module modTheme
    Friend Sub InheritTheme(ByVal oForm As Form, ByVal oThemeBackcolor As Color, _
                                 ByVal oThemeHeaderBackColor As Color, _
                                 ByVal eButtonTheme As Sender.ButtonTheme)
        Try
            Call ApplyTheme(oForm, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)
        Catch
        End Try
    End Sub

    Private Sub ApplyTheme(ByVal oForm As Form, ByVal oThemeBackcolor As Color, _
                           ByVal oThemeHeaderBackColor As System.Drawing.Color, _
                           ByVal eButtonTheme As Sender.ButtonTheme)
        Try
            If oForm IsNot Nothing Then
                For Each oTmpControl As Control In oForm.Controls
                    Call ApplyTheme(oTmpControl, oForm.BackColor, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)
                Next
                ' This is set after the loop because the children compare their colours with the
                ' form's colour from before theming.
                oForm.BackColor = oThemeBackcolor
            End If
        Catch
        End Try
    End Sub

    Private Sub ApplyTheme(ByVal oControl As Control, ByVal oOriginalBackcolor As Color, _
                           ByVal oThemeBackcolor As Color, _
                           ByVal oThemeHeaderBackColor As Color, _
                           ByVal eButtonTheme As Sender.ButtonTheme)
        Try
            If oControl IsNot Nothing Then
                ' The defaults are orange buttons in Office2010 style. Blue changes only the
                ' colour table, and Gray changes only the style to Office2003, keeping orange.
                Dim eDotNetBarButtonColor As DevComponents.DotNetBar.eButtonColor = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
                Dim eDotNetBarStyle As DevComponents.DotNetBar.eDotNetBarStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
                ' Transparent serves as "not recorded". The value is set only when this control is
                ' the header panel.
                Dim oOriginalHeaderBackColor As Color = Color.Transparent
                Dim oStartBackColor As Color = oControl.BackColor
                Select Case eButtonTheme
                    Case Sender.ButtonTheme.Blue
                        eDotNetBarButtonColor = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
                    Case Sender.ButtonTheme.Gray
                        eDotNetBarStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2003
                    Case Sender.ButtonTheme.Orange
                        eDotNetBarButtonColor = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
                End Select

                ' A Transparent theme colour means the back colours are left alone.
                If oThemeBackcolor <> Color.Transparent Then
                    If oControl.BackColor = oOriginalBackcolor Then oControl.BackColor = oThemeBackcolor
                End If

                Select Case True
                    Case TypeOf oControl Is Panel
                        ' GroupPanel is handled inside the Panel case, so it is reached only as a
                        ' Panel. Its two style colours are replaced separately, each only where it
                        ' matched the original colour.
                        If TypeOf oControl Is DevComponents.DotNetBar.Controls.GroupPanel Then
                            Dim oGroupPanel As DevComponents.DotNetBar.Controls.GroupPanel = DirectCast(oControl, DevComponents.DotNetBar.Controls.GroupPanel)
                            If oGroupPanel.Style.BackColor = oOriginalBackcolor Then oGroupPanel.Style.BackColor = oThemeBackcolor
                            If oGroupPanel.Style.BackColor2 = oOriginalBackcolor Then oGroupPanel.Style.BackColor2 = oThemeBackcolor
                            oGroupPanel.Style.TextColor = Color.Black
                        ElseIf oThemeHeaderBackColor <> Color.Transparent AndAlso String.Compare(oControl.Name, "pnlHeader", True) = 0 Then
                            If oOriginalHeaderBackColor = Color.Transparent Then oOriginalHeaderBackColor = oStartBackColor
                            oControl.BackColor = oThemeHeaderBackColor
                        End If
                    Case TypeOf oControl Is DevComponents.DotNetBar.ButtonX
                        Dim oButtonX As DevComponents.DotNetBar.ButtonX = DirectCast(oControl, DevComponents.DotNetBar.ButtonX)
                        oButtonX.ColorTable = eDotNetBarButtonColor
                        oButtonX.Style = eDotNetBarStyle

                        ' ThemeAware is True only for the Gray theme, the one case that uses the
                        ' Office2003 style.
                        oButtonX.ThemeAware = eDotNetBarStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2003
                    Case TypeOf oControl Is TabControl
                        If oThemeBackcolor <> Color.Transparent Then
                            ' Tab pages are recoloured through TabPages here, but the same form
                            ' colour comparison applies.
                            For Each oTabPage As TabPage In DirectCast(oControl, TabControl).TabPages
                                If oTabPage.BackColor = oOriginalBackcolor Then oTabPage.BackColor = oThemeBackcolor
                            Next
                        End If
                End Select
                If oControl.HasChildren Then
                    For Each oChildControl As Control In oControl.Controls
                        ' The child's colour is read before recursion, since the recursive call
                        ' may recolour it.
                        Dim oOriginalBackcolor2 As Color = oChildControl.BackColor
                        ' Children are compared with the form's original colour, not with this
                        ' control's, so nested controls are tested against the same form colour.
                        Call ApplyTheme(oChildControl, oOriginalBackcolor, oThemeBackcolor, oThemeHeaderBackColor, eButtonTheme)
                        ' This applies only when the current control is the header panel. For
                        ' example, if the header started SteelBlue and the header theme is Navy, a
                        ' SteelBlue label inside it also turns Navy.
                        If oOriginalHeaderBackColor <> Color.Transparent AndAlso _
                           oThemeHeaderBackColor <> Color.Transparent AndAlso _
                           oOriginalBackcolor2 = oOriginalHeaderBackColor Then
                            oChildControl.BackColor = oThemeHeaderBackColor
                        End If
                    Next
                End If
            End If
        Catch
        End Try
    End Sub


End Module
