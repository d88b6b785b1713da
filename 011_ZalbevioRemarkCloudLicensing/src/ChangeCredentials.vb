' A dialog for viewing and editing the serial number and authentication code stored on
' Cloud.sourceRequester. Load fills both boxes from the stored values. Each edit re-enables Update
' only when both normalized entries are non-empty and differ from what is stored. Clicking Update
' checks the pair with SoftwareAuthentication.CheckAuthentication, saves it on success and closes
' the form. The header label serves as a drag handle: MouseDown records the starting points,
' MouseMove offsets the form from them, and MouseUp ends the drag.
Imports System.Drawing.Drawing2D

Imports Zalbevio.Remark.Security.Manager

Public Class ChangeCredentials

  Inherits AeroForm


#Region "Global Declarations"

#Region "Dragging Support"

  ''' <summary>
  ''' Set on header MouseDown and cleared on MouseUp; MouseMove moves the form only while this is
  ''' True.
  ''' </summary>
  Private _IsDragging As Boolean = False
  ''' <summary>
  ''' Together with _DragFormLocation, this is captured once per drag, so every move is measured
  ''' from the drag's start rather than from the previous move.
  ''' </summary>
  Private _DragCursorPosition As Point
  Private _DragFormLocation As Point

#End Region

#End Region

#Region "Events"

  Private Sub ChangeCredentials_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    Try

      If (Cloud.uiFont IsNot Nothing AndAlso Not Cloud.uiFont.Name.StartsWith("Segoe UI")) Then

        ' Keeps the font at least 9 points, so an 8.25-point UI font becomes 9.
        Me.Font = New Font(Cloud.uiFont.Name, Math.Max(Cloud.uiFont.Size, 9.0F))
        lblSubTitle.Font = New Font(Cloud.uiFont.Name, 15.75F)
        Me.CenterToParent()

      End If

      ' Setting Text raises CredentialsChanged, so once both boxes hold the stored values, Update
      ' ends up disabled.
      txtSerialNumber.Text = Cloud.sourceRequester.SerialNumber
      txtAuthCode.Text = Cloud.sourceRequester.AuthenticationCode

      ' The button is made the default only when the preceding assignments left it enabled.
      If Me.cmdUpdate.Enabled Then
        cmdUpdate.NotifyDefault(True)
      End If

    Catch ex As Exception

      Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

    Finally

      ' Runs in Finally so the theme is applied even when loading fails.
      Themes.ApplyTheme(Me, lblHeader, Nothing, lblSubTitle)

    End Try

  End Sub

  Private Sub ChangeCredentials_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
    Utilities.DrawFormBorder(e, lblHeader, Me)
  End Sub

  Private Sub txtAuthCode_GotFocus(sender As Object, e As EventArgs) Handles txtAuthCode.GotFocus
    txtAuthCode.SelectAll()
  End Sub

  Private Sub CredentialsChanged(sender As Object, e As EventArgs) Handles txtAuthCode.TextChanged, txtSerialNumber.TextChanged

    Try

      Dim updateEnabled As Boolean

      ' Dashes are stripped, as in cmdUpdate_Click, so a typed "AB-CD" compares equal to a stored
      ' "ABCD".
      Dim authCode As String = txtAuthCode.Text.Trim().Replace("-", String.Empty)
      Dim serial As String = txtSerialNumber.Text.Trim()

      If Not String.IsNullOrEmpty(serial) AndAlso Not String.IsNullOrEmpty(authCode) Then
        ' String.Equals is case-sensitive, so a change of letter case alone enables Update.
        updateEnabled = (Not Cloud.sourceRequester.SerialNumber.Equals(serial)) OrElse (Not Cloud.sourceRequester.AuthenticationCode.Equals(authCode))
      End If

      cmdUpdate.Enabled = updateEnabled

    Catch ex As Exception

      'A problem occurred so let the user do the update.
      cmdUpdate.Enabled = True

    End Try


  End Sub

  Private Sub lblHeader_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblHeader.MouseDown

    Try

      _IsDragging = True
      _DragCursorPosition = Cursor.Position
      _DragFormLocation = Me.Location

    Catch ex As Exception

    End Try

  End Sub

  Private Sub lblHeader_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblHeader.MouseMove

    Try

      If _IsDragging Then

        ' Example: the drag started with the cursor at (100,50) and the form at (300,200); the
        ' cursor at (110,45) gives a diff of (10,-5), which moves the form to (310,195).
        Dim cursorDiff As Point = Point.Subtract(Cursor.Position, New Size(_DragCursorPosition))
        Me.Location = Point.Add(_DragFormLocation, New Size(cursorDiff))

      End If

    Catch ex As Exception

    End Try

  End Sub

  Private Sub lblHeader_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblHeader.MouseUp
    _IsDragging = False
  End Sub

  Private Sub cmdUpdate_Paint(sender As Object, e As PaintEventArgs) Handles cmdUpdate.Paint
    Utilities.HideThickButtonBorder(cmdUpdate, e)
    Utilities.RenderButtonText(cmdUpdate, e)
  End Sub

  Private Sub cmdCancel_Paint(sender As Object, e As PaintEventArgs) Handles cmdCancel.Paint
    Utilities.HideThickButtonBorder(cmdCancel, e)
  End Sub

  Private Sub cmdUpdate_Click(sender As System.Object, e As System.EventArgs) Handles cmdUpdate.Click

    Try

      Dim serial As String = txtSerialNumber.Text.Trim
      Dim authCode As String = txtAuthCode.Text.Trim.Replace("-", String.Empty)

      ' The code must be exactly 32 characters once dashes are removed before it is checked.
      If (Not String.IsNullOrWhiteSpace(serial) AndAlso Not String.IsNullOrWhiteSpace(authCode) AndAlso authCode.Length = 32) Then

        If Zalbevio.Remark.Security.Manager.SoftwareAuthentication.CheckAuthentication(Cloud.sourceRequester.ProductCode, serial, authCode) Then

          'Save the valid data
          Cloud.sourceRequester.SerialNumber = serial
          Cloud.sourceRequester.AuthenticationCode = authCode

          ' Setting DialogResult on the modal form closes it, returning Retry to the caller.
          Me.DialogResult = System.Windows.Forms.DialogResult.Retry

        Else

          Utilities.ShowMessage(Me, My.Resources.ExceptionInvalidCredentials, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
          txtAuthCode.SelectAll()
          txtAuthCode.Focus()

        End If

      Else

        Utilities.ShowMessage(Me, My.Resources.ExceptionInvalidCredentials, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        txtSerialNumber.Focus()

      End If

    Catch ex As Exception

      Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Try

  End Sub

#End Region

End Class
