' Resizes and lines up WinForms controls while a form paints, measuring caption text with the
' paint event's Graphics object. ControlTextWidth supplies the text width, ControlAutoSize turns
' it into a control width, and ControlPositionRight autosizes a left control before it shifts the
' control beside it. The ControlAlignLeft overloads move a group of controls to one shared left
' edge. Every public method wraps its work in a Try block that swallows exceptions, so a failure
' leaves the remaining controls untouched.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing

Public Class MELTEDORRepositionControls
       ''' <summary>
       ''' Widths are set per control type. A throw partway through the list ends the loop, so later
       ''' controls keep their old widths.
       ''' </summary>
       Public Sub ControlAutoSize(ByVal e As PaintEventArgs, ByRef arrControlList As Control(), Optional ByVal iMaxComboItems As Integer = 100)
           Try
               For Each oControl As Control In arrControlList
                   Select Case TypeName(oControl)
                       Case "Label"
                           Dim iWidth As Decimal
                           iWidth = ControlTextWidth(e, oControl)

                           ' CInt rounds to the nearest whole number, so a width of 42.3 becomes
                           ' 42 and is bumped to 43, while 42.7 becomes 43 and stays.
                           oControl.Width = CInt(CDec(ControlTextWidth(e, oControl)))
                           If oControl.Width < iWidth Then
                               oControl.Width += 1
                           End If
                       Case "CheckBox", "RadioButton"
                           ' Adds the width of eight spaces to leave room for the check glyph
                           ' beside the text.
                           oControl.Width = CInt(ControlTextWidth(e, oControl) + 8 * e.Graphics.MeasureString(Space(1), oControl.Font).Width)
                       Case "ButtonX"
                           oControl.Width = CInt(ControlTextWidth(e, oControl) + 8 * e.Graphics.MeasureString(Space(1), oControl.Font).Width)
                       Case "ComboBoxEx"
                           Dim oCombo As ComboBox = DirectCast(oControl, ComboBox)
                           Dim iMaxItemTextWidth As Integer
                           Dim sItemText As String
                           Dim iItemTextWidth As Integer

                           ' Start from zero so an empty combo measures no items and the loop
                           ' goes on to the later controls in the list.
                           iMaxItemTextWidth = 0
                           ' Measures at most iMaxComboItems + 1 items. With 200 items and the
                           ' default of 100, it measures indexes 0 through 100. With 5 items, it
                           ' measures 0 through 4.
                           For I As Integer = 0 To Math.Min(oCombo.Items.Count - 1, iMaxComboItems)
                               sItemText = CType(oCombo.Items(I).Text, String)
                               iItemTextWidth = CInt(e.Graphics.MeasureString(sItemText, oControl.Font).Width)
                               If iMaxItemTextWidth < iItemTextWidth Then iMaxItemTextWidth = iItemTextWidth
                           Next I
                           ' Only grows the combo. The widest item plus ten spaces wins only if it
                           ' beats the current width.
                           oControl.Width = Math.Max(iMaxItemTextWidth + CInt(10 * e.Graphics.MeasureString(Space(1), oControl.Font).Width), oControl.Width)
                   End Select
               Next oControl
           Catch ex As System.Exception

           End Try
       End Sub

	''' <summary>
	''' Returns 0 for types outside the list, because fAnswer is never assigned for them.
	''' </summary>
	Private Function ControlTextWidth(ByVal e As PaintEventArgs, ByVal oControl As Control) As Single
		Try
			Dim fontUsed As Font
			Dim fAnswer As Single
			Select Case True
                   Case TypeOf oControl Is Label, TypeOf oControl Is CheckBox, TypeOf oControl Is RadioButton, TypeName(oControl) = "GroupPanel", TypeName(oControl) = "ButtonX", TypeName(oControl) = "ComboBoxEx"

                       ' The font used.
                       fontUsed = oControl.Font

                       ' Removes mnemonic ampersands before measuring and keeps a doubled one as a
                       ' single placeholder character. For example, "&File" is measured as "File".
                       fAnswer = e.Graphics.MeasureString(oControl.Text.Replace("&&", "@").Replace("&", String.Empty), fontUsed).Width

			End Select
			ControlTextWidth = fAnswer
		Catch ex As System.Exception
		End Try
	End Function
	Public Sub ControlPositionRight(ByVal e As PaintEventArgs, ByVal oLeftCtrl As Control, ByVal oRightCtrl As Control, Optional ByVal arrRightControls() As Control = Nothing, Optional ByVal bSameWidth As Boolean = False, Optional ByVal iSpaceBetween As Integer = 5, Optional ByVal bOnlyMoveRight As Boolean = False)
		Try
			Dim iLeft As Integer
			Select Case True
				Case TypeName(oLeftCtrl) = "Frame"
					' For a Frame, its caption width plus a fixed 90 stands in for the frame's
					' width.
					iLeft = oLeftCtrl.Left + CInt(ControlTextWidth(e, oLeftCtrl)) + 90 + iSpaceBetween - oRightCtrl.Left
                       ' Without bOnlyMoveRight, a negative shift pulls the right control
                       ' leftward.
                       If Not bOnlyMoveRight Or iLeft > 0 Then
                           oRightCtrl.Left = oRightCtrl.Left + iLeft
                           If bSameWidth Then If oRightCtrl.Width > iLeft Then oRightCtrl.Width = oRightCtrl.Width - iLeft
                       End If
				Case Else
                       Dim tmp As Control() = {oLeftCtrl}
                       ControlAutoSize(e, tmp)
                       ' This is the shift that puts the right control iSpaceBetween past the left
                       ' control's right edge. With the left control at 10 and 50 wide, a gap of 5
                       ' and the right control at 70, the shift is 10 + 50 + 5 - 70 = -5.
                       iLeft = oLeftCtrl.Left + oLeftCtrl.Width + iSpaceBetween - oRightCtrl.Left
                       If Not bOnlyMoveRight Or iLeft > 0 Then
                           oRightCtrl.Left = oRightCtrl.Left + iLeft
                           If bSameWidth Then
                               ' Shrinking by the shift keeps the right edge fixed.
                               If oRightCtrl.Width > iLeft Then oRightCtrl.Width = oRightCtrl.Width - iLeft
                           ElseIf Not arrRightControls Is Nothing AndAlso IsArray(arrRightControls) Then
                               For i As Integer = LBound(arrRightControls) To UBound(arrRightControls)
                                   arrRightControls(i).Left = arrRightControls(i).Left + iLeft
                               Next i
                           End If
                       End If
			End Select
		Catch ex As System.Exception
		End Try
	End Sub
       ''' <summary>
       ''' An empty array throws on index 0, the exception is caught, and nothing moves.
       ''' </summary>
       Public Sub ControlAlignLeft(ByVal arrControlList() As Control)
           Try
               Dim i As Integer
               Dim iLeftMost As Integer = arrControlList(0).Left
               For i = 1 To UBound(arrControlList)
                   ' Keeps the largest Left, so every control moves to the rightmost left edge.
                   ' Lefts of 10, 25 and 18 all become 25.
                   If iLeftMost < arrControlList(i).Left Then iLeftMost = arrControlList(i).Left
               Next i
               For i = 0 To UBound(arrControlList)
                   arrControlList(i).Left = iLeftMost
               Next i
           Catch ex As System.Exception
           End Try
       End Sub

       Public Sub ControlAlignLeft(ByVal arrControlList() As Control, ByVal bSameWidth As Boolean)
           Try
               Dim i As Integer
               Dim iLeftMost As Integer = arrControlList(0).Left
               Dim iLeft As Integer
               For i = 1 To UBound(arrControlList)
                   If iLeftMost < arrControlList(i).Left Then iLeftMost = arrControlList(i).Left
               Next i
               For i = 0 To UBound(arrControlList)
                   iLeft = iLeftMost - arrControlList(i).Left
                   arrControlList(i).Left = iLeftMost
                   ' Shrinking by the distance moved keeps each right edge in place. A control at
                   ' 10 that is 100 wide ends up at 25 and 85 wide.
                   If bSameWidth Then If arrControlList(i).Width > iLeft Then arrControlList(i).Width = arrControlList(i).Width - iLeft
               Next i
           Catch ex As System.Exception
           End Try
       End Sub

   End Class
