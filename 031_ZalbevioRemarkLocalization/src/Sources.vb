' Wraps the SQLite source table with insert, update, delete and lookup queries, and keeps an
' in-memory enabled flag for each source ID. Every database method opens its own connection from
' the engine's connection string and disposes it before returning, so no connection is shared
' between calls. The constructor seeds the flags from List: restricted sources start disabled, and
' ID 0 is forced on. Add and Remove change only the table and not the flags, so a newly added
' source reads as disabled until EnableAll or EnableSource sets it. Single-row lookups by name, by
' ID, and for the first or last row all go through GetSource.
Imports System.Data.SQLite

''' <summary>
''' Management interface for translation sources.
''' </summary>
Public Class Sources

    ''' <summary>
    ''' List of known source abbreviations.
    ''' </summary>
    Public Enum Abbreviations
        ''' <summary>
        ''' Members take values in declaration order starting at 0, so GVC is 0 and GGL is 12.
        ''' </summary>
        GVC
        GBN
        LMK
        CPK
        XRX
        PKI
        HMK
        RHK
        RCO
        ETT
        ALL
        ATK
        GGL
    End Enum

    ''' <summary>
    ''' Supplies the connection string that every query method uses to open a new connection.
    ''' </summary>
    Private ReadOnly localizationEngine As Engine
    ''' <summary>
    ''' Maps a source ID to its enabled flag. It lives only in memory and is never written back to
    ''' the table.
    ''' </summary>
    Private ReadOnly enabledSources As New Dictionary(Of Integer, Boolean)

    Public Sub New(engine As Engine)
        ' The engine is checked first because the List call below already needs its connection
        ' string.
        If engine Is Nothing Then Throw New ArgumentNullException(NameOf(engine))
        localizationEngine = engine

        ' Load initial list state
        For Each SourceObj In Me.List
            ' Add throws if the same ID appears twice. A source stored with restricted = 1 starts
            ' disabled.
            enabledSources.Add(SourceObj.ID, Not SourceObj.Restricted)
        Next

        ' Source 0 (None) is always enabled
        enabledSources(0) = True
    End Sub

    ''' <summary>
    ''' Enables all sources.
    ''' </summary>
    Public Sub EnableAll()
        For Each SourceObj In Me.List
            ' Only IDs currently in the table are touched, so stale entries for deleted sources
            ' keep their old value.
            enabledSources(SourceObj.ID) = True
        Next
    End Sub

    ''' <summary>
    ''' Disables all sources except 0 (None).
    ''' </summary>
    Public Sub DisableAll()
        For Each SourceObj In Me.List
            ' The ID > 0 test keeps source 0 switched on, which the constructor set up.
            If SourceObj.ID > 0 Then enabledSources(SourceObj.ID) = False
        Next
    End Sub

    ''' <summary>
    ''' Enables given source.
    ''' </summary>
    Public Sub EnableSource(sourceId As Integer)
        ' Assigning through the indexer creates the entry if the ID is missing, so any integer is
        ' accepted, even one with no matching row.
        enabledSources(sourceId) = True
    End Sub

    ''' <summary>
    ''' Disables given source.
    ''' </summary>
    Public Sub DisableSource(sourceId As Integer)
        enabledSources(sourceId) = False
    End Sub

    ''' <summary>
    ''' Checks if given source is enabled.
    ''' </summary>
    Public Function IsEnabled(source As Source) As Boolean
        Return IsEnabled(source.ID)
    End Function

    ''' <summary>
    ''' Checks if given source is enabled.
    ''' </summary>
    Public Function IsEnabled(sourceId As Integer) As Boolean
        ' An ID the map has never seen, such as a source added after construction, is reported as
        ' disabled.
        If enabledSources.ContainsKey(sourceId) Then
            Return enabledSources(sourceId)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Adds a new source.
    ''' </summary>
    Public Sub Add(source As Source)
        If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))

        Using db = New SQLiteConnection(localizationEngine.GetConnectionString)
            Using cmd = db.CreateCommand()
                db.Open()
                ' Name and abbreviation are bound parameters, while restricted and priority are
                ' written into the SQL as numbers. Negating the Boolean maps True to 1 and False
                ' to 0, so Restricted = True with Priority 5 gives VALUES
                ' (@name,@abbreviation,1,5). The ID is left to the database.
                cmd.CommandText = $"INSERT INTO source (name,abbreviation,restricted,priority) VALUES ({Join({"@name", "@abbreviation", -source.Restricted, source.Priority}, ",")});"
                cmd.Parameters.AddWithValue("@name", source.Name)
                cmd.Parameters.AddWithValue("@abbreviation", source.Abbreviation)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Updates given source.
    ''' </summary>
    Public Sub Update(source As Source)
        If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))

        Using db = New SQLiteConnection(localizationEngine.GetConnectionString)
            Using cmd = db.CreateCommand()
                db.Open()
                ' Restricted uses the same negation as Add, giving 1 or 0. If no row has the given
                ' ID, the statement changes nothing and raises no error.
                cmd.CommandText = $"UPDATE source SET name=@name, abbreviation=@abbreviation, restricted={-source.Restricted}, priority={source.Priority} WHERE id={source.ID};"
                cmd.Parameters.AddWithValue("@name", source.Name)
                cmd.Parameters.AddWithValue("@abbreviation", source.Abbreviation)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Deletes given source.
    ''' </summary>
    Public Sub Remove(sourceId As Integer)
        Using db = New SQLiteConnection(localizationEngine.GetConnectionString)
            Using cmd = db.CreateCommand()
                db.Open()
                ' The enabled map is left as it is, so IsEnabled still returns the old flag for a
                ' deleted ID.
                cmd.CommandText = $"DELETE FROM source WHERE id={sourceId};"
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Deletes given source.
    ''' </summary>
    Public Sub Remove(source As Source)
        Remove(source.ID)
    End Sub

    ''' <summary>
    ''' Checks if a source exists.
    ''' </summary>
    Public Function Exists(sourceName As String) As Boolean
        Using db = New SQLiteConnection(localizationEngine.GetConnectionString)
            Using cmd = db.CreateCommand()
                db.Open()
                cmd.CommandText = "SELECT 1 FROM source WHERE name=@name;"
                cmd.Parameters.AddWithValue("@name", sourceName)

                Dim DataReader = cmd.ExecuteReader()
                ' HasRows is read before the reader is closed. Several rows with the same name
                ' still give True.
                Dim RetVal As Boolean = DataReader.HasRows
                DataReader.Close()

                Return RetVal
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Checks if a source exists.
    ''' </summary>
    Public Function Exists(sourceId As Integer) As Boolean
        Using db = New SQLiteConnection(localizationEngine.GetConnectionString)
            Using cmd = db.CreateCommand()
                db.Open()
                cmd.CommandText = $"SELECT 1 FROM source WHERE id={sourceId};"

                Dim DataReader = cmd.ExecuteReader()
                ' Same pattern as the name lookup, with the ID placed directly into the SQL.
                Dim RetVal As Boolean = DataReader.HasRows
                DataReader.Close()

                Return RetVal
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the first source found by given query.
    ''' </summary>
    Private Function GetSource(sql As String, ParamArray parameters As SQLiteParameter()) As Source
        Using db = New SQLiteConnection(localizationEngine.GetConnectionString)
            Using cmd = db.CreateCommand()
                Dim SourceObj As Source = Nothing
                db.Open()
                cmd.CommandText = sql
                ' The ParamArray may be empty, as it is for the ID, First and Last queries, which
                ' carry their values inside the SQL text.
                cmd.Parameters.AddRange(parameters)

                Dim DataReader = cmd.ExecuteReader()
                If DataReader.HasRows Then
                    ' Only the first row is read, and any further rows are ignored. With no rows,
                    ' the method returns Nothing.
                    DataReader.Read()
                    Dim Values = DataReader.GetValues()

                    ' GetValues returns the row's values indexed by column name. Each value is
                    ' converted implicitly to the Source property type on assignment, so the
                    ' SELECT must list exactly these five column names.
                    SourceObj = New Source() With {
                        .ID = Values("id"),
                        .Name = Values("name"),
                        .Abbreviation = Values("abbreviation"),
                        .Restricted = Values("restricted"),
                        .Priority = Values("priority")
                    }
                End If
                DataReader.Close()

                Return SourceObj
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns a source with given name.
    ''' </summary>
    Public Function Item(sourceName As String) As Source
        ' Returns Nothing when no source has this name. If names repeat, the row returned is
        ' whichever one the database yields first.
        Return GetSource("SELECT id,name,abbreviation,restricted,priority FROM source WHERE name=@name;", New SQLiteParameter("@name", sourceName))
    End Function

    ''' <summary>
    ''' Returns a source with given id.
    ''' </summary>
    Public Function Item(sourceId As Integer) As Source
        Return GetSource($"SELECT id,name,abbreviation,restricted,priority FROM source WHERE id={sourceId};")
    End Function

    ''' <summary>
    ''' Returns first source.
    ''' </summary>
    Public Function First() As Source
        ' Means the lowest ID, not the first one by name. Returns Nothing when the table is empty.
        Return GetSource($"SELECT id,name,abbreviation,restricted,priority FROM source ORDER BY id LIMIT 1;")
    End Function

    ''' <summary>
    ''' Returns last source.
    ''' </summary>
    Public Function Last() As Source
        ' Means the highest ID. Returns Nothing when the table is empty.
        Return GetSource($"SELECT id,name,abbreviation,restricted,priority FROM source ORDER BY id DESC LIMIT 1;")
    End Function

    ''' <summary>
    ''' Returns a complete list of all sources.
    ''' </summary>
    Public Function List() As List(Of Source)
        Dim Output As New List(Of Source)()

        Using db = New SQLiteConnection(localizationEngine.GetConnectionString)
            Using cmd = db.CreateCommand()
                db.Open()
                ' Rows are ordered by name, not ID. The constructor, EnableAll and DisableAll all
                ' iterate this result.
                cmd.CommandText = $"SELECT id,name,abbreviation,restricted,priority FROM source ORDER BY name;"

                Dim DataReader = cmd.ExecuteReader()
                If DataReader.HasRows Then
                    Do While DataReader.Read()
                        Dim values = DataReader.GetValues()

                        Output.Add(New Source With {
                                   .ID = values("id"),
                                   .Name = values("name"),
                                   .Abbreviation = values("abbreviation"),
                                   .Restricted = values("restricted"),
                                   .Priority = values("priority")
                                   })
                    Loop
                End If

                DataReader.Close()
            End Using
        End Using

        ' An empty table gives an empty list, not Nothing.
        Return Output
    End Function

    ''' <summary>
    ''' Returns number of sources.
    ''' </summary>
    Public Function Count() As Integer
        Using db = New SQLiteConnection(localizationEngine.GetConnectionString)
            Using cmd = db.CreateCommand()
                db.Open()
                cmd.CommandText = "SELECT COUNT(id) FROM source;"
                ' The scalar COUNT result is converted implicitly to the Integer return type.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Checks if one or more sources exist.
    ''' </summary>
    Public Function Any() As Integer
        ' The Boolean comparison is returned through the Integer return type, so a true result
        ' comes back as -1 and a false one as 0.
        Return Count() > 0
    End Function

    ''' <summary>
    ''' Checks if more than one source exists.
    ''' </summary>
    Public Function HasMultiple() As Integer
        ' Same conversion as Any: two or more sources give -1, and zero or one source gives 0.
        Return Count() > 1
    End Function

End Class
