Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' The following class is used to provide the progress dots visual marker on the activation forms.
''' </summary>
Public Class ProgressDots

  ' dot configuration and UI-state
  Private Property DotCount As Integer = 4
  ''' <summary>
  ''' These defaults equal the Windows10Purple LinkColor and TitleBarColor; every constructor
  ''' overwrites them.
  ''' </summary>
  Private Property DotColor As Color = Color.MediumOrchid
  Private Property DotBorderColor As Color = Color.DarkOrchid

  'animation timer runs on the main thread
  Private WithEvents progressTimer As New Timer()

  Private canvasGraphics As Graphics

  ' canvas configuration
  Private canvasHeight As Integer
  Private canvasWidth As Integer
  Private canvasBackColor As Color
  Private container As PictureBox

  ' state used by progress animation
  Private stage As Integer  ' which animation stage are we at?
  Private dotLocations() As Decimal ' pixel values where dotCount must be drawn
  Private canvas As Bitmap  ' where we actually draw
  Private isStopping As Boolean ' are we in cooling down stage?

  Private Const DotWidth = 6 ' pixels
  Private Const Distance = 5 ' pixels

  ' ctor
  Public Sub New(container As PictureBox)
    Me.New(container, 4)
  End Sub

  Public Sub New(container As PictureBox, dotCount As Integer)
    Me.New(container, dotCount, Color.MediumOrchid, Color.DarkOrchid)
  End Sub

  Public Sub New(container As PictureBox, dotColor As Color, dotBorderColor As Color)
    Me.New(container, 4, dotColor, dotBorderColor)
  End Sub

  Public Sub New(container As PictureBox, dotCount As Integer, dotColor As Color, dotBorderColor As Color)
    ' set color, dots etc
    Me.DotCount = dotCount
    Me.DotColor = dotColor
    Me.DotBorderColor = dotBorderColor

    'adjust animation timer to animate ~ every 30 miliseconds
    ' 1000 / 30 = ~33 frames per second
    progressTimer.Interval = 30


    ' our container box is used to create a canvas with the same
    ' dimensions as the box; then we tell the box to show the canvas
    Me.container = container
    ' Size is read once; resizing the box later does not resize the bitmap, and Bitmap throws if
    ' either size is zero.
    canvasHeight = container.Height
    canvasWidth = container.Width
    canvasBackColor = container.BackColor
    canvas = New Bitmap(canvasWidth, canvasHeight)
    canvasGraphics = Graphics.FromImage(canvas)
    container.Image = canvas
    AddHandler container.Disposed, AddressOf Container_Disposed

  End Sub

  ' release the timer and drawing resources together with the box that shows them
  Private Sub Container_Disposed(sender As Object, e As EventArgs)
    progressTimer.Dispose()
    canvasGraphics.Dispose()
    canvas.Dispose()
  End Sub

  ' IsRunning property
  Public ReadOnly Property IsRunning() As Boolean
    Get
      ' Stays True after Stop until the end of a stage-2 cycle.
      Return Me.progressTimer.Enabled
    End Get
  End Property

  ' start animation
  ' this should be called from the main form upon user's request
  ' for e.g. start downloading a file, displaying progress dots is a good UX
  Public Sub Start()
    ' Start must run before the first tick, because AnimateProgress indexes this array.
    dotLocations = New Decimal(DotCount - 1) {} ' we will hold x-coordinates for dots
    isStopping = False ' a pending stop is cancelled
    ResetProgressDots()
    progressTimer.Start()
  End Sub

  ' stop animation
  ' this should be called when you've completed the task and need to remove the message from UI
  Public Sub [Stop]()

    ' what we do is simply set the isStopping flag to true
    ' once a cycle has finished, evaluating the if condition will be triggered,
    ' after which we will stop the progressTimer; which will prevent cycles
    ' from starting up further
    isStopping = True
  End Sub

  ' start a cycle of animation
  Private Sub AnimateProgress()
    ' Static keeps i per instance across ticks and Start calls; the stop path resets it to 0, so a
    ' restart begins at the first dot.
    Static i As Integer = 0
    Dim x As Integer

    ' first, let's clear the whole canvas
    canvasGraphics.Clear(canvasBackColor)

    ' has an animation cycle ended?
    ' i, indicates which ball/dot we're going to draw
    ' DotCount, total # of dots we're going to draw
    ' so when i = DotCount, it means we are done with a cycle
    If i >= DotCount Then
      i = 0 ' we'll reset and start from 1st ball again
      stage += 1 ' clubbing stage increment here because
      'this creates a nice sequence of dots and cooldown stages
      ' has the program requested a stop?
      If stage >= 3 AndAlso isStopping Then
        isStopping = False
        progressTimer.Stop()
        Return
      ElseIf stage >= 3 Then
        ResetProgressDots()

      End If
    End If

    ' calculate where to draw the next dot
    x = CInt((canvasWidth / 2) * stage - (DotWidth * (i + 1)) - (Distance * i) + (DotCount * 11))

    ' if our current location is > x, don't animate yet
    If (dotLocations(i) + 10) > x Then
      dotLocations(i) = x ' and next time, start from here
      i += 1 ' animate next particle
    Else
      dotLocations(i) += 10 ' keep moving
    End If

    ' now draw curr state
    Using dotBorderPen = New Pen(DotBorderColor), dotBrush = New SolidBrush(DotColor)
      For j = 0 To DotCount - 1

        ' (canvasHeight - DotWidth) / 2 centres the dots vertically; a height of 20 gives y = 7.
        canvasGraphics.FillEllipse(dotBrush, Convert.ToSingle(dotLocations(j)), CInt((canvasHeight - DotWidth) / 2), DotWidth, DotWidth)
        canvasGraphics.DrawEllipse(dotBorderPen, Convert.ToSingle(dotLocations(j)), CInt((canvasHeight - DotWidth) / 2), DotWidth, DotWidth)
        ' Every dot drifts 0.4 px per tick, even those already at their target, so a resting row
        ' keeps creeping right.
        dotLocations(j) += 0.4D
      Next
    End Using
    ' tell our container to refresh the updated canvas
    container.Invalidate()
  End Sub

  Private Sub ResetProgressDots()
    stage = 1
    For i = 0 To DotCount - 1
      ' # of particles * whats the largest possible total
      dotLocations(i) = -DotWidth * (i + 1) - (Distance * i)
    Next
  End Sub

  Private Sub progressTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles progressTimer.Tick
    AnimateProgress()
  End Sub

End Class
