' Routes exceptions to a dialog for the user. IO, UnauthorizedAccess and AccessViolation
' exceptions get the AccessError dialog. All others go to a Zalbevio.Remark.Exceptions.Handler
' built from the application info and the serial number, authentication code and font in Methods.
' The owner window comes from an optional handle. If showing the dialog fails, a plain message box
' shows instead.
Imports System.Windows.Forms
Imports System.IO
Imports DevComponents.DotNetBar

Class ExceptionHandler
    Friend Shared Sub Handle(ByVal ex As Exception)
        Handle(ex, 0)
    End Sub

    Friend Shared Sub Handle(ByVal ex As Exception, Optional ownerHandle As Integer = 0)
        Try
            ' Cleared first so no busy cursor stays over the error dialog, even when ex is
            ' Nothing.
            System.Windows.Forms.Application.UseWaitCursor = False
            If ex Is Nothing Then Exit Sub

            Dim owner As Form = Methods.GetMainForm(ownerHandle)
            If TypeOf (ex) Is System.IO.IOException OrElse TypeOf (ex) Is System.UnauthorizedAccessException OrElse TypeOf (ex) Is System.AccessViolationException Then
                Using errorMessage As New AccessError(ex)
                    errorMessage.ShowDialog(owner)
                End Using
            Else
                Dim handler As Zalbevio.Remark.Exceptions.Handler = GetExceptionHandler()
                handler.Display(ex, owner)
            End If
        Catch oExHandler As Exception
            ' Shows the message of the failure inside the handler, not of the original exception.
            MessageBoxEx.Show(Nothing, oExHandler.Message.ToString(), Methods.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Friend Shared Sub WriteExceptionToEventLog(ByVal oException As Exception, ByVal eErrorType As EventLogEntryType)
        Try
            System.Windows.Forms.Application.UseWaitCursor = False
            GetExceptionHandler().WriteToEventLog(oException, eErrorType)
        Catch oExHandler As Exception
            ' Unlike Handle, this fallback shows the original exception's message.
            MessageBoxEx.Show(Nothing, oException.Message.ToString(), Methods.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Shared Function GetExceptionHandler() As Exceptions.Handler
        ' Built on each call, so it uses the serial, code and font values current at that moment.
        Dim handler As New Zalbevio.Remark.Exceptions.Handler(My.Application.Info, Methods.SerialNumber, Methods.AuthenticationCode)
        handler.Font = New Font(Methods.FontName, CType(Methods.FontSize, Single))

        Return handler
    End Function
End Class
