''' <summary>009: save the grid to a fixed-width .cod/.dat pair, and open such a pair into the grid.</summary>
Module NormeRaCommands

    Sub Register()
        ' normera-save <input.csv> <out.dat>: the first line names the columns, the others are rows.
        Add("normera-save", Function(a)
                                Dim lines = File.ReadAllLines(a(0)).Where(Function(l) l <> "").ToArray()
                                ' These are declared As Object, so Columns, Row, Col and Text are
                                ' resolved at run time.
                                Dim oIO As Object = New HostIO With {.FileName = a(1), .LastRow = lines.Length - 1}
                                Dim oGrid As Object = New HostGrid()
                                Dim names = lines(0).Split(","c)
                                ' Header name 0 goes to column 1, and so on. Every column starts
                                ' as numeric (DataType 0).
                                For c = 1 To names.Length
                                    oIO.Columns(c).FieldName = names(c - 1).Trim()
                                    oIO.Columns(c).QuestionText = names(c - 1).Trim()
                                    oIO.Columns(c).DataType = 0
                                Next
                                For r = 1 To lines.Length - 1
                                    Dim cells = lines(r).Split(","c)
                                    ' Cells past the header's column count are dropped. A short
                                    ' row leaves its later cells unset.
                                    For c = 1 To Math.Min(cells.Length, names.Length)
                                        ' Row and Col are set before Text because Text addresses
                                        ' the current cell. For example, cells "3" and "x" in one
                                        ' column make it DataType 1, while empty cells change
                                        ' nothing.
                                        oGrid.Row = r : oGrid.Col = c : oGrid.Text = cells(c - 1).Trim()
                                        ' A column is numeric (0) unless one of its cells is not a number.
                                        If oGrid.Text <> "" AndAlso Not IsNumeric(oGrid.Text) Then oIO.Columns(c).DataType = 1
                                    Next
                                Next
                                Dim generator As New NormeRa.Generator()
                                generator.SetError(New HostError())
                                ' A failed save ends with exit code 1 before anything is printed.
                                If Not generator.Save(oIO, oGrid) Then Return 1
                                ' For an output of out.dat, this prints out.cod and out.dat. The
                                ' names are printed but not checked.
                                For Each ext In {".cod", ".dat"}
                                    Console.WriteLine("Wrote " & Path.ChangeExtension(a(1), ext))
                                Next
                                Console.Write(File.ReadAllText(Path.ChangeExtension(a(1), ".dat")))
                                Return 0
                            End Function)

        ' normera-open <file.dat>: opens the pair into an empty grid and prints it.
        Add("normera-open", Function(a)
                                Dim oIO As Object = New HostIO With {.FileName = a(0)}
                                Dim oGrid As Object = New HostGrid()
                                Dim generator As New NormeRa.Generator()
                                generator.SetError(New HostError())
                                If Not generator.Open(oIO, oGrid) Then Return 1
                                ' Columns 1 to Count−1 are printed, so with a Count of 4 the
                                ' output has columns 1, 2 and 3.
                                Dim cols = Enumerable.Range(1, oIO.Columns.Count - 1)
                                Console.WriteLine(String.Join(vbTab, cols.Select(Function(c) CStr(oIO.Columns(c).FieldName))))
                                oGrid.Row = 1
                                Do
                                    Dim cells = cols.Select(Function(c)
                                                                oGrid.Col = c
                                                                Return CStr(oGrid.Text)
                                                            End Function).ToArray()
                                    ' The grid ends at its first blank row, as the .dat file does.
                                    If cells.All(Function(t) t = "") Then Exit Do
                                    Console.WriteLine(String.Join(vbTab, cells))
                                    ' Rows advance from 1 with no upper bound; only an all-blank
                                    ' row ends the loop.
                                    oGrid.Row += 1
                                Loop
                                Return 0
                            End Function)
    End Sub

End Module
