' Stand-in for DevComponents DotNetBar's SuperTooltip, SuperTooltipInfo and SuperTooltipEventArgs:
' a component that shows a plain header/body tip window beside a control the pointer rests on.
' LicenseKey accepts any text and checks nothing.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar

    ''' <summary>What a super tooltip shows.</summary>
    Public Class SuperTooltipInfo
        Public Property HeaderText As String = ""
        Public Property FooterText As String = ""
        Public Property BodyText As String = ""
        Public Property BodyImage As Image
        Public Property FooterImage As Image
        Public Property Color As eTooltipColor = eTooltipColor.Default

        Public Sub New()
        End Sub

        Public Sub New(ByVal headerText As String, ByVal footerText As String, ByVal bodyText As String, ByVal bodyImage As Image, ByVal footerImage As Image, ByVal color As eTooltipColor)
            Me.HeaderText = headerText
            Me.FooterText = footerText
            Me.BodyText = bodyText
            Me.BodyImage = bodyImage
            Me.FooterImage = footerImage
            Me.Color = color
        End Sub
    End Class

    ''' <summary>Raised before a tip shows: set Cancel to keep it hidden, or move Location (screen point).</summary>
    Public Class SuperTooltipEventArgs
        Inherits EventArgs

        Public Property Cancel As Boolean
        Public Property Location As Point
    End Class

    Public Class SuperTooltip
        Inherits Component

        Private ReadOnly m_Tips As New Dictionary(Of Control, SuperTooltipInfo)
        Private WithEvents m_Delay As New Timer() With {.Interval = 500}
        Private WithEvents m_Duration As New Timer()
        Private m_Window As Form
        Private m_Pending As Control

        Public Event BeforeTooltipDisplay As EventHandler(Of SuperTooltipEventArgs)

        ''' <summary>Any text is accepted; nothing is checked.</summary>
        Public Property LicenseKey As String = ""

        ''' <summary>Seconds a tip stays up; 0 keeps it until the pointer leaves.</summary>
        Public Property TooltipDuration As Integer = 20

        Public ReadOnly Property IsTooltipVisible As Boolean
            Get
                Return m_Window IsNot Nothing AndAlso m_Window.Visible
            End Get
        End Property

        ''' <summary>Gives a control its tip; Nothing takes it away.</summary>
        Public Sub SetSuperTooltip(ByVal control As Control, ByVal info As SuperTooltipInfo)
            If control Is Nothing Then Return
            If Not m_Tips.ContainsKey(control) Then
                AddHandler control.MouseEnter, AddressOf OnControlEnter
                AddHandler control.MouseLeave, AddressOf OnControlLeave
                AddHandler control.MouseDown, AddressOf OnControlLeave
            End If
            If info Is Nothing Then
                m_Tips.Remove(control)
                RemoveHandler control.MouseEnter, AddressOf OnControlEnter
                RemoveHandler control.MouseLeave, AddressOf OnControlLeave
                RemoveHandler control.MouseDown, AddressOf OnControlLeave
            Else
                m_Tips(control) = info
            End If
        End Sub

        ''' <summary>A tab item or bar item shows the tip's body as its plain tooltip.</summary>
        Public Sub SetSuperTooltip(ByVal item As System.ComponentModel.Component, ByVal info As SuperTooltipInfo)
            Dim text As String = If(info Is Nothing, "", info.BodyText)
            If TypeOf item Is TabItem Then CType(item, TabItem).Tooltip = text
            If TypeOf item Is BaseItem Then CType(item, BaseItem).Tooltip = text
        End Sub

        Public Sub HideTooltip()
            m_Delay.Stop()
            m_Duration.Stop()
            m_Pending = Nothing
            If m_Window IsNot Nothing Then
                m_Window.Dispose()
                m_Window = Nothing
            End If
        End Sub

        Private Sub OnControlEnter(ByVal sender As Object, ByVal e As EventArgs)
            m_Pending = CType(sender, Control)
            m_Delay.Stop()
            m_Delay.Start()
        End Sub

        Private Sub OnControlLeave(ByVal sender As Object, ByVal e As EventArgs)
            HideTooltip()
        End Sub

        Private Sub m_Delay_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Delay.Tick
            m_Delay.Stop()
            Dim c As Control = m_Pending
            If c Is Nothing OrElse Not m_Tips.ContainsKey(c) Then Return
            Dim args As New SuperTooltipEventArgs With {.Location = Cursor.Position + New Size(0, 20)}
            RaiseEvent BeforeTooltipDisplay(Me, args)
            If args.Cancel Then Return
            ShowTip(m_Tips(c), args.Location)
        End Sub

        Private Sub m_Duration_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Duration.Tick
            HideTooltip()
        End Sub

        Private Sub ShowTip(ByVal info As SuperTooltipInfo, ByVal location As Point)
            HideTooltip()
            ' The footer text is joined under the body in a single label. BodyImage, FooterImage
            ' and Color are never drawn, whereas DotNetBar's SuperTooltip shows the images and
            ' draws the footer in its own section in the chosen colour.
            Dim text As String = String.Join(vbCrLf & vbCrLf, New String() {info.BodyText, info.FooterText}.Where(Function(s) Not String.IsNullOrEmpty(s)))
            Dim win As New Form With {.FormBorderStyle = FormBorderStyle.FixedSingle, .ControlBox = False, .ShowInTaskbar = False, .TopMost = True,
                .StartPosition = FormStartPosition.Manual, .BackColor = SystemColors.Info,
                .Location = location}
            Dim layout As New FlowLayoutPanel With {.Location = New Point(6, 6), .FlowDirection = FlowDirection.TopDown, .AutoSize = True, .WrapContents = False}
            If Not String.IsNullOrEmpty(info.HeaderText) Then layout.Controls.Add(New Label With {.Text = info.HeaderText, .AutoSize = True, .Font = New Font(win.Font, FontStyle.Bold)})
            If text.Length > 0 Then layout.Controls.Add(New Label With {.Text = text, .AutoSize = True, .MaximumSize = New Size(300, 0)})
            win.Controls.Add(layout)
            win.ClientSize = layout.GetPreferredSize(Size.Empty) + New Size(12, 12)
            m_Window = win
            win.Show()
            If TooltipDuration > 0 Then
                m_Duration.Interval = TooltipDuration * 1000
                m_Duration.Start()
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                HideTooltip()
                m_Delay.Dispose()
                m_Duration.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
