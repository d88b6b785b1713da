' Lists the SQL Server instances that SqlDataSourceEnumerator finds on the network as one
' delimited string. The class is exposed to COM through the fixed GUIDs below.
Imports System.Data.Sql

<ComClass(SQLServers.ClassId, SQLServers.InterfaceId, SQLServers.EventsId)> _
Public Class SQLServers

    Public Const ClassId As String = "FFE24E8A-6233-4419-B910-37FEB11E7F62"
    Public Const InterfaceId As String = "21FD70B7-9C16-468D-B762-63B6ED87C1E3"
    Public Const EventsId As String = "B7E65C62-7D50-4210-970A-CA488553128F"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' For example, rows (A, "") and (B, "SQLEXPRESS") with the default tab give "A" &amp; vbTab
    ''' &amp; "B\SQLEXPRESS". With no rows, the result is an empty string.
    ''' </summary>
    Public Function Enumerate(Optional sDelimiter As String = vbTab) As String
        Try
            Dim instance = SqlDataSourceEnumerator.Instance
            Dim dataSources = instance.GetDataSources()
            Dim builder = New System.Text.StringBuilder()
            For Each entry As DataRow In dataSources.Rows
                ' The delimiter goes only between entries, so there is no leading or trailing
                ' delimiter.
                If (builder.Length > 0) Then
                    builder.Append(sDelimiter)
                End If

                ' A row with an empty InstanceName is written as the server name alone.
                If (entry("InstanceName").ToString().Length > 0) Then
                    builder.Append(entry("ServerName").ToString() & "\" & entry("InstanceName").ToString())
                Else
                    builder.Append(entry("ServerName").ToString())
                End If
            Next

            Return builder.ToString()
        Catch ex As Exception
            ' Any failure is rethrown with an empty message, and the original exception is kept as
            ' InnerException.
            Throw New Exception(String.Empty, ex)
        End Try

    End Function

End Class
