' Shows a borderless modal activation dialog whose subtitle, message and visible links are chosen
' in the constructor from an activation error code, the systems already using the license and
' optional license data. The caller reads the outcome after the dialog closes: a Retry result
' means activation should be tried again, with ManualActivationToken holding a chosen key file
' path or IsLicenseChanged set after new credentials. Link handlers open child dialogs that share
' the same owner, and the header label's mouse events move the window by hand. Fonts, requester
' details and the theme are applied on Load, after the constructor has placed the links.
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Zalbevio.Remark.Cloud.Common.Methods
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models

Public Class ResponseActivations

#Region "Fields"
	''' <summary>
	''' Owner passed on to the manual activation and transfer dialogs.
	''' </summary>
	Private _owner As SoftwareAuthentication
	''' <summary>
	''' Systems already holding the license; they decide the ActivationSpanExceeded wording and are
	''' handed to the transfer dialog.
	''' </summary>
	Private _ActivatedSystems As List(Of APISystem)

	'Events
	Private _IsDragging As Boolean = False
	''' <summary>
	''' Screen cursor position and form location captured at mouse down; each move places the form
	''' relative to these, not to the previous move.
	''' </summary>
	Private _DragCursorPosition As Point
	Private _DragFormLocation As Point

	'Properties
	Private _IsLicenseChanged As Boolean
	''' <summary>
	''' Starts empty and is set only when a key file is picked, so callers can test for empty to see
	''' whether a manual key was chosen.
	''' </summary>
	Private _ManualActivationToken As String = String.Empty
#End Region

#Region "Constructor"
	''' <summary>
	''' Delegates with a Success error code and an empty system list, so the Success branch builds
	''' the renewal message from licenseData.
	''' </summary>
	Public Sub New(ByRef owner As SoftwareAuthentication, licenseData As ActivationIO)

		Me.New(owner,
			New APIActivationError With {
				.ErrorCode = ActivationError.Success
			}, New List(Of APISystem), licenseData)
	End Sub

	''' <summary>
	''' Passes no license data, so a Success code here shows only the default reactivate subtitle
	''' and message.
	''' </summary>
	Public Sub New(ByRef owner As SoftwareAuthentication, ActivationErrorResponse As APIActivationError, ActivatedSystems As List(Of APISystem))
		Me.New(owner, ActivationErrorResponse, ActivatedSystems, Nothing)
	End Sub

	Public Sub New(ByRef owner As SoftwareAuthentication, ActivationErrorResponse As APIActivationError, ActivatedSystems As List(Of APISystem), licenseData As ActivationIO)
		' Left False unless a case sets it, so LicenseNotFound, ProductNotFound, Deactivated and
		' ActivationSpanExceeded hide both manual activation links.
		Dim includeManualOptions As Boolean

        Try
			'This call is required by the designer.
			InitializeComponent()

			'Any further initialization that you add should go after the call to InitializeComponent.
			_owner = owner
			_ActivatedSystems = ActivatedSystems
			lblSubTitle.Text = My.Resources.ActivationTitleActivate
			SetLinkLabel(lnkChangeCredentials, My.Resources.ChangeCredentialsLinkLabel, My.Resources.ChangeCredentialsLinkLabel)
			SetLinkLabel(lnkTransfer, My.Resources.ActivationRequiredTransferLinkLabel, My.Resources.ActivationRequiredTransferLink)
			SetLinkLabel(lnkManualToken, My.Resources.ActivationRequiredRequestManualLinkLabel, My.Resources.ActivationRequiredRequestManualLink)
			SetLinkLabel(lnkManuallyActivate, My.Resources.ActivationRequiredHaveKeyLinkLabel, My.Resources.ActivationRequiredHaveKeyLink)
			SetLinkLabel(lnkSupport, My.Resources.ContactSupportLinkLabel, My.Resources.ContactSupportLink)

			' Each case sets the message text and decides whether manual options are shown; codes
			' without a case keep the designer text in lblMessage.
			Select Case ActivationErrorResponse.ErrorCode
				Case ActivationError.CradleNotFound
					If IsRunningInOfflineVirtualMachine(sourceRequester) Then
						lblMessage.Text = String.Format(My.Resources.ActivationRequiredForOfflineVM, sourceRequester.ProductName) & vbCrLf & My.Resources.VerifyInternetConnectivity
					Else
						lblMessage.Text = String.Format(My.Resources.ActivationThanksForChoosing, sourceRequester.ProductName) & vbCrLf & String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)
						includeManualOptions = True
					End If
				Case ActivationError.CredentialsChanged
					lblMessage.Text = String.Format(My.Resources.ActivationCredentialsChanged, sourceRequester.ProductName) & vbCrLf & String.Format(My.Resources.ReactivateMessage, sourceRequester.ProductName)
					includeManualOptions = True
				Case ActivationError.HardwareChanged
					lblMessage.Text = String.Format(My.Resources.ActivationSystemConfigChanged, sourceRequester.ProductName) & vbCrLf & String.Format(My.Resources.ReactivateMessage, sourceRequester.ProductName)
					includeManualOptions = True
				Case ActivationError.ReactivationSpanExceeded
					lblMessage.Text = ActivationErrorResponse.Message & vbCrLf & String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)
					includeManualOptions = Not sourceRequester.IsOnline 'Only offer manual activation when process is OFFLINE
				Case ActivationError.LicenseNotFound, ActivationError.ProductNotFound
					lblMessage.Text = String.Format(My.Resources.MissingLicenseOrProduct, sourceRequester.ProductName) & vbCrLf & String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)
				Case ActivationError.ServerError
					lblMessage.Text = ActivationErrorResponse.Message & vbCrLf & String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)
					includeManualOptions = True
				Case ActivationError.NoResponse
					If IsRunningInOfflineVirtualMachine(sourceRequester) Then	   'Special message if not response and running in an offline VM
						lblMessage.Text = String.Format(My.Resources.ActivationRequiredForOfflineVM, sourceRequester.ProductName) & vbCrLf & My.Resources.VerifyInternetConnectivity
					Else
						Dim PingMessage As String = If(String.IsNullOrWhiteSpace(friendlyPingException), My.Resources.VerifyInternetConnectivity, friendlyPingException)
						lblMessage.Text = My.Resources.ActivationNoResponseFromServer & vbCrLf & PingMessage & vbCrLf & String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)
						includeManualOptions = Not sourceRequester.IsOnline 'Only offer manual activation when process is OFFLINE
					End If
				Case ActivationError.ActivationSpanExceeded
					' Example: three systems give the "no activations available" text with "3"
					' formatted in; zero or fewer and exactly one get their own fixed messages.
					Select Case ActivatedSystems.Count
						Case Is <= 0
							lblMessage.Text = My.Resources.ActivationNoActivationsAllowed & vbCrLf & String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)
						Case 1
							lblMessage.Text = My.Resources.ActivationOnlyActivationInUse & vbCrLf & String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)
						Case Else
							lblMessage.Text = String.Format(My.Resources.ActivationNoActivationsAvailable, CStr(ActivatedSystems.Count)) & vbCrLf & String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)
					End Select
					' A transfer needs at least one activated system to move from, and is only
					' offered online.
					lnkTransfer.Visible = (sourceRequester.IsOnline AndAlso ActivatedSystems.Count > 0) 'Only offer license transfers if ONLINE
				Case ActivationError.Deactivated
					lblSubTitle.Text = My.Resources.ActivationTitleDeactivated
					lblMessage.Text = My.Resources.ActivationDeactivated
				Case ActivationError.OfflineSessionExpired
					lblSubTitle.Text = My.Resources.ActivationTitleReactivate
					lblMessage.Text = My.Resources.ActivationOfflineSessionExpired & vbCrLf & String.Format(My.Resources.ReactivateMessage, sourceRequester.ProductName)
					includeManualOptions = True
				Case ActivationError.ClockRollback
					lblSubTitle.Text = My.Resources.ActivationTitleReactivate
					lblMessage.Text = My.Resources.ActivationClockRollback & vbCrLf & String.Format(My.Resources.ReactivateMessage, sourceRequester.ProductName)
					includeManualOptions = True
				Case ActivationError.Success
					Dim subTitle As String = My.Resources.ActivationTitleReactivate
					Dim message As String = String.Format(My.Resources.ActivationIsRequiredMessage, sourceRequester.ProductName)

					If licenseData IsNot Nothing Then
						' Whenever license data is present the manual token link is relabeled as
						' extending the activation, even when the days remaining are negative.
						SetLinkLabel(lnkManualToken, My.Resources.ExtendActivationManualLinkLabel, My.Resources.ActivationRequiredRequestManualLink)
						Dim daysRemaining As Integer = licenseData.CalculateOfflineSessionDaysRemaining

						' Example: 0 days says renew today, 1 says tomorrow, 5 shows the
						' reactivation date in long form; a negative count keeps the default
						' subtitle and message.
						If daysRemaining = 0 Then
							subTitle = My.Resources.RenewActivationSubtitle
							message = String.Format(My.Resources.RenewActivationMessage, My.Resources.Today, sourceRequester.ProductName)
						ElseIf daysRemaining = 1 Then
							subTitle = My.Resources.RenewActivationSubtitle
							message = String.Format(My.Resources.RenewActivationMessage, My.Resources.Tomorrow, sourceRequester.ProductName)
						ElseIf daysRemaining > 1 Then
							subTitle = My.Resources.RenewActivationSubtitle
							message = String.Format(My.Resources.RenewActivationMessage, licenseData.CalculateReactivationDate.ToLongDateString, sourceRequester.ProductName)
						End If
					End If

					lblSubTitle.Text = subTitle
					lblMessage.Text = message
					includeManualOptions = True
			End Select

			' Only failures are logged. A blank server message falls back to the generic error
			' text, and only NoResponse is logged as an Error; every other code is logged as
			' Information.
			If ActivationErrorResponse.ErrorCode <> ActivationError.Success Then
				Utilities.AddEventLogEntry(If(String.IsNullOrWhiteSpace(ActivationErrorResponse.Message), My.Resources.ActivationGenericServerError, ActivationErrorResponse.Message), If(ActivationErrorResponse.ErrorCode = ActivationError.NoResponse, EventLogEntryType.Error, EventLogEntryType.Information))
			End If

            'Position manual activation controls
			lnkManuallyActivate.Visible = includeManualOptions
			lnkManualToken.Visible = includeManualOptions
			' The label is resized to its text first, because the links below are placed from its
			' new Bottom.
			Utilities.AutoAdjustLabelHeight(lblMessage)
			' The transfer and manual token links share one row five pixels under the message, and
			' the manual activate link sits directly below the token link.
			lnkTransfer.Top = lblMessage.Bottom + 5
			lnkManualToken.Top = lnkTransfer.Top
			lnkManuallyActivate.Top = lnkManualToken.Bottom

        Catch ex As Exception
            ' Any failure while building the text is shown to the user, and the form is still
            ' constructed with whatever had been set before the exception.
            Dim result As DialogResult = Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Properties"
	Public Property ManualActivationToken As String
		Get
			Return _ManualActivationToken
		End Get

		Set(value As String)
			_ManualActivationToken = value
		End Set
	End Property

	Public ReadOnly Property IsLicenseChanged As Boolean
		Get
			Return _IsLicenseChanged
		End Get
	End Property
#End Region

#Region "Events"
	Private Sub ResponseActivations_Load(sender As Object, e As EventArgs) Handles Me.Load
		Try
#Region "Window Boiler Plate"
			'Setup Font
			If uiFont IsNot Nothing Then
				' Custom fonts are only applied when a UI font is set and is not the icon font;
				' the form's base size never drops below 9 points.
				If Not uiFont.Name.StartsWith("Material Design Icons") Then
					Me.Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9))
					lblTitle.Font = New Font(uiFont.Name, 15.75)
					lblSubTitle.Font = New Font(uiFont.Name, 15.75)
					lblSerial.Font = New Font(uiFont.Name, 8)
					lblAuthCode.Font = lblSerial.Font
					lblSystem.Font = lblSerial.Font
					CenterToScreen()
				End If
			End If
#End Region
			lblSerial.Text = sourceRequester.SerialNumber
			' Inserts a hyphen after each full group of AuthenticationCodeSize characters; with
			' size 4, "ABCDEFGHIJ" becomes "ABCD-EFGH-IJ".
			lblAuthCode.Text = Regex.Replace(sourceRequester.AuthenticationCode, "(.{" + sourceRequester.AuthenticationCodeSize.ToString + "})", "$1-")
			lblSystem.Text = sourceRequester.SystemName

			' An increment of 0 keeps the size and only makes the font bold.
			lnkTransfer.Font = GetLargerFont(lnkTransfer, 0, FontStyle.Bold)
			lnkManualToken.Font = GetLargerFont(lnkTransfer, 0, FontStyle.Bold)
			lnkManuallyActivate.Font = GetLargerFont(lnkTransfer, 0, FontStyle.Bold)
        Catch ex As Exception
            Dim activationErrorResult As DialogResult = Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs in Finally so the theme is applied even when font or label setup throws.
            Themes.ApplyTheme(Me, lblHeader, lblTitle, lblSubTitle, New List(Of Label) From {lblSerial, lblAuthCode, lblSystem})
        End Try
    End Sub

	''' <summary>
	''' Negative increments are clamped to 0, so the result is never smaller than the control's
	''' font; a null control or any failure returns the form's own font.
	''' </summary>
	Private Function GetLargerFont(control As Control, incrementSize As Single, style As FontStyle) As Font
		Try
			If control Is Nothing Then
				Return Me.Font
			End If

			Return New Font(control.Font.Name, control.Font.Size + Math.Max(0, incrementSize), style)
		Catch ex As Exception
			Return Me.Font
		End Try
	End Function

	Private Sub lnkManuallyActivate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkManuallyActivate.LinkClicked
		Try
			Using openManualActivationDialog As OpenFileDialog = New OpenFileDialog()
				'Set dialog properties
				openManualActivationDialog.Title = My.Resources.OpenActivationKeyDialogTitle
				openManualActivationDialog.Filter = String.Format(My.Resources.ActivationKeyDialogFilter, ACTIVATION_EXTENSION)
				openManualActivationDialog.CheckFileExists = True
				openManualActivationDialog.Multiselect = False

				'When an activation key has been selected the form will be re-posted... Update form data
				If openManualActivationDialog.ShowDialog(Me) = DialogResult.OK Then
					_ManualActivationToken = openManualActivationDialog.FileName
					Me.DialogResult = System.Windows.Forms.DialogResult.Retry
				End If
			End Using
		Catch ex As Exception
			Dim activationErrorResult As DialogResult = Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub lnkManualToken_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkManualToken.LinkClicked
		Try
			' The result of the manual activation dialog is not used, and this dialog stays open
			' afterwards.
			Using manualActivation As ManualActivation = New ManualActivation(_owner)
				manualActivation.ShowDialog(Me)
			End Using
		Catch ex As Exception
			Dim manualActivationResult As DialogResult = Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub lnkTransfer_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkTransfer.LinkClicked
		Try
			If _ActivatedSystems Is Nothing Then
				Exit Sub
			End If

			' The transfer dialog only opens when there are systems to transfer from; a Retry
			' result from it is passed through and closes this dialog.
			If _ActivatedSystems.Count > 0 Then
				Using transferActivation As TransferActivation = New TransferActivation(_owner, _ActivatedSystems)
					If transferActivation.ShowDialog(Me) = DialogResult.Retry Then
						Me.DialogResult = System.Windows.Forms.DialogResult.Retry
					End If
				End Using
			End If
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
			Exit Sub
		End Try
	End Sub

	Private Sub lblHeader_MouseMove(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseMove
		Try
			If _IsDragging Then
				' Example: mouse down at (100,100) with the form at (50,50), then the cursor moves
				' to (130,120); the offset is (30,20) and the form moves to (80,70).
				Dim cursorOffset As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
				MyBase.Location = Point.Add(_DragFormLocation, New Size(cursorOffset))
			End If
		Catch ex As Exception
			Exit Sub
		End Try
	End Sub

	Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
		' Clearing the flag here stops MouseMove from moving the form until the next mouse down.
		_IsDragging = False
	End Sub

	Private Sub ResponseActivations_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
		' The form is borderless, so its border is drawn in every paint pass, using the header
		' label.
		DrawFormBorder(e, lblHeader, Me)
	End Sub

	Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
		HideThickButtonBorder(cmdClose, e)
	End Sub

	Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
		' The credentials link is hidden and the form repainted before the screenshot, so the link
		' does not appear in the image; it is shown again afterwards whether or not the capture
		' succeeded.
		lnkChangeCredentials.Hide()
		Me.Refresh()
		If Utilities.TakeScreenShot(Me, lblSystem) Then
			Dim screenShotResult As DialogResult = ShowMessage(Me, My.Resources.ActivationScreenshotSuccess, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
		lnkChangeCredentials.Show()
	End Sub

	Private Sub lnkChangeCredentials_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkChangeCredentials.LinkClicked
		Try
			Using changeCredentials As ChangeCredentials = New ChangeCredentials
				' New credentials mark the license as changed and close this dialog with Retry so
				' the caller can try activation again; any other result leaves the dialog open.
				If changeCredentials.ShowDialog(Me) = DialogResult.Retry Then
					_IsLicenseChanged = True
					Me.DialogResult = System.Windows.Forms.DialogResult.Retry
					Exit Sub
				End If
			End Using
		Catch ex As Exception
			Dim credentialChangeResult As DialogResult = Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub
#End Region
End Class
