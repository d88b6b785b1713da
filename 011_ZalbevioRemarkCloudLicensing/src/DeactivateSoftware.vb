Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports Zalbevio.Remark.Security.Manager

Imports System.ComponentModel
Imports System.Net.Http
Imports System.Text.RegularExpressions

Public Class DeactivateSoftware
    ''' <summary>
    ''' Reference to the owner - so the data store file can be updated after deactivation
    ''' </summary>
    Private _owner As SoftwareAuthentication
    ''' <summary>
    ''' Sends the deactivation request in the background
    ''' </summary>
    Private WithEvents oAsyncRequestWorker As BackgroundWorker
    Private _IsDeactivating As Boolean
    ''' <summary>
    ''' Tracks whether the user is attempting to drag the form
    ''' </summary>
    Private _IsDragging As Boolean = False
    ''' <summary>
    ''' Stores the current position of the cursor when the user clicks down (to assist dragging if necessary)
    ''' </summary>
    Private _DragCursorPosition As Point
    ''' <summary>
    ''' Stores the current position of the form when the user clicks down (to assist dragging if necessary)
    ''' </summary>
    Private _DragFormLocation As Point
    Private _IsLicenseChanged As Boolean

    Public Property ManualActivationToken As String = String.Empty
    Public ReadOnly Property IsLicenseChanged As Boolean
        Get
            Return _IsLicenseChanged
        End Get
    End Property

    Private Sub DeactivateSoftware_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Fonts are replaced only when the UI font is not a Segoe UI family, with the base
            ' size at least 9 points.
            If uiFont IsNot Nothing AndAlso Not uiFont.Name.StartsWith("Segoe UI") Then
                Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9))
                lblTitle.Font = New Font(uiFont.Name, 15.75!)
                lblSubTitle.Font = New Font(uiFont.Name, 15.75!)
                lblSerial.Font = New Font(uiFont.Name, 8.0!)
                lblAuthCode.Font = lblSerial.Font
                lblSystem.Font = lblSerial.Font

                ' The form is re-centred because the font change can alter its size.
                CenterToScreen()
            End If

            'Set the license details
            lblSerial.Text = sourceRequester.SerialNumber
            ' A code of exactly 32 characters is split into eight blocks of four joined by
            ' hyphens, e.g. 32 characters become 39 with seven hyphens. Any other length fails the
            ' anchored pattern and is shown unchanged.
            lblAuthCode.Text = Regex.Replace(sourceRequester.AuthenticationCode, "^(....)(....)(....)(....)(....)(....)(....)(....)$", "$1-$2-$3-$4-$5-$6-$7-$8")
            lblSystem.Text = sourceRequester.SystemName

            'Move the progress bar into the footer so it takes up less space.
            Dim footer = tlpFooter
            MoveControlIntoTableLayoutCell(footer, pgbMain, New TableLayoutPanelCellPosition(0, 0))
            tlpFooter = footer

            'Ensure the Contact Support link is a friendly colour and setup context menu
            Dim link = lnkSupport
            Windows.Dialog.Links.SetLinkLabel(link, My.Resources.ContactSupportLinkLabel, My.Resources.ContactSupportLink)
            lnkSupport = link
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The theme is applied even when loading the licence details fails.
            ApplyTheme(Me, lblHeader, lblTitle, lblSubTitle, New List(Of Label) From {lblSerial, lblAuthCode, lblSystem})
        End Try
    End Sub

    Public Sub New(ByRef owner As SoftwareAuthentication)
        Try
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            _owner = owner

            ' The designer text holds a {0} placeholder that takes the product name. Any other
            ' brace in the text makes Format throw.
            lblMessage.Text = String.Format(lblMessage.Text, sourceRequester.ProductName)
            chkAgree.Text = String.Format(chkAgree.Text, sourceRequester.ProductName)
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Allows the user to drag the form (sort of)
    ''' </summary>
    ''' <param name="sender">Event trigger - not used</param>
    ''' <param name="e">Event parameter - not used</param>
    Private Sub lblHeader_MouseDown(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseDown
        Try
            _IsDragging = True

            ' Screen coordinates are stored because label-relative coordinates shift as the form
            ' moves.
            _DragCursorPosition = Cursor.Position
            _DragFormLocation = Me.Location
        Catch ex As Exception
            'Don't need to do anything here
        End Try
    End Sub
    ''' <summary>
    ''' Allows the user to drag the form (sort of)
    ''' </summary>
    ''' <param name="sender">Event trigger - not used</param>
    ''' <param name="e">Event parameter - not used</param>
    Private Sub lblHeader_MouseMove(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseMove
        Try
            If _IsDragging Then
                ' If the cursor went down at (100,100) with the form at (50,50), moving to
                ' (130,110) gives a difference of (30,10) and places the form at (80,60).
                Dim locationDifference As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
                Me.Location = Point.Add(_DragFormLocation, New Size(locationDifference))
            End If
        Catch ex As Exception
            'Don't need to do anything here
        End Try
    End Sub
    ''' <summary>
    ''' Stops the user dragging the form
    ''' </summary>
    ''' <param name="sender">Event trigger - not used</param>
    ''' <param name="e">Event parameter - not used</param>
    Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
        ' The label captures the mouse while the button is held, so MouseUp arrives here even if
        ' the pointer leaves the header.
        _IsDragging = False
    End Sub
    ''' <summary>
    ''' When the form is painted, ensure that it looks 3D
    ''' </summary>
    ''' <param name="sender">Event trigger - not used</param>
    ''' <param name="e">Event parameter - not used</param>
    Private Sub DeactivateSoftware_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        DrawFormBorder(e, lblHeader, Me)
    End Sub
    ''' <summary>
    ''' Removes the border offset from the close button
    ''' </summary>
    ''' <param name="sender">Event trigger - not used</param>
    ''' <param name="e">Event parameter - not used</param>
    Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
        HideThickButtonBorder(cmdClose, e)
    End Sub
    ''' <summary>
    ''' Removes the border offset from the deactivate button and draws its text in grey when disabled
    ''' </summary>
    ''' <param name="sender">Event trigger - not used</param>
    ''' <param name="e">Event parameter - not used</param>
    Private Sub cmdDeactivate_Paint(sender As Object, e As PaintEventArgs) Handles cmdDeactivate.Paint
        Try
            ' The button text is captured on first paint because the disabled branch blanks Text.
            ' Without this the original caption would be lost after the first disabled paint.
            Static strDeactivationText As String = cmdDeactivate.Text
            Static oCentreAlign As New StringFormat With {
                    .Alignment = StringAlignment.Center,
                    .LineAlignment = StringAlignment.Center
                }

            HideThickButtonBorder(cmdDeactivate, e)

            If cmdDeactivate.Enabled Then
                cmdDeactivate.Text = strDeactivationText
            Else
                ' Text is emptied so the standard disabled caption is not drawn under the grey
                ' text drawn here. "&" is stripped because DrawString would print the mnemonic
                ' marker literally.
                cmdDeactivate.Text = String.Empty
                Using oBrush As SolidBrush = New SolidBrush(Color.Gray)
                    e.Graphics.DrawString(strDeactivationText.Replace("&", String.Empty), cmdDeactivate.Font, oBrush, cmdDeactivate.ClientRectangle, oCentreAlign)
                End Using
            End If
        Catch ex As Exception
            'Don't need to do anything here
        End Try
    End Sub

    Private Sub chkAgree_CheckedChanged(sender As Object, e As EventArgs) Handles chkAgree.CheckedChanged
        Try
            If chkAgree.Checked Then
                ' Deactivate stays disabled until the user ticks the agreement.
                cmdDeactivate.Enabled = True

                cmdDeactivate.FlatAppearance.BorderColor = Color.FromArgb(156, 0, 6)
                cmdDeactivate.BackColor = Color.FromArgb(255, 199, 206)
                cmdDeactivate.ForeColor = Color.FromArgb(156, 0, 6)
            Else
                cmdDeactivate.Enabled = False

                cmdDeactivate.FlatAppearance.BorderColor = Color.DarkGray
                cmdDeactivate.BackColor = Color.LightGray
                cmdDeactivate.ForeColor = Color.Gray
            End If
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        ' The confirmation is shown only when the screenshot succeeded.
        If TakeScreenShot(Me, lblSystem) Then
            ShowMessage(Me, My.Resources.ActivationScreenshotSuccess, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub cmdDeactivate_Click(sender As Object, e As EventArgs) Handles cmdDeactivate.Click
        Try
            If _owner Is Nothing OrElse String.IsNullOrWhiteSpace(_owner.ActivationID) Then
                ShowMessage(Me, My.Resources.MissingLicenseOrProduct, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Me.Cursor = Cursors.WaitCursor

                ' The worker is created once and reused on retry. Assigning the WithEvents field
                ' attaches the DoWork and RunWorkerCompleted handlers.
                If oAsyncRequestWorker Is Nothing Then
                    oAsyncRequestWorker = New BackgroundWorker
                End If
                ' RunWorkerAsync throws if the worker is still busy. The flag and controls change
                ' only after it starts, and the catch restores the cursor.
                oAsyncRequestWorker.RunWorkerAsync(_owner.ActivationID)
                _IsDeactivating = True

                lnkSupport.Hide()
                pgbMain.Show()

                cmdDeactivate.Enabled = False
                cmdClose.Enabled = False
            End If
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub oAsyncRequestWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles oAsyncRequestWorker.DoWork
        Try
            If e.Argument IsNot Nothing Then
                Dim strActivationID As String = CStr(e.Argument)
                Dim oResponse As HttpResponseMessage

                Using oClient As New HttpClient
                    InitializeWebClient(oClient)
                    ' The activation ID is encrypted with the API public key before it is sent.
                    Dim oActivationID As New APIStringItem(oRSA.Encrypt(strActivationID, My.Settings.ApiPublicKey))
                    oResponse = MakeWebRequest(oClient, WebRequestType.Create, "RequestDeactivation", oActivationID)
                End Using

                'Return True or False indicating whether the license could be deactivated
                e.Result = oResponse.IsSuccessStatusCode
            Else
                e.Result = False
            End If
        Catch ex As Exception
            ' The exception is returned as the result rather than rethrown. If DoWork threw,
            ' reading e.Result in RunWorkerCompleted would throw instead of showing the message.
            e.Result = ex
        End Try
    End Sub

    Private Sub oAsyncRequestWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles oAsyncRequestWorker.RunWorkerCompleted
        Try
            _IsDeactivating = False

            ' Only a Boolean True counts as success. A False result or a null argument falls
            ' through to the generic failure message.
            If e.Result IsNot Nothing Then
                Select Case True
                    Case TypeOf e.Result Is Boolean AndAlso CBool(e.Result)
                        _owner.ResetActivationFile()
                        ' Setting DialogResult closes the modal dialog. Abort rather than OK lets
                        ' the caller tell a release apart from the Close button, which returns OK.
                        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                    Case TypeOf e.Result Is Exception
                        ShowMessage(Me, DirectCast(e.Result, Exception).Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case Else
                        ShowMessage(Me, My.Resources.TransferLicenseFailedMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
            End If
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'If the activation was changed or reset, then don't update controls
            If Me.DialogResult <> System.Windows.Forms.DialogResult.Abort Then
                cmdDeactivate.Enabled = True
                cmdClose.Enabled = True

                pgbMain.Hide()
                lnkSupport.Show()

                Me.Cursor = Cursors.Default
            End If
        End Try
    End Sub
End Class
