' A toast window shows a message near the bottom-right of the screen's working area, slides in on
' load, and slides out when the dismiss timer fires. The constructor sizes the form to the
' message, and Load places and animates it. Until Shown, activation is handed back to the window
' that was in front when the toast was built. A timer tick starts a BackgroundWorker that runs the
' hide animation on the UI thread. Mouse movement stops the timer and requests cancellation, and
' the completion handler then either closes the form or fades it back in.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class WarningToast

#Region "Private members"
    ''' <summary>
    ''' Set by DoWork when cancellation was requested during the slide-out; RunWorkerCompleted reads
    ''' it to choose between closing and restoring, then clears it.
    ''' </summary>
    Private bIsAbortExit As Boolean
    ''' <summary>
    ''' Direction and method values are ORed with the AW_ constants into AnimateWindow's dwFlags.
    ''' </summary>
    <Flags()> _
    Private Enum AnimationDirection
        Right = &H1
        Left = &H2
        Down = &H4
        Up = &H8
    End Enum

    Private Enum AnimationMethod
        Roll = &H0
        Center = &H10
        Slide = &H40000
        Blend = &H80000
    End Enum

    ''' <summary>
    ''' AW_ACTIVATE is &amp;H20000 and AW_HIDE is &amp;H10000 in the Win32 AnimateWindow flags.
    ''' </summary>
    Private Const AW_ACTIVATE As Integer = 131072
    Private Const AW_HIDE As Integer = 65536
    ''' <summary>
    ''' Durations in milliseconds, passed as dwTime to AnimateWindow.
    ''' </summary>
    Private Const FadeInTime As Integer = 750
    Private Const FadeOutTime As Integer = 1000
    Private Const FadeRestoreTime As Integer = 500
    Private WithEvents oAnimationWorker As New BackgroundWorker()
    Private _IsDragging As Boolean = False
    Private _DragCursorPosition As Point
    Private _DragFormLocation As Point
    Private _IsFocusAllowed As Boolean
    ''' <summary>
    ''' Captured when the instance is constructed, before the toast can become active, so Activated
    ''' knows which window to return focus to.
    ''' </summary>
    Private _ForegroundWindow As IntPtr = GetForegroundWindow()

    Private _StartupLocation As Point
    Private _IsCritical As Boolean

    Public Property StartupLocation As Point
        Set(value As Point)
            _StartupLocation = value
        End Set
        Get
            Return _StartupLocation
        End Get
    End Property
    Public Property IsCritical As Boolean
        Set(value As Boolean)
            _IsCritical = value
        End Set
        Get
            Return _IsCritical
        End Get
    End Property

#Region "Windows API"
    <DllImport("user32")> _
    Private Shared Function AnimateWindow(ByVal hWnd As IntPtr, ByVal dwTime As Integer, ByVal dwFlags As Integer) As Boolean
    End Function
    <DllImport("user32")> _
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function
    <DllImport("user32")> _
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function
#End Region
#End Region

#Region "Constructor"


    Public Sub New(ByVal Message As String)
        InitializeComponent()
        Try
            ' Designer height of the label before the message is set; only growth beyond it is
            ' added to the form.
            Dim defaultHeight = lblMessage.Height
            If ((Not Cloud.uiFont Is Nothing) AndAlso Not Cloud.uiFont.Name.StartsWith("Segoe UI")) Then
                ' Only set our font if it's supplied and it's different than the default one.
                Me.Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9))
            End If
            lblMessage.Text = Message
            AutoAdjustLabelHeight(lblMessage)
            ' Example: the label grows from 40 to 70 pixels and wraps, so the form grows by 30 +
            ' 20 = 50; a shorter label adds only the buffer.
            Dim heightIncrease = Math.Max(0, lblMessage.Height - defaultHeight) + GetBottomBuffer()
            Me.Height += heightIncrease

        Catch ex As Exception
            ' On failure the form keeps its designer size.
            AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            ' Ignore. Eat the exception.
        End Try
    End Sub

    ''' <summary>
    ''' Returns 20 extra pixels when the text is taller at the label's width than on one
    ''' unconstrained line, meaning it wraps; otherwise, or on any error, returns 0.
    ''' </summary>
    Private Function GetBottomBuffer() As Integer
        Try
            Using oGraphics As Graphics = lblMessage.CreateGraphics()
                Dim oMeasurement As SizeF = oGraphics.MeasureString(lblMessage.Text, lblMessage.Font, lblMessage.Width)
                Dim oEmptyMeasure As SizeF = oGraphics.MeasureString(lblMessage.Text, lblMessage.Font)
                If oMeasurement.Height > oEmptyMeasure.Height Then
                    Return 20
                Else
                    Return 0
                End If
            End Using
        Catch ex As Exception
            ' Eat the exception
            ' This is simply used to compute buffer height.
            Return 0
        End Try
    End Function

    Private Sub WarningToast_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try

            oAnimationWorker.WorkerSupportsCancellation = True


            ' Non-critical toasts get an orange header; critical ones keep the designer color.
            If Not _IsCritical Then
                Me.lblHeader.BackColor = Color.FromArgb(255, 165, 0)
            End If
            ' An empty point (0,0) means no location was given. Example: a 1920x1040 working area
            ' and a 300x120 form give (1620, 920).
            If _StartupLocation.IsEmpty Then
                Dim oDesktopLocation As Rectangle = Screen.GetWorkingArea(Me)
                _StartupLocation = New Point((oDesktopLocation.Right - Me.Width), (oDesktopLocation.Bottom - Me.Height))
            End If
            Location = _StartupLocation
            ' AnimateWindow blocks for FadeInTime while the form slides up and blends in; TopMost
            ' is set after it returns.
            AnimateWindow(Me.Handle, FadeInTime, AnimationDirection.Up Or AnimationMethod.Slide Or AnimationMethod.Blend Or AW_ACTIVATE)
            TopMost = True
        Catch ex As Exception
            ' If positioning or animation fails, the toast is centered instead.
            CenterToScreen()
            ' Eat the exception
        End Try

    End Sub

    Private Sub WarningToast_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated

        ' Activation before Shown, such as from AW_ACTIVATE during load, gives the foreground back
        ' to the earlier window.
        If (Not _IsFocusAllowed) Then

            SetForegroundWindow(_ForegroundWindow)

        End If

    End Sub

    Private Sub WarningToast_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        _IsFocusAllowed = True
    End Sub

    Private Sub WarningToast_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        Try
            ' Static, so the rectangle is built on the first paint and keeps that size afterwards.
            Static oOutlineRect As New Rectangle(0, 0, Me.Width, Me.Height)
            ControlPaint.DrawBorder(e.Graphics, oOutlineRect, _FormBorderColor, 1, ButtonBorderStyle.Solid, _FormBorderColor, 1, ButtonBorderStyle.Solid, _FormBorderColor, 1, ButtonBorderStyle.Solid, _FormBorderColor, 1, ButtonBorderStyle.Solid)
        Catch ex As Exception
            ' Eat the exception
        End Try
    End Sub

    Private Sub oAnimationWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles oAnimationWorker.DoWork

        ' The form handle arrives as the RunWorkerAsync argument.
        Dim oHandle As IntPtr = e.Argument

        ' AnimateWindow blocks for FadeOutTime. The call runs on the UI thread, which owns the
        ' window. Cancellation is only checked after the slide-out finishes.
        Me.Invoke(New Action(Sub() AnimateWindow(oHandle, FadeOutTime, AnimationDirection.Down Or AnimationMethod.Slide Or AnimationMethod.Blend Or AW_HIDE)))
        If oAnimationWorker.CancellationPending() Then
            bIsAbortExit = True
        End If

    End Sub

    Private Sub oAnimationWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles oAnimationWorker.RunWorkerCompleted

        ' The normal path closes the form. After an abort, the form fades back in over
        ' FadeRestoreTime and the timer restarts so dismissal is tried again.
        If Not bIsAbortExit Then
            Me.Close()
            Exit Sub
        End If
        AnimateWindow(Me.Handle, FadeRestoreTime, AnimationMethod.Blend Or AW_ACTIVATE)
        bIsAbortExit = False ' reset trigger
        tmrDismiss.Start()
    End Sub

#End Region

#Region "Private events"

    ''' <summary>
    ''' Dragging by the header starts from the cursor and form positions recorded here.
    ''' </summary>
    Private Sub lblHeader_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblHeader.MouseDown
        Try
            _IsDragging = True
            _DragCursorPosition = Cursor.Position
            _DragFormLocation = Me.Location
        Catch ex As Exception
            ' Eat the exception
        End Try
    End Sub

    Private Sub lblHeader_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblHeader.MouseMove
        Try
            If _IsDragging Then
                ' Example: pressed at (500,400) with the form at (1600,900); the cursor moves to
                ' (480,390), giving a delta of (-20,-10) and a form location of (1580,890).
                Dim oDelta As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
                Me.Location = Point.Add(_DragFormLocation, New Size(oDelta))
            End If
        Catch ex As Exception
            ' Eat the exception
        End Try
    End Sub

    Private Sub lblHeader_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblHeader.MouseUp
        _IsDragging = False
    End Sub
    Private Sub lblClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblClose.Click
        Me.Close()
    End Sub

    Private Sub tmrDismiss_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrDismiss.Tick

        ' Stopping first keeps the timer from ticking again while the worker is busy, since
        ' RunWorkerAsync throws on a busy worker.
        tmrDismiss.Stop()
        oAnimationWorker.RunWorkerAsync(Me.Handle)

    End Sub

    ''' <summary>
    ''' Hovering over any part holds the toast: the countdown stops and any running slide-out is
    ''' asked to cancel.
    ''' </summary>
    Private Sub WarningToast_MouseMove(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseMove, lblClose.MouseMove, lblMessage.MouseMove, lblIcon.MouseMove, lblHeader.MouseMove

        tmrDismiss.Stop()
        oAnimationWorker.CancelAsync()

    End Sub

    Private Sub WarningToast_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, lblClose.MouseLeave, lblMessage.MouseLeave, lblIcon.MouseLeave, lblHeader.MouseLeave

        ' Leaving any part restarts the full countdown.
        Me.tmrDismiss.Start()

    End Sub

#End Region

#Region "Private functions"

    ''' <summary>
    ''' Steps Opacity from the start value to the end value, repainting and sleeping iSpeed ms on
    ''' the calling thread each step. Example: 0 to 1 in steps of 0.25 sets five values.
    ''' </summary>
    Private Sub FadeForm(ByVal dOpacityStart As Double, ByVal dOpacityEnd As Double, ByVal dOpacityStep As Double, ByVal iSpeed As Integer)

        For dOpacity As Double = dOpacityStart To dOpacityEnd Step dOpacityStep
            Opacity = dOpacity
            Me.refresh()
            Thread.Sleep(iSpeed)
        Next
    End Sub

#End Region

End Class
