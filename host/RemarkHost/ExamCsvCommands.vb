''' <summary>
''' 028: export the grid to the exam-import CSV (student ID, version, answers as A to J) with
''' the template it was read with. The grid comes from a comma-separated input file as in
''' spss-save; a column "Q1=1/2/3/4" gives its answer choices. The template checks its own licence
''' credentials, so from here the job ends at its refusal.
''' </summary>
Module ExamCsvCommands

    Sub Register()
        ' exam-csv-save <template.omr> <input.csv> <out.csv>
        Add("exam-csv-save", Function(a)
                                 Dim oGrid As Object = Nothing
                                 Dim oIO As Object = SPSSCommands.LoadGrid(a(1), oGrid)
                                 SPSSCommands.Describe(oIO, Enumerable.Range(1, oIO.Columns.Count - 1).Select(Function(c) CStr(oIO.Columns(c).FieldName)).ToArray())
                                 oIO.TemplateName = a(0) : oIO.FileName = a(2)
                                 Dim generator As New DravaVan.Generator()
                                 generator.SetError(New HostError())
                                 If Not generator.Save(oIO, oGrid) Then Return 1
                                 Console.WriteLine("Wrote " & a(2))
                                 Return 0
                             End Function)
    End Sub

End Module
