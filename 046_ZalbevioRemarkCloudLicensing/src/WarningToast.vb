Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class WarningToast

    'i tried to take advantage of the award/etc
    'worker since its supposed to invoke in a seperate thread but for some reason it still lagged/hung stuff/was hacky (still somewhat is)
    'maybe there is a better way to non-lockingly timeout a msgbox/form that uses a progress bar
    'it also didnt refresh in a nice way? the timing seemed off a bit too

#Region "Field Declarations"
    Private WithEvents oAnimationWorker As New BackgroundWorker
    ''' <summary>
    ''' This is set on the worker thread and read in RunWorkerCompleted on the UI thread. It must be
    ''' reset after each restore.
    ''' </summary>
    Dim bIsAbortExit As Boolean
#End Region


#Region "Dragging"
    Private _IsDragging As Boolean = False
    Private _DragCursorPosition As Point
    Private _DragFormLocation As Point

#End Region

#Region "Class Methods"
    Private _IsFocusAllowed As Boolean
    ''' <summary>
    ''' The field initializer captures the window that was in front before this toast was
    ''' constructed.
    ''' </summary>
    Private _ForegroundWindow As IntPtr = GetForegroundWindow()

    Public Property StartupLocation As Point
    Public Property IsCritical As Boolean
#End Region

#Region "PInvokes"
    ' THIS = POWEREFUL AS FUCK
    'Had an idea to use this instead of attempting to use a fade in/out easing timer function. 
    'Upstream its a similar approach, where we establish a native call to Windows and pass it an event, and get back the status? that custom form or control automatically animates/transitions.
    'FOR LIFE
    <DllImport("user32")> Private Shared Function AnimateWindow( _
        ByVal hWnd As IntPtr, _
        ByVal dwTime As Integer, _
        ByVal dwFlags As Integer) As Boolean
    End Function

    Private Const AW_ACTIVATE = &H20000
    Private Const AW_HIDE = &H10000
    <Flags()> _
    Private Enum AnimationDirection As Integer
        Right = &H1
        Left = &H2
        Down = &H4
        Up = &H8
    End Enum

    Private Enum AnimationMethod As Integer
        Roll = &H0
        Center = &H10 ' AW_CENTER'
        Slide = &H40000 ' AW_SLIDE 
        Blend = &H80000 'AW_BLEND '
    End Enum

    ''' <summary>
    ''' 0.75 * 1000 gives 750 ms.
    ''' </summary>
    Private Const FadeInTime As Integer = 0.75 * 1000
    Private Const FadeOutTime As Integer = 1 * 1000
    Private Const FadeRestoreTime As Integer = 0.5 * 1000

    <DllImport("user32")> _
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function

    <DllImport("user32")> _
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function
#End Region


    Public Sub New(ByVal Message As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Try

            ' This is measured before the text is set, so the difference is only the growth caused
            ' by the message.
            Dim iCurrentHeight As Integer = lblMessage.Height

            'cant change fonts or assets in debug view
            If uiFont IsNot Nothing Then

                If Not uiFont.Name.StartsWith("@") Then

                    Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9))

                End If

            End If

            lblMessage.Text = Message

            AutoAdjustLabelHeight(lblMessage)

            ' This is clamped at 0, so a short message never shrinks the form. For example, a
            ' label going from 40 to 76 adds 36, plus 20 if the text wraps.
            Dim aiHeightDifference As Integer = Math.Max(0, lblMessage.Height - iCurrentHeight)

            Height += aiHeightDifference + GetBottomBuffer()

        Catch ex As Exception

            AddEventLogEntry(ex.ToString, EventLogEntryType.Error)

        End Try

    End Sub

    Private Function GetBottomBuffer() As Integer

        Try

            Using oGraphic As Graphics = lblMessage.CreateGraphics

                Dim oSize As SizeF = oGraphic.MeasureString(lblMessage.Text, lblMessage.Font, lblMessage.Width)
                Dim oSingleLineSize As SizeF = oGraphic.MeasureString(lblMessage.Text, lblMessage.Font)

                ' A wrapped message, taller than its single-line measurement, gets 20 extra
                ' pixels.
                Return If(oSize.Height > oSingleLineSize.Height, 20, 0)

            End Using

        Catch ex As Exception

            ' If measuring fails, no buffer is added.
            Return 0

        End Try

    End Function

#Region "Form Methods"

    Private Sub WarningToast_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            oAnimationWorker.WorkerSupportsCancellation = True

            ' Critical toasts keep the designer's header color.
            If Not _IsCritical Then

                lblHeader.BackColor = Color.FromArgb(255, 165, 0)

            End If

            ' An empty point, (0,0), means no location was given.
            If _StartupLocation.IsEmpty Then

                Dim oScreen As Rectangle = Screen.GetWorkingArea(Me)

                ' This is the bottom-right corner of the working area, which excludes the taskbar.
                _StartupLocation = New Point(oScreen.Right - Width, oScreen.Bottom - Height)

            End If

            'Unfortunatly cant place it where needed until its handle is created or assigned
            'whichever gets it there first, i guess theres another way but this works well with my brain and method
            Location = _StartupLocation

            ' Reading Handle creates the window. It slides up and blends in over 750 ms.
            Dim bIsWindowAnimated As Boolean = AnimateWindow(Me.Handle, FadeInTime, AW_ACTIVATE Or AnimationMethod.Blend Or AnimationMethod.Slide Or AnimationDirection.Up)

            'Will only focus if the Shown call to SetForegroundForm is called and the InitComponent has already been defaulted
            TopMost = True


        Catch ex As Exception

            CenterToScreen()

        End Try

    End Sub

    Private Sub WarningToast_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

        ' Until Shown, any activation, including AW_ACTIVATE during Load, hands the foreground
        ' back to the earlier window, so the toast does not take focus.
        If Not _IsFocusAllowed Then

            Dim IsSuccess As Boolean = SetForegroundWindow(_ForegroundWindow)

        End If

    End Sub

    Private Sub WarningToast_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        'Grant access to self focus if needed/requested
        _IsFocusAllowed = True

    End Sub

    Private Sub WarningToast_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        Try

            ' Static keeps the size from the first paint for every later paint.
            Static rRectangle As New Rectangle(0, 0, Width, Height)

            ControlPaint.DrawBorder(e.Graphics, rRectangle, Utilities._FormBorderColor, 1, ButtonBorderStyle.Solid, Utilities._FormBorderColor, 1, ButtonBorderStyle.Solid, Utilities._FormBorderColor, 1, ButtonBorderStyle.Solid, Utilities._FormBorderColor, 1, ButtonBorderStyle.Solid)

        Catch ex As Exception
            'do nothing

        End Try

    End Sub

    Private Sub lblHeader_MouseDown(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseDown
        'the body of form 1 form 2 cannot move/etc so we add these on the top blue thing so its not in the way
        'otherwise we would have to make it move around main and it looks/works better to have it like this from my tests
        Try

            _IsDragging = True
            _DragCursorPosition = Cursor.Position
            _DragFormLocation = [Location]

        Catch ex As Exception

        End Try

    End Sub

    Private Sub lblHeader_MouseMove(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseMove
        Try

            If _IsDragging Then

                ' For example, a cursor moving from (500,300) to (520,290) gives (20,-10), and the
                ' form moves by the same amount.
                Dim diff As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))

                Me.Location = Point.Add(_DragFormLocation, New Size(diff))

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
        'the body of form 1 form 2 cannot move/etc so we add these on the top blue thing so its not in the way
        'otherwise we would have to make it move around main and it looks/works better to have it like this from my tests

        _IsDragging = False

    End Sub

    Private Sub lblClose_Click(sender As Object, e As EventArgs) Handles lblClose.Click
        'hehe shame on me for not making something for this in parent since it would allow undimming main form
        Close()

    End Sub

    Private Sub tmrDismiss_Tick(sender As Object, e As EventArgs) Handles tmrDismiss.Tick

        tmrDismiss.Stop()
        ' The timer is stopped so the tick fires once per countdown. The handle is passed as the
        ' argument so DoWork never touches the form from the worker thread.
        oAnimationWorker.RunWorkerAsync(Me.Handle)

    End Sub

    ''' <summary>
    ''' Any pointer move over the form or its labels pauses the countdown and asks a running fade to
    ''' undo itself.
    ''' </summary>
    Private Sub WarningToast_MouseMove(sender As Object, e As EventArgs) Handles Me.MouseMove, lblHeader.MouseMove, lblIcon.MouseMove, lblMessage.MouseMove, lblClose.MouseMove

        tmrDismiss.Stop()
        oAnimationWorker.CancelAsync()

    End Sub

    ''' <summary>
    ''' Leaving any part restarts the full countdown.
    ''' </summary>
    Private Sub WarningToast_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave, lblHeader.MouseLeave, lblIcon.MouseLeave, lblMessage.MouseLeave, lblClose.MouseLeave
        'should be more groupings but eh.. lazy but works. easier to type but i take performance score hit here for it most likely

        tmrDismiss.Start()

    End Sub

    Private Sub oAnimationWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles oAnimationWorker.DoWork

        ' AnimateWindow runs on the UI thread that owns the window and blocks this worker for the
        ' whole 1000 ms hide. CancellationPending is read only afterwards, so a pointer move during
        ' the fade still lets the window hide fully. The window is restored in RunWorkerCompleted.
        Me.Invoke(New Action(Sub() AnimateWindow(CType(e.Argument, IntPtr), FadeOutTime, AW_HIDE Or AnimationMethod.Blend Or AnimationMethod.Slide Or AnimationDirection.Down)))

        If oAnimationWorker.CancellationPending Then
            'if cancel set on this worker then go back to normal animation

            bIsAbortExit = True

        End If

    End Sub

    Private Sub oAnimationWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles oAnimationWorker.RunWorkerCompleted

        'thats like ghostbusters its library style even though library isnt so loud/disruptive
        'code even has absolution (cancellation) so it must be easy to dismiss whatever it is and let the library guys/girls clean house
        'or not since we are stuck in their building in F O R E V E R . (timerDismiss restart)

        If Not bIsAbortExit Then

            Close()

        Else

            ' This brings the hidden window back with a 500 ms blend and reactivates it.
            Dim bIsWindowAnimated As Boolean = AnimateWindow(Me.Handle, FadeRestoreTime, AnimationMethod.Blend Or AW_ACTIVATE)

            bIsAbortExit = False

            ' This restarts the full 5000 ms countdown, so the fade can happen again.
            tmrDismiss.Start()

        End If

    End Sub

#End Region

#Region "Function Application"

    Private Sub FadeForm(ByVal dOpacityStart As Double, ByVal dOpacityEnd As Double, ByVal dOpacityStep As Double _
        , ByVal iSpeed As Integer)

        For adCounter As Double = dOpacityStart To dOpacityEnd Step dOpacityStep

            Opacity = adCounter
            Refresh()
            System.Threading.Thread.Sleep(iSpeed)

        Next

    End Sub


#End Region

End Class
