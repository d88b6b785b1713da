' Shows why a license activation attempt failed and offers ways to recover. The constructor
' chooses the subtitle and message from the error code, and decides whether the manual activation
' links are visible. It logs every code except Undefined, then stacks the links under the resized
' message. Load fills the serial, auth code and system labels from Cloud.sourceRequester and
' applies the theme. Link handlers open file, token, transfer and credential dialogs. Those that
' succeed set DialogResult to Retry, after which the caller can read ManualActivationToken and
' IsLicenseChanged.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Zalbevio.Remark.Security.HardwareKey
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports Zalbevio.Remark.Security.Manager
Imports Zalbevio.Remark.Crypto
Imports Zalbevio.Windows.Dialog

Public Class ResponseActivations

    ''' <summary>
    ''' Owner handed on to the ManualActivation and TransferActivation dialogs; it is not read
    ''' anywhere else in this class.
    ''' </summary>
    Private _owner As SoftwareAuthentication

    ''' <summary>
    ''' List from the constructor that drives the transfer option; it may be Nothing, which
    ''' RequestLicenseTransfer guards against.
    ''' </summary>
    Private _ActivatedSystems As List(Of APISystem)

    ''' <summary>
    ''' Drag state shared by the three header mouse handlers: MouseDown sets it, MouseMove reads it
    ''' and MouseUp clears it.
    ''' </summary>
    Private _IsDragging As Boolean = False
    Private _DragCursorPosition As Point
    Private _DragFormLocation As Point

    Private Sub ResponseActivations_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try

            ' Fonts are replaced only when a UI font is configured and is not in the Segoe UI
            ' family. The form font never drops below 9 points, and the form is re-centered once
            ' the fonts have changed.
            If Cloud.uiFont IsNot Nothing AndAlso Not Cloud.uiFont.Name.StartsWith("Segoe UI") Then
                Me.Font = New Font(Cloud.uiFont.Name, Math.Max(Cloud.uiFont.Size, 9))
                lblTitle.Font = New Font(Cloud.uiFont.Name, 15.75)
                lblSubTitle.Font = New Font(Cloud.uiFont.Name, 15.75)
                lblSerial.Font = New Font(Cloud.uiFont.Name, 8)
                lblAuthCode.Font = lblSerial.Font
                lblSystem.Font = lblSerial.Font
                Me.CenterToScreen()
            End If

            'assign temporary source requester until caller syncs
            lblSerial.Text = Cloud.sourceRequester.SerialNumber
            ' Eight groups of exactly four characters, so only a 32-character code matches; it
            ' becomes eight blocks joined by seven dashes (39 characters). Any other length fails
            ' to match and is shown unchanged.
            lblAuthCode.Text = Regex.Replace(Cloud.sourceRequester.AuthenticationCode, "^(....)(....)(....)(....)(....)(....)(....)(....)$",
                                             "$1-$2-$3-$4-$5-$6-$7-$8")
            lblSystem.Text = Cloud.sourceRequester.SystemName
            ' All three links copy lnkTransfer's font in bold at the same size, because the
            ' increment is 0.
            lnkTransfer.Font = GetLargerFont(lnkTransfer, 0, FontStyle.Bold)
            lnkManualToken.Font = GetLargerFont(lnkTransfer, 0, FontStyle.Bold)
            lnkManuallyActivate.Font = GetLargerFont(lnkTransfer, 0, FontStyle.Bold)

        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs in Finally so the theme is applied even when filling the labels throws.
            ApplyTheme(Me, lblHeader, lblTitle, lblSubTitle, New List(Of Label) From {lblSerial, lblAuthCode, lblSystem})
        End Try

    End Sub

    ''' <summary>
    ''' Builds a font from the control's font with the given style, growing it by incrementSize
    ''' clamped at 0 so it never shrinks: 9pt with 2 gives 11pt, and 9pt with -3 stays 9pt. A null
    ''' control or any failure falls back to the form's own font.
    ''' </summary>
    Private Function GetLargerFont(control As Control, incrementSize As Single, style As FontStyle) As Font
        Try
            If control Is Nothing Then
                Return Me.Font
            End If

            Return New Font(control.Font.Name, control.Font.Size + Math.Max(0, incrementSize), style)

        Catch
            Return Me.Font
        End Try
    End Function

    ''' <summary>
    ''' Generic error message 
    ''' </summary>
    ''' <param name="owner"></param>
    Public Sub New(ByRef owner As SoftwareAuthentication, licenseData As ActivationIO)
        ' An Undefined error with an empty system list, so transfer is never offered; licenseData
        ' alone decides whether a renewal message replaces the default text.
        Me.New(owner, New APIActivationError With {.ErrorCode = ActivationError.Undefined}, New List(Of APISystem), licenseData)
    End Sub

    ''' <summary>
    ''' Activation error - likely missing license
    ''' </summary>
    ''' <param name="owner"></param>
    ''' <param name="ActivationErrorResponse"></param>
    Public Sub New(ByRef owner As SoftwareAuthentication, ByVal ActivationErrorResponse As APIActivationError, ActivatedSystems As List(Of APISystem))
        ' Passes no license data, so an Undefined code here always shows the default reactivate
        ' text.
        Me.New(owner, ActivationErrorResponse, ActivatedSystems, Nothing)
    End Sub

    ''' <summary>
    ''' Main control for option dialogs based on the error code
    ''' </summary>
    ''' <param name="owner"></param>
    ''' <param name="ActivationErrorResponse"></param>
    ''' <param name="ActivatedSystems"></param>
    Public Sub New(ByRef owner As SoftwareAuthentication, ByVal ActivationErrorResponse As APIActivationError, ActivatedSystems As List(Of APISystem), licenseData As ActivationIO)

        ' Starts False; only branches that set it reveal the manual activation and manual token
        ' links.
        Dim showActivationOption As Boolean

        Try

            InitializeComponent()

            _owner = owner
            _ActivatedSystems = ActivatedSystems

            ' Default subtitle; the MissingHardwareKey, LicenseDeactivated, OfflineExpired,
            ' ClockRollback and Undefined branches replace it.
            lblSubTitle.Text = My.Resources.ActivationTitleActivate

            lnkChangeCredentials.SetLinkLabel(My.Resources.ChangeCredentialsLinkLabel, My.Resources.ChangeCredentialsLinkLabel)
            lnkTransfer.SetLinkLabel(My.Resources.ActivationRequiredTransferLinkLabel,
                                     My.Resources.ActivationRequiredTransferLink)
            lnkManualToken.SetLinkLabel(My.Resources.ActivationRequiredRequestManualLinkLabel,
                                        My.Resources.ActivationRequiredRequestManualLink)

            lnkManuallyActivate.SetLinkLabel(My.Resources.ActivationRequiredHaveKeyLinkLabel,
                                             My.Resources.ActivationRequiredHaveKeyLink)

            lnkSupport.SetLinkLabel(My.Resources.ContactSupportLinkLabel, My.Resources.ContactSupportLink)

            'override text based on error diagnostic result
            Select Case ActivationErrorResponse.ErrorCode
                ' Each branch composes lblMessage from resource strings formatted with the product
                ' name. Codes not listed leave the message as it was and keep the manual links
                ' hidden.
                Case ActivationError.MissingHardwareKey
                    lblSubTitle.Text = My.Resources.ActivationTitleMissingHardwareKey
                    lblMessage.Text = String.Format(My.Resources.ActivationMissingHardwareKey, Cloud.sourceRequester.ProductName)
                Case ActivationError.InvalidCredentials
                    ' In an offline virtual machine only connectivity guidance is shown, and
                    ' manual activation stays hidden.
                    If IsRunningInOfflineVirtualMachine(Cloud.sourceRequester) Then
                        lblMessage.Text = String.Format(My.Resources.ActivationRequiredForOfflineVM, Cloud.sourceRequester.ProductName) & " " &
                                          My.Resources.VerifyInternetConnectivity
                    Else
                        lblMessage.Text = String.Format(My.Resources.ActivationThanksForChoosing, Cloud.sourceRequester.ProductName) & " " &
                                          String.Format(My.Resources.ActivationIsRequiredMessage, Cloud.sourceRequester.ProductName)
                        showActivationOption = True
                    End If
                Case ActivationError.CredentialsChanged
                    lblMessage.Text = String.Format(My.Resources.ActivationCredentialsChanged, Cloud.sourceRequester.ProductName) & " " &
                                      String.Format(My.Resources.ReactivateMessage, Cloud.sourceRequester.ProductName)
                    showActivationOption = True
                Case ActivationError.SystemChanged
                    lblMessage.Text = String.Format(My.Resources.ActivationSystemConfigChanged, Cloud.sourceRequester.ProductName) & " " &
                                      String.Format(My.Resources.ReactivateMessage, Cloud.sourceRequester.ProductName)
                    showActivationOption = True
                Case ActivationError.LicenseDeactivatedAnonymously
                    lblMessage.Text = ActivationErrorResponse.Message & " " &
                                      String.Format(My.Resources.ActivationIsRequiredMessage, Cloud.sourceRequester.ProductName)
                    ' Manual activation is offered only when the requester reports it is offline.
                    showActivationOption = (Not Cloud.sourceRequester.IsOnline)
                ' Missing license or product never offers manual activation.
                Case ActivationError.NoLicenseInSoftware, ActivationError.NoProductInSoftware
                    lblMessage.Text = String.Format(My.Resources.MissingLicenseOrProduct, Cloud.sourceRequester.ProductName) & " " &
                                      String.Format(My.Resources.ActivationIsRequiredMessage, Cloud.sourceRequester.ProductName)
                Case ActivationError.LicenseExpired
                    lblMessage.Text = ActivationErrorResponse.Message & " " &
                                      String.Format(My.Resources.ActivationIsRequiredMessage, Cloud.sourceRequester.ProductName)
                    showActivationOption = True
                Case ActivationError.NoResponse
                    If IsRunningInOfflineVirtualMachine(Cloud.sourceRequester) Then
                        lblMessage.Text = String.Format(My.Resources.ActivationRequiredForOfflineVM, Cloud.sourceRequester.ProductName) & " " &
                                          My.Resources.VerifyInternetConnectivity

                    Else
                        ' Uses the friendly ping failure text when there is one, otherwise the
                        ' generic connectivity hint.
                        Dim failedHostname As String = If(String.IsNullOrWhiteSpace(Cloud.friendlyPingException),
                                                      My.Resources.VerifyInternetConnectivity,
                                                      Cloud.friendlyPingException)
                        lblMessage.Text = My.Resources.ActivationNoResponseFromServer & " " & failedHostname & " " &
                                          String.Format(My.Resources.ActivationIsRequiredMessage,
                                                        Cloud.sourceRequester.ProductName)
                        showActivationOption = (Not Cloud.sourceRequester.IsOnline)
                    End If

                Case ActivationError.MaxActivationsReached
                    ' Wording depends on the count: 0 or fewer means no activations are allowed, 1
                    ' means the only one is in use, and 3 shows "3" formatted into the
                    ' no-activations-available text.
                    Dim numActivations As Integer = ActivatedSystems.Count
                    If numActivations <= 0 Then
                        lblMessage.Text = My.Resources.ActivationNoActivationsAllowed _
                        & " " & String.Format(My.Resources.ActivationIsRequiredMessage, Cloud.sourceRequester.ProductName)
                    ElseIf numActivations = 1 Then
                        lblMessage.Text = My.Resources.ActivationOnlyActivationInUse _
                        & " " & String.Format(My.Resources.ActivationIsRequiredMessage, Cloud.sourceRequester.ProductName)
                    Else
                        lblMessage.Text = String.Format(My.Resources.ActivationNoActivationsAvailable,
                                          CStr(ActivatedSystems.Count)) _
                        & " " & String.Format(My.Resources.ActivationIsRequiredMessage, Cloud.sourceRequester.ProductName)
                    End If

                    'override visibility of transfer button
                    lnkTransfer.Visible = Cloud.sourceRequester.IsOnline AndAlso ActivatedSystems.Any
                    ' Both transfer controls appear only when online and at least one system is
                    ' listed; in every other branch their visibility is left as it was.
                    cmdTransfer.Visible = Cloud.sourceRequester.IsOnline AndAlso ActivatedSystems.Any

                ' Deactivated licenses get no manual activation option.
                Case ActivationError.LicenseDeactivated
                    lblSubTitle.Text = My.Resources.ActivationTitleDeactivated
                    lblMessage.Text = My.Resources.ActivationDeactivated

                Case ActivationError.OfflineExpired
                    lblSubTitle.Text = My.Resources.ActivationTitleReactivate
                    lblMessage.Text = My.Resources.ActivationOfflineSessionExpired & " " &
                                      String.Format(My.Resources.ReactivateMessage, Cloud.sourceRequester.ProductName)
                    showActivationOption = True

                Case ActivationError.ClockRollback
                    lblSubTitle.Text = My.Resources.ActivationTitleReactivate
                    lblMessage.Text = My.Resources.ActivationClockRollback & " " &
                                      String.Format(My.Resources.ReactivateMessage, Cloud.sourceRequester.ProductName)
                    showActivationOption = True

                Case ActivationError.Undefined
                    Dim sourceSubTitle As String = My.Resources.ActivationTitleReactivate
                    Dim sourceMessage As String = String.Format(My.Resources.ActivationIsRequiredMessage, Cloud.sourceRequester.ProductName)
                    If licenseData IsNot Nothing Then
                        ' Relabels the manual token link for extending, keeping the same link
                        ' target.
                        lnkManualToken.SetLinkLabel(My.Resources.ExtendActivationManualLinkLabel, My.Resources.ActivationRequiredRequestManualLink)

                        'The customer has just renewed , then they could get an (ActivationError.Undefined) response when reactivating  with (no internet) .
                        'Then they get the web request failure page -> Unable to detect hardware keys (Port Key)
                        'In this scenario present a new message informing 
                        'Activation is required to extend your {product} through MM/DD/YYYY.
                        Dim dtDays As Integer = licenseData.CalculateOfflineSessionDaysRemaining
                        ' Remaining offline days pick the date text: 0 gives Today, 1 gives
                        ' Tomorrow, and 5 gives the long date from CalculateReactivationDate. A
                        ' negative count keeps the default subtitle and message.
                        If dtDays = 0 Then
                            sourceSubTitle = My.Resources.RenewActivationSubtitle
                            sourceMessage = String.Format(My.Resources.RenewActivationMessage, My.Resources.Today, Cloud.sourceRequester.ProductName)
                        ElseIf dtDays = 1 Then
                            sourceSubTitle = My.Resources.RenewActivationSubtitle
                            sourceMessage = String.Format(My.Resources.RenewActivationMessage, My.Resources.Tomorrow, Cloud.sourceRequester.ProductName)
                        ElseIf dtDays > 1 Then
                            sourceSubTitle = My.Resources.RenewActivationSubtitle
                            sourceMessage = String.Format(My.Resources.RenewActivationMessage, licenseData.CalculateReactivationDate.ToLongDateString, Cloud.sourceRequester.ProductName)
                        End If
                    End If
                    lblSubTitle.Text = sourceSubTitle
                    lblMessage.Text = sourceMessage
                    showActivationOption = True
            End Select

            ' Undefined is never logged. NoResponse is logged as an Error and every other code as
            ' Information, and a blank server message is replaced by the generic server error
            ' text.
            If ActivationErrorResponse.ErrorCode <> ActivationError.Undefined Then
                Dim message = If(Not String.IsNullOrWhiteSpace(ActivationErrorResponse.Message),
                                 ActivationErrorResponse.Message,
                                 My.Resources.ActivationGenericServerError)
                AddEventLogEntry(message,
                                 If(ActivationErrorResponse.ErrorCode = ActivationError.NoResponse,
                                    EventLogEntryType.Error,
                                    EventLogEntryType.Information))
            End If

            'activation only if not anonymously deactivated
            lnkManuallyActivate.Visible = showActivationOption
            ' Set after the Select so the branch decision wins over anything set earlier.
            lnkManualToken.Visible = showActivationOption


            ' The message label is resized first so the links follow its real height. If the
            ' message bottom is 120, both transfer and manual token sit at 125, and manual
            ' activate sits directly under manual token.
            AutoAdjustLabelHeight(lblMessage)
            lnkTransfer.Top = lblMessage.Bottom + 5
            lnkManualToken.Top = lnkTransfer.Top
            lnkManuallyActivate.Top = lnkManualToken.Bottom
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' A chosen .axkey file's path is stored in ManualActivationToken, and Retry closes the form so
    ''' the caller can activate with it. Cancelling the picker leaves this form open.
    ''' </summary>
    Private Sub lnkManuallyActivate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
        Handles lnkManuallyActivate.LinkClicked
        Try
            Using dialog As OpenFileDialog = New OpenFileDialog()
                dialog.Title = My.Resources.OpenActivationKeyDialogTitle
                dialog.Filter = String.Format(My.Resources.ActivationKeyDialogFilter, "|*.axkey")
                dialog.CheckFileExists = True
                dialog.Multiselect = False
                If dialog.ShowDialog(Me) = DialogResult.OK Then
                    ManualActivationToken = dialog.FileName
                    Me.DialogResult = DialogResult.Retry
                End If
            End Using
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lnkManualToken_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
        Handles lnkManualToken.LinkClicked
        Try
            ' The token request dialog's result is ignored; this form stays open afterwards.
            Using dialog As New ManualActivation(_owner)
                dialog.ShowDialog(Me)
            End Using

        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lnkTransfer_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
        Handles lnkTransfer.LinkClicked
        RequestLicenseTransfer()
    End Sub

    Private Sub cmdTransfer_Click(sender As Object, e As EventArgs) Handles cmdTransfer.Click
        RequestLicenseTransfer()
    End Sub

    Private Sub RequestLicenseTransfer()

        Try

            ' With no activated systems there is nothing to transfer, so the click does nothing.
            If _ActivatedSystems Is Nothing OrElse Not _ActivatedSystems.Any Then
                Return
            End If

            Using dialog As New TransferActivation(_owner, _ActivatedSystems)

                ' Only a Retry from the transfer dialog closes this form with Retry for
                ' reactivation; any other result leaves it open.
                If dialog.ShowDialog(Me) <> DialogResult.Retry Then
                    Return
                End If

                'reactivate
                Me.DialogResult = DialogResult.Retry
            End Using

        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Records where the cursor and the form were when the drag began; both later moves are
    ''' measured from these.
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
                ' New location is the start location plus how far the cursor has moved. Starting
                ' at (100,50) with the cursor going from (400,60) to (420,75) moves the form to
                ' (120,65).
                Dim dif As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
                Me.Location = Point.Add(_DragFormLocation, New Size(dif))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
        ' Ends the drag so later mouse moves over the header no longer move the form.
        _IsDragging = False
    End Sub

    Private Sub ResponseActivations_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        DrawFormBorder(e, lblHeader, Me)
    End Sub

    Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
        HideThickButtonBorder(cmdClose, e)
    End Sub

    Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        ' Hides the change-credentials link and repaints before the capture so it is left out of
        ' the screenshot, then shows it again whether or not the capture succeeded.
        lnkChangeCredentials.Hide()
        Me.Refresh()
        If TakeScreenShot(Me, lblSystem) Then
            ShowMessage(Me, My.Resources.ActivationScreenshotSuccess, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        lnkChangeCredentials.Show()
    End Sub

    Private _IsLicenseChanged As Boolean
    ''' <summary>
    ''' Empty until a key file is picked in lnkManuallyActivate_LinkClicked, the only place in this
    ''' class that sets it.
    ''' </summary>
    Private _ManualActivationToken As String = String.Empty

    Public Property ManualActivationToken() As String
        Get
            Return _ManualActivationToken
        End Get
        Set(ByVal value As String)
            _ManualActivationToken = value
        End Set
    End Property


    ''' <summary>
    ''' True only after the ChangeCredentials dialog returned Retry, telling the caller that the
    ''' Retry came from new credentials.
    ''' </summary>
    Public ReadOnly Property IsLicenseChanged() As Boolean
        Get
            Return _IsLicenseChanged
        End Get
    End Property

    Private Sub lnkChangeCredentials_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkChangeCredentials.LinkClicked
        Try
            Using dialog = New ChangeCredentials
                ' New credentials mark the license as changed and close this form with Retry; any
                ' other result leaves everything as it was.
                If dialog.ShowDialog(Me) = DialogResult.Retry Then
                    _IsLicenseChanged = True
                    Me.DialogResult = DialogResult.Retry
                End If
            End Using
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
