Namespace Global.MELTEDORException

    ''' <summary>
    ''' The kinds of error its callers report; General is the one they use.
    ''' </summary>
    Public Enum ExceptionTypes
        General
    End Enum

    ''' <summary>
    ''' Shows an exception in frmExceptionDialog: one formatted message per exception of the
    ''' InnerException chain, the stack trace and the method that threw. The dialog's hidden
    ''' buttons 2 and 3 are shown with the given captions when asked for.
    ''' </summary>
    Public Class clsException

        Public Sub DisplayException(ByVal oException As Exception, ByVal bShowDialog As Boolean, Optional ByVal eType As ExceptionTypes = ExceptionTypes.General, Optional ByVal bShowButton2 As Boolean = False, Optional ByVal sButton2Text As String = Nothing, Optional ByVal bShowButton3 As Boolean = False, Optional ByVal sButton3Text As String = Nothing)
            If oException Is Nothing OrElse Not bShowDialog Then Return
            Dim oMessages As New List(Of String)
            Dim oCurrent As Exception = oException
            While oCurrent IsNot Nothing
                oMessages.Add(oCurrent.GetType().FullName & ": " & oCurrent.Message)
                oCurrent = oCurrent.InnerException
            End While
            Using oDialog As New Zalbevio.Exceptions.frmExceptionDialog
                oDialog.ExceptionMessages = oMessages
                oDialog.StackTrace = oException.StackTrace
                oDialog.Method = oException.TargetSite
                oDialog.cmdButton2.Visible = bShowButton2
                oDialog.cmdButton2.Text = If(sButton2Text, oDialog.cmdButton2.Text)
                oDialog.cmdButton3.Visible = bShowButton3
                oDialog.cmdButton3.Text = If(sButton3Text, oDialog.cmdButton3.Text)
                oDialog.ShowDialog()
            End Using
        End Sub

    End Class

End Namespace
