' Stand-in for the System.Data.OleDb classes the analysis reports use (connection, command,
' parameters, data adapter). Mono does not implement OleDb, so this source file is compiled into
' the parts that read the scored data set, where its types take the place of System.Data's, and
' hands the work on to SQLite (System.Data.SQLite). The connection string is SQLite's
' ("Data Source=<file>"); the Access-style SQL (bracketed names, "double-quoted" text, ? parameters)
' runs as it is, with the spaces Jet ignores at the ends of a bracketed name left out.
Imports System.Data.SQLite
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Connection As SQLiteConnection

        Public Sub New(connectionString As String)
            Connection = New SQLiteConnection(connectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Command As SQLiteCommand
        Public ReadOnly Property Parameters As OleDbParameterCollection

        Public Sub New(commandText As String, connection As OleDbConnection)
            Command = New SQLiteCommand(Regex.Replace(commandText, "\[\s*([^\]]*?)\s*\]", "[$1]"), connection?.Connection)
            Parameters = New OleDbParameterCollection(Command)
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly Command As SQLiteCommand

        Friend Sub New(command As SQLiteCommand)
            Me.Command = command
        End Sub

        ''' <summary>OleDb binds ? by position: the name is kept off the parameter, so it binds in order.</summary>
        Public Function AddWithValue(parameterName As String, value As Object) As SQLiteParameter
            Dim parameter As New SQLiteParameter() With {.Value = value}
            Command.Parameters.Add(parameter)
            Return parameter
        End Function
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(dataTable As DataTable) As Integer
            Using adapter As New SQLiteDataAdapter(SelectCommand.Command)
                Return adapter.Fill(dataTable)
            End Using
        End Function
    End Class

End Namespace
