Imports Syncfusion.XlsIO

Partial Public Class Excel102

    ''' <summary>
    ''' Writes the row's values into the sheet from (iRow, iCol) rightwards: numbers as numbers,
    ''' anything else as text, and nothing for DBNull.
    ''' </summary>
    Private Sub FillRowWithRow(ByVal iRow As Integer, ByVal iCol As Integer, ByRef oSheet As IWorksheet, ByVal oRow As DataRow)
        For Each oValue As Object In oRow.ItemArray
            If IsNumeric(oValue) AndAlso Not TypeOf oValue Is String Then
                oSheet(iRow, iCol).Number = CDbl(oValue)
            ElseIf Not IsDBNull(oValue) Then
                oSheet(iRow, iCol).Text = CStr(oValue)
            End If
            iCol += 1
        Next
    End Sub

    ' The serial number and code the answer key authenticates with, as Excel11 hands them on.
    Private Function GCSerialNumberKey() As String
        Return "<SERIAL_NUMBER>"
    End Function

    Private Function GCAuthenticationCodeKey() As String
        Return "<AUTHENTICATION_CODE>"
    End Function

End Class
