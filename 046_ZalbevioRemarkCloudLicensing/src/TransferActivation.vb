' Implements a borderless WinForms dialog that moves an existing license activation onto the
' current system. The constructor fills a combo box with the caller's activated systems, keyed by
' ActivationID. The Load handler applies fonts, details and theme. The user must pick a system and
' tick the agreement box before Transfer is enabled. Transfer posts the chosen ID from a
' BackgroundWorker. The completion handler either sets DialogResult.Retry on success or re-enables
' the controls. While a request is running, _IsTransferring blocks closing, and dragging the
' header label moves the window.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Windows
Imports Zalbevio.Remark.Cloud.Common.Methods
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports Newtonsoft.Json

Public Class TransferActivation
    Private _owner As SoftwareAuthentication
    Private WithEvents oAsyncRequestWorker As BackgroundWorker
    Private _IsTransferring As Boolean
    Private _IsDragging As Boolean = False
    Private _DragCursorPosition As Point
    Private _DragFormLocation As Point

    ''' <summary>
    ''' Each item is a KeyValuePair of ActivationID and "domain\name". If that path equals the
    ''' current system's path, ignoring case, My.Resources.OldSystemMetaData is appended to the
    ''' displayed text. Any exception is shown in a message box, so the dialog can still open partly
    ''' filled.
    ''' </summary>
    Public Sub New(ByRef owner As SoftwareAuthentication, ByVal oActivatedSystems As List(Of APISystem))
        Try
            ' This call is required by the designer.
            InitializeComponent()

            ' Set a variable that holds the parent form reference.
            _owner = owner

            chkAgree.Text = String.Format(chkAgree.Text, sourceRequester.ProductName)

            Dim newSystemName As String = Path.Combine(sourceRequester.SystemDomain, sourceRequester.SystemName)
            Dim prevSystemName As String
            Dim metaData As String = String.Empty
            For Each oSystem As APISystem In oActivatedSystems
                prevSystemName = Path.Combine(oSystem.Domain, oSystem.Name)
                metaData = If(newSystemName.Equals(prevSystemName, StringComparison.InvariantCultureIgnoreCase), My.Resources.OldSystemMetaData, String.Empty)
                cboSystems.Items.Add(New KeyValuePair(Of String, String)(oSystem.ActivationID, prevSystemName & metaData))
            Next
            cboSystems.Sorted = True
            cboSystems.DisplayMember = "Value"

            ' With one system the combo box is replaced by lblOldLicense. The label height is
            ' stored before SelectedIndex is set, because that fires
            ' cboSystems_SelectedIndexChanged, which writes the label text and may change its
            ' height. RefreshFormSize compares against this stored height.
            If cboSystems.Items.Count = 1 Then
                OriginalLabelHeight = lblOldLicense.Height
                cboSystems.SelectedIndex = 0
                cboSystems.Hide()
                lblOldLicense.Show()
            End If
        Catch ex As Exception
            Dim dr As DialogResult = ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Property ManualActivationToken As String = String.Empty

#Region "Properties"
    Private Property OriginalLabelHeight As Integer

#End Region

    Private Sub TransferActivation_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _IsTransferring Then
            e.Cancel = True
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Fonts are replaced only when uiFont is set and its name does not start with "Cambria". The
    ''' body font is kept at least 9 points, and the form is recentred after the size changes.
    ''' </summary>
    Private Sub ResponseActivations_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If uiFont IsNot Nothing Then
                If Not uiFont.Name.StartsWith("Cambria") Then
                    Me.Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9))
                    lblTitle.Font = New Font(uiFont.Name, 15.75)
                    lblSubTitle.Font = New Font(uiFont.Name, 15.75)
                    lblSerial.Font = New Font(uiFont.Name, 8)
                    lblAuthCode.Font = lblSerial.Font
                    lblSystem.Font = lblSerial.Font
                    Me.CenterToScreen()
                End If
            End If

            lblSerial.Text = sourceRequester.SerialNumber
            ' Inserts a dash after every full group of four characters, for example "ABCDEFGHIJ"
            ' becomes "ABCD-EFGH-IJ".
            lblAuthCode.Text = Regex.Replace(sourceRequester.AuthenticationCode, ".{4}", "$0-")
            lblSystem.Text = Path.Combine(sourceRequester.SystemDomain, sourceRequester.SystemName).ToUpper

            MoveControlIntoTableLayoutCell(tlpFooter, pgbMain, New TableLayoutPanelCellPosition(0, 0))

            SetLinkLabel(lnkSupport, My.Resources.ContactSupportLinkLabel, My.Resources.ContactSupportLink)
        Catch ex As Exception
            Dim dr As DialogResult = ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ApplyTheme(Me, lblHeader, lblTitle, lblSubTitle, New List(Of Label) From {lblSerial, lblAuthCode, lblSystem})
            RefreshFormSize()
        End Try
    End Sub

    ''' <summary>
    ''' Every new selection clears the agreement. If the box was checked, unchecking raises
    ''' CheckedChanged, which calls EnableTransfer. If it was already unchecked no event fires, so
    ''' EnableTransfer is called directly.
    ''' </summary>
    Private Sub cboSystems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSystems.SelectedIndexChanged
        Try
            Dim bState As Boolean = chkAgree.Checked
            lblOldLicense.Text = cboSystems.Text
            chkAgree.Checked = False
            If Not bState Then
                EnableTransfer()
            End If
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub chkAgree_CheckedChanged(sender As Object, e As EventArgs) Handles chkAgree.CheckedChanged
        EnableTransfer()
    End Sub

    ''' <summary>
    ''' The agreement box is usable only once a system is selected, and Transfer needs both a
    ''' selection and the agreement.
    ''' </summary>
    Private Sub EnableTransfer()
        Try
            Dim bState As Boolean = (chkAgree.Checked AndAlso cboSystems.SelectedItem IsNot Nothing)
            chkAgree.Enabled = cboSystems.SelectedItem IsNot Nothing
            cmdTransfer.Enabled = bState
        Catch ex As Exception
            Dim dr As DialogResult = ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdTransfer_Click(sender As Object, e As EventArgs) Handles cmdTransfer.Click
        Try
            Cursor = Cursors.WaitCursor

            ' The worker is created once and reused. Assigning the WithEvents field attaches the
            ' DoWork and RunWorkerCompleted handlers.
            Dim systeid As String = DirectCast(cboSystems.SelectedItem, KeyValuePair(Of String, String)).Key

            If oAsyncRequestWorker Is Nothing Then
                oAsyncRequestWorker = New System.ComponentModel.BackgroundWorker()
            End If
            oAsyncRequestWorker.RunWorkerAsync(systeid)

            ' The flag can be set after RunWorkerAsync because RunWorkerCompleted is raised back
            ' on the UI thread, so it cannot run before this handler returns.
            _IsTransferring = True

            lnkSupport.Hide()
            pgbMain.Show()
            cmdTransfer.Enabled = False
            cmdClose.Enabled = False
            cboSystems.Enabled = False

        Catch ex As Exception
            Dim dr As DialogResult = ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs off the UI thread. e.Result is True or False from the HTTP status, False when no ID was
    ''' passed, or the caught Exception. RunWorkerCompleted branches on these three forms. The ID is
    ''' passed through Utilities.oRSA.Encrypt with My.Settings.ApiPublicKey before being posted.
    ''' </summary>
    Private Sub oAsyncRequestWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles oAsyncRequestWorker.DoWork
        Try
            If e.Argument IsNot Nothing Then
                Dim systedId As String = CType(e.Argument, String)

                Dim oHttpResponseMessage As System.Net.Http.HttpResponseMessage

                Using oClient As New System.Net.Http.HttpClient()
                    ' Initialize the web client:
                    InitializeWebClient(oClient)
                    Dim data As New APIStringItem(Utilities.oRSA.Encrypt(systedId, My.Settings.ApiPublicKey))
                    oHttpResponseMessage = MakeWebRequest(oClient, WebRequestType.Create, "/licenses/transfer", data)
                End Using
                e.Result = oHttpResponseMessage.IsSuccessStatusCode
            Else
                e.Result = False
            End If
        Catch ex As Exception
            e.Result = ex
        End Try
    End Sub

    Private Sub oAsyncRequestWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles oAsyncRequestWorker.RunWorkerCompleted
        Try
            ' Cleared first so that setting DialogResult below is not cancelled by the FormClosing
            ' handler.
            _IsTransferring = False

            If e.Result IsNot Nothing Then
                Select Case True
                    Case TypeOf (e.Result) Is Boolean AndAlso CBool(e.Result)
                        DialogResult = DialogResult.Retry
                    Case TypeOf (e.Result) Is Exception
                        Dim dr As DialogResult = ShowMessage(Me, CType(e.Result, Exception).Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case Else
                        Dim dr As DialogResult = ShowMessage(Me, My.Resources.TransferLicenseFailedMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
            End If
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' On success the controls stay disabled. The combo box is re-enabled only when it was
            ' visible, meaning more than one system.
            If DialogResult <> DialogResult.Retry Then
                cmdTransfer.Enabled = True
                cmdClose.Enabled = True
                cboSystems.Enabled = cboSystems.Items.Count > 1
                pgbMain.Hide()
                lnkSupport.Show()

                Cursor = Cursors.Default
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Cursor.Position and Location are both screen coordinates. Example: pressing at (100,100)
    ''' with the form at (50,50), then moving to (130,110), gives a difference of (30,10) and places
    ''' the form at (80,60).
    ''' </summary>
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
                Dim dif As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
                Me.Location = Point.Add(_DragFormLocation, New Size(dif))
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
        _IsDragging = False
    End Sub

    Private Sub ResponseActivations_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        DrawFormBorder(e, lblHeader, Me)
    End Sub

    Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
        HideThickButtonBorder(cmdClose, e)
    End Sub

    Private Sub cmdTransfer_Paint(sender As Object, e As PaintEventArgs) Handles cmdTransfer.Paint
        HideThickButtonBorder(cmdTransfer, e)
        RenderButtonText(cmdTransfer, e)
    End Sub

    Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        ' The success message is shown only when the screenshot helper returns True.
        If Utilities.TakeScreenShot(Me, lblSystem) Then
            Dim dr As DialogResult = ShowMessage(Me, My.Resources.ActivationScreenshotSuccess, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ' Correct the size of the window when we change something
    Private Sub RefreshFormSize()
        ' Hiding the cboSystems control will allow the lblOldLicense to grow

        If cboSystems.Items.Count <= 1 Then
            ' OriginalLabelHeight is nonzero only when the constructor took the single-system
            ' path. Example: a label grown from 20 to 45 pixels by its text adds 25 pixels to the
            ' form height.
            If OriginalLabelHeight > 0 Then
                Dim spaceDifference = lblOldLicense.Height - OriginalLabelHeight

                ' Only grow the form, never shrink;       
                If spaceDifference > 0 Then
                    Me.Height += spaceDifference
                End If

                Me.CenterToScreen()
            End If
        End If
    End Sub

End Class
