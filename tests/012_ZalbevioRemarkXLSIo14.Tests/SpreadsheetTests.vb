''' <summary>012's Excel, Text and TOTVS plug-ins on the host's IO settings and grid.</summary>
Public Class SpreadsheetTests

    ''' <summary>Records the errors a plug-in reports.</summary>
    Public Class RecordingError
        ''' <summary>
        ''' RaiseError adds to both lists, while MsgBoxEx adds only to Messages, so the two lists
        ''' can have different lengths.
        ''' </summary>
        Public ReadOnly Numbers As New List(Of Integer)
        Public ReadOnly Messages As New List(Of String)

        Public Sub RaiseError(number As Integer, errorType As Integer, description As String, source As String, title As String, ParamArray rest As Object())
            Numbers.Add(number) : Messages.Add(description)
        End Sub

        Public Function MsgBoxEx(title As String, message As String, buttons As Integer, Optional icon As Object = Nothing, Optional caption As String = "") As Integer
            Messages.Add(message)
            ' Every prompt gets the answer 1, so no dialog waits for a user.
            Return 1
        End Function
    End Class

    Friend Shared Function TempFile(extension As String) As String
        ' Twelve hex characters of a new GUID keep names unique and short. Where no sheet is
        ' named, the file name without extension becomes the sheet name, so it must stay under the
        ' 32 characters SheetNamesFollowExcelRules refuses.
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N").Substring(0, 12) & extension)
    End Function

    ''' <summary>IO settings for the named columns and a grid holding the rows.</summary>
    Friend Shared Function Grid(fileName As String, names As String(), rows As String()(), ByRef oGrid As Object) As Object
        ' LastRow is the number of rows. FileType 60 is the value the theory pairs with .xlsx.
        Dim oIO As Object = New HostIO With {.FileName = fileName, .LastRow = rows.Length, .FileType = 60}
        For c = 1 To names.Length
            oIO.Columns(c).FieldName = names(c - 1)
            oIO.Columns(c).FieldInclude = True
        Next
        oGrid = New HostGrid()
        For r = 1 To rows.Length
            For c = 1 To rows(r - 1).Length
                ' SetText, like Cell, takes the column first and then the row.
                oGrid.SetText(c, r, rows(r - 1)(c - 1))
            Next
        Next
        Return oIO
    End Function

    Friend Shared Function Cell(oGrid As Object, c As Integer, r As Integer) As String
        Dim value As Object = Nothing
        oGrid.GetText(c, r, value)
        Return CStr(value)
    End Function

    Private Shared ReadOnly Names As String() = {"ID", "Name", "Score"}
    Private Shared ReadOnly Rows As String()() = {({"101", "Ann", "7"}), ({"102", "Bob", ""}), ({"103", "Cy", "9"})}

    ''' <summary>
    ''' The sheet goes into TableName, and names gives the target grid's column order, with every
    ''' column included. Open must succeed, or the test stops here.
    ''' </summary>
    Private Shared Function Opened(plugIn As Object, fileName As String, sheet As String, names As String(), Optional err As Object = Nothing) As Object
        Dim oIO As Object = New HostIO With {.FileName = fileName, .TableName = sheet}
        For c = 1 To names.Length
            oIO.Columns(c).FieldName = names(c - 1)
            oIO.Columns(c).FieldInclude = True
        Next
        Dim oGrid As Object = New HostGrid()
        ' A RecordingError is used when the caller gives no error object.
        plugIn.SetError(If(err, New RecordingError()))
        Assert.True(plugIn.Open(oIO, oGrid))
        Return oGrid
    End Function

    <Theory>
    <InlineData(".xlsx", 60)>
    <InlineData(".xls", 23)>
    Public Sub ExcelSaveThenOpenGivesTheGridBack(extension As String, fileType As Integer)
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(TempFile(extension), Names, Rows, oGrid)
        oIO.FileType = fileType
        oIO.TableName = "Scores"
        oIO.Columns(3).FieldType = 2
        Dim excel As New Excel()
        Assert.True(excel.Save(oIO, oGrid))
        ' .xls is an OLE2 compound file, .xlsx a zip.
        Assert.Equal(If(extension = ".xls", &HD0, &H50), CInt(File.ReadAllBytes(oIO.FileName)(0)))
        Assert.Equal({"Scores"}, excel.GetSheets(oIO.FileName))
        Assert.Equal(Names, excel.GetColumns(oIO.FileName, "Scores"))
        ' Opened into a grid whose columns come in another order.
        Dim loaded = Opened(New Excel(), oIO.FileName, "scores", {"Score", "ID", "Name"})
        For r = 1 To 3
            Assert.Equal(Rows(r - 1)(0), Cell(loaded, 2, r))
            Assert.Equal(Rows(r - 1)(1), Cell(loaded, 3, r))
            Assert.Equal(Rows(r - 1)(2), Cell(loaded, 1, r))
        Next
    End Sub

    <Fact>
    Public Sub ExcelSaveSkipsHiddenRowsAndAppendsByHeaderName()
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(TempFile(".xlsx"), Names, Rows, oGrid)
        ' Row 2 (ID 102) is hidden, so only rows 101 and 103 are written.
        oGrid.HiddenRows.Add(2)
        Assert.True(New Excel().Save(oIO, oGrid))
        ' The second save appends rows by header name, whatever the grid's column order.
        Dim more As Object = Nothing
        ' The appended grid has Score before ID and no Name column.
        Dim append = Grid(oIO.FileName, {"Score", "ID"}, {({"5", "104"})}, more)
        append.Append = True
        Assert.True(New Excel().Save(append, more))
        Dim sheet = Path.GetFileNameWithoutExtension(oIO.FileName)
        ' The appended row 104 comes after the two saved rows.
        Assert.Equal({"101", "103", "104"}, New Excel().GetColumnValues(oIO.FileName, sheet, "ID"))
        ' values is indexed (column, row) from 0. values(0, 1) is Cy's Name. values(0, 2) is
        ' Nothing because the appended row had no Name. values(1, 2) is its Score "5".
        Dim values = New Excel().GetColumnsValues(oIO.FileName, sheet, {"Name", "Score"})
        Assert.Equal("Cy", values(0, 1))
        Assert.Null(values(0, 2))
        Assert.Equal("5", values(1, 2))
    End Sub

    <Fact>
    Public Sub ExcelAppendWithNoMatchingHeaderWritesNothing()
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(TempFile(".xlsx"), Names, Rows, oGrid)
        Assert.True(New Excel().Save(oIO, oGrid))
        Dim before = File.ReadAllBytes(oIO.FileName)
        Dim other As Object = Nothing
        ' "Other" matches none of the headers ID, Name and Score.
        Dim append = Grid(oIO.FileName, {"Other"}, {({"x"})}, other)
        append.Append = True
        Dim err As New RecordingError()
        Dim excel As New Excel()
        excel.SetError(err)
        ' Save returns False, reports error 9000 once, and leaves the file byte for byte as it
        ' was.
        Assert.False(excel.Save(append, other))
        Assert.Equal({9000}, err.Numbers)
        Assert.Equal(before, File.ReadAllBytes(oIO.FileName))
    End Sub

    <Fact>
    Public Sub ExcelSaveReplacesOnlyItsOwnSheet()
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(TempFile(".xlsx"), Names, Rows, oGrid)
        oIO.TableName = "First"
        Assert.True(New Excel().Save(oIO, oGrid))
        oIO.TableName = "Second"
        Assert.True(New Excel().Save(oIO, oGrid))
        ' Saving First again replaces it and keeps Second.
        Dim fewer As Object = Nothing
        ' This grid has only an ID column holding 900.
        Dim again = Grid(oIO.FileName, {"ID"}, {({"900"})}, fewer)
        again.TableName = "First"
        Assert.True(New Excel().Save(again, fewer))
        Dim excel As New Excel()
        ' Replacing First puts it after Second in the sheet order.
        Assert.Equal({"Second", "First"}, excel.GetSheets(oIO.FileName))
        Assert.Equal({"900"}, excel.GetColumnValues(oIO.FileName, "First", "ID"))
        Assert.Equal({"101", "102"}, excel.GetColumnValues(oIO.FileName, "Second", "ID", 2))
    End Sub

    <Fact>
    Public Sub ExcelReportsMissingFilesSheetsAndColumns()
        Dim err As New RecordingError()
        Dim excel As New Excel()
        excel.SetError(err)
        ' A missing file gives an array holding one empty string.
        Assert.Equal({""}, excel.GetSheets(TempFile(".xlsx")))
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(TempFile(".xlsx"), Names, Rows, oGrid)
        Assert.True(excel.Save(oIO, oGrid))
        Dim sheet = Path.GetFileNameWithoutExtension(oIO.FileName)
        ' An unknown column gives an array holding one Nothing.
        Assert.Equal(New String() {Nothing}, excel.GetColumnValues(oIO.FileName, sheet, "Nope"))
        Dim missing As New HostIO With {.FileName = oIO.FileName, .TableName = "Nope"}
        Assert.False(excel.Open(missing, New HostGrid()))
        ' The three failing calls record three errors, and the third message names the missing
        ' sheet "Nope".
        Assert.Equal(3, err.Numbers.Count)
        Assert.Contains("Nope", err.Messages(2))
    End Sub

    <Fact>
    Public Sub SheetNamesFollowExcelRules()
        Dim excel As New Excel()
        ' Spaces and digits are allowed; a slash, an empty name and 32 characters are refused.
        Assert.True(excel.IsValidSheetName("Scores 2024"))
        Assert.False(excel.IsValidSheetName("a/b"))
        Assert.False(excel.IsValidSheetName(""))
        Assert.False(excel.IsValidSheetName(New String("x"c, 32)))
    End Sub

    <Fact>
    Public Sub TextSaveThenOpenGivesTheGridBack()
        Dim oGrid As Object = Nothing
        ' The comma inside "Ann, Jr" forces that field to be quoted when written.
        Dim oIO = Grid(TempFile(".csv"), Names, {({"101", "Ann, Jr", "7"}), ({"102", "Bob", ""})}, oGrid)
        oIO.FileType = 3
        oIO.Encoding = 6
        Assert.True(New Text().Save(oIO, oGrid))
        ' FileType 3 writes comma-separated lines with a header line first. Bob's empty score
        ' leaves a trailing comma.
        Assert.Equal({"ID,Name,Score", "101,""Ann, Jr"",7", "102,Bob,"}, File.ReadAllLines(oIO.FileName))
        ' Only Name and ID are asked for, in that order, so Name lands in grid column 1 and ID in
        ' column 2, matched by header.
        Dim loaded = Opened(New Text(), oIO.FileName, "", {"Name", "ID"})
        Assert.Equal("Ann, Jr", Cell(loaded, 1, 1))
        Assert.Equal("102", Cell(loaded, 2, 2))
    End Sub

    <Fact>
    Public Sub TextSaveWithTabsDropsExcludedColumnsAndOpenWithoutHeadersTakesColumnsByPosition()
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(TempFile(".txt"), Names, Rows, oGrid)
        ' FileType 4 writes tab-separated lines. Name is left out and no header line is written.
        oIO.FileType = 4
        oIO.Columns(2).FieldInclude = False
        oIO.SaveHeaders = False
        Assert.True(New Text().Save(oIO, oGrid))
        ' Bob's empty score leaves a trailing tab.
        Assert.Equal({"101" & vbTab & "7", "102" & vbTab, "103" & vbTab & "9"}, File.ReadAllLines(oIO.FileName))
        ' The names A and B appear nowhere in the file, which has no header line, so columns are
        ' taken by position: A gets ID and B gets Score.
        Dim opener As New HostIO With {.FileName = oIO.FileName, .FileType = 4}
        For c = 1 To 2
            opener.Columns(c).FieldName = {"A", "B"}(c - 1)
            opener.Columns(c).FieldInclude = True
        Next
        Dim loaded As New HostGrid()
        Assert.True(New Text().Open(opener, loaded))
        Assert.Equal("101", Cell(loaded, 1, 1))
        ' Column 2, row 3 is Cy's score 9.
        Assert.Equal("9", Cell(loaded, 2, 3))
    End Sub

    ''' <summary>
    ''' Column 1 is the respondent ID and column 4 the test version. Q1 and Q2 are graded, each with
    ''' the answer list "A". The function returns the written text on success and Nothing on
    ''' failure, and err receives the recorder either way.
    ''' </summary>
    Private Shared Function Totvs(rows As String()(), ByRef err As RecordingError) As String
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(TempFile(".txt"), {"ID", "Q1", "Q2", "Version"}, rows, oGrid)
        oIO.Columns(1).IsRespondentID = True
        oIO.Columns(4).IsTestVersionID = True
        For c = 2 To 3
            oIO.Columns(c).GradeInclude = True
            oIO.Columns(c).AnswerList.Add("A")
        Next
        err = New RecordingError()
        Dim plugIn As New TOTVS()
        plugIn.SetError(err)
        Return If(plugIn.Save(oIO, oGrid), File.ReadAllText(oIO.FileName), Nothing)
    End Function

    <Fact>
    Public Sub TotvsWritesIdVersionAndAnswersWithSemicolons()
        Dim err As RecordingError = Nothing
        ' Each line is ID, version, then the answers run together. Row 1 gives "101;B;AC". In row
        ' 2 the blank version is written as A and the blank Q1 as a space, giving "102;A; D".
        ' TrimStart drops a leading byte order mark if there is one.
        Assert.Equal("101;B;AC" & vbCrLf & "102;A; D" & vbCrLf, Totvs({({"101", "A", "C", "B"}), ({"102", "", "D", ""})}, err).TrimStart(ChrW(&HFEFF)))
    End Sub

    <Fact>
    Public Sub TotvsRefusesLongAnswersAndRowsWithoutId()
        Dim err As RecordingError = Nothing
        ' "AB" puts two characters in one answer cell. The save is refused, and the message names
        ' record 1, column 2, the grid column of Q1.
        Assert.Null(Totvs({({"101", "AB", "C", "B"})}, err))
        Assert.Contains("record 1, column 2", err.Messages(0))
        ' A row with an empty ID is refused too, and the message names record 1.
        Assert.Null(Totvs({({"", "A", "C", "B"})}, err))
        Assert.Contains("record 1", err.Messages(0))
    End Sub

End Class
