''' <summary>
''' 012: save the grid to Excel, delimited text and TOTVS, open it back, and query a workbook's
''' sheets and columns. The grid comes from a small comma-separated input file: the first line
''' names the columns, the others are rows.
''' </summary>
Module XLSIo14Commands

    Sub Register()
        RegisterSpreadsheet("", Function() New Zalbevio.Remark.XLSIo14.Excel(), Function() New Zalbevio.Remark.XLSIo14.Text())
        ' totvs-save <input.csv> <out.txt>: the first column is the respondent ID, a column named
        ' Version the test version, the others graded answers A to E.
        Add("totvs-save", Function(a) SaveGrid(New Zalbevio.Remark.XLSIo14.TOTVS(), a(0), a(1), 0))
    End Sub

    ''' <summary>The Excel and text commands of 012 (no prefix) and 051 ("12" after the job name).</summary>
    Sub RegisterSpreadsheet(suffix As String, excel As Func(Of Object), text As Func(Of Object))
        ' The queries' plug-in, handed the error object as for a save or an open.
        Dim query = Function()
                        Dim plugIn = excel()
                        plugIn.SetError(New HostError())
                        Return plugIn
                    End Function
        ' excel-save <input.csv> <out.xlsx|out.xls> [sheet] [append]
        Add("excel-save" & suffix, Function(a) SaveGrid(excel(), a(0), a(1), If(a(1).EndsWith(".xls", StringComparison.OrdinalIgnoreCase), 23, 60),
                                                        If(a.Length > 2, a(2), ""), a.Length > 3))
        ' excel-open <file> [sheet]: the columns are the sheet's header row.
        Add("excel-open" & suffix, Function(a)
                                       Dim plugIn = excel()
                                       Dim sheet = If(a.Length > 1, a(1), CType(plugIn.GetSheets(a(0)), String())(0))
                                       Return OpenGrid(plugIn, a(0), sheet, plugIn.GetColumns(a(0), sheet), 60)
                                   End Function)
        Add("excel-sheets" & suffix, Function(a) Print(query().GetSheets(a(0))))
        Add("excel-columns" & suffix, Function(a) Print(query().GetColumns(a(0), a(1))))
        ' excel-column-values <file> <sheet> <column> [max]: the column's distinct values.
        Add("excel-column-values" & suffix, Function(a) Print(query().GetColumnValues(a(0), a(1), a(2), If(a.Length > 3, CInt(a(3)), 0))))
        Add("excel-valid-sheet-name" & suffix, Function(a) Print({CStr(query().IsValidSheetName(a(0)))}))
        ' text-save <input.csv> <out.txt> [tab] [append]
        Add("text-save" & suffix, Function(a) SaveGrid(text(), a(0), a(1), If(a.Length > 2 AndAlso a(2) = "tab", 4, 3), "", a.Length > 3))
        ' text-open <file> <column>...: the grid's columns are named on the command line.
        Add("text-open" & suffix, Function(a) OpenGrid(text(), a(0), "", a.Skip(1).ToArray(), 0))
    End Sub

    ''' <summary>An IO settings object and a grid holding the input file.</summary>
    Function LoadGrid(input As String, ByRef oGrid As Object) As Object
        Dim lines = File.ReadAllLines(input).Where(Function(l) l <> "").ToArray()
        Dim oIO As Object = New HostIO With {.LastRow = lines.Length - 1}
        oGrid = New HostGrid()
        Dim names = lines(0).Split(","c)
        For c = 1 To names.Length
            oIO.Columns(c).FieldName = names(c - 1).Trim()
            oIO.Columns(c).FieldInclude = True
        Next
        For r = 1 To lines.Length - 1
            Dim cells = lines(r).Split(","c)
            For c = 1 To Math.Min(cells.Length, names.Length)
                oGrid.SetText(c, r, cells(c - 1).Trim())
            Next
        Next
        Return oIO
    End Function

    Function SaveGrid(plugIn As Object, input As String, output As String, fileType As Integer, Optional sheet As String = "", Optional append As Boolean = False) As Integer
        Dim oGrid As Object = Nothing
        Dim oIO As Object = LoadGrid(input, oGrid)
        oIO.FileName = output : oIO.FileType = fileType : oIO.TableName = sheet : oIO.Append = append
        For c = 1 To oIO.Columns.Count - 1
            Dim column = oIO.Columns(c)
            column.IsRespondentID = (c = 1)
            column.IsTestVersionID = String.Equals(column.FieldName, "Version", StringComparison.OrdinalIgnoreCase)
            If c > 1 AndAlso Not column.IsTestVersionID Then
                column.GradeInclude = True : column.TallyInclude = True
                For Each answer In {"A", "B", "C", "D", "E"}
                    column.AnswerList.Add(answer)
                Next
            End If
        Next
        plugIn.SetError(New HostError())
        If Not plugIn.Save(oIO, oGrid) Then Return 1
        Console.WriteLine("Wrote " & output)
        Return 0
    End Function

    ''' <summary>Opens a file into an empty grid with the given columns and prints the grid.</summary>
    Function OpenGrid(plugIn As Object, fileName As String, sheet As String, columns As String(), fileType As Integer) As Integer
        Dim oIO As Object = New HostIO With {.FileName = fileName, .TableName = sheet, .FileType = fileType}
        Dim oGrid As New HostGrid()
        For c = 1 To columns.Length
            oIO.Columns(c).FieldName = columns(c - 1)
            oIO.Columns(c).FieldInclude = True
        Next
        plugIn.SetError(New HostError())
        If Not plugIn.Open(oIO, oGrid) Then Return 1
        Console.WriteLine(String.Join(vbTab, columns))
        For r = 1 To oGrid.MaxRows
            Dim row = r
            Dim cells = Enumerable.Range(1, columns.Length).Select(Function(c)
                                                                      Dim value As Object = Nothing
                                                                      oGrid.GetText(c, row, value)
                                                                      Return CStr(value)
                                                                  End Function).ToArray()
            If cells.All(Function(t) t = "") Then Exit For
            Console.WriteLine(String.Join(vbTab, cells))
        Next
        Return 0
    End Function

    Function Print(values As String()) As Integer
        For Each value In values
            Console.WriteLine(value)
        Next
        Return 0
    End Function

End Module
