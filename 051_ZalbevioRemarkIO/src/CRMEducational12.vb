' Exports the visible rows of a grid to a comma-separated text file through Syncfusion XlsIO, and
' can append to a file that already exists. Save reads its settings from a late-bound oIO object:
' file name, append flag, row range, column list and encoding code. It gets cell text from a
' late-bound oGrid by setting its Row and then calling GetText. Each visible row becomes one
' output row, holding a respondent ID and the concatenated tally values. Errors go to HandleError,
' which raises them on the object stored by SetError or writes them to the event log.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Resources
Imports Syncfusion.XlsIO

<ComClass(CRMEducational12.ClassId, CRMEducational12.InterfaceId, CRMEducational12.EventsId)>
Public Class CRMEducational12

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "D2F84219-4DC7-4F4D-8F33-CD3230E44B68"
    Public Const InterfaceId As String = "655EA52F-B9D8-42B7-AD76-F737B2386416"
    Public Const EventsId As String = "3CE9FA13-96B8-4F9A-AAAF-8B01E7EDFE65"
    ''' <summary>
    ''' Late-bound error object set through SetError; while it is Nothing, HandleError writes to the
    ''' event log instead.
    ''' </summary>
    Dim oError As Object = Nothing
#End Region    ' COM GUIDs

    ''' <summary>
    ''' Returns True only after the temp file has been copied over the target; any exception goes to
    ''' HandleError as error 9000, and the function then returns False.
    ''' </summary>
    Public Function Save(ByRef oIO As Object, ByVal oGrid As Object) As Boolean
        Dim bReturn As Boolean
        Dim sNewFileName As String = String.Empty

        Try
            Dim sFileName As String = oIO.FileName.ToString()

            ' GetTempFileName creates the working file at once; the Finally block deletes it
            ' whether or not the save succeeds.
            sNewFileName = Path.GetTempFileName()

            ' bAppend stays False when the target file is missing, so a fresh workbook is started
            ' even if oIO asked to append.
            Dim bAppend As Boolean

            'Check A TempFile if a file exists
            If (File.Exists(sFileName)) Then
                bAppend = oIO.Append
                If bAppend Then File.Copy(sFileName, sNewFileName, True)
            End If


            Using excelEngine As ExcelEngine = New ExcelEngine()
                Dim book As IWorkbook = Nothing, sheet As IWorksheet = Nothing
                Dim csv As String = ","

                If Not bAppend Then
                    book = excelEngine.Excel.Workbooks.Create(New String() {"Text"})
                    sheet = book.Worksheets("Text")
                Else
                    ' The copied file is parsed with a comma separator, and its first sheet is
                    ' reused; if there is none, a "Text" sheet is created.
                    book = excelEngine.Excel.Workbooks.Open(sNewFileName, csv)
                    sheet = If(book.Worksheets.Count > 0, book.Worksheets(0), book.Worksheets.Create("Text"))
                End If

                book.Version = ExcelVersion.Excel2016

                Dim sResult As Object
                Dim sValue As String = String.Empty

                Dim aCols As New List(Of String)

                ' IO properties
                Dim iLastRow As Integer, iMinStart As Integer

                ' New rows go below the existing content, so appended output follows the old rows.
                iLastRow = sheet.UsedRange.LastRow

                Dim sMockRow As String = String.Empty
                Dim sCollatedAns As String = String.Empty

                ' Rows FirstRow through LastRow are read inclusively; hidden rows are skipped and
                ' take no output row number.
                iMinStart = oIO.FirstRow
                ' Find the first and last responses
                For i As Integer = iMinStart To oIO.LastRow
                    oGrid.Row = i
                    If Not oGrid.RowHidden Then
                        iLastRow += 1

                        ' Check that each column is marked for inclusion and then
                        ' write the value to the file.
                        For j As Integer = 1 To oIO.Columns.Count

                            With oIO.Columns(j)
                                If .FieldInclude Then
                                    sResult = Nothing
                                    oGrid.GetText(.GridColumn, i, sResult)

                                    sValue = If(sResult IsNot Nothing, sResult.ToString(), String.Empty)

                                    ' Select Case True takes the first true flag, so a column
                                    ' marked both TallyInclude and IsRespondentID is only tallied.
                                    Select Case True
                                        Case .TallyInclude
                                            'for every row save the value of answer in separate Mockrows
                                            ' if question are not broken, a loop is used
                                            sCollatedAns += sValue
                                            ' Values are joined with no separator, so "A", "B" and
                                            ' "C" give "ABC"; Continue For moves to the next
                                            ' column.
                                            Continue For

                                        Case .IsRespondentID
                                            'Grabs the respondent ID for the upcoming row
                                            If String.IsNullOrWhiteSpace(sMockRow) Then
                                                sMockRow = sValue
                                            End If
                                    End Select

                                End If

                            End With

                        Next

                        'if we have moved past a block row, write to the file
                        If String.IsNullOrWhiteSpace(sMockRow) Then
                            ' Without an ID, the output row number is used instead: after a last
                            ' used row of 10, the third visible row gets "13".
                            sMockRow = iLastRow.ToString()
                        End If

                        sheet.SetText(iLastRow, 1, sMockRow)
                        sheet.SetText(iLastRow, 2, sCollatedAns)

                        'reset
                        sMockRow = String.Empty
                        sCollatedAns = String.Empty

                    End If

                Next
                Dim oEncoding As System.Text.Encoding = System.Text.Encoding.Default
                ' Codes 0 to 6 choose an encoding, and any other code keeps Default; the empty
                ' Catch also keeps Default if oIO.Encoding can't be read.
                Try
                    Select Case oIO.Encoding
                        Case 0
                            oEncoding = System.Text.Encoding.Default
                        Case 1
                            oEncoding = System.Text.Encoding.ASCII
                        Case 2
                            oEncoding = System.Text.Encoding.BigEndianUnicode
                        Case 3
                            oEncoding = System.Text.Encoding.Unicode
                        Case 4
                            oEncoding = System.Text.Encoding.UTF32
                        Case 5
                            oEncoding = System.Text.Encoding.UTF7
                        Case 6
                            oEncoding = System.Text.Encoding.UTF8
                    End Select
                Catch
                End Try

                ' Only this sheet is written, as comma-separated text, to the temp path.
                sheet.SaveAs(sNewFileName, csv, oEncoding)


                'Syncfusion will not overwrite a file. This code needs to delete old file replace with new file.

                File.Copy(sNewFileName, sFileName, True)
                bReturn = True
            End Using
        Catch ex As Exception
            ' The location is built as assembly name plus method name; GetFileLineNumber gives 0
            ' when no symbol file is present.
            HandleError(New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly().GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
        Finally
            Try
                ' Errors while deleting the temp file are ignored, so they can't replace the save
                ' result or an earlier error.
                If (File.Exists(sNewFileName)) Then
                    File.Delete(sNewFileName)
                End If
            Catch
            End Try
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Call this before Save so that failures are raised on the supplied object rather than logged.
    ''' </summary>
    Public Function SetError(ByRef oErr As Object) As Boolean
        Try
            oError = oErr
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' If reporting itself fails, a plain event log entry is attempted and the reporting exception
    ''' is rethrown; because Save calls this from its Catch, that exception then leaves Save.
    ''' </summary>
    Private Sub HandleError(ByVal iLineNumber As Integer, ByVal sMessage As String, ByVal sLocation As String, ByVal iErrorNumber As Integer)
        Try
            If oError IsNot Nothing Then
                oError.RaiseError(iErrorNumber, 1, sMessage, String.Format(My.Resources.ExceptionLocation, sLocation, iLineNumber), My.Application.Info.Title, Nothing, Nothing, Nothing, 1, Nothing, Nothing, Nothing, False)
            Else
                EventLog.WriteEntry(My.Application.Info.ProductName, String.Format(My.Resources.ExceptionMessage, vbCrLf + vbCrLf, CStr(iErrorNumber), sMessage, vbCrLf + vbCrLf + sLocation, vbCrLf + CStr(iLineNumber)), EventLogEntryType.Error, iErrorNumber)
            End If
        Catch ex As Exception

            Try
                EventLog.WriteEntry(My.Application.Info.ProductName, sMessage, EventLogEntryType.Error, iErrorNumber)
            Catch
            End Try

            Throw
        End Try
    End Sub


End Class
