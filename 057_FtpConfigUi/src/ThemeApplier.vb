' Recolours a form and all its nested controls for a chosen button theme. ApplyTheme calls the
' Form overload, which hands each top-level control to the recursive Control overload along with
' the form's current back colour. Only controls whose colour still equals that original form
' colour receive FormBackColor. A panel named pnlHeader, and its children that shared its colour,
' receive HeaderColor. Every failure is swallowed, so an error can leave a form partly themed.
Imports System.Drawing
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Friend Module ThemeApplier

	Friend Sub ApplyTheme(ByVal F As System.Windows.Forms.Form, ByVal FormBackColor As Color, ByVal HeaderColor As Color, ByVal Theme As AltaLia.clsPublic.ButtonTheme)
		Try
			DrawControls(F, FormBackColor, HeaderColor, Theme)
		Catch
		End Try
	End Sub

	Private Sub DrawControls(ByVal F As System.Windows.Forms.Form, ByVal FormBackColor As Color, ByVal HeaderColor As Color, ByVal Theme As AltaLia.clsPublic.ButtonTheme)
		Try
			If F IsNot Nothing Then
				Dim C As Control
				For Each C In F.Controls
					DrawControls(C, F.BackColor, FormBackColor, HeaderColor, Theme)
				Next
				F.BackColor = FormBackColor
			End If
		Catch
		End Try
	End Sub

	Private Sub DrawControls(ByVal F As Control, ByVal ControlColor As Color, ByVal FormBackColor As Color, ByVal HeaderColor As Color, ByVal Theme As AltaLia.clsPublic.ButtonTheme)
		Try
			If F IsNot Nothing Then

				' These defaults apply to the Default theme and to Gray, which alters only the
				' style.
				Dim ButtonColor As eButtonColor = eButtonColor.Orange
				Dim ControlTheme As eDotNetBarStyle = eDotNetBarStyle.Office2007
				' PanelColor stays Transparent unless F is the header panel, and it signals the
				' child loop below to recolour matching children.
				Dim PanelColor As Color = Color.Transparent
				Dim StartColor As Color = F.BackColor

				Select Case Theme
					Case AltaLia.clsPublic.ButtonTheme.Blue
						ButtonColor = eButtonColor.Blue
					Case AltaLia.clsPublic.ButtonTheme.Gray
						ControlTheme = eDotNetBarStyle.Office2000
					Case AltaLia.clsPublic.ButtonTheme.Orange
						ButtonColor = eButtonColor.Orange
				End Select

				' A Transparent FormBackColor leaves every background alone. For example, with a
				' Control-coloured form and White requested, a Control-coloured label turns white
				' while a Window-coloured textbox stays.
				If FormBackColor <> Color.Transparent Then
					If F.BackColor = ControlColor Then
						F.BackColor = FormBackColor
					End If
				End If

				Select Case True
					' Select Case True runs only the first matching case. The GroupPanel test is
					' nested here, so it applies only to controls that also pass the Panel test.
					Case TypeOf F Is Panel
						If TypeOf F Is GroupPanel Then
							Dim C1 As GroupPanel = DirectCast(F, GroupPanel)
							If C1.Style.BackColor = ControlColor Then
								C1.Style.BackColor = FormBackColor
							End If
							If C1.Style.BackColor2 = ControlColor Then
								C1.Style.BackColor2 = FormBackColor
							End If
							C1.Style.TextColor = Color.Black
						ElseIf HeaderColor <> Color.Transparent Then
							' The name match is case-insensitive. Only a panel named this way gets
							' HeaderColor.
							If String.Compare(F.Name, "pnlHeader", True) = 0 Then
								If PanelColor = Color.Transparent Then
									PanelColor = StartColor
								End If
								F.BackColor = HeaderColor
							End If
						End If
					Case TypeOf F Is ButtonX
						' Reset button color
						Dim B1 As ButtonX = DirectCast(F, ButtonX)
						B1.ColorTable = ButtonColor
						B1.Style = ControlTheme
						' ThemeAware is True only when the theme is Gray.
						B1.ThemeAware = (ControlTheme = eDotNetBarStyle.Office2000)
					Case TypeOf F Is TabControl
						If FormBackColor <> Color.Transparent Then
							Dim spg As TabPage
							For Each spg In DirectCast(F, TabControl).TabPages
								If spg.BackColor = ControlColor Then
									spg.BackColor = FormBackColor
								End If
							Next
						End If
				End Select

				If F.HasChildren Then
					Dim C As Control
					Dim CBackColor As Color
					For Each C In F.Controls
						' Save control backcolor so it can be reset if necessary at end of current cycle 
						CBackColor = C.BackColor
						' The recursion keeps the form's original colour as ControlColor, so deep
						' descendants are compared with the form rather than with their own
						' parent.
						DrawControls(C, ControlColor, FormBackColor, HeaderColor, Theme)
						If PanelColor <> Color.Transparent Then
							If HeaderColor <> Color.Transparent Then
								' A child of the header whose colour equalled the header's
								' original gets HeaderColor, overriding any FormBackColor the
								' recursive call just gave it. CBackColor is read before the call
								' for that reason.
								If CBackColor = PanelColor Then
									C.BackColor = HeaderColor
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
