' Stores Product records in the SQLite table product and reads them back. Every member of Products
' opens its own connection from the engine's connection string and disposes it before returning,
' so no connection or transaction lasts between calls. Add, Update and Remove write rows. Exists,
' Item, First, Last, List and Count read them, and the id-based and ordered single-row lookups
' share GetProduct to map the first returned row.
Imports System.Data.SQLite

Public Class Product

    Public Property ID As Integer
    Public Property Name As String
    Public Property Abbreviation As String

End Class

Public Class Products

    ''' <summary>
    ''' Supplies the connection string for every query. The constructor rejects Nothing, so this
    ''' field is always set.
    ''' </summary>
    Private ReadOnly localizationEngine As Engine

    Public Sub New(engine As Engine)
        If engine Is Nothing Then Throw New ArgumentNullException(NameOf(engine))
        localizationEngine = engine
    End Sub

    ''' <summary>
    ''' product.ID is not sent, so only the name and abbreviation are inserted.
    ''' </summary>
    Public Sub Add(product As Product)

        If product Is Nothing Then Throw New ArgumentNullException(NameOf(product))

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = "INSERT INTO product (name,abbreviation) VALUES (@name,@abbreviation);"
                command.Parameters.AddWithValue("@name", product.Name)
                command.Parameters.AddWithValue("@abbreviation", product.Abbreviation)
                command.ExecuteNonQuery()

            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Matches the row by product.ID. If no row has that id, nothing changes and no error is
    ''' raised.
    ''' </summary>
    Public Sub Update(product As Product)

        If product Is Nothing Then Throw New ArgumentNullException(NameOf(product))

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = "UPDATE product SET name=@name, abbreviation=@abbreviation WHERE id=@id;"
                command.Parameters.AddWithValue("@name", product.Name)
                command.Parameters.AddWithValue("@abbreviation", product.Abbreviation)
                command.Parameters.AddWithValue("@id", product.ID)
                command.ExecuteNonQuery()

            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Deleting an id that has no row affects nothing and does not raise an error.
    ''' </summary>
    Public Sub Remove(productId As Integer)

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = $"DELETE FROM product WHERE id={productId};"
                command.ExecuteNonQuery()

            End Using

        End Using

    End Sub

    Public Sub Remove(product As Product)

        ' A Nothing argument fails here with a NullReferenceException when .ID is read.
        Remove(product.ID)

    End Sub

    ''' <summary>
    ''' One parameter is compared against both columns, so a value matching either a name or an
    ''' abbreviation counts.
    ''' </summary>
    Public Function Exists(productNameOrAbbreviation As String) As Boolean

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = "SELECT 1 FROM product WHERE name=@value OR abbreviation=@value;"
                command.Parameters.AddWithValue("@value", productNameOrAbbreviation)
                Dim reader As SQLiteDataReader = command.ExecuteReader
                Dim result As Boolean = reader.HasRows
                ' The reader is closed before the Using blocks dispose the command and the
                ' connection.
                reader.Close()

                Return result

            End Using

        End Using

    End Function

    Public Function Exists(productId As Integer) As Boolean

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = $"SELECT 1 FROM product WHERE id={productId};"
                Dim reader As SQLiteDataReader = command.ExecuteReader
                Dim result As Boolean = reader.HasRows
                reader.Close()

                Return result

            End Using

        End Using

    End Function

    ''' <summary>
    ''' Returns Nothing when no row matches. When a value matches several rows, only the first row
    ''' the query returns is mapped.
    ''' </summary>
    Public Function Item(productNameOrAbbreviation As String) As Product

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = "SELECT id,name,abbreviation FROM product WHERE name=@value OR abbreviation=@value;"
                command.Parameters.AddWithValue("@value", productNameOrAbbreviation)
                Dim reader As SQLiteDataReader = command.ExecuteReader

                Dim result As Product = Nothing

                If reader.HasRows Then

                    reader.Read()

                    ' Columns are read by name from the current row, so the mapping relies on the
                    ' selected column names id, name and abbreviation.
                    Dim retrievedValues = reader.GetValues

                    result = New Product With {
                        .ID = retrievedValues("id"),
                        .Name = retrievedValues("name"),
                        .Abbreviation = retrievedValues("abbreviation")
                    }

                End If

                reader.Close()

                Return result

            End Using

        End Using

    End Function

    ''' <summary>
    ''' Runs the given SELECT and maps only the first row, or returns Nothing when there are none.
    ''' Callers must select id, name and abbreviation.
    ''' </summary>
    Private Function GetProduct(sql As String) As Product

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = sql
                Dim reader As SQLiteDataReader = command.ExecuteReader

                Dim result As Product = Nothing

                If reader.HasRows Then

                    reader.Read()

                    Dim retrievedValues = reader.GetValues

                    result = New Product With {
                        .ID = retrievedValues("id"),
                        .Name = retrievedValues("name"),
                        .Abbreviation = retrievedValues("abbreviation")
                    }

                End If

                reader.Close()

                Return result

            End Using

        End Using

    End Function

    Public Function Item(productId As Integer) As Product

        Return GetProduct($"SELECT id,name,abbreviation FROM product WHERE id={productId};")

    End Function

    ''' <summary>
    ''' Lowest id first, so this is the row with the smallest id. Last uses DESC to get the largest.
    ''' </summary>
    Public Function First() As Product

        Return GetProduct("SELECT id,name,abbreviation FROM product ORDER BY id LIMIT 1;")

    End Function

    Public Function Last() As Product

        Return GetProduct("SELECT id,name,abbreviation FROM product ORDER BY id DESC LIMIT 1;")

    End Function

    ''' <summary>
    ''' Rows are ordered by name, not id. An empty table gives an empty list, not Nothing.
    ''' </summary>
    Public Function List() As List(Of Product)

        Dim result As New List(Of Product)

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = "SELECT id,name,abbreviation FROM product ORDER BY name;"
                Dim reader As SQLiteDataReader = command.ExecuteReader

                If reader.HasRows Then

                    While reader.Read

                        Dim retrievedValues = reader.GetValues

                        result.Add(New Product With {
                            .ID = retrievedValues("id"),
                            .Name = retrievedValues("name"),
                            .Abbreviation = retrievedValues("abbreviation")
                        })

                    End While

                End If

                reader.Close()

                Return result

            End Using

        End Using

    End Function

    Public Function Count() As Integer

        Using connection As New SQLiteConnection(localizationEngine.GetConnectionString)

            Using command As SQLiteCommand = connection.CreateCommand

                connection.Open()

                command.CommandText = "SELECT COUNT(id) FROM product;"

                ' ExecuteScalar returns the COUNT value as an object, and VB converts it to the
                ' Integer return type.
                Return command.ExecuteScalar

            End Using

        End Using

    End Function

    Public Function Any() As Integer

        Return Count() > 0

    End Function

    Public Function HasMultiple() As Integer

        Return Count() > 1

    End Function

    ''' <summary>
    ''' Members take the implicit values 0 to 6 in declaration order, so ALL is 0.
    ''' </summary>
    Public Enum Abbreviations
        ALL
        ROO
        RCO
        RCOS
        RTGE
        RWAPI
        CLDUI
    End Enum

End Class
