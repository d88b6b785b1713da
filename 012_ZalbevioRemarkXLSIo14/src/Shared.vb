' Provides worksheet trimming and error-reporting helpers. DeleteUnusedColumns deletes blank
' columns from the right until it reaches one holding a non-blank value. The HandleError overloads
' report a message through a late-bound error object when one is passed, and write to the Windows
' event log otherwise. If reporting fails, they log once more and rethrow.
Imports System.Reflection
Imports Syncfusion.XlsIO

Friend Module [Shared]

	Public Sub DeleteUnusedColumns(ByVal oWorksheet As IWorksheet)
		' Columns are scanned right to left, and the method exits at the first one with a
		' non-blank cell, so only trailing blank columns go; with data in columns 1–3 and blanks
		' in 4–5, columns 5 and 4 are deleted.
		For lCntCol As Integer = oWorksheet.UsedRange.LastColumn To 1 Step -1
			For lCntRow As Integer = 1 To oWorksheet.UsedRange.LastRow
				If oWorksheet.Contains(lCntRow, lCntCol) AndAlso Not String.IsNullOrWhiteSpace(oWorksheet.GetValueRowCol(lCntRow, lCntCol).ToString) Then
					Exit Sub
				End If
			Next
			oWorksheet.DeleteColumn(lCntCol)
		Next
	End Sub

	Public Sub HandleError(ByVal oError As Object, ByVal sMessage As String)
		Try
			If oError IsNot Nothing Then
				' oError is typed Object, so MsgBoxEx is resolved at run time, and Missing.Value
				' fills an optional argument.
				oError.MsgBoxEx(My.Resources.TOTVSFormat, sMessage, 1, Missing.Value, My.Resources.OKButton)
				Return
			End If
			System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, sMessage,
												   EventLogEntryType.Error, 9000)
		Catch ex As Exception
			Try
				' Event id 9001 marks a failed report, as opposed to the 9000 used for a direct
				' log entry.
				System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, sMessage, EventLogEntryType.Error,
													   9001)
			Catch
			End Try

			Throw
		End Try
	End Sub

	Public Sub HandleError(ByVal oError As Object, ByVal iLineNumber As Integer, ByVal ex As Exception,
						   ByVal sLocation As String, ByVal iErrorNumber As Integer)
		' The full exception text, including the stack trace, is logged here; the overload called
		' next receives only ex.Message.
		EventLog.WriteEntry(My.Application.Info.ProductName, ex.ToString(), EventLogEntryType.Error, iErrorNumber)
		HandleError(oError, iLineNumber, ex.Message, sLocation, iErrorNumber)
	End Sub

	Public Sub HandleError(ByVal oError As Object, ByVal iLineNumber As Integer, ByVal sMessage As String,
						   ByVal sLocation As String, ByVal iErrorNumber As Integer)
		Try
			Dim sLogMessage As String = String.Format(My.Resources.ExceptionMessage, vbCrLf & vbCrLf, CStr(iErrorNumber), sMessage, vbCrLf & vbCrLf & sLocation, vbCrLf & iLineNumber)
			If oError IsNot Nothing Then
				oError.RaiseError(iErrorNumber, 1, sMessage,
								  String.Format(My.Resources.ExceptionLocation, sLocation, iLineNumber),
								  My.Application.Info.Title, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, False)
				Return
			End If
			System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, sLogMessage,
												   EventLogEntryType.Error, iErrorNumber)
		Catch ex As Exception
			Try
				' The fallback logs the raw message rather than sLogMessage, because the failure
				' may have come from formatting it.
				System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, sMessage,
													   EventLogEntryType.Error,
													   iErrorNumber)
			Catch
			End Try

			Throw
		End Try
	End Sub
End Module
