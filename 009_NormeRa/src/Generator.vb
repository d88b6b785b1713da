' Saves a grid's columns and rows as a fixed-width data file (.dat) plus a text codebook (.cod)
' that describes each field, and reads both back into a grid. Save runs SaveCodeBook first: it
' builds one entry per non-image host column, or several numbered entries for a multi column,
' sizes each field, assigns start positions and writes the .cod file. SaveData then writes each
' grid row with the same entries in the same order. Open parses the .cod file, maps its source
' columns back onto host columns, then either builds a blank template's columns or checks the
' existing template before LoadData fills the grid. Failures go through ErrHandler, whose shared
' error object set by SetError applies to every instance.
Imports System.IO

''' <summary>
''' Exposes the class to COM under the three fixed identifiers below, so registered clients depend
''' on them not changing.
''' </summary>
<ComClass(Generator.ClassId, Generator.InterfaceId, Generator.EventsId)>
Public Class Generator

    Public Const ClassId As String = "AD470A4E-1E3F-4745-8397-06C445729D5E"
    Public Const InterfaceId As String = "57C87D9D-C8A6-4A14-A90A-3B7331696289"
    Public Const EventsId As String = "82C30930-D0A7-4FE2-B793-6E862FF99EB5"

    ''' <summary>
    ''' COM-visible classes need a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reports errors through a late-bound error object when one has been supplied, and otherwise
    ''' through a log file and a message box.
    ''' </summary>
    Private Class ErrHandler
        ''' <summary>
        ''' Shared, so the object passed to SetError applies to all Generator instances until it is
        ''' replaced; Nothing selects the log-file path.
        ''' </summary>
        Public Shared Property oError As Object

        Public Sub New()

        End Sub

        Public Enum MELTEDORErrorType
            MELTEDORErrorTypeVB
            MELTEDORErrorTypeProgram
            MELTEDORErrorTypeMessage
        End Enum
        Public Enum MELTEDORErrorStyle
            MELTEDORErrorStyleError
            MELTEDORErrorStyleWarning
            MELTEDORErrorStyleInformation
            MELTEDORErrorStyleQuestion
        End Enum
        Public Enum MELTEDORErrorDefaultButton
            MELTEDORErrorDefaultButton1 = 1
            MELTEDORErrorDefaultButton2 = 2
            MELTEDORErrorDefaultButton3 = 3
        End Enum
        Public Enum MELTEDORVisualTheme
            MELTEDORVisualTheme2000
            MELTEDORVisualThemeVista
            MELTEDORVisualTheme2003
            MELTEDORVisualThemeXP
        End Enum
        Public Enum MELTEDOREventLogType
            MELTEDOREventLogTypeError = 1
            MELTEDOREventLogTypeWarning = 2
            MELTEDOREventLogTypeInformation = 4
            MELTEDOREventLogTypeAuditSuccess = 8
            MELTEDOREventLogTypeAuditFailure = 10
        End Enum
        ''' <summary>
        ''' Callers pass the line number from a StackFrame built with file info, which is 0 when no
        ''' debug symbols are present, and a method name that gets the "NormeRa." prefix.
        ''' </summary>
        Public Shared Sub DisplayError(ByVal lineNumber As Integer, ByVal message As String, ByVal location As String, ByVal errorNum As Integer, Optional ByVal ErrorName As String = "Error Saving to StatPac")
            Try
                If oError IsNot Nothing Then
                    ' if MELTEDORError is being used then raise the error through that so that the user can
                    ' have more control over how the error is displayed
                    oError.Style = MELTEDORErrorStyle.MELTEDORErrorStyleError 'Default Style
                    ' Late-bound call, so the argument count and order must match the error
                    ' object's RaiseError signature at run time.
                    oError.RaiseError(errorNum, MELTEDORErrorType.MELTEDORErrorTypeProgram, message, "NormeRa." & location & ", Line:" & lineNumber, ErrorName, Nothing, Nothing, Nothing, MELTEDORErrorDefaultButton.MELTEDORErrorDefaultButton1, Nothing, Nothing, Nothing, False)
                Else
                    ' The log sits in the application base directory, and append mode adds one
                    ' line per error, creating the file if needed.
                    Dim sPath = AppDomain.CurrentDomain.BaseDirectory & "Error.log"
                    Dim fLogFile = New StreamWriter(sPath, True)
                    Dim sError = "Error with NormeRa, Line: " & lineNumber & ": " & message & ", Error# " & errorNum & ", Location: " & "NormeRa." & location & ", Time: " & Format(Now, "General Date")
                    fLogFile.WriteLine(sError)
                    fLogFile.Close()
                    fLogFile = Nothing

                    ' The modal box appears only after the line is written, so the log is kept
                    ' even if the user never dismisses it.
                    MsgBox(sError)
                End If
            Catch ex As Exception
                ' Any failure in the error object or in file logging ends here, and the original
                ' error is then only shown, never logged.
                MsgBox("An error occured while attempting to log the following error: " & vbNewLine & "Error with NormeRa, Line: " & lineNumber & ": " & message & ", Error# " & errorNum & ", Location: " & "NormeRa." & location & ", Time: " & Format(Now, "General Date"))
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Text is written as "A" and maps to host data type 1; Numeric is written as "N" and maps to
    ''' 0.
    ''' </summary>
    Public Enum DataType
        Text
        Numeric
    End Enum

    ''' <summary>
    ''' Ordered list of field entries, and that order is both the block order in the .cod file and
    ''' the field order within each .dat line.
    ''' </summary>
    Private Class Codebook
        Public Property Entries As New List(Of CodebookEntry)
        Public Overrides Function ToString() As String
            Try
                Dim sw As New StringWriter
                ' Fixed header lines come first, then a modified date written as month-day-year
                ' with no zero padding.
                sw.WriteLine("Version: 14.0")
                sw.WriteLine("Created By: Remark Office")
                sw.WriteLine("Serial Number: 79999 ")
                sw.WriteLine("Last Modified: " & Date.Today.Month & "-" & Date.Today.Day & "-" & Date.Today.Year)
                sw.WriteLine()

                For Each Entry In Entries
                    ' Each formatted block already ends with a line break, so WriteLine leaves a
                    ' blank line between blocks.
                    sw.WriteLine(Entry.GetFormattedString)
                Next

                Return sw.ToString
            Catch ex As Exception
                ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 400)
                ' Nothing here reaches SaveCodeBook's WriteLine, which then writes only a line
                ' break.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Assigns cumulative 1-based start positions in list order; for lengths 3, 1 and 5 the
        ''' starts are 1, 4 and 5. It must run after every length is final and the list order is
        ''' settled, because both the codebook and SaveData rely on these positions.
        ''' </summary>
        Public Sub SetStartingColumns()
            Try
                Dim iCurCol As Integer = 1
                For Each Entry In Entries
                    Entry.StartingDataColumn = iCurCol
                    iCurCol += Entry.Length
                Next
            Catch ex As Exception
                ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 300)
            End Try
        End Sub

        ''' <summary>
        ''' A block starts at any line containing "Name", and the next four lines are read by
        ''' position as format, start column, question and responses. Trailing flag lines are
        ''' skipped by the outer loop because they lack "Name". Entries is cleared first, so a
        ''' second call replaces rather than appends.
        ''' </summary>
        Public Sub BuildFromString(ByVal sCodebook As String)
            Try
                Dim sr As New IO.StringReader(sCodebook)
                Dim sLine = sr.ReadLine

                Dim Entry As CodebookEntry
                Dim sFormat As String
                Dim iCurSourceColumn As Integer = 1
                Dim sLastQuestion As String = String.Empty
                Entries.Clear()

                Do Until sLine Is Nothing

                    ' Contains is case-sensitive and matches anywhere in the line, but question
                    ' lines are consumed by position and never reach this test.
                    If sLine.Contains("Name") Then
                        Entry = New CodebookEntry
                        Entry.Name = GetDataAfterEqualsSign(sLine)

                        sLine = sr.ReadLine
                        ' A format such as "A12" gives Text with length 12. An unknown letter
                        ' leaves the default Text, and an empty value throws on sFormat(0), which
                        ' goes to the catch below.
                        sFormat = GetDataAfterEqualsSign(sLine)
                        Select Case sFormat(0)
                            Case "A"c
                                Entry.Format = DataType.Text
                            Case "N"c
                                Entry.Format = DataType.Numeric
                        End Select
                        Entry.Length = CInt(sFormat.Substring(1))

                        sLine = sr.ReadLine
                        ' The setter clamps to at least 1, so a parsed 0 or negative start becomes
                        ' 1.
                        Entry.StartingDataColumn = CInt(GetDataAfterEqualsSign(sLine))
                        sLine = sr.ReadLine
                        Entry.Question = GetDataAfterEqualsSign(sLine)

                        sLine = sr.ReadLine
                        ' Responses are written as "Yes^^No^^". Splitting on one "^" yields "Yes",
                        ' "", "No", "", "", and the whitespace check below keeps only Yes and No.
                        Dim iaResponses = GetDataAfterEqualsSign(sLine).Split("^"c)
                        For Each sResponse In iaResponses
                            If Not String.IsNullOrWhiteSpace(sResponse) Then
                                Entry.Response.Add(sResponse)
                            End If
                        Next
                        ' The copy shares this Entry's Response list, but a new Entry is created
                        ' for each block, so lists are never shared across blocks.
                        Entries.Add(Entry.Copy)
                    End If
                    sLine = sr.ReadLine
                Loop

                ' Consecutive entries with the same non-empty question share one source column.
                ' Questions Q1, Q2, Q2, Q3 give columns 1, 2, 2, 3: on the second Q2 the counter
                ' is at 3 and is stepped back to 2. This regroups the numbered slots that
                ' SaveCodeBook writes for a multi column.
                For Each Entry In Entries
                    If Not String.IsNullOrEmpty(sLastQuestion) Then
                        ' An empty previous question skips the test, so entries with empty
                        ' questions always get separate columns.
                        If sLastQuestion = Entry.Question Then iCurSourceColumn -= 1
                    End If
                    Entry.RooSourceColumn = iCurSourceColumn
                    sLastQuestion = Entry.Question
                    iCurSourceColumn += 1
                Next

            Catch ex As Exception
                ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 250)
            End Try
        End Sub

        ''' <summary>
        ''' With no "=" IndexOf returns -1, so the whole trimmed line is returned. A Nothing line at
        ''' end of input throws, which sends BuildFromString to its catch with only the entries
        ''' parsed so far and no source columns assigned.
        ''' </summary>
        Private Function GetDataAfterEqualsSign(ByVal sUnparsedLine As String) As String
            Return sUnparsedLine.Substring(sUnparsedLine.IndexOf("=", 0) + 1).Trim
        End Function

    End Class

    ''' <summary>
    ''' One field of the codebook: its width and type in the data file, its question and allowed
    ''' responses, and the host column it comes from.
    ''' </summary>
    Private Class CodebookEntry
        Public Property Format As DataType
        Public Property Length As Integer
        Public Property Question As String
        Public Property Response As New List(Of String)

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                ' Rejects names that begin with a digit, or with "V" followed by a digit. An empty
                ' name, or the single letter "V", throws an index error here instead of the
                ' resource message.
                If Char.IsDigit(Value(0)) OrElse (Value(0) = "V"c AndAlso Char.IsDigit(Value(1))) Then
                    Throw New ArgumentException(My.Resources.QuestionNameError)
                End If
                _name = Value
            End Set
        End Property

        Public Property StartingDataColumn() As Integer
            Get
                Return _startingDataColumn
            End Get
            Set(ByVal Value As Integer)
                ' Clamping means an assigned start is never below 1, so the check in
                ' GetFormattedString can only fire for an entry whose start was never set and
                ' stays at 0.
                _startingDataColumn = Math.Max(1, Value)
            End Set
        End Property
        Private _startingDataColumn As Integer

        Public Property RooSourceColumn() As Integer
            Get
                Return _rooSourceColumn
            End Get
            Set(ByVal Value As Integer)
                ' Same clamp, so a source column read back from the codebook is at least 1.
                _rooSourceColumn = Math.Max(1, Value)
            End Set
        End Property
        Private _rooSourceColumn As Integer

        Private _name As String

        ''' <summary>
        ''' Builds one block such as "Name = Q1", "Format = A3", "StartingColumn = 1", "Question =
        ''' ...", "Response = Yes^^No^^", followed by three fixed flag lines, which BuildFromString
        ''' reads back positionally.
        ''' </summary>
        Public Function GetFormattedString() As String
            Try
                ' An entry that SetStartingColumns never reached fails here, and the catch returns
                ' Nothing.
                If Me.StartingDataColumn < 1 Then Throw New Exception(My.Resources.DataColumnNotInitializedError)

                Dim s As String = String.Empty
                Dim sDataType As String = String.Empty
                Select Case Me.Format
                    Case DataType.Text
                        sDataType = "A"
                    Case DataType.Numeric
                        sDataType = "N"
                End Select

                s += "Name = " & Name
                s += vbCrLf
                s += "Format = " & sDataType & Me.Length
                s += vbCrLf
                s += "StartingColumn = " & Me.StartingDataColumn
                s += vbCrLf
                s += "Question = " & Me.Question
                s += vbCrLf
                s += "Response = "
                For Each sPossibilty In Me.Response
                    If Not String.IsNullOrEmpty(sPossibilty) Then
                        s += sPossibilty & "^^"
                    End If
                Next
                s += vbCrLf
                s += "MissingAllowed = 1"
                s += vbCrLf

                s += "CapsLock = 0"
                s += vbCrLf

                s += "AutoAdvance = 1"
                s += vbCrLf

                Return s
            Catch ex As Exception
                ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 200)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Field-by-field copy in which Response refers to the same list as the source, so all
        ''' copies made from one entry share a single answer list. Name passes through the
        ''' validating setter again, and Nothing is returned on failure.
        ''' </summary>
        Public Function Copy() As CodebookEntry
            Try
                Dim Entry As New CodebookEntry With {
                    .Length = Me.Length,
                    .Name = Me.Name,
                    .Question = Me.Question,
                    .Response = Me.Response,
                    .Format = Me.Format,
                    .RooSourceColumn = Me.RooSourceColumn,
                    .StartingDataColumn = Me.StartingDataColumn
                }
                Return Entry

            Catch ex As Exception
                ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 100)
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Always returns True, and the object stays in effect for later calls on any instance.
    ''' </summary>
    Public Function SetError(ByRef oErr As Object) As Boolean
        ErrHandler.oError = oErr
        Return True
    End Function

    ''' <summary>
    ''' AndAlso means the data file is written only when the codebook save succeeded, and SaveData
    ''' depends on the entries and start positions that SaveCodeBook fills into this shared
    ''' Codebook.
    ''' </summary>
    Public Function Save(ByRef oIO As Object, ByRef oGrid As Object) As Boolean
        Try
            Dim oCodeBook As New Codebook
            Return SaveCodeBook(oIO, oGrid, oCodeBook) AndAlso SaveData(oIO, oGrid, oCodeBook)
        Catch ex As Exception
            ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, "Save", 700, "Error Saving to StatPac")
            Return False
        End Try
    End Function

    Public Function Open(ByRef oIO As Object, ByRef oGrid As Object) As Boolean
        Try
            Dim oCodeBook As New Codebook

            ' read in the codebook file
            Dim sCodeBook = IO.Path.ChangeExtension(oIO.FileName, ".cod")
            ' FileMode.Open throws when the .cod file is missing, which the outer catch turns into
            ' a False result.
            Using sr As New StreamReader(New FileStream(sCodeBook, FileMode.Open))
                oCodeBook.BuildFromString(sr.ReadToEnd())
            End Using

            ' The codebook numbers source columns without the image columns, which the save
            ' skips, so they are mapped back onto the host columns here.
            Dim lstHostColumns As New List(Of Integer)
            ' Host column 0 is excluded here exactly as in SaveCodeBook. With column 1 an image
            ' and columns 2 and 3 not, the list is [2, 3], so codebook source 1 maps to 2 and
            ' source 2 maps to 3. Sources beyond the list keep their number.
            For iCol As Integer = 1 To oIO.Columns.Count - 1
                If Not oIO.Columns(iCol).IsImage Then lstHostColumns.Add(iCol)
            Next
            For Each oEntry In oCodeBook.Entries
                If oEntry.RooSourceColumn <= lstHostColumns.Count Then oEntry.RooSourceColumn = lstHostColumns(oEntry.RooSourceColumn - 1)
            Next

            ' A blank template takes its columns from the codebook. A codebook that doesn't
            ' match the current template stops the load before any grid cell is written.
            If oIO.Columns.IncludeCount = 0 Then
                If Not ConstructColumns(oIO, oGrid, oCodeBook) Then Return False
            ElseIf Not CheckTemplate(oIO, oGrid, oCodeBook) Then
                ' A mismatch is reported with its own resource texts and error number, and the
                ' grid is left untouched.
                ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, My.Resources.TemplateMismatchErrorDescription, System.Reflection.MethodBase.GetCurrentMethod.Name, 6111, My.Resources.TemplateMismatchError)
                Return False
            End If

            ' Column setup or the template check must happen first, because LoadData writes cells
            ' by the remapped source columns.
            Return LoadData(oIO, oGrid, oCodeBook)

        Catch ex As Exception
            ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 800, "Error Saving to StatPac")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads the .dat file one record per line, cutting each field by its start position and
    ''' length, and writes into the grid from row 1 downward.
    ''' </summary>
    Private Function LoadData(ByRef oIO As Object, ByRef oGrid As Object, ByVal oCodeBook As Codebook) As Boolean
        Try
            Dim sPath = IO.Path.ChangeExtension(oIO.FileName, ".dat")
            Using sr As New StreamReader(New FileStream(sPath, FileMode.Open))
                ' Column 0 matches no source column, which is always at least 1, so the first
                ' entry of every line takes the single-value branch.
                oGrid.Col = 0
                oGrid.Row = 1
                Dim input_line = sr.ReadLine

                ' Loading stops at the first empty line or at end of file.
                Do While Not String.IsNullOrEmpty(input_line) AndAlso input_line IsNot Nothing
                    For Each oEntry In oCodeBook.Entries
                        ' A line shorter than a field's end makes Substring throw, so the load
                        ' returns False after the earlier rows have already been written.
                        Dim data = input_line.Substring(oEntry.StartingDataColumn - 1, oEntry.Length)
                        data = data.Trim
                        ' if we are dealing with a multi grid, save it all in one column
                        If oGrid.Col = oEntry.RooSourceColumn Then
                            If Not String.IsNullOrEmpty(data) AndAlso Not String.IsNullOrEmpty(data) AndAlso Asc(data) > 32 Then
                                If oGrid.Text.StartsWith("(") Then oGrid.Text = oGrid.Text.Split("(".Chars(0), ")".Chars(0))(1)
                                oGrid.Text = "(" + oGrid.Text & "," & data & ")"
                            End If
                        Else 'must be a single qustion type
                            ' The first slot of a multi also lands here, so a multi with only one
                            ' filled slot stays plain, without parentheses.
                            oGrid.Col = oEntry.RooSourceColumn
                            oGrid.Text = data
                        End If
                    Next
                    input_line = sr.ReadLine
                    ' Column is reset to 0 so that the next line's first entry again takes the
                    ' single-value branch.
                    oGrid.Row += 1
                    oGrid.Col = 0
                Loop
            End Using
            Return True
        Catch ex As Exception
            ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 775, "Error Saving to StatPac")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each entry's host column must have a field name contained in the entry name, so "Q2_1"
    ''' passes for "Q2", and a type code matching its format. The count of distinct source columns
    ''' must equal IncludeCount. For entries Q1, Q2_1 and Q2_2 on columns 1, 2 and 2 the count is 2.
    ''' Exceptions return False silently, and Open then reports them as a template mismatch.
    ''' </summary>
    Private Function CheckTemplate(ByRef oIO As Object, ByRef oGrid As Object, ByRef oCodeBook As Codebook) As Boolean
        Try
            Dim iroottype As Integer
            Dim iRooTCountCurrentSource As New Dictionary(Of Integer, Boolean)
            For Each Entry In oCodeBook.Entries
                Dim oCol = oIO.Columns(Entry.RooSourceColumn)
                If Not iRooTCountCurrentSource.ContainsKey(Entry.RooSourceColumn) Then iRooTCountCurrentSource.Add(Entry.RooSourceColumn, True)
                If Not Entry.Name.Contains(oCol.FieldName) Then Return False

                Select Case Entry.Format
                    Case DataType.Text
                        iroottype = 1
                    Case DataType.Numeric
                        iroottype = 0
                End Select
                If oCol.DataType <> iroottype Then Return False
            Next

            If oIO.Columns.IncludeCount <> iRooTCountCurrentSource.Count Then Return False

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills a blank template from the codebook. An entry whose non-empty question equals the one
    ''' already set on its column is a further slot of a multi. For slots Q_1, Q_2 and Q_3, the
    ''' first sets name, type and question, the second sets MultsAllowed to 2 and the third raises
    ''' it to 3, which matches the slot count SaveCodeBook writes.
    ''' </summary>
    Private Function ConstructColumns(ByRef oIO As Object, ByRef oGrid As Object, ByRef oCodeBook As Codebook) As Boolean
        Try
            For Each Entry In oCodeBook.Entries
                Dim ioColumn = oIO.Columns(Entry.RooSourceColumn)
                If Not String.IsNullOrEmpty(Entry.Question) AndAlso ioColumn.QuestionText = Entry.Question Then
                    If ioColumn.MultsAllowed = 0 Then 'Naming In StatPac Starts at 2 for the first multiContinuation.
                        ioColumn.MultsAllowed = 2
                    Else
                        ioColumn.MultsAllowed = CShort(ioColumn.MultsAllowed + 1)
                    End If
                Else
                    ioColumn.FieldName = Entry.Name
                    ioColumn.FieldType = 0
                    Dim iAnswerCount = ioColumn.AnswerList.Count
                    For Each sanswer In Entry.Response
                        ' Answers are added only if the column had none before this entry, so a
                        ' column is never filled with answers twice.
                        If Not String.IsNullOrEmpty(sanswer) AndAlso iAnswerCount = 0 Then
                            ioColumn.AnswerList.Add(sanswer)
                        End If
                    Next
                    Select Case Entry.Format
                        Case DataType.Text
                            ioColumn.DataType = 1
                        Case DataType.Numeric
                            ioColumn.DataType = 0
                    End Select
                    ioColumn.QuestionText = Entry.Question
                End If
                ioColumn = Nothing
            Next

            Return True
        Catch ex As Exception
            ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 725, "Error Saving to StatPac")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one line per grid row from FirstRow to LastRow. Each line joins every entry's value
    ''' padded to its Length with no delimiters, so positions match the start columns from
    ''' SetStartingColumns.
    ''' </summary>
    Private Function SaveData(ByRef oIo As Object, ByRef oGrid As Object, ByRef oCodeBook As Codebook) As Boolean
        Try
            Dim sPath = IO.Path.ChangeExtension(oIo.FileName, ".dat")
            ' The old file is deleted first because CreateNew throws when the file exists.
            If File.Exists(sPath) Then File.Delete(sPath)
            Using fs As New FileStream(sPath, FileMode.CreateNew)
                Using sw As New StreamWriter(fs)
                    Dim sBuildString As String = String.Empty
                    Dim sCellValue As String
                    Dim lstStringValues As New List(Of String)

                    ' Starting both at -1 forces a cell read for the first entry of the first row.
                    oGrid.Row = -1
                    oGrid.Col = -1
                    For iRow As Integer = oIo.FirstRow To oIo.LastRow
                        For Each Entry In oCodeBook.Entries
                            'it a different source column or we are on the next row...
                            ' get the new values.
                            If oGrid.Col <> Entry.RooSourceColumn OrElse oGrid.Row <> iRow Then
                                oGrid.Col = Entry.RooSourceColumn
                                oGrid.Row = iRow

                                lstStringValues.Clear()
                                sCellValue = oGrid.Text
                                ' In a multi column, a leading "(" marks a multi value, and the
                                ' first and last characters are dropped, so "(a,b)" becomes "a,b".
                                If oIo.Columns(Entry.RooSourceColumn).MultsAllowed > 0 Then
                                    If sCellValue.Length > 1 AndAlso sCellValue(0) = "("c Then
                                        sCellValue = sCellValue.Substring(1, sCellValue.Length - 2)
                                    End If
                                    ' "a,b" becomes a and b; with three slots the third gets an
                                    ' empty value. A plain "a" gives a single value, and values
                                    ' beyond the slot count are dropped when the list is cleared
                                    ' for the next column.
                                    lstStringValues.AddRange(sCellValue.Split(","c))
                                Else
                                    lstStringValues.Add(sCellValue)
                                End If
                            End If

                            If lstStringValues.Count > 0 Then 'we want to finish off a multi that doesnt have its full amount of responses
                                sCellValue = lstStringValues(0)
                                lstStringValues.RemoveAt(0)
                            Else 'we have already used up our multi stack.
                                sCellValue = String.Empty
                            End If
                            ' Values outside the answer list are blanked, the same filter
                            ' SaveCodeBook used when it measured widths.
                            If Entry.Response.Count > 0 AndAlso Not Entry.Response.Contains(sCellValue) Then
                                sCellValue = String.Empty
                            End If
                            ' Throwing here returns False from Save after the .cod file is already
                            ' complete and the .dat file has been partly written.
                            If sCellValue.Length > Entry.Length Then
                                Throw New Exception(My.Resources.DataOverflowError)
                            End If
                            ' pad to the length of the column if needed
                            Do While sCellValue.Length < Entry.Length
                                ' Length 3 turns "ab" into "ab ".
                                sCellValue += " "
                            Loop
                            sBuildString += sCellValue
                        Next
                        sw.WriteLine(sBuildString)
                        sBuildString = String.Empty
                    Next
                End Using
            End Using
            Return True
        Catch ex As Exception
            ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 600, "Error Saving to StatPac")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the codebook from the host columns and writes it, leaving the entries in oCodeBook
    ''' for SaveData.
    ''' </summary>
    Private Function SaveCodeBook(ByRef oIO As Object, ByRef oGrid As Object, ByRef oCodeBook As Codebook) As Boolean
        Try
            Dim sPath = IO.Path.ChangeExtension(oIO.FileName, ".cod")
            If File.Exists(sPath) Then File.Delete(sPath)

            Using fs As New FileStream(sPath, FileMode.CreateNew)

                Using sw As New StreamWriter(fs)

                    ' Go through every column in Rootz and save out questions for every column
                    Dim oIOColumn As Object
                    Dim Entry As CodebookEntry
                    Dim iCurLength As Integer
                    Dim iCurContinuationNumber As Integer = 1
                    Dim sQuestionText, sOriginalName As String
                    ' Column 0 and image columns are skipped, which is the numbering that Open's
                    ' host-column mapping reverses.
                    For iCol As Integer = 1 To oIO.Columns.Count - 1

                        oIOColumn = oIO.Columns(iCol)
                        If oIOColumn.IsImage Then Continue For
                        Entry = New CodebookEntry()
                        With Entry
                            ' The Name setter throws for names it rejects, which aborts the whole
                            ' save.
                            .Name = oIOColumn.FieldName
                            .Question = oIOColumn.QuestionText
                            .RooSourceColumn = iCol
                            For Each sanswer As String In oIOColumn.AnswerList.StrArray
                                If Not String.IsNullOrEmpty(sanswer) Then .Response.Add(sanswer)
                            Next
                        End With

                        oGrid.Col = Entry.RooSourceColumn
                        ' The width is the longest cell value that passes the answer filter, with
                        ' a minimum of 1 even when every cell is empty.
                        iCurLength = 1
                        For iRow As Integer = oIO.FirstRow To oIO.LastRow
                            oGrid.Row = iRow
                            sQuestionText = oGrid.Text
                            If Entry.Response.Count > 0 AndAlso Not Entry.Response.Contains(sQuestionText) Then
                                sQuestionText = String.Empty
                            End If
                            If iCurLength < sQuestionText.Length Then iCurLength = sQuestionText.Length
                        Next
                        Entry.Length = iCurLength

                        'Set Type
                        If oIOColumn.DataType = 1 Then
                            Entry.Format = DataType.Text
                        ElseIf oIOColumn.DataType = 0 Then
                            Entry.Format = DataType.Numeric
                        Else
                            Throw New Exception(My.Resources.DataTypeError)
                        End If

                        ' Adjacent host columns with the same question are suffixed, so questions
                        ' Q, Q and Q become "Q", "Q [1]" and "Q [2]". The distinct questions keep
                        ' BuildFromString from merging these columns into one.
                        If iCol > 1 AndAlso Not String.IsNullOrEmpty(Entry.Question) AndAlso oIO.Columns(iCol - 1).QuestionText = Entry.Question Then
                            Entry.Question = Entry.Question & " [" & iCurContinuationNumber & "]"
                            iCurContinuationNumber += 1
                        Else
                            iCurContinuationNumber = 1
                        End If

                        ' remember, for a multi, mults allowed contains the number of additional chances the user has been given.. not the number of extras they can add
                        If oIOColumn.MultsAllowed > 0 Then
                            ' A multi's width is the longest answer rather than the longest
                            ' cell, because each slot holds one answer. With no answers the
                            ' width found from the cells is kept.
                            iCurLength = 0
                            For Each sAnswer As String In oIOColumn.AnswerList.StrArray
                                If iCurLength < sAnswer.Length Then iCurLength = sAnswer.Length
                            Next

                            If iCurLength > 0 Then Entry.Length = iCurLength
                            ' A non-empty question lets the slot copies group back into one source
                            ' column when the file is read, since empty questions never group.
                            If String.IsNullOrEmpty(Entry.Question) Then Entry.Question = Entry.Name

                            sOriginalName = Entry.Name
                            ' MultsAllowed 3 gives slots Q_1 to Q_3, while MultsAllowed 1 uses one
                            ' slot per answer. With MultsAllowed 1 and no answers no entry is
                            ' added, so the column is left out of both files.
                            For i As Integer = 1 To If(oIOColumn.MultsAllowed = 1, oIOColumn.AnswerList.StrArray.Length, oIOColumn.MultsAllowed)
                                Entry.Name = sOriginalName & "_" & i
                                ' Copy is needed because Entry's name changes on each pass, and
                                ' the copies still share one Response list.
                                oCodeBook.Entries.Add(Entry.Copy)
                            Next
                        Else
                            oCodeBook.Entries.Add(Entry)
                        End If

                        Entry = Nothing
                    Next

                    ' Start positions can only be assigned here, once every entry and width is
                    ' known.
                    oCodeBook.SetStartingColumns()
                    sw.WriteLine(oCodeBook.ToString())


                End Using

            End Using

            Return True
        Catch ex As Exception
            ErrHandler.DisplayError(New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, 500, "Error Saving to StatPac")
            Return False
        End Try
    End Function
End Class
