' Turns exceptions into output for the user: a readable message string, a handler dialog, an
' event-log entry, or a message box that respects right-to-left cultures. HandleException and
' WriteExceptionToEventLog both fall back to ShowMessageBox with the original message if the
' exception handler itself fails.
Option Explicit On

Public Class ExceptionHandler

    ''' <summary>
    ''' Walks the InnerException chain and returns the innermost message, adding a period if it
    ''' lacks one. An outer "Upload failed" wrapping "Connection refused" gives "Connection
    ''' refused.". Nothing yields "." and any failure returns the outer message unchanged.
    ''' </summary>
    Public Shared Function GetFriendlyExceptionMessage(ByVal ex As Exception) As String

        Try
            Dim sMessage As String = String.Empty
            Dim sSocketMessage As String = String.Empty
            If Not ex Is Nothing Then
                Dim nSocketErrorCode As Integer
                sMessage = ex.Message
                Do While Not (ex.InnerException Is Nothing)
                    sMessage = ex.InnerException.Message
                    ex = ex.InnerException
                    If TypeOf (ex) Is System.Net.Sockets.SocketException Then
                        nSocketErrorCode = DirectCast(ex, System.Net.Sockets.SocketException).SocketErrorCode
                    End If
                Loop
            End If
            If Not sMessage.EndsWith(".") Then
                sMessage = sMessage & "."
            End If

            Return sMessage
        Catch
            If Not ex Is Nothing Then
                Return ex.Message
            Else
                Return String.Empty
            End If
        End Try
    End Function

    ''' <summary>
    ''' Shows the exception with no owner window.
    ''' </summary>
    Public Shared Sub HandleException(ByVal oException As Exception)
        HandleException(oException, Nothing)
    End Sub

    Public Shared Sub HandleException(ByVal oException As Exception, owner As System.Windows.Forms.IWin32Window)
        Try
            'Validate state
            If oException Is Nothing Then Return
            'Initialize toolkit
            Windows.Forms.Application.UseWaitCursor = False
            'Display exception to the user
            Dim oHandler As New Zalbevio.Remark.Exceptions.Handler(My.Application.Info, String.Empty, String.Empty) With {.Font = modTheme.oFont}
            ' The application-wide wait cursor is cleared first so the dialog is not shown under
            ' it. The owner may be Nothing, which is what the one-argument overload passes.
            oHandler.Display(oException, owner)
        Catch ex As Exception
            ' If the handler fails, only the original message is shown, titled with the
            ' application name.
            ShowMessageBox(oException.Message.ToString(), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared Sub WriteExceptionToEventLog(ByVal oException As Exception, ByVal eErrorType As Diagnostics.EventLogEntryType)
        Try
            Dim oHandler As New Zalbevio.Remark.Exceptions.Handler(My.Application.Info, String.Empty, String.Empty)
            oHandler.WriteToEventLog(oException, eErrorType)
        Catch ex As Exception
            ShowMessageBox(oException.Message.ToString(), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Delegate Sub HandleExceptionDelegate(ByVal oException As Exception, ByVal oMethod As Reflection.MethodBase)

    ''' <summary>
    ''' Left-to-right cultures use the MessageBoxEx control. Right-to-left cultures use the standard
    ''' MessageBox with RightAlign and RtlReading so the text aligns and reads from the right.
    ''' </summary>
    Friend Shared Function ShowMessageBox(ByVal text As String, ByVal title As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal owner As IWin32Window = Nothing, Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        Dim bIsRightToLeft As Boolean = My.Application.UICulture.TextInfo.IsRightToLeft
        Dim dsRes As DialogResult

        If Not bIsRightToLeft Then
            dsRes = DevComponents.DotNetBar.MessageBoxEx.Show(owner, text, title, buttons, icon, defaultButton)
        Else
            dsRes = MessageBox.Show(owner, text, title, buttons, icon, defaultButton, MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
        End If

        Return dsRes
    End Function

End Class
