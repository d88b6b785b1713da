''' <summary>051's Excel12, Text12 and CRMEducational12 plug-ins on the host's IO settings and grid.</summary>
Public Class IOTests

    ''' <summary>
    ''' Three columns and three rows. Row two has an empty Q1 and row three an empty ID, so blank
    ''' cells are covered.
    ''' </summary>
    Private Shared ReadOnly Names As String() = {"ID", "Q1", "Q2"}
    Private Shared ReadOnly Rows As String()() = {({"101", "A", "C"}), ({"102", "", "D"}), ({"", "B", "E"})}

    Private Shared Function Grid(extension As String, ByRef oGrid As Object) As Object
        ' The file name is the first 12 hex digits of a new GUID plus the extension, so each call
        ' gets a new file. LastRow tells the plug-in how many grid rows to write.
        Dim oIO As Object = New HostIO With {.FileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N").Substring(0, 12) & extension),
                                             .LastRow = Rows.Length, .TableName = "Scores"}
        For c = 1 To Names.Length
            ' Columns and grid cells are 1-based, while Names and Rows are 0-based, hence the
            ' minus ones. oIO and oGrid are held as Object, so these calls are late-bound.
            oIO.Columns(c).FieldName = Names(c - 1)
            oIO.Columns(c).FieldInclude = True
        Next
        oGrid = New HostGrid()
        For r = 1 To Rows.Length
            For c = 1 To Names.Length
                ' SetText takes the column first and then the row.
                oGrid.SetText(c, r, Rows(r - 1)(c - 1))
            Next
        Next
        Return oIO
    End Function

    Private Shared Function Opened(plugIn As Object, fileName As String, fileType As Integer) As Object
        Dim oIO As Object = New HostIO With {.FileName = fileName, .TableName = "Scores", .FileType = fileType}
        For c = 1 To Names.Length
            oIO.Columns(c).FieldName = Names(c - 1)
            oIO.Columns(c).FieldInclude = True
        Next
        Dim oGrid As Object = New HostGrid()
        plugIn.SetError(New HostError())
        ' The columns are named as at save time, so the plug-in can match the file's fields to
        ' grid columns.
        Assert.True(plugIn.Open(oIO, oGrid))
        Return oGrid
    End Function

    Private Shared Sub AssertGridBack(oGrid As Object)
        For r = 1 To Rows.Length
            For c = 1 To Names.Length
                Dim value As Object = Nothing
                ' GetText hands the cell back through its ByRef third argument.
                oGrid.GetText(c, r, value)
                Assert.Equal(Rows(r - 1)(c - 1), CStr(value))
            Next
        Next
    End Sub

    <Theory>
    <InlineData(".xlsx", 61)>
    <InlineData(".xls", 23)>
    Public Sub ExcelSaveThenOpenGivesTheGridBack(extension As String, fileType As Integer)
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(extension, oGrid)
        oIO.FileType = fileType
        Dim excel As New Excel12()
        excel.SetError(New HostError())
        Assert.True(excel.Save(oIO, oGrid))
        Assert.Equal({"Scores"}, excel.GetSheets(oIO.FileName))
        Assert.Equal(Names, excel.GetColumns(oIO.FileName, "Scores"))
        ' The empty Q1 cell of row two reads back from the sheet as Nothing, not as an empty
        ' string.
        Assert.Equal({"A", Nothing, "B"}, excel.GetColumnValues(oIO.FileName, "Scores", "Q1"))
        AssertGridBack(Opened(New Excel12(), oIO.FileName, fileType))
    End Sub

    <Fact>
    Public Sub TextSaveThenOpenGivesTheGridBack()
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(".csv", oGrid)
        oIO.FileType = 3
        Assert.True(New Text12().Save(oIO, oGrid))
        ' The file may begin with a byte-order mark, which is stripped before the header row is
        ' compared.
        Assert.Equal("ID,Q1,Q2", File.ReadAllLines(oIO.FileName)(0).TrimStart(ChrW(&HFEFF)))
        AssertGridBack(Opened(New Text12(), oIO.FileName, 3))
    End Sub

    <Fact>
    Public Sub CrmWritesIdAndCollatedAnswersAndNumbersRowsWithoutId()
        Dim oGrid As Object = Nothing
        Dim oIO = Grid(".csv", oGrid)
        oIO.Columns(1).IsRespondentID = True
        oIO.Columns(2).TallyInclude = True
        oIO.Columns(3).TallyInclude = True
        oIO.Encoding = 6
        Dim crm As New CRMEducational12()
        crm.SetError(New HostError())
        Assert.True(crm.Save(oIO, oGrid))
        ' Each row is the ID followed by the tally columns' answers run together. Row three has no
        ' ID, so its row number 3 stands in its place.
        Assert.Equal({"101,AC", "102,D", "3,BE"}, File.ReadAllLines(oIO.FileName))
    End Sub

End Class
