''' <summary>
''' Tests the Generator's Save and Open with the host's IO settings and grid, both reached as Object
''' through late binding. SavedGrid sets up three columns, a text, a numeric and a multi-answer
''' column, fills two rows and saves them to a temporary .dat file. It returns the grid and, through
''' ByRef, the IO settings. The tests then Open into a fresh grid and compare cells with Cell, which
''' sets Row and Col before reading Text. Open loads into blank settings or settings that match the
''' saved layout, and refuses when a column's data type differs.
''' </summary>
Public Class GeneratorTests

    ''' <summary>A template of a text, a numeric and a multi column, and two rows in the grid.</summary>
    Private Shared Function SavedGrid(ByRef oIO As Object) As Object
        oIO = New HostIO With {.FileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dat"), .LastRow = 2}
        ' Each anonymous record gives a column's position, name and data type. Age, the numeric
        ' column, uses type 0; Pupil and Colors use 1.
        For Each c In {New With {.I = 1, .Name = "Pupil", .Type = 1}, New With {.I = 2, .Name = "Age", .Type = 0}, New With {.I = 3, .Name = "Colors", .Type = 1}}
            oIO.Columns(c.I).FieldName = c.Name
            oIO.Columns(c.I).QuestionText = c.Name
            oIO.Columns(c.I).DataType = c.Type
        Next
        ' Colors may take several answers from red, blue and green.
        oIO.Columns(3).MultsAllowed = 1
        For Each answer In {"red", "blue", "green"}
            oIO.Columns(3).AnswerList.Add(answer)
        Next
        Dim oGrid As Object = New HostGrid()
        ' The array is indexed from 0 and the grid from 1, so grid cell (r, c) takes cells(r - 1,
        ' c - 1). "(red,blue)" is a two-answer multi value.
        Dim cells = {{"Ann", "34", "(red,blue)"}, {"Bob", "7", "green"}}
        For r = 1 To 2
            For c = 1 To 3
                ' The grid has no indexed cell access: Row and Col pick the cell, then Text sets
                ' it.
                oGrid.Row = r : oGrid.Col = c : oGrid.Text = cells(r - 1, c - 1)
            Next
        Next
        Dim generator As New Generator()
        generator.SetError(New HostError())
        Assert.True(generator.Save(oIO, oGrid))
        Return oGrid
    End Function

    Private Shared Function Cell(oGrid As Object, r As Integer, c As Integer) As String
        oGrid.Row = r : oGrid.Col = c
        Return oGrid.Text
    End Function

    <Fact>
    Public Sub SaveThenOpenIntoABlankTemplateGivesTheGridBack()
        Dim saved As Object = Nothing
        Dim oGrid = SavedGrid(saved)
        ' These settings carry only the file name, so Open has to build the columns from the file.
        Dim oIO As Object = New HostIO With {.FileName = saved.FileName}
        Dim loaded As Object = New HostGrid()
        Assert.True(New Generator().Open(oIO, loaded))
        For r = 1 To 2
            For c = 1 To 3
                Assert.Equal(Cell(oGrid, r, c), Cell(loaded, r, c))
            Next
        Next
        ' Only two rows were saved, so row 3 comes back empty.
        Assert.Equal("", Cell(loaded, 3, 1))
        Assert.Equal("Age", oIO.Columns(2).FieldName)
        Assert.Equal(0, oIO.Columns(2).DataType)
        ' The multi comes back as one column with all its answers and its three slots.
        Assert.Equal(4, oIO.Columns.Count)
        Assert.Equal({"red", "blue", "green"}, oIO.Columns(3).AnswerList.StrArray)
        Assert.Equal(3, CInt(oIO.Columns(3).MultsAllowed))
    End Sub

    <Fact>
    Public Sub OpenLoadsOnlyIntoAMatchingTemplate()
        Dim oIO As Object = Nothing
        SavedGrid(oIO)
        Dim loaded As Object = New HostGrid()
        ' The settings used to save match the file, so Open loads the multi value as it was.
        Assert.True(New Generator().Open(oIO, loaded))
        Assert.Equal("(red,blue)", Cell(loaded, 1, 3))

        ' Giving Age type 1 instead of 0 makes the settings differ from the file: Open returns
        ' False and the grid stays empty.
        oIO.Columns(2).DataType = 1
        loaded = New HostGrid()
        Assert.False(New Generator().Open(oIO, loaded))
        Assert.Equal("", Cell(loaded, 1, 1))
    End Sub

    <Fact>
    Public Sub CommasAndBracketsInATextColumnSurviveSaveAndOpen()
        Dim oIO As Object = New HostIO With {.FileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dat"), .LastRow = 2}
        oIO.Columns(1).FieldName = "Pupil"
        oIO.Columns(1).DataType = 1
        Dim oGrid As Object = New HostGrid()
        oGrid.Col = 1
        ' Both values contain commas or brackets, the same characters the multi value "(red,blue)"
        ' uses, and must still come back unchanged.
        oGrid.Row = 1 : oGrid.Text = "Smith, Ann"
        oGrid.Row = 2 : oGrid.Text = "(555) 0100"
        Assert.True(New Generator().Save(oIO, oGrid))
        Dim loaded As Object = New HostGrid()
        Assert.True(New Generator().Open(New HostIO With {.FileName = oIO.FileName}, loaded))
        Assert.Equal("Smith, Ann", Cell(loaded, 1, 1))
        Assert.Equal("(555) 0100", Cell(loaded, 2, 1))
    End Sub

    <Fact>
    Public Sub OpenFillsTheColumnsAfterAnImageColumn()
        Dim oIO As Object = Nothing
        Dim oGrid = SavedGrid(oIO)
        ' Column 4 is an image column with no cells, and column 5 after it is an ordinary text
        ' column.
        oIO.Columns(4).FieldName = "Photo"
        oIO.Columns(4).IsImage = True
        oIO.Columns(5).FieldName = "Class"
        oIO.Columns(5).QuestionText = "Class"
        oIO.Columns(5).DataType = 1
        oGrid.Row = 1 : oGrid.Col = 5 : oGrid.Text = "4B"
        Assert.True(New Generator().Save(oIO, oGrid))
        Dim loaded As Object = New HostGrid()
        ' Open has to step past the image column and still put "4B" in row 1, column 5.
        Assert.True(New Generator().Open(oIO, loaded))
        Assert.Equal("4B", Cell(loaded, 1, 5))
    End Sub

End Class
