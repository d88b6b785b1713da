' Walks the user through manual activation and keeps the SoftwareAuthentication it was given so
' that saving the request token is done there. The constructor puts the product name into two
' labels, and Load sets fonts and link labels and then always applies the theme. The drag fields
' are set on MouseDown on the header, read on MouseMove and cleared on MouseUp, so the form moves
' only while the button is held.
Imports System.Drawing.Drawing2D
Imports System.Windows
Imports Zalbevio.Remark.Cloud.Common

Public Class ManualActivation
    Inherits AeroForm
    Dim _owner As SoftwareAuthentication
    Private _IsDragging As Boolean = False
    Private _DragCursorPosition As Point
    Private _DragFormLocation As Point
    Property ManualActivationToken As String = String.Empty
    Public Sub New(ByRef owner As SoftwareAuthentication)
        Try
            InitializeComponent()
            _owner = owner
            ' The designer text works as a format string, and the product name fills its {0}. A
            ' higher placeholder index throws FormatException, which the Catch below shows.
            lblMessage.Text = String.Format(lblMessage.Text, Cloud.sourceRequester.ProductName)
            lblRunApp.Text = String.Format(lblRunApp.Text, Cloud.sourceRequester.ProductName)

        Catch ex As Exception
            ' The error is shown instead of rethrown, so the form still opens, perhaps with
            ' unformatted labels.
            Dim result = Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ResponseActivations_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            'Add in our system font if necessary
            If Cloud.uiFont IsNot Nothing Then
                ' If the font name starts with "Mongolian", the whole block is skipped, including
                ' the recentering.
                If Not Cloud.uiFont.Name.StartsWith("Mongolian") Then
                    ' The body font is at least 9pt: an 8pt uiFont gives 9pt, and 11pt stays 11pt.
                    Me.Font = New Font(Cloud.uiFont.Name, System.Math.Max(Cloud.uiFont.Size, 9.0F))
                    Me.lblTitle.Font = New Font(Cloud.uiFont.Name, 15.75F)
                    Me.lblSubTitle.Font = New Font(Cloud.uiFont.Name, 15.75F)

                    Me.CenterToScreen()
                End If
            End If
            Methods.SetLinkLabel(Me.lnkSaveToken, My.Resources.SaveActivationRequestFileLinkLabel, My.Resources.SaveActivationRequestFileLink)
            Methods.SetLinkLabel(Me.lblActivateURL, My.Resources.ManualActivationLinkLabel, My.Settings.ActivationsURL)
            Methods.SetLinkLabel(Me.lnkSupport, My.Resources.CopyInstructionsLinkLabel, My.Resources.CopyInstructionsLink)

        Catch ex As Exception
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Finally applies the theme even when font or link setup throws.
            Themes.ApplyTheme(Me, lblHeader, lblTitle, lblSubTitle)
        End Try

    End Sub

    Private Sub lnkSaveToken_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSaveToken.LinkClicked
        Try
            ' The owner builds and saves the token, and this form only passes the click on.
            _owner.GetManualActivationRequestToken()
        Catch ex As Exception
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Form Dragging"
    Private Sub lblHeader_MouseDown(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseDown
        Try
            ' Initiate form dragging
            _IsDragging = True
            ' The start cursor and form positions are both stored, so each move is measured from
            ' the press point and errors do not add up.
            _DragCursorPosition = Cursor.Position
            _DragFormLocation = Me.Location
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lblHeader_MouseMove(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseMove
        Try
            If _IsDragging Then
                ' Process dragging
                Dim Delta As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
                ' Pressing at (500,300) with the form at (100,100) and then moving to (520,310)
                ' gives a Delta of (20,10), which puts the form at (120,110).
                Me.Location = Point.Add(_DragFormLocation, New Size(Delta))
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
        ' Terminate form dragging
        _IsDragging = False
    End Sub
#End Region
    Private Sub ResponseActivations_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Utilities.DrawFormBorder(e, lblHeader, Me)
    End Sub

    Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
        Utilities.HideThickButtonBorder(cmdClose, e)
    End Sub

    Private Sub lblActivateURL_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblActivateURL.LinkClicked
        Try
            Dim Result = Utilities.ShowMessage(Me, My.Resources.MessageCopyURL, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' Only Yes copies, and a clipboard failure shows a warning instead.
            If Result = DialogResult.Yes Then My.Computer.Clipboard.SetText(My.Settings.ActivationsURL)
        Catch ex As Exception
            Dim Result = Utilities.ShowMessage(Me, My.Resources.ClipboardCopyFailed, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        ' A message appears only when the screenshot succeeds, and a failure shows nothing here.
        If Utilities.TakeScreenShot(Me) Then Dim Result = Utilities.ShowMessage(Me, My.Resources.ManualActivationScreenshotSuccess, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
