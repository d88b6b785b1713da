' A dialog where the user picks one of the systems that already hold an activation and asks the
' web API to deactivate it. The constructor fills the combo box with activation IDs as keys. The
' agree check box and the selection together enable the transfer button. Clicking it passes the
' selected ID to a BackgroundWorker that posts the request. The completion handler sets
' DialogResult to Retry on success, or otherwise restores the controls; _IsTransferring is set
' while the worker runs and blocks closing the form.
Imports System.ComponentModel
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models

Public Class TransferActivation
    Private _owner As SoftwareAuthentication
    Private WithEvents oAsyncRequestWorker As BackgroundWorker
    ''' <summary>
    ''' True from the moment the worker is started until RunWorkerCompleted runs; FormClosing
    ''' cancels every close attempt while it is set.
    ''' </summary>
    Private _IsTransferring As Boolean
    Private _IsDragging As Boolean = False
    ''' <summary>
    ''' Cursor position and form location are captured at mouse down, so each move offsets the form
    ''' by the cursor's total travel rather than by small steps.
    ''' </summary>
    Private _DragCursorPosition As Point
    Private _DragFormLocation As Point
    Public Property ManualActivationToken As String = String.Empty
    ''' <summary>
    ''' Set only when exactly one system is listed and stays 0 otherwise, which RefreshFormSize uses
    ''' to skip resizing.
    ''' </summary>
    Private Property OriginalLabelHeight As Integer
    Private Sub TransferActivation_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _IsTransferring Then
            e.Cancel = True
            Beep()
        End If
    End Sub
    Private Sub ResponseActivations_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Fonts are replaced only when uiFont exists and is not a Segoe UI face; the body font
            ' is kept at 9 points or more, so 8.25 becomes 9.
            If uiFont IsNot Nothing AndAlso Not uiFont.Name.StartsWith("Segoe UI") Then
                Me.Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9.0F))
                lblTitle.Font = New Font(uiFont.Name, 15.75F)
                lblSubTitle.Font = New Font(uiFont.Name, 15.75F)
                lblSerial.Font = New Font(uiFont.Name, 8.0F)
                lblAuthCode.Font = lblSerial.Font
                lblSystem.Font = lblSerial.Font
                Me.CenterToScreen()
            End If

            lblSerial.Text = sourceRequester.SerialNumber
            ' A code of exactly 32 characters is split into eight groups of four joined by
            ' hyphens; any other length fails the match and is shown unchanged.
            lblAuthCode.Text = Regex.Replace(sourceRequester.AuthenticationCode, "^(....)(....)(....)(....)(....)(....)(....)(....)$", "$1-$2-$3-$4-$5-$6-$7-$8")
            lblSystem.Text = System.IO.Path.Combine(sourceRequester.SystemDomain, sourceRequester.SystemName).ToUpper()

            'Move progress bar into the table
            MoveControlIntoTableLayoutCell(tlpFooter, pgbMain, New TableLayoutPanelCellPosition(0, 0))

            'Update the contact support link
            Zalbevio.Windows.Dialog.Links.SetLinkLabel(lnkSupport, My.Resources.ContactSupportLinkLabel, My.Resources.ContactSupportLink)
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs in Finally so the theme and size adjustment are applied even when the setup
            ' above throws.
            ApplyTheme(Me, lblHeader, lblTitle, lblSubTitle, New List(Of Label) From {lblSerial, lblAuthCode, lblSystem})
            ' Called last, after text and fonts are set, so the label height it measures is final.
            RefreshFormSize()
        End Try
    End Sub
    Public Sub New(ByRef owner As SoftwareAuthentication, oActivatedSystems As List(Of APISystem))
        Try
            InitializeComponent()

            _owner = owner
            ' The designer text is used as a format string, with the product name filling its
            ' placeholder.
            chkAgree.Text = String.Format(chkAgree.Text, sourceRequester.ProductName)
            Dim thisSystem As String = System.IO.Path.Combine(sourceRequester.SystemDomain, sourceRequester.SystemName)
            Dim itemName As String
            Dim metadata As String = String.Empty
            For Each oSystem As APISystem In oActivatedSystems
                itemName = System.IO.Path.Combine(oSystem.Domain, oSystem.Name)
                ' The entry whose domain and name match this machine, compared case-insensitively,
                ' gets OldSystemMetaData appended to its display text.
                metadata = If(thisSystem.Equals(itemName, StringComparison.InvariantCultureIgnoreCase), My.Resources.OldSystemMetaData, String.Empty)
                ' Key holds the ActivationID that cmdTransfer_Click sends; Value is the text shown
                ' through DisplayMember.
                cboSystems.Items.Add(New KeyValuePair(Of String, String)(oSystem.ActivationID, itemName & metadata))
            Next
            cboSystems.Sorted = True
            cboSystems.DisplayMember = "Value"

            'Update UI depending on the number of systems
            If cboSystems.Items.Count = 1 Then
                ' With a single system, that item is selected and a label replaces the combo box;
                ' selecting it raises SelectedIndexChanged, which copies its text into
                ' lblOldLicense.
                OriginalLabelHeight = lblOldLicense.Height
                cboSystems.SelectedIndex = 0
                cboSystems.Hide() 'only one item it's the item we're to transfer from
                lblOldLicense.Show()
            End If
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub cboSystems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSystems.SelectedIndexChanged
        Try
            ' Unchecking the box raises CheckedChanged, which already calls EnableTransfer, so a
            ' direct call is needed only when the box was unchecked and no event fires.
            Dim isChecked As Boolean = chkAgree.Checked
            lblOldLicense.Text = cboSystems.Text
            chkAgree.Checked = False
            If Not isChecked Then EnableTransfer()
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub chkAgree_CheckedChanged(sender As Object, e As EventArgs) Handles chkAgree.CheckedChanged
        EnableTransfer()
    End Sub
    Private Sub EnableTransfer()
        Try
            ' Transfer needs both agreement and a selection, and the check box itself stays
            ' disabled until something is selected.
            Dim enable As Boolean = chkAgree.Checked AndAlso cboSystems.SelectedItem IsNot Nothing
            chkAgree.Enabled = (cboSystems.SelectedItem IsNot Nothing)
            cmdTransfer.Enabled = enable
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub cmdTransfer_Click(sender As Object, e As EventArgs) Handles cmdTransfer.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim activationID As String = CType(cboSystems.SelectedItem, KeyValuePair(Of String, String)).Key
            ' The worker is created on the first click and reused; assigning the WithEvents field
            ' attaches the DoWork and RunWorkerCompleted handlers.
            If oAsyncRequestWorker Is Nothing Then oAsyncRequestWorker = New BackgroundWorker
            oAsyncRequestWorker.RunWorkerAsync(activationID)

            ' These lines run after RunWorkerAsync, so if starting the worker throws, the catch
            ' only has to reset the cursor.
            _IsTransferring = True
            lnkSupport.Hide()
            pgbMain.Show()
            cmdTransfer.Enabled = False
            cmdClose.Enabled = False
            cboSystems.Enabled = False
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub oAsyncRequestWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles oAsyncRequestWorker.DoWork
        Try
            ' The result is True for a success status, False for a missing argument or a failed
            ' status, or the caught exception, and the completion handler tells these apart.
            If e.Argument IsNot Nothing Then
                Dim activationID As String = CStr(e.Argument)
                Dim response As HttpResponseMessage

                Using oHttp As HttpClient = New HttpClient
                    InitializeWebClient(oHttp)
                    ' The ID goes through oRSA.Encrypt with the ApiPublicKey setting, is wrapped
                    ' in an APIStringItem and sent as a RequestDeactivation call.
                    Dim oItem As New APIStringItem(oRSA.Encrypt(activationID, My.Settings.ApiPublicKey))
                    response = MakeWebRequest(oHttp, WebRequestType.Create, "RequestDeactivation", oItem)
                End Using

                ' The response is read after the client is disposed, and only its status code is
                ' used.
                e.Result = response.IsSuccessStatusCode
            Else
                e.Result = False
            End If
        Catch ex As Exception
            e.Result = ex
        End Try
    End Sub
    Private Sub oAsyncRequestWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles oAsyncRequestWorker.RunWorkerCompleted
        Try
            ' Cleared first so the form can close whichever branch follows.
            _IsTransferring = False
            If e.Result IsNot Nothing Then
                Select Case True
                    Case TypeOf e.Result Is Boolean AndAlso CBool(e.Result)
                        ' Setting DialogResult closes a form shown with ShowDialog and tells the
                        ' caller the transfer succeeded.
                        Me.DialogResult = DialogResult.Retry
                    Case TypeOf e.Result Is Exception
                        ShowMessage(Me, CType(e.Result, Exception).Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Reached for a False result, meaning a failed status or no activation ID.
                    Case Else
                        ShowMessage(Me, My.Resources.TransferLicenseFailedMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
            End If
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Controls are restored only when the transfer did not succeed, and the combo box is
            ' re-enabled only when there is more than one system to choose.
            If Me.DialogResult <> DialogResult.Retry Then
                cmdTransfer.Enabled = True
                cmdClose.Enabled = True
                cboSystems.Enabled = (cboSystems.Items.Count > 1)
                pgbMain.Hide()
                lnkSupport.Show()
                Me.Cursor = Cursors.Default
            End If
        End Try
    End Sub
    Private Sub lblHeader_MouseDown(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseDown
        Try
            _IsDragging = True
            _DragCursorPosition = Cursor.Position
            _DragFormLocation = Me.Location
        Catch ex As Exception

        End Try
    End Sub
    Private Sub lblHeader_MouseMove(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseMove
        Try
            If _IsDragging Then
                ' With the mouse pressed at (100,100) and the form at (50,50), moving the cursor
                ' to (130,110) gives an offset of (30,10), so the form moves to (80,60).
                Dim p As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
                Me.Location = Point.Add(_DragFormLocation, New Size(p))
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
        _IsDragging = False
    End Sub
    Private Sub ResponseActivations_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        DrawFormBorder(e, lblHeader, Me)
    End Sub
    Private Sub cmdClose_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles cmdClose.Paint
        HideThickButtonBorder(cmdClose, e)
    End Sub
    Private Sub cmdTransfer_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles cmdTransfer.Paint
        HideThickButtonBorder(cmdTransfer, e)
        ' The transfer button also has its text drawn by RenderButtonText, unlike the close
        ' button.
        RenderButtonText(cmdTransfer, e)
    End Sub
    Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        ' The information message appears only when TakeScreenShot returns True.
        If TakeScreenShot(Me, lblSystem) Then ShowMessage(Me, My.Resources.ActivationScreenshotSuccess, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Sub RefreshFormSize()
        ' Resizes only in the single-system layout. If lblOldLicense grew from 15 to 30 pixels
        ' after its text and fonts were set, the form grows by 15; it never shrinks, and it is
        ' centered again.
        If cboSystems.Items.Count <= 1 AndAlso OriginalLabelHeight > 0 Then
            Dim heightDifference As Integer = lblOldLicense.Height - OriginalLabelHeight
            If heightDifference > 0 Then
                Me.Height += heightDifference
            End If
            Me.CenterToScreen()
        End If
    End Sub
End Class
