' Shows a small progress window with an animated dots indicator in the bottom-right corner of the
' screen's working area. On load it may switch the font, applies the theme, widens itself by
' however much the message label grew, moves into the corner, then builds the indicator. The user
' can drag the window by pressing on the form, the message label or the main layout. The animation
' runs while the form is visible and stops while it is hidden.
Imports System.Drawing.Image
Imports System.Runtime.CompilerServices
Imports Zalbevio.Remark.Cloud.Licensing.Themes
Imports Newtonsoft.Json
Imports System.Net.Http
Imports Zalbevio.Remark.Security.Manager.FileManagement
Imports System.Net.Http.Formatting

Public Class Progress
    Private isDragging As Boolean = False
    Private dragCursorPosition As Point
    Private dragFormLocation As Point

    Private progressIndicator As ProgressDots

#Region "Form Events"

    Private Sub Progress_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' The width is captured before the font and theme change so the label's growth can be
            ' added to the form. For example, a label going from 200 to 230 pixels widens the form
            ' by 30, while a label that shrinks leaves the width unchanged.
            Dim oldWidth = lblMessage.Width

            ' Use provided UI font if available
            If uiFont IsNot Nothing AndAlso Not uiFont.Name.StartsWith("Segoe UI") Then
                ' The size is floored at 9 points, so an 8pt font becomes 9pt while an 11pt font
                ' stays 11pt.
                Me.Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9.0F))
            End If

            ApplyTheme(Me)

            Dim deltaWidth = lblMessage.Width - oldWidth
            If deltaWidth > 0 Then
                Me.Width += deltaWidth
            End If

            ' This must follow the width change, because the corner position is computed from the
            ' final Width and Height.
            MoveProgressToBottomRight()

            ' This runs last because the picture box is centred on the final form width.
            RenderProgressIndicator()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Progress_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown, lblMessage.MouseDown, tlpMain.MouseDown
        Try
            isDragging = True
            ' Screen coordinates are stored because this handler is shared by the form and two
            ' child controls, whose client coordinates differ.
            dragCursorPosition = Cursor.Position
            dragFormLocation = Me.Location
        Catch
        End Try
    End Sub

    Private Sub Progress_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove, lblMessage.MouseMove, tlpMain.MouseMove
        Try
            ' The offset is always taken from the snapshot made at mouse-down, not added up event
            ' by event.
            If Not isDragging Then Return
            ' Calculate new location based on the vector difference of where is the cursor at the moment to its previous position
            Dim delta As Point = Point.Subtract(Cursor.Position, New Size(dragCursorPosition))
            ' Now change the location of the form
            Me.Location = Point.Add(dragFormLocation, New Size(delta))
        Catch
        End Try
    End Sub

    Private Sub Progress_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp, lblMessage.MouseUp, tlpMain.MouseUp
        isDragging = False
    End Sub
#End Region

#Region "Progress Indicator"

    Private Sub RenderProgressIndicator()

        Try
            Dim progressPicBox As New PictureBox
            progressPicBox.Size = New Size(175, 15)
            ' For example, on a 300-pixel-wide form the 175-wide box starts at 150 - 87 = 63, 20
            ' pixels from the top.
            progressPicBox.Location = New Point((Me.Width \ 2) - (progressPicBox.Width \ 2), 20)
            progressPicBox.Enabled = False
            Me.Controls.Add(progressPicBox)

            Dim shadedColor = Themes.GetProgressIndicatorColor(Theme)

            Me.progressIndicator = New ProgressDots(progressPicBox, shadedColor, shadedColor)
            progressIndicator.Start()
        Catch
        End Try
    End Sub

    Private Sub MoveProgressToBottomRight()
        Try
            Dim workingArea = Screen.GetWorkingArea(Me)
            Me.Location = New Point(workingArea.Right - Me.Width,
                                    workingArea.Bottom - Me.Height)
        Catch
            ' If the working area cannot be read, the form is centred on screen instead.
            CenterToScreen()
        End Try
    End Sub

    Private Sub Progress_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Try
            ' Because it is Static, the rectangle is built from the size at the first paint and
            ' reused afterwards, so a later resize does not move the border.
            Static borderRect As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)
            ControlPaint.DrawBorder(e.Graphics, borderRect,
                                    Color.DimGray, 1, ButtonBorderStyle.Solid,
                                    Color.DimGray, 1, ButtonBorderStyle.Solid,
                                    Color.DimGray, 1, ButtonBorderStyle.Solid,
                                    Color.DimGray, 1, ButtonBorderStyle.Solid)
        Catch
        End Try
    End Sub

    Private Sub HideProgress()
        ' ShowProgress and HideProgress both do nothing until RenderProgressIndicator has created
        ' the indicator.
        If progressIndicator IsNot Nothing AndAlso progressIndicator.IsRunning Then
            progressIndicator.Stop()
        End If
    End Sub

    Private Sub ShowProgress()
        If progressIndicator IsNot Nothing Then
            progressIndicator.Start()
        End If
    End Sub

    Private Sub Progress_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ShowProgress()
        Else
            HideProgress()
        End If
    End Sub
#End Region


End Class
