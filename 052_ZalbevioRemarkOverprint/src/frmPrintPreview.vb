''' <summary>
''' Clears the wait cursor once the preview browser finishes loading.
''' </summary>
Public Class frmPrintPreview

    Private Sub webPreview_DocumentCompleted(sender As Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles webPreview.DocumentCompleted
        Me.UseWaitCursor = False
    End Sub

End Class
