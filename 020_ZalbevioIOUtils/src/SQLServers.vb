' Lists the SQL Server instances that SqlDataSourceEnumerator finds on the network and joins them
' into one delimited string, tab-separated by default.
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Text
<ComClass(SQLServers.ClassId, SQLServers.InterfaceId, SQLServers.EventsId)> _
Public Class SQLServers

#Region "COM GUIDs"
    Public Const ClassId As String = "836F2C44-89EC-42C5-A3B0-33B3C7F2B7E4"
    Public Const InterfaceId As String = "FB24F6AB-5810-4DEB-8A61-3F551D7A1F2C"
    Public Const EventsId As String = "8D251126-AD24-46DA-AEA2-6D1F26FA17A5"
#End Region
    Public Function Enumerate(Optional sDelimiter As String = vbTab) As String
        Try
            Dim instance As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
            Dim table As DataTable = instance.GetDataSources()
            Dim sErrors As New Text.StringBuilder

            For Each row As DataRow In table.Rows
                ' The delimiter goes before every entry except the first, so a single server
                ' yields no delimiter and no servers yields an empty string.
                If sErrors.Length > 0 Then
                    sErrors.Append(sDelimiter)
                End If
                ' Named instances are written as server\instance, and default instances as the
                ' server name alone.
                If row("InstanceName").ToString.Length > 0 Then
                    sErrors.Append(row("ServerName").ToString & "\" & row("InstanceName").ToString)
                Else
                    sErrors.Append(row("ServerName").ToString)
                End If
            Next row
            Return sErrors.ToString

        Catch ex As Exception
            ' Any failure is rethrown wrapped with an empty message, and the original error
            ' becomes the InnerException.
            Throw New Exception(String.Empty, ex)

        End Try

    End Function

End Class
