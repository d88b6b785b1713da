' Shows an exception in an error dialog, rewriting assembly-load failures as the product name,
' missing file and version, and passing other messages through unchanged. The constructor builds
' the form, applies shared text settings, then fills the details label.
Imports DevComponents.DotNetBar.Metro

Public Class AccessError
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    Sub New(ex As Exception)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Methods.InitializeFormTextSettings(Me)
        InitializeMessage(ex)
    End Sub

    Private Sub InitializeMessage(ex As Exception)
        Try
            If ex Is Nothing Then
                lblDetails.Text = String.Empty
                Return
            End If

            Dim msg As String = ex.Message
            If Not (msg.ToLower.Contains("could not load file or assembly")) Then
                lblDetails.Text = msg
                Return
            End If

            ' The assembly's full name sits between the first pair of single quotes, so ar(1)
            ' holds it.
            Dim ar As String() = msg.Split(New Char() {"'"c})
            If ar.Length < 2 Then
                lblDetails.Text = msg
                Return
            End If

            Dim array As String() = ar(1).Split(New Char() {","c})
            Dim strFileName As String = String.Empty = array(0).Trim
            Dim strVersion As String = String.Empty
            If array.Length > 0 Then
                strFileName = array(0).Trim
                If array.Length > 1 Then
                    strVersion = ", " + array(1).Trim
                End If
            End If

            lblDetails.Text = Methods.ProductName + " " + My.Resources.Resources.LabelMissingReference + ControlChars.NewLine + ControlChars.NewLine +
            strFileName + strVersion
        Catch
            ' Any parsing failure blanks the label instead of raising from the constructor.
            lblDetails.Text = String.Empty
        End Try
    End Sub

    Private Sub cmdOK_SizeChanged(sender As Object, e As EventArgs) Handles cmdOK.SizeChanged
        Try
            ' Keeps the button centred; client width 300 and button width 75 give Left 150 - 37 =
            ' 113.
            cmdOK.Left = Me.ClientSize.Width \ 2 - cmdOK.Width \ 2
        Catch
        End Try
    End Sub

End Class
