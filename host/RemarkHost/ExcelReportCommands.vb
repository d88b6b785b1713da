Imports Zalbevio.Remark.Analysis

''' <summary>
''' The Excel analysis reports (Excel102, Excel11): the main program makes the scored data set,
''' creates the report generator, hands it its error object and the data set's connection
''' string, and exports the chosen reports to a workbook. Report kinds are given by name
''' (StudentStats, ItemStatistics, All …), several joined with commas, or as a number.
''' </summary>
Module ExcelReportCommands

    ''' <summary>
    ''' The data set's SQLite file: the file as it is, or a rows file (.sql) loaded over the data
    ''' set's schema into a new file beside it.
    ''' </summary>
    Friend Function DataSetFile(path As String) As String
        If Not path.EndsWith(".sql", StringComparison.OrdinalIgnoreCase) Then Return path
        Dim file = IO.Path.ChangeExtension(path, ".db")
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Dim schema = IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "ScoredDataSet.sql")
        Using connection As New System.Data.SQLite.SQLiteConnection("Data Source=" & file)
            connection.Open()
            Using command As New System.Data.SQLite.SQLiteCommand(IO.File.ReadAllText(schema) & IO.File.ReadAllText(path), connection)
                command.ExecuteNonQuery()
            End Using
        End Using
        Return file
    End Function

    ''' <summary>The connection string of the data set (see DataSetFile).</summary>
    Private Function DataSetConnection(path As String) As String
        Return "Data Source=" & DataSetFile(path) & ";FailIfMissing=True"
    End Function

    ''' <summary>The first data set the file holds, or Nothing (a file that can't be read is left to the report's own error).</summary>
    Private Function FirstDataSet(connection As String) As String
        Try
            Using c As New System.Data.SQLite.SQLiteConnection(connection)
                c.Open()
                Using command As New System.Data.SQLite.SQLiteCommand("select [Data Set] from QuestionStats limit 1", c)
                    Return CStr(command.ExecuteScalar())
                End Using
            End Using
        Catch ex As System.Data.SQLite.SQLiteException
            Return Nothing
        End Try
    End Function

    Private Function Flags(reportType As Type, text As String) As Integer
        Dim number As Integer
        If Integer.TryParse(text, number) Then Return number
        Return CInt([Enum].Parse(reportType, text, True))
    End Function

    Private Function Sheets(file As String) As String
        If Not IO.File.Exists(file) Then Return "no file written"
        Using package As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(file))
            Return String.Join(", ", package.Workbook.Worksheets.Select(Function(s) s.Name))
        End Using
    End Function

    Sub Register()
        ' excel102-export REPORTS OUT.xlsx DATASET [test|survey] [KEYFILE [NAME]]: a survey needs no key
        ' ("" before a NAME); a test loads its key file, which the licence check of the answer key
        ' guards. NAME is the data set the reports read, by default the first in the file.
        Add("excel102-export", Function(a)
                                   Dim report As New Excel102()
                                   report.SetError(New HostError())
                                   report.IsTest = a.Length > 3 AndAlso a(3) = "test"
                                   Dim kinds = Flags(GetType(Excel102).Assembly.GetType("Zalbevio.Remark.Analysis.ReportType"), a(0))
                                   Dim connection = DataSetConnection(a(2))
                                   report.DataSet = If(a.Length > 5, a(5), If(FirstDataSet(connection), report.DataSet))
                                   Dim done = report.Export(kinds, a(1), connection, If(a.Length > 4, a(4), Nothing))
                                   Console.WriteLine("Export {0}: {1}", If(done, "done", "failed"), Sheets(a(1)))
                                   Return If(done, 0, 1)
                               End Function)
        ' excel11-export REPORTS OUT.xlsx DATASET KEYFILE [NAME]
        Add("excel11-export", Function(a)
                                  Dim report As New Excel11()
                                  report.SetError(New HostError())
                                  Dim kinds = Flags(GetType(Excel11).Assembly.GetType("Zalbevio.Remark.Analysis.ReportType"), a(0))
                                  Dim connection = DataSetConnection(a(2))
                                  report.DataSet = If(a.Length > 4, a(4), If(FirstDataSet(connection), report.DataSet))
                                  Dim done = report.Export(kinds, a(1), connection, a(3))
                                  Console.WriteLine("Export {0}: {1}", If(done, "done", "failed"), Sheets(a(1)))
                                  Return If(done, 0, 1)
                              End Function)
        ' excel102-reports [test|survey]: the reports offered for a test or a survey, each with its name.
        Add("excel102-reports", Function(a)
                                    Dim report As New Excel102() With {.IsTest = a.Length > 0 AndAlso a(0) = "test"}
                                    Dim available = report.GetAvailableReports()
                                    For Each kind As Integer In [Enum].GetValues(GetType(Excel102).Assembly.GetType("Zalbevio.Remark.Analysis.ReportType")).Cast(Of Integer)().Distinct()
                                        If kind <> 0 AndAlso (kind And (kind - 1)) = 0 AndAlso (available And kind) = kind Then Console.WriteLine("{0,6}  {1}", kind, report.ReportName(kind))
                                    Next
                                    Return 0
                                End Function)
        ' excel11-report NUMBER: the report kind whose name holds that number.
        Add("excel11-report", Function(a)
                                  Console.WriteLine(New Excel11().GetReportTypeByNumber(CInt(a(0))).ToString())
                                  Return 0
                              End Function)
    End Sub

End Module
