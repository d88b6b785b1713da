Imports System.ComponentModel
Imports System.Diagnostics.EventLogEntryType
Imports System.StringComparison
Imports Zalbevio.Remark.Exceptions.Handler
Imports Zalbevio.Transport.ExceptionHandler

Public Class frmInsertHyperlink

    Private bUpdateDisplay As Boolean
    Private Const MAILTO As String = "mailto:"

    ''' <summary>
    ''' Gets a boolean value indicating if the form will display exceptions or not. Default is False.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DisplayErrors As Boolean

    ''' <summary>
    ''' Initializes form
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Try
            InitializeComponent()
        Catch ex As Exception
            ' DisplayErrors is still False inside the constructor, so failures here always go to
            ' the event log.
            If DisplayErrors Then
                HandleException(ex, Me)
            Else
                WriteExceptionToEventLog(ex, [Error])
            End If
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Gets the HTML anchor built from the entered address and display text.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Always returns a string, could be empty</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Hyperlink As String
        Get
            Try

                Dim myreturnvalue As String = String.Empty
                ' An empty address yields an empty string, not an empty anchor.
                If Not String.IsNullOrEmpty(txtAddress.Text) Then

                    Dim myNewWindow As String = String.Empty
                    If chkNewWindow.Checked Then
                        myNewWindow = " target=""_blank"""
                    End If
                    myreturnvalue = "<a" & myNewWindow & " href=""" & txtAddress.Text & """>" & System.Net.WebUtility.HtmlEncode(txtDisplay.Text) & "</a>"

                End If

                Return myreturnvalue
            Catch ex As Exception
                If DisplayErrors Then
                    HandleException(ex, Me)
                Else
                    WriteExceptionToEventLog(ex, [Error])
                End If
                Return String.Empty
            End Try
        End Get
    End Property

    Private Sub txtAddress_Enter(sender As Object, e As EventArgs) Handles txtAddress.Enter
        ' Decided once per visit to the address box: the display text keeps following the address
        ' only while it is empty or exactly equal to it (case-sensitive), so display text the user
        ' typed is never overwritten.
        bUpdateDisplay = String.IsNullOrEmpty(txtDisplay.Text) OrElse String.Compare(txtAddress.Text, txtDisplay.Text, False) = 0
    End Sub

    Private Sub txtAddress_Leave(sender As Object, e As EventArgs) Handles txtAddress.Leave
        Try
            If String.IsNullOrEmpty(txtDisplay.Text.Trim()) Then
                txtDisplay.Text = txtAddress.Text
            End If
        Catch ex As Exception
            If DisplayErrors Then
                HandleException(ex, Me)
            Else
                WriteExceptionToEventLog(ex, [Error])
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Enables the new window checkbox based on whether the address is a mailto link or not.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtAddress_TextChanged(sender As Object, e As EventArgs) Handles txtAddress.TextChanged
        Try
            If bUpdateDisplay Then txtDisplay.Text = txtAddress.Text
            ' Disabled for mailto: addresses, matched case-insensitively.
            chkNewWindow.Enabled = Not txtAddress.Text.StartsWith(MAILTO, CurrentCultureIgnoreCase)
        Catch ex As Exception
            If DisplayErrors Then
                HandleException(ex, Me)
            Else
                WriteExceptionToEventLog(ex, [Error])
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Validates the uri when the OK button is clicked.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        Try
            ' DialogResult is set only for an absolute address, so an invalid one keeps the dialog
            ' open. The address is not escaped here, as in Validating.
            If Not Uri.IsWellFormedUriString(txtAddress.Text, UriKind.Absolute) Then
                MessageBox.Show(Me, "Please provide a fully qualified web address.", My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            If DisplayErrors Then
                HandleException(ex, Me)
            Else
                WriteExceptionToEventLog(ex, [Error])
            End If
        End Try

    End Sub

    Private Sub txtAddress_Validating(sender As Object, e As CancelEventArgs) Handles txtAddress.Validating
        Try
            If Not String.IsNullOrEmpty(txtAddress.Text) AndAlso Not Uri.IsWellFormedUriString(txtAddress.Text, UriKind.Absolute) Then
                If txtAddress.Text.StartsWith(MAILTO, CurrentCultureIgnoreCase) Then

                    txtAddress.Text = txtAddress.Text.Replace(" ", String.Empty)

                ElseIf Not txtAddress.Text.StartsWith("http://") Then
                    txtAddress.Text = "http://" & txtAddress.Text
                End If
            End If
        Catch ex As Exception
            If DisplayErrors Then
                HandleException(ex, Me)
            Else
                WriteExceptionToEventLog(ex, [Error])
            End If
        End Try

    End Sub

    Private Sub frmInsertHyperlink_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' When the caller has already filled in the display text, focus starts on the address.
        If Not String.IsNullOrWhiteSpace(txtDisplay.Text) Then
            txtAddress.Focus()
        End If
    End Sub

End Class
