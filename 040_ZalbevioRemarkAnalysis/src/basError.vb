#Region " Imports "

' System.Diagnostics.EventLog
' System.Exception

#End Region

#Region " basError "

Friend Module basError

	''' <summary>
	''' Writes an error to the Application event log along with information 
	''' to help locate the point at which it occurred.
	''' </summary>
	''' <param name="oError">The Error object containing information about 
	''' the error or an Exception thrown.</param>
	''' <param name="iLineNumber">The line number at which the problem 
	''' occurred.</param>
	''' <param name="sMessage">A string containing an error message for 
	''' logging purposes.</param>
	''' <param name="sLocation">The procedure name and module information 
	''' for locating the code where the error occurred.</param>
	''' <param name="iErrorNumber">The error number associated with the 
	''' problem.</param>
	''' <remarks>Entries written to the log will have the application 
	''' name in the Source column with the Category column set to Error. 
	''' Log entries will also have an Event ID that is unique to this 
	''' application.</remarks>
	Friend Sub HandleError(ByVal oError As Object, ByVal iLineNumber As Integer, ByVal sMessage As String, ByVal sLocation As String, ByVal iErrorNumber As Integer)
		Dim sLogging As String

		Try
			sLogging = String.Format(My.Resources.ExceptionMessage, vbCrLf & vbCrLf, CStr(iErrorNumber), sMessage, vbCrLf & vbCrLf & sLocation, vbCrLf & iLineNumber)
			If (oError Is Nothing) = False Then
				' Late-bound call; an object lacking a matching RaiseError fails at run time
				' and reaches the catch.
				oError.RaiseError(iErrorNumber, 1, sMessage, String.Format(My.Resources.ExceptionLocation, sLocation, iLineNumber), My.Application.Info.Title, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, False)
			Else
				' The error number is used as the Event ID, which WriteEntry accepts only from
				' 0 to 65535.
				System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, sLogging, EventLogEntryType.Error, iErrorNumber)
			End If
		Catch e As Exception
			Try
				' Logs just the raw message in case formatting or the handler failed; a
				' failure here is swallowed so the original exception is rethrown below.
				System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, sMessage, EventLogEntryType.Error, iErrorNumber)
			Catch
			End Try

			Throw
		End Try
	End Sub

End Module

#End Region
