''' <summary>036's clsGVCIOSPSS on the host's IO settings, grid and error object.</summary>
Public Class SPSSTests

    ' ID text, Score numeric, Color an answer list saved as labelled codes, Pets several answers.
    Private Shared ReadOnly Rows As String()() = {({"101", "12", "Blue", "(Cat,Fish)", "hello there"}),
                                                  ({"102", "7.5", "Red", "Dog", ""}),
                                                  ({"103", "999", "Green", "", "ok"})}

    ''' <summary>
    ''' Settings builds IO settings for five columns. Score is numeric (DataType 0) and the others
    ''' are text (1). Row 103's score equals the missing value 999 and must still open back as
    ''' "999".
    ''' </summary>
    Private Shared Function Settings(fileName As String, Optional fieldSize As Integer = 11) As Object
        Dim oIO As Object = New HostIO With {.FileName = fileName, .SPSSMissingValue = 999}
        For c = 1 To 5
            oIO.Columns(c).FieldName = {"ID", "Score", "Color", "Pets", "Comment"}(c - 1)
            oIO.Columns(c).QuestionText = "Question " & c
            oIO.Columns(c).FieldInclude = True
            oIO.Columns(c).FieldSize = fieldSize
            ' When c = 2, DataType is 0; every other column gets 1.
            oIO.Columns(c).DataType = If(c = 2, 0, 1)
        Next
        For Each answer In {"Red", "Blue", "Green"}
            oIO.Columns(3).AnswerList.Add(answer)
            ' Each code is the answer's 1-based position: Red 1, Blue 2, Green 3.
            oIO.Columns(3).CodeList.Add(CStr(oIO.Columns(3).AnswerList.Count))
        Next
        ' MultsAllowed lets Pets hold several answers, written in the grid as "(Cat,Fish)".
        oIO.Columns(4).MultsAllowed = 1
        For Each answer In {"Cat", "Dog", "Fish"}
            oIO.Columns(4).AnswerList.Add(answer)
            oIO.Columns(4).CodeList.Add(CStr(oIO.Columns(4).AnswerList.Count))
        Next
        Return oIO
    End Function

    ''' <summary>
    ''' Save fills a grid and writes it to the file. SetText takes the column first and the row
    ''' second, both counted from 1.
    ''' </summary>
    Private Shared Function Save(fileName As String, rows As String()(), Optional append As Boolean = False, Optional fieldSize As Integer = 11) As Boolean
        Dim oIO = Settings(fileName, fieldSize)
        oIO.Append = append
        Dim oGrid As New HostGrid()
        For r = 1 To rows.Length
            For c = 1 To 5
                oGrid.SetText(c, r, rows(r - 1)(c - 1))
            Next
        Next
        Dim spss As New clsGVCIOSPSS()
        ' Each reader and writer gets its own error object before Save or Open.
        spss.SetError(New HostError())
        Return spss.Save(oIO, oGrid)
    End Function

    Private Shared Function Opened(fileName As String) As String()()
        Dim oGrid As New HostGrid()
        Dim spss As New clsGVCIOSPSS()
        spss.SetError(New HostError())
        Assert.True(spss.Open(Settings(fileName), oGrid))
        ' The grid is read back over DataRowCnt rows and five columns as strings. The result has
        ' the same jagged shape as Rows, so the two can be compared directly.
        Return Enumerable.Range(1, oGrid.DataRowCnt).Select(Function(r) Enumerable.Range(1, 5).Select(Function(c)
                                                                                                           Dim value As Object = Nothing
                                                                                                           oGrid.GetText(c, r, value)
                                                                                                           Return CStr(value)
                                                                                                       End Function).ToArray()).ToArray()
    End Function

    Private Shared Function TempSav() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N").Substring(0, 12) & ".sav")
    End Function

    <Fact>
    Public Sub SaveThenOpenGivesTheGridBack()
        Dim fileName = TempSav()
        Assert.True(Save(fileName, Rows))
        Assert.Equal(Rows, Opened(fileName))
    End Sub

    <Fact>
    Public Sub AppendKeepsTheFileCasesFirstAndWidensTextToFitThem()
        Dim fileName = TempSav()
        Assert.True(Save(fileName, Rows))
        ' The new grid's text fits in 1 character, the file's "101" and "hello there" do not.
        Dim more = {({"1", "3", "Green", "(Dog,Fish)", "x"})}
        ' The appended grid uses FieldSize 1. The test expects the file's existing cases to come
        ' first and text widths to grow to fit them, so "hello there" survives.
        Assert.True(Save(fileName, more, True, 1))
        Assert.Equal(Rows.Concat(more).ToArray(), Opened(fileName))
    End Sub

    <Fact>
    Public Sub AFailedSaveShowsTheLibraryErrorAndLeavesTheFileAsItWas()
        Dim fileName = TempSav()
        Assert.True(Save(fileName, Rows))
        Dim before = File.ReadAllBytes(fileName)
        ' Console output is captured to find the library's error text. It is restored in Finally
        ' even if the assertion fails.
        Dim output As New StringWriter()
        Dim console = System.Console.Out
        System.Console.SetOut(output)
        Try
            ' A comment longer than the column's FieldSize of 11.
            Assert.False(Save(fileName, {({"104", "1", "Red", "Cat", "far too long for it"})}))
        Finally
            System.Console.SetOut(console)
        End Try
        Assert.Contains("The text is longer than the string variable's width.", output.ToString())
        ' The failed append leaves the file byte for byte as it was.
        Assert.Equal(before, File.ReadAllBytes(fileName))
    End Sub

    <Fact>
    Public Sub OpenBuildsSeveralAnswersInTheQuestionsOwnGridColumn()
        Dim fileName = TempSav()
        ' Pets held in grid column 6 rather than 4.
        Dim oIO = Settings(fileName)
        ' Question 4's answers live in grid column 6. Save reads them from there and Open writes
        ' them back there.
        oIO.Columns(4).GridColumn = 6
        Dim oGrid As New HostGrid()
        oGrid.SetText(1, 1, "101")
        oGrid.SetText(6, 1, "(Cat,Fish)")
        Dim spss As New clsGVCIOSPSS()
        spss.SetError(New HostError())
        Assert.True(spss.Save(oIO, oGrid))

        Dim opened As New HostGrid()
        Assert.True(spss.Open(oIO, opened))
        Dim pets As Object = Nothing
        opened.GetText(6, 1, pets)
        Assert.Equal("(Cat,Fish)", pets)
    End Sub

    <Fact>
    Public Sub OpenReadsAFileSavedWithoutHeadersAndSomeColumnsLeftOutIntoTheirColumns()
        Dim fileName = TempSav()
        Dim oIO = Settings(fileName)
        ' Without headers and with columns 1 to 3 left out, the file holds only the Pets and
        ' Comment data.
        oIO.SaveHeaders = False
        For c = 1 To 3
            oIO.Columns(c).FieldInclude = False
        Next
        Dim oGrid As New HostGrid()
        oGrid.SetText(4, 1, "(Cat,Fish)")
        oGrid.SetText(5, 1, "hello there")
        Dim spss As New clsGVCIOSPSS()
        spss.SetError(New HostError())
        ' The file holds v4_1, v4_2, v4_3 and v5; the names match no column, so Open maps them in order.
        Assert.True(spss.Save(oIO, oGrid))

        Dim opened As New HostGrid()
        Assert.True(spss.Open(oIO, opened))
        Dim pets As Object = Nothing, comment As Object = Nothing
        opened.GetText(4, 1, pets)
        opened.GetText(5, 1, comment)
        ' Both values land back in their own grid columns, 4 and 5.
        Assert.Equal({"(Cat,Fish)", "hello there"}, {CStr(pets), CStr(comment)})
    End Sub

End Class
