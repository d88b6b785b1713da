' A borderless dialog that walks the user through manual activation. The constructor fills the
' product name into two message labels. Load swaps fonts when needed, wires three link labels and
' then applies the theme. Link clicks hand off work: the owner builds the request token, the
' activation URL is copied to the clipboard after a Yes answer, or a screenshot is taken. Dragging
' the header label moves the window, using state shared by its mouse-down, mouse-move and mouse-up
' handlers.
Imports Zalbevio.Windows.Dialog

Public Class ManualActivation

    Private _owner As SoftwareAuthentication
    ''' <summary>
    ''' Drag state: the cursor and form positions are captured at mouse-down, so every move measures
    ''' from the drag start rather than from the previous move.
    ''' </summary>
    Private _IsDragging As Boolean = False
    Private _DragCursorPosition As Point
    Private _DragFormLocation As Point
    Private _ManualActivationToken As String = String.Empty

    Public Property ManualActivationToken() As String
        Get
            Return _ManualActivationToken
        End Get
        Set(value As String)
            _ManualActivationToken = value
        End Set
    End Property

    Private Sub ResponseActivations_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' Fonts are replaced only when a UI font exists and is not Segoe UI. The body size is
            ' floored at 9 points, so 8 becomes 9 and 10 stays 10. The form is recentered after
            ' the swap.
            If uiFont IsNot Nothing AndAlso (uiFont.Name.StartsWith("Segoe UI") = False) Then
                Me.Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9.0F))
                lblTitle.Font = New Font(uiFont.Name, 15.75F)
                lblSubTitle.Font = New Font(uiFont.Name, 15.75F)
                Me.CenterToScreen()
            End If

            Links.SetLinkLabel(Me.lnkSaveToken, My.Resources.SaveActivationRequestFileLinkLabel, My.Resources.SaveActivationRequestFileLink)
            Links.SetLinkLabel(Me.lblActivateURL, My.Resources.ManualActivationLinkLabel, My.Settings.ActivationsURL)
            Links.SetLinkLabel(Me.lnkSupport, My.Resources.CopyInstructionsLinkLabel, My.Resources.CopyInstructionsLink)

        Catch ex As Exception

            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            ' Runs in Finally so the theme is applied even when link setup throws.
            Themes.ApplyTheme(Me, lblHeader, lblTitle, lblSubTitle)

        End Try
    End Sub

    Public Sub New(ByRef owner As SoftwareAuthentication)
        MyBase.New()

        Try

            Me.InitializeComponent()
            _owner = owner
            ' The designer text holds a format placeholder, which is filled once here when the
            ' form is built.
            Me.lblMessage.Text = String.Format(Me.lblMessage.Text, sourceRequester.ProductName)
            Me.lblRunApp.Text = String.Format(Me.lblRunApp.Text, sourceRequester.ProductName)

        Catch ex As Exception
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub lnkSaveToken_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSaveToken.LinkClicked

        Try

            ' The owner builds the request token; any failure surfaces as a message instead of
            ' escaping the click handler.
            Call _owner.GetManualActivationRequestToken()

        Catch ex As Exception
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub lblHeader_MouseDown(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseDown
        Try
            _IsDragging = True
            _DragCursorPosition = Cursor.Position
            _DragFormLocation = MyBase.Location
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
    Private Sub lblHeader_MouseMove(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseMove
        Try
            If _IsDragging Then
                ' Example: the drag starts with the cursor at (100,50) and the form at (300,200).
                ' When the cursor reaches (120,45), the difference is (20,-5), so the form moves
                ' to (320,195).
                Dim _DiffCursorPosition As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
                MyBase.Location = Point.Add(_DragFormLocation, New Size(_DiffCursorPosition))
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
    Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
        ' Without this reset, later mouse moves over the header would keep moving the form.
        _IsDragging = False
    End Sub

    Private Sub ResponseActivations_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' The border is redrawn on every paint because the form has no standard frame.
        Utilities.DrawFormBorder(e, Me.lblHeader, Me)
    End Sub
    Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
        Utilities.HideThickButtonBorder(Me.cmdClose, e)
    End Sub

    Private Sub lblActivateURL_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblActivateURL.LinkClicked

        Try

            ' The URL is copied only on a Yes answer. Any exception, including a clipboard
            ' failure, shows a fixed warning rather than the exception text.
            Dim messageResult As DialogResult = Utilities.ShowMessage(Me, My.Resources.MessageCopyURL, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If messageResult = DialogResult.Yes Then
                My.Computer.Clipboard.SetText(My.Settings.ActivationsURL)
            End If

        Catch ex As Exception

            Utilities.ShowMessage(Me, My.Resources.ClipboardCopyFailed, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

    Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked

        ' Only a successful screenshot is reported; a false result passes silently here.
        If Utilities.TakeScreenShot(Me) = True Then
            Utilities.ShowMessage(Me, My.Resources.ManualActivationScreenshotSuccess, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

End Class
