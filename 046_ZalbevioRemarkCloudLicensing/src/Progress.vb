''' <summary>
''' Shows a small progress window with an animated dots indicator at the bottom right of the
''' screen's working area. On load it applies the font and theme, widens itself if the message label
''' grew, then positions itself and builds the indicator, so both see the final width. Mouse
''' handlers on the form, tlpMain and lblMessage share the drag fields so the window can be moved by
''' dragging any of them. Visibility changes start or stop the indicator that load creates.
''' </summary>
Public Class Progress

    'for form dragging
    Private isDragging As Boolean = False
    Private dragCursorPosition As Point
    Private dragFormLocation As Point

    Private dotsIndicator As ProgressDots

    Private Sub Progress_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' Measured before the font and theme change so that any growth of the label can be
            ' added to the form width below.
            Dim beforeWidth As Integer = lblMessage.Width
            If uiFont IsNot Nothing Then
                ' Fonts whose name starts with "Pop" leave the form font unchanged; any other font
                ' is applied with a minimum size of 9, so an 8-point uiFont becomes 9.
                If Not uiFont.Name.StartsWith("Pop") Then
                    Me.Font = New Drawing.Font(uiFont.Name, Math.Max(uiFont.Size, 9))
                End If
            End If

            ' Apply Color Theme
            ApplyTheme(Me)

            Dim labelWidthIncrease As Integer = lblMessage.Width - beforeWidth

            'If the label grew a little bigger than the form, increase the form width and move the progress to the bottom right
            If labelWidthIncrease > 0 Then
                Me.Width += labelWidthIncrease
            End If

            ' Positioning runs after the width change so the right edge lands on the working area
            ' edge, and the indicator is centred against the final width.
            Me.MoveProgressToBottomRight()
            Me.RenderProgressIndicator()

        Catch ex As Exception

        End Try
    End Sub


    Private Sub Progress_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, tlpMain.MouseDown, lblMessage.MouseDown
        Try
            isDragging = True
            dragCursorPosition = Cursor.Position
            dragFormLocation = Me.Location
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Progress_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, tlpMain.MouseMove, lblMessage.MouseMove
        Try
            If Not isDragging Then Return

            ' The offset comes from the screen cursor position rather than e.Location, so it stays
            ' correct whichever of the three controls raised the event: a cursor moving from
            ' (100,100) to (130,90) moves a form at (500,400) to (530,390).
            Dim dif As Point = Point.Subtract(Cursor.Position, New Size(dragCursorPosition))
            Me.Location = Point.Add(dragFormLocation, New Size(dif))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Progress_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, tlpMain.MouseUp, lblMessage.MouseUp
        isDragging = False
    End Sub

    Private Sub RenderProgressIndicator()
        Try
            Dim pb As New PictureBox
            pb.Size = New Size(175, 15)
            ' A 400-wide form gives x = 200 - 87 = 113, centring the 175-wide box horizontally, 20
            ' pixels from the top.
            pb.Location = New Point((Me.Width \ 2) - (pb.Width \ 2), 20)
            pb.Enabled = False
            Me.Controls.Add(pb)

            Dim indicatorColor As Color = GetProgressIndicatorColor(Theme)

            dotsIndicator = New ProgressDots(pb, indicatorColor, indicatorColor)
            dotsIndicator.Start()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MoveProgressToBottomRight()
        Try
            'find screen working area for windows 10 size scaling (because scaling such as 150% is reported as 100%)

            Dim workingArea As Rectangle = Screen.GetWorkingArea(Me)

            ' With a working area ending at 1920,1040 and a 300x100 form, the form goes to
            ' (1620,940).
            Me.Location = New Point(workingArea.Right - Me.Width, workingArea.Bottom - Me.Height)
        Catch ex As Exception
            ' If the working area lookup throws, the form is centred on the screen instead.
            Me.CenterToScreen()
        End Try
    End Sub

    Private Sub Progress_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            Static borderRect As New Rectangle(0, 0, Me.Width, Me.Height)
            ControlPaint.DrawBorder(e.Graphics, borderRect, Color.DimGray, 1, ButtonBorderStyle.Solid,
                        Color.DimGray, 1, ButtonBorderStyle.Solid,
                        Color.DimGray, 1, ButtonBorderStyle.Solid,
                        Color.DimGray, 1, ButtonBorderStyle.Solid)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub HideProgress()
        ' Does nothing if load has not created the indicator yet or if it is already stopped.
        If dotsIndicator IsNot Nothing Then
            If dotsIndicator.IsRunning Then
                dotsIndicator.Stop()
            End If
        End If
    End Sub

    Private Sub ShowProgress()
        ' Before load has created the indicator this does nothing; load starts the indicator
        ' itself once it is built.
        If dotsIndicator IsNot Nothing Then
            dotsIndicator.Start()
        End If
    End Sub

    Private Sub Progress_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then
            ShowProgress()
        Else
            HideProgress()
        End If
    End Sub

End Class
