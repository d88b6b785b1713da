''' <summary>
''' Reports an error either by passing it to a caller-supplied error object's RaiseError method or,
''' when none is given, by writing a formatted entry to the event log under the product name. If
''' formatting or reporting throws, the bare message is logged instead and the exception is
''' rethrown.
''' </summary>
Module basError

    ''' <summary>
    ''' Handles the error gracefully.
    ''' </summary>
    Friend Sub HandleError(ByVal oError As Object, _
                           ByVal iLineNumber As Integer, _
                           ByVal sMessage As String, ByVal sLocation As String, ByVal iErrorNumber As Integer)

        Dim sException As String

        Try

            ' Built before the branch, so a bad resource format string lands in the Catch even
            ' when oError is supplied.
            sException = String.Format(My.Resources.ExceptionMessage, vbCrLf & vbCrLf, CStr(iErrorNumber), sMessage, vbCrLf & vbCrLf & sLocation, vbCrLf & CStr(iLineNumber))

            If Not oError Is Nothing Then

                ' oError is typed Object, so RaiseError is bound late, at runtime.
                oError.RaiseError( _
                   iErrorNumber, 1, sMessage, _
                   String.Format(My.Resources.ExceptionLocation, sLocation, iLineNumber), My.Application.Info.Title, _
                   Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, False)

                Return

            Else
                EventLog.WriteEntry(My.Application.Info.ProductName, sException, EventLogEntryType.Error, iErrorNumber)
            End If

        Catch oException As Exception

            Try
                ' Its own failure is swallowed so that the rethrow below still runs.
                EventLog.WriteEntry(My.Application.Info.ProductName, sMessage, EventLogEntryType.Error, iErrorNumber)
            Catch
            End Try

            ' Rethrows the exception caught by the outer Catch and keeps its stack trace.
            Throw

        End Try

    End Sub 'HandleError
End Module
