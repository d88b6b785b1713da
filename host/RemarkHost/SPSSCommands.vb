''' <summary>
''' 036: save the grid to an SPSS .sav file (or append to one) and open one back. The grid comes
''' from a comma-separated input file whose first line names the columns; a name may say the
''' column's kind: "Score#" numeric, "Color=Red/Blue" answers with codes 1, 2... saved as labelled
''' codes, "Pets*=Cat/Dog" several answers, "(Cat,Dog)" in a quoted cell; any other column is
''' text.
''' Every variable's missing value is 999.
''' </summary>
Module SPSSCommands

    Sub Register()
        ' spss-save <input.csv> <out.sav> [append]
        Add("spss-save", Function(a)
                             Dim oGrid As Object = Nothing
                             Dim oIO As Object = LoadGrid(a(0), oGrid)
                             oIO.FileName = a(1) : oIO.Append = a.Length > 2
                             Describe(oIO, Enumerable.Range(1, oIO.Columns.Count - 1).Select(Function(c) CStr(oIO.Columns(c).FieldName)).ToArray())
                             For c = 1 To oIO.Columns.Count - 1
                                 For r = 1 To oIO.LastRow
                                     Dim value As Object = Nothing
                                     oGrid.GetText(c, r, value)
                                     oIO.Columns(c).FieldSize = Math.Max(oIO.Columns(c).FieldSize, CStr(value).Length)
                                 Next
                             Next
                             Dim spss As New Zalbevio.Remark.IO.clsGVCIOSPSS()
                             spss.SetError(New HostError())
                             If Not spss.Save(oIO, oGrid) Then Return 1
                             Console.WriteLine("Wrote " & a(1))
                             Return 0
                         End Function)
        ' spss-open <file.sav> <column>...: the grid's columns, named as in the input file.
        Add("spss-open", Function(a)
                             Dim oIO As Object = New HostIO With {.FileName = a(0)}
                             Dim oGrid As New HostGrid()
                             Describe(oIO, a.Skip(1).ToArray())
                             Dim spss As New Zalbevio.Remark.IO.clsGVCIOSPSS()
                             spss.SetError(New HostError())
                             If Not spss.Open(oIO, oGrid) Then Return 1
                             Console.WriteLine(String.Join(vbTab, Enumerable.Range(1, a.Length - 1).Select(Function(c) CStr(oIO.Columns(c).FieldName))))
                             For r = 1 To oGrid.DataRowCnt
                                 Dim row = r
                                 Console.WriteLine(String.Join(vbTab, Enumerable.Range(1, a.Length - 1).Select(Function(c)
                                                                                                                  Dim value As Object = Nothing
                                                                                                                  oGrid.GetText(c, row, value)
                                                                                                                  Return CStr(value)
                                                                                                              End Function)))
                             Next
                             Return 0
                         End Function)
    End Sub

    ''' <summary>An IO settings object and a grid holding the input file, whose cells may be quoted.</summary>
    Function LoadGrid(input As String, ByRef oGrid As Object) As Object
        Dim oIO As Object = New HostIO()
        oGrid = New HostGrid()
        Using parser As New FileIO.TextFieldParser(input) With {.Delimiters = {","}, .HasFieldsEnclosedInQuotes = True}
            Dim names = parser.ReadFields()
            For c = 1 To names.Length
                oIO.Columns(c).FieldName = names(c - 1).Trim()
            Next
            While Not parser.EndOfData
                Dim cells = parser.ReadFields()
                oIO.LastRow += 1
                For c = 1 To Math.Min(cells.Length, names.Length)
                    oGrid.SetText(c, oIO.LastRow, cells(c - 1).Trim())
                Next
            End While
        End Using
        Return oIO
    End Function

    ''' <summary>Sets columns 1, 2... of the IO settings from their names and kinds.</summary>
    Sub Describe(oIO As Object, columns As String())
        oIO.SPSSMissingValue = 999
        For c = 1 To columns.Length
            Dim column = oIO.Columns(c)
            Dim parts = columns(c - 1).Split("="c)
            column.FieldName = parts(0).TrimEnd("#"c, "*"c)
            column.QuestionText = column.FieldName
            column.FieldInclude = True
            column.FieldSize = 1
            column.DataType = If(parts(0).EndsWith("#") OrElse parts(0).EndsWith("*"), 0, 1)
            column.MultsAllowed = If(parts(0).EndsWith("*"), 1, 0)
            If parts.Length > 1 Then
                Dim answers = parts(1).Split("/"c)
                For i = 1 To answers.Length
                    column.AnswerList.Add(answers(i - 1))
                    column.CodeList.Add(CStr(i))
                Next
            End If
        Next
    End Sub

End Module
