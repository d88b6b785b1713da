''' <summary>
''' Draws a row of dots that slide across a PictureBox as a busy indicator, painting into a Bitmap
''' that the constructor sets as the box's Image. A 30 ms timer calls AnimateProgress on each tick.
''' That method moves one dot at a time to its target, and once every dot has arrived it advances
''' stage, so each pass runs stage 1 and then stage 2. Start arms the timer, and disposing the
''' PictureBox frees the timer and drawing objects.
''' </summary>
Public Class ProgressDots
    Const DotWidth As Integer = 6
    Const Distance As Integer = 5

    Private Property NumberOfDots As Integer = 4
    Private Property DotFillColor As Color = Color.MediumOrchid
    Private Property DotOutlineColor As Color = Color.DarkOrchid
    Dim WithEvents progressTimer As New System.Windows.Forms.Timer With {.Interval = 30}
    Dim canvasGraphics As Graphics
    Dim canvasHeight As Integer
    Dim canvasWidth As Integer
    Dim canvasBackColor As Color
    Dim container As PictureBox
    Dim stage As Integer
    ''' <summary>
    ''' These are Decimal so the 0.4 drift added each tick accumulates exactly; each value is a
    ''' dot's left x.
    ''' </summary>
    Dim dotLocations() As Decimal
    Dim canvas As Bitmap
    Dim isStopping As Boolean

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return progressTimer.Enabled
        End Get
    End Property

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
        Me.container = container
        ' Size and back colour are read only here, so resizing the PictureBox later does not move
        ' the dots or grow the bitmap.
        canvasHeight = container.Height
        canvasWidth = container.Width
        canvasBackColor = container.BackColor
        canvas = New Bitmap(canvasWidth, canvasHeight)
        canvasGraphics = Graphics.FromImage(canvas)
        container.Image = canvas
        AddHandler container.Disposed, AddressOf ReleaseCanvas
        Me.NumberOfDots = dotCount
        Me.DotFillColor = dotColor
        Me.DotOutlineColor = dotBorderColor
    End Sub

    Public Sub Start()
        ' The array is rebuilt for the current NumberOfDots, but the static index in
        ' AnimateProgress keeps its value. A pending stop is cancelled.
        isStopping = False
        ReDim dotLocations(0 To NumberOfDots - 1)
        ResetProgressDots()
        progressTimer.Start()
    End Sub

    Public Sub [Stop]()
        ' The timer is not halted here; it stops when the current pass ends (stage reaches 3), and
        ' only there, or by Start, is the flag cleared.
        isStopping = True
    End Sub

    Private Sub AnimateProgress()
        Static index As Integer = 0
        Dim dotLocation As Integer
        canvasGraphics.Clear(canvasBackColor)
        ' Every dot has reached this stage's target, so the next stage starts; after stage 2 the
        ' pass ends, either halting for a pending Stop or restarting from the left.
        If index >= NumberOfDots Then
            index = 0
            stage += 1
            If stage >= 3 Then
                If isStopping Then
                    isStopping = False
                    progressTimer.Stop()
                    Return
                Else
                    ResetProgressDots()
                End If
            End If
        End If
        ' This is the target x of the moving dot. With width 200 and 4 dots, stage 1 gives
        ' 100-6+44 = 138 for dot 0 and 100-17+44 = 127 for dot 1, 11 pixels apart. Stage 2 gives
        ' 238, past the right edge.
        dotLocation = (canvasWidth / 2 * stage - ((DotWidth * (index + 1)) + (Distance * index))) + NumberOfDots * 11
        ' A dot jumps 10 pixels per tick and snaps to its target once another jump would
        ' overshoot; then the next dot moves.
        If dotLocations(index) + 10 > dotLocation Then
            dotLocations(index) = dotLocation
            index += 1
        Else
            dotLocations(index) += 10
        End If

        Using borderPen As New Pen(DotOutlineColor)
            Using brush As New SolidBrush(DotFillColor)
                For i = 0 To NumberOfDots - 1
                    canvasGraphics.FillEllipse(brush, dotLocations(i), CInt((canvasHeight - DotWidth) / 2), DotWidth, DotWidth)
                    canvasGraphics.DrawEllipse(borderPen, dotLocations(i), CInt((canvasHeight - DotWidth) / 2), DotWidth, DotWidth)
                    ' Every dot creeps 0.4 pixels per tick, settled or not.
                    dotLocations(i) += 0.4D
                Next
            End Using
        End Using

        container.Invalidate()
    End Sub

    Private Sub ResetProgressDots()
        stage = 1
        For i = 0 To NumberOfDots - 1
            ' Dots start just left of x = 0 and 11 pixels apart (-6, -17, -28 and so on), so each
            ' one slides in from off-canvas.
            dotLocations(i) = -(DotWidth * (i + 1)) - (Distance * i)
        Next
    End Sub

    Private Sub progressTimer_Tick(sender As Object, e As EventArgs) Handles progressTimer.Tick
        AnimateProgress()
    End Sub

    Private Sub ReleaseCanvas(sender As Object, e As EventArgs)
        ' Runs when the PictureBox is disposed. Disposing the timer stops further ticks from
        ' drawing into the disposed Graphics and Bitmap.
        progressTimer.Dispose()
        canvasGraphics.Dispose()
        canvas.Dispose()
    End Sub

End Class
