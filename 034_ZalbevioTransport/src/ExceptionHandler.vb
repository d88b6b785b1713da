''' <summary>
''' Reports exceptions in a WinForms app by reducing an exception chain to its innermost message,
''' showing exceptions in a dialog from the Remark.Exceptions library, or writing them to the event
''' log. If that dialog or the event-log write throws, the fallback is a plain message box with the
''' original exception's message. ShowMessageBox chooses the message box to use from the UI
''' culture's text direction.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Public Class ExceptionHandler

    Private Delegate Sub HandleExceptionDelegate(ByVal oException As Exception, ByVal oMethod As System.Reflection.MethodBase)

    ''' <summary>
    ''' Follows InnerException to the innermost exception and returns its message with a trailing
    ''' period added if missing. For example, "Save failed" wrapping "Disk full" yields "Disk
    ''' full."; a null argument yields ".".
    ''' </summary>
    Public Shared Function GetFriendlyExceptionMessage(ex As Exception) As String
        Try
            Dim sMessage As String = String.Empty
            If ex IsNot Nothing Then
                sMessage = ex.Message
                While ex.InnerException IsNot Nothing
                    sMessage = ex.InnerException.Message
                    ' Because ex is reassigned here, the Catch block returns the message of the
                    ' deepest exception reached.
                    ex = ex.InnerException
                End While
            End If
            If Not sMessage.EndsWith(".") Then
                sMessage &= "."
            End If
            Return sMessage
        Catch exError As Exception
            If ex IsNot Nothing Then
                Return ex.Message
            End If
            Return String.Empty
        End Try
    End Function

#Region "Handle Exception"

    Public Overloads Shared Sub HandleException(oException As Exception)
        HandleException(oException, Nothing)
    End Sub

    Public Overloads Shared Sub HandleException(oException As Exception, owner As IWin32Window)
        Try
            If oException Is Nothing Then Exit Sub
            ' Clears any wait cursor so the dialog does not appear under a busy cursor.
            Application.UseWaitCursor = False
            Dim oMsgExcDialog As New Remark.Exceptions.Handler(My.Application.Info, String.Empty, String.Empty) With {.Font = modUtils.oFont}
            Call oMsgExcDialog.Display(oException, owner)
        Catch ex As Exception
            ' Runs only if building or showing the dialog throws.
            ShowMessageBox(oException.Message.ToString(), My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Overloads Shared Sub WriteExceptionToEventLog(oException As Exception, eErrorType As EventLogEntryType)
        Try
            Dim oMsgExcDialog As New Remark.Exceptions.Handler(My.Application.Info, String.Empty, String.Empty)
            oMsgExcDialog.WriteToEventLog(oException, eErrorType)
        Catch ex As Exception
            ShowMessageBox(oException.Message.ToString(), My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

    Friend Shared Function ShowMessageBox(text As String, title As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, Optional owner As IWin32Window = Nothing, Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        Dim eResult As DialogResult
        ' Left-to-right cultures get the DotNetBar box, and right-to-left cultures get the
        ' standard MessageBox with right-aligned RTL reading.
        If Not My.Application.UICulture.TextInfo.IsRightToLeft Then
            eResult = DevComponents.DotNetBar.MessageBoxEx.Show(owner, text, title, buttons, icon, defaultButton)
        Else
            eResult = MessageBox.Show(owner, text, title, buttons, icon, defaultButton, MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)
        End If
        Return eResult
    End Function

End Class
