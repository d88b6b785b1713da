Imports System.Data.SQLite

''' <summary>
''' The host's sample scored data set (4 respondents, questions Q1-Q3 with choices A-D), loaded into
''' a SQLite file of 040's schema in a temporary folder made before each test and removed after it.
''' </summary>
Public MustInherit Class ScoredDataSet
    Implements IDisposable

    ''' <summary>The host's sample rows, host/RemarkHost/samples/scored-rows.sql.</summary>
    Public Shared ReadOnly SampleRows As String = Path.Combine(Path.GetDirectoryName(GetType(ScoredDataSet).Assembly.Location), "..", "..", "..", "..", "..", "host", "RemarkHost", "samples", "scored-rows.sql")

    Protected ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
    Protected ReadOnly _Connection As String

    Protected Sub New()
        Directory.CreateDirectory(_Folder)
        Dim target = Path.Combine(_Folder, "scored.db")
        Using connection As New SQLiteConnection("Data Source=" & target)
            connection.Open()
            Using command As New SQLiteCommand(File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(ScoredDataSet).Assembly.Location), "ScoredDataSet.sql")) & File.ReadAllText(SampleRows), connection)
                command.ExecuteNonQuery()
            End Using
        End Using
        _Connection = "Data Source=" & target & ";FailIfMissing=True"
    End Sub

    ''' <summary>Runs SQL against the data set, such as rows a test adds or changes.</summary>
    Protected Sub Change(sql As String)
        Using connection As New SQLiteConnection(_Connection), command As New SQLiteCommand(sql, connection)
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SQLiteConnection.ClearAllPools()
        Directory.Delete(_Folder, True)
    End Sub

End Class
