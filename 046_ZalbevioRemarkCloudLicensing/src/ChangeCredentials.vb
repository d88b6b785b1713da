Imports Zalbevio.Remark.Crypto
Imports Zalbevio.Security

Public Class ChangeCredentials
    ''' <summary>
    ''' Shared, so one lock covers every open instance of this dialog while a pair is authenticated
    ''' and stored.
    ''' </summary>
    Private Shared oAuthenticationSemaphore As New Object

    Private _IsDragging As Boolean = False
    Private _DragCursorPosition As Point
    Private _DragFormLocation As Point

    ''' <summary>
    ''' Initializes a new instance of the ChangeCredentials class.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Occurs when the dialog is first shown (and loaded).
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub ChangeCredentials_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            'Setup our User Interface Look & Feel according to Themes:
            If uiFont IsNot Nothing AndAlso Not uiFont.Name.StartsWith("Segoe UI") Then
                ' Keeps the font at 9 points or larger.
                Me.Font = New Font(uiFont.Name, Math.Max(uiFont.Size, 9))
                lblSubTitle.Font = New Font(uiFont.Name, 15.75)
                Me.CenterToParent()  'resizing the form requires recentering it
            End If

            ' Assigning Text can raise CredentialsChanged, which sets cmdUpdate.Enabled before the
            ' check below.
            txtSerialNumber.Text = sourceRequester.SerialNumber
            txtAuthCode.Text = sourceRequester.AuthenticationCode

            If cmdUpdate.Enabled Then
                cmdUpdate.NotifyDefault(True)
            End If
        Catch ex As Exception
            ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'After Designer settings, ensure the Theme is triggered so that any theme color variants are painted:
            ApplyTheme(Me, lblHeader, Nothing, lblSubTitle)
        End Try
    End Sub

    ''' <summary>
    ''' The form has no border style, so the border is painted here.
    ''' </summary>
    Private Sub ChangeCredentials_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        DrawFormBorder(e, lblHeader, Me)
    End Sub

    Private Sub txtAuthCode_GotFocus(sender As Object, e As EventArgs) Handles txtAuthCode.GotFocus
        'ensure when they navigate into the box, it is all selected:
        txtAuthCode.SelectAll()
    End Sub

    Private Sub CredentialsChanged(sender As Object, e As EventArgs) Handles txtSerialNumber.TextChanged, txtAuthCode.TextChanged
        Try
            Dim bValid As Boolean
            ' Trimmed and stripped of line breaks the same way as in cmdUpdate_Click, so the
            ' enable rule and the save use identical text.
            Dim sAuthCode As String = txtAuthCode.Text.Trim.Replace(vbCrLf, String.Empty)
            Dim sSerialNumber As String = txtSerialNumber.Text.Trim

            If Not String.IsNullOrEmpty(sSerialNumber) Then
                'Ensure current credentials are within our expected range
                'i.e. all fields populated and enough characters in each:
                If Not String.IsNullOrEmpty(sAuthCode) Then
                    ' Empty fields leave bValid False. Otherwise the button is enabled only when
                    ' at least one trimmed value differs from the stored pair.
                    bValid = ( _
                        (Not sourceRequester.SerialNumber.Equals(sSerialNumber)) OrElse _
                        (Not sourceRequester.AuthenticationCode.Equals(sAuthCode)) _
                    )
                End If
            End If

            cmdUpdate.Enabled = bValid

        Catch excp As Exception
            ' Enabling here lets a click through, but cmdUpdate_Click still checks the length and
            ' authenticates, so nothing unverified is saved.
            cmdUpdate.Enabled = True  'No Big Deal....
        End Try
    End Sub

    Private Sub lblHeader_MouseDown(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseDown
        Try
            Me._IsDragging = True
            Me._DragCursorPosition = Cursor.Position
            Me._DragFormLocation = Location
        Catch excp As Exception

        End Try
    End Sub

    Private Sub lblHeader_MouseMove(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseMove
        Try
            If Me._IsDragging Then
                ' Uses screen coordinates, which stay valid as the form moves. Example: cursor
                ' (100,100) to (130,90) moves a form at (200,300) to (230,290).
                Dim point__1 As Point = Point.Subtract(Cursor.Position, New Size(Me._DragCursorPosition))
                Location = Point.Add(Me._DragFormLocation, New Size(point__1))
            End If
        Catch excp As Exception

        End Try
    End Sub

    Private Sub lblHeader_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp
        Me._IsDragging = False
    End Sub

    Private Sub cmdUpdate_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles cmdUpdate.Paint
        'Support our ThickButtonBorder UI (if applicable):
        HideThickButtonBorder(cmdUpdate, e)

        'Support display of emoji in button text (if applicable):
        Utilities.RenderButtonText(cmdUpdate, e)
    End Sub

    Private Sub cmdCancel_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles cmdCancel.Paint
        'Support our ThickButtonBorder UI (if applicable):
        HideThickButtonBorder(cmdCancel, e)
    End Sub

    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        Try
            Dim sSerialNumber As String = txtSerialNumber.Text.Trim
            Dim sAuthCode As String = txtAuthCode.Text.Trim.Replace(vbCrLf, String.Empty)

            'Ensure we have enough characters to include in our line
            If Not String.IsNullOrWhiteSpace(sSerialNumber) AndAlso Not String.IsNullOrWhiteSpace(sAuthCode) Then
                ' Measured after trimming and removing line breaks, so 32 code characters plus a
                ' trailing space or CRLF still pass.
                If (sAuthCode.Length = 32) Then
                    'check for a double entry into our code.
                    SyncLock oAuthenticationSemaphore
                        'spin up our IP management piece
                        Static p As New Zalbevio.Security.Manager()

                        If (p.Authenticate(sourceRequester.ProductCode, sSerialNumber, sAuthCode)) Then
                            'This code can be used
                            sourceRequester.SerialNumber = sSerialNumber
                            sourceRequester.AuthenticationCode = sAuthCode

                            ' Setting DialogResult closes the modal dialog. Retry is the only
                            ' result this form sets on success; Cancel comes from cmdCancel.
                            DialogResult = DialogResult.Retry  'this is our return code to not immediately exit the application
                        Else
                            ShowMessage(Me, My.Resources.ExceptionInvalidCredentials, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            txtAuthCode.SelectAll()
                            txtAuthCode.Focus()
                        End If
                    End SyncLock

                    ' Skips the generic message below, since a failed Authenticate has already
                    ' shown its own.
                    Exit Sub
                End If
            End If

            'Invalid Credentials Entered:
            ShowMessage(Me, My.Resources.ExceptionInvalidCredentials, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtSerialNumber.Focus()
        Catch excp As Exception
            ShowMessage(Me, excp.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
